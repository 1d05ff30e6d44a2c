/*
 * Sends a CWD with the stored path over the control socket and turns the reply into success or
 * failure. A 250 reply succeeds. A 550 reply, a timeout or any other code stores a
 * CommandException that the caller reads through ErrorException after Execution.
 */
namespace MELVALOR.Net.Command
{
    /// <summary>
    ///     ワーキングディレクトリ変更コマンド CWDを提供します。
    /// </summary>
    internal class
    CWD
        : CommandBase
    {
        /// <summary>
        /// Used verbatim after "CWD ", so it must be written the way the server expects the path.
        /// </summary>
        private readonly string _Path;

        /// <summary>
        /// CWDのコンストラクタです。引数は作業フォルダの絶対パスを指定します。
        /// </summary>
        /// <param name="Path">
        /// ワーキングディレクトリ(作業フォルダ)の絶対パス
        /// </param>
        public CWD ( string Path )
            : base ( false )
        {
            this._Path = Path;
        }

        protected override bool CommandExecution ()
        {
            string command = "CWD " + this._Path;
            this.Send ( command );
            // The return value of Send is not checked. On a timeout Send swaps in a ResponseCode
            // whose last code is ResponseTimeOut, and that value is caught by the matching case
            // below.
            switch ( this._Response.LastCodeNumber )
            {
                case ResponseNumbers.Code_250: return true;
                case ResponseNumbers.Code_550:
                    this._ErrorException = new CommandException (
                        this._Response , command
                        , "存在しないディレクトリを参照しようとしました。\r\n" + this._Path );
                    return false;
                case ResponseNumbers.ResponseTimeOut:
                    this._ErrorException = new CommandException (
                        this._Response , command
                        , "サーバーからのレスポンスがありませんでした。\r\n通信はタイムアウトしました。" );
                    return false;
                default:
                    this._ErrorException = new CommandException (
                        this._Response , command );
                    return false;
            }
        }
    }
}
