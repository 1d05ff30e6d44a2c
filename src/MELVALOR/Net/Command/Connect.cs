/*
 * Reads the server's first reply after the socket connects without sending anything, and keeps
 * that reply text in ConnectionString.
 */
using MELVALOR.Net.DataConnection;
namespace MELVALOR.Net.Command
{
    /// <summary>
    /// 
    ///     コマンドの接続クラスを提供します。
    /// 
    /// </summary>
    internal class
    Connect
        : CommandBase
    {
        private string _ConnectionString;

        /// <summary>
        /// 接続成功した場合サーバーからの接続応答を取得します。
        /// </summary>
        public string ConnectionString
        {
            get { return this._ConnectionString; }
        }

        /// <summary>
        /// Connectのコンストラクタです。CommandBaseの設定と同等です。
        /// </summary>
        public Connect ()
            : base ( false ) { }

        protected override bool CommandExecution ()
        {
            // Send(null) only waits. On success, MessageText holds every line parsed so far, code
            // included.
            if ( this.Send ( null ) )
            {
                this._ConnectionString = _Response.MessageText;
                return ( null != this._ConnectionString );
            }
            // No command was sent, so the exception carries an empty command string.
            this._ErrorException = new CommandException (
                this._Response , string.Empty , "サーバーからのレスポンスがありませんでした。\r\n通信はタイムアウトしました。" );
            return false;
        }
    }
}
