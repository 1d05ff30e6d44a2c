/*
 * Sends NOOP and succeeds only on a 200 reply. A timeout or any other code stores a
 * CommandException.
 */
namespace MELVALOR.Net.Command
{
    /// <summary>
    ///     サーバーのタイムアウトカウンタをリセットする NOOPコマンドを提供します。
    /// </summary>
    internal class
    NOOP
        : CommandBase
    {
        /// <summary>
        /// NOOPのコンストラクタです。
        /// </summary>
        public NOOP () : base ( false ) { }

        protected override bool CommandExecution ()
        {
            const string command = "NOOP";
            this.Send ( command );
            switch ( this._Response.LastCodeNumber )
            {
                // Any reply code other than 200 counts as a failure, even if it is not an error
                // code.
                case ResponseNumbers.Code_200: return true;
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
