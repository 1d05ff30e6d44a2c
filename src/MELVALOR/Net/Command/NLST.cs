/*
 * Sends NLST with an option and a path on the control socket. On a 125 or 150 reply it reads the
 * name list from the given connection command's data connection into memory, then waits for the
 * completion reply. Data decodes whatever bytes were collected.
 */
using System;
using System.IO;
namespace MELVALOR.Net.Command
{
    /// <summary>
    ///     指定フォルダ内ファイルのファイル名だけのリストを取得する NLSTを提供します。
    /// </summary>
    internal class
    NLST
        : CommandBase
    {
        private string _Path;
        private ConnectionCommandBase _ConnectionCommand;
        /// <summary>
        /// Filled by DataLoad during CommandExecution, so Data is empty before then and may still
        /// hold transferred bytes after a failed completion reply.
        /// </summary>
        private MemoryStream _LoadData;
        /// <summary>
        /// Text placed between "NLST" and the path; NLSTLoader may pass option letters with "R"
        /// appended.
        /// </summary>
        private string _Option;

        /// <summary>
        /// 取得したファイル名を取得します。
        /// </summary>
        public String Data
        {
            get { return Const.DefaultEncoding.GetString ( this._LoadData.ToArray () ); }
        }

        /// <summary>
        /// NLSTのコンストラクタです。
        /// </summary>
        /// <param name="ConnectionCommand">
        /// 使用する接続コマンドインスタンス
        /// </param>
        /// <param name="Path">
        /// リスト取得対象の指定パス
        /// </param>
        public NLST ( ConnectionCommandBase ConnectionCommand , string Option , string Path )
            : base ( false )
        {
            this._ConnectionCommand = ConnectionCommand;
            this._LoadData = new MemoryStream ();
            this._Path = Path;
            this._Option = Option;
        }

        protected override bool CommandExecution ()
        {
            // With an empty option the command still contains a space followed by the path.
            string command = "NLST " + this._Option + " " + _Path;
            // The result of Send is ignored because a timeout already shows as ResponseTimeOut in
            // LastCodeNumber, which the switch handles.
            this.Send ( command );
            switch ( this._Response.LastCodeNumber )
            {
                case ResponseNumbers.Code_125:
                case ResponseNumbers.Code_150:
                    // Without this Clear, the later wait would return at once, because Count would
                    // already be above zero from the 125/150 reply.
                    this._Response.Clear ();
                    // The data connection is read to the end before the 226 completion reply is
                    // awaited.
                    this._ConnectionCommand.Connection.DataLoad ( this._LoadData );
                    // A null message sends nothing and only waits for the completion reply.
                    this.Send ( null );
                    switch ( this._Response.LastCodeNumber )
                    {
                        // Only 226 counts as success; any other code fails the command.
                        case ResponseNumbers.Code_226: return true;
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
                case ResponseNumbers.ResponseTimeOut:
                    this._ErrorException = new CommandException (
                        this._Response , command
                        , "サーバーからのレスポンスがありませんでした。\r\n通信はタイムアウトしました。" );
                    return false;
                // Any other first reply fails before the data connection is read.
                default:
                    this._ErrorException = new CommandException (
                        this._Response , command );
                    return false;
            }
        }
    }
}
