/*
 * Runs a logoff dialogue through IFtpLogon.Exit. In each round, Exit receives the previous reply
 * text (null in the first round), supplies the line to send and returns whether another round
 * follows. IsTerminate returns true for this command.
 */
using MELVALOR.Net.DataConnection;
namespace MELVALOR.Net.Command
{
    /// <summary>
    ///     ログオフコマンドクラスを提供します。
    /// </summary>
    internal class
    QUIT
        : CommandBase
    {
        private IFtpLogon _FtpLogon;

        public override bool IsTerminate
        {
            get { return true; }
        }

        /// <summary>
        /// QUITのコンストラクタです。
        /// </summary>
        /// <param name="FtpLogon">
        /// IFtpLogonを継承して定義した派生クラスのインスターンス
        /// </param>
        public QUIT ( IFtpLogon FtpLogon )
            : base ( false )
        {
            this._FtpLogon = FtpLogon;
        }

        protected override bool CommandExecution ()
        {
            string connectionString = null;
            bool toEnd;
            do
            {
                // A true toEnd repeats the loop. A false value ends it after this round's reply.
                toEnd = this._FtpLogon.Exit ( connectionString , out string writestring );
                // A null writestring makes Send only wait for a reply. _Response is not cleared
                // between rounds, so each text passed to Exit holds every reply line collected so
                // far.
                if ( this.Send ( writestring ) )
                {
                    connectionString = this._Response.MessageText;
                }
                else
                {
                    this._ErrorException = new CommandException (
                        this._Response
                        , string.Empty
                        , "サーバーからのレスポンスがありませんでした。\r\n通信はタイムアウトしました。" );
                    return false;
                }
                // A null reply text fails the command without setting ErrorException.
                if ( connectionString == null) { return false; }
            }
            while ( toEnd );
            return true;
        }
    }
}
