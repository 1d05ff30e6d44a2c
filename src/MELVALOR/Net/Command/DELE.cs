/*
 * Sends DELE for the stored path and maps the reply. 250 succeeds. 550 produces a message that
 * names the path as missing or inaccessible. A timeout or any other code stores a
 * CommandException.
 */
namespace MELVALOR.Net.Command
{
    /// <summary>
    ///     ファイル削除コマンド DELEを提供します。
    /// </summary>
    internal class
    DELE
        : CommandBase
    {
        private readonly string _FilePath;

        /// <summary>
        /// DELEのコンストラクタです。引数は削除対象の絶対パスを指定します。
        /// </summary>
        /// <param name="FilePath">
        /// 転送対象ファイル/ディレクトリの絶対パス
        /// </param>
        public DELE ( string FilePath )
            : base ( false )
        {
            this._FilePath = FilePath;
        }

        protected override bool CommandExecution ()
        {
            string command = "DELE " + this._FilePath;
            // The boolean from Send is ignored. A timeout shows up as ResponseTimeOut in
            // LastCodeNumber.
            this.Send ( command );
            switch ( this._Response.LastCodeNumber )
            {
                // Only 250 counts as success. Any other positive code still falls to the default
                // failure.
                case ResponseNumbers.Code_250: return true;
                case ResponseNumbers.Code_550:
                    // The path is placed in the message so the error identifies which entry could
                    // not be removed.
                    string message = "ファイル又は、フォルダの削除に失敗しました。\r\nファイル又は、フォルダ "
                        + _FilePath + " は存在しないか、アクセスできない状態です。";
                    this._ErrorException = new CommandException (
                        this._Response , command , message );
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
