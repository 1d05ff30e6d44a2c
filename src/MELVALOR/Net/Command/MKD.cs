/*
 * Sends MKD with the stored path and maps the reply. 257 succeeds. 550 reports a directory that
 * does not exist, and 521 reports that the directory already exists. A timeout or any other code
 * stores a CommandException.
 */
namespace MELVALOR.Net.Command
{
    /// <summary>
    ///     ディレクトリ作成コマンド MKDを提供します。
    /// </summary>
    internal class
    MKD
        : CommandBase
    {

        private readonly string _MakePath;

        /// <summary>
        /// MKDのコンストラクタです。引数は作成ディレクトリの絶対パスを指定します。
        /// </summary>
        /// <param name="MakePath">
        /// 作成ディレクトリの絶対パス
        /// </param>
        public MKD ( string MakePath )
            : base ( false )
        {
            this._MakePath = MakePath;
        }

        protected override bool CommandExecution ()
        {
            string command = "MKD " + this._MakePath;
            // The return of Send is not checked. A timeout is recognized through the
            // ResponseTimeOut code that Send sets.
            this.Send ( command );
            switch ( this._Response.LastCodeNumber )
            {
                // 257 is the only success code. Any other positive reply falls to the default
                // failure.
                case ResponseNumbers.Code_257: return true;
                case ResponseNumbers.Code_550:
                    this._ErrorException = new CommandException (
                        this._Response , command
                        , "存在しないディレクトリを参照しようとしました。\r\n" + this._MakePath );
                    return false;
                // 521 gets its own message saying the directory already exists. It is still
                // treated as a failure.
                case ResponseNumbers.Code_521:
                    this._ErrorException = new CommandException (
                        this._Response , command
                        , "ディレクトリを作成できません。ディレクトリはすでに存在します。\r\n" + this._MakePath );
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
