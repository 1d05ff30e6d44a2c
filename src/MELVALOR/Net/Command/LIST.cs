/*
 * Sends LIST for a path. When the server announces a transfer, it reads the listing over the data
 * connection that the given connection command has prepared, keeping the raw bytes in a
 * MemoryStream. It relies on that connection command having run first, as LISTLoader arranges by
 * adding it ahead of LIST. Success requires a preliminary 125 or 150 reply followed by a 226
 * reply. Data decodes all collected bytes with the default encoding each time it is read.
 */
using System;
using System.IO;
namespace MELVALOR.Net.Command
{
    /// <summary>
    ///     作業フォルダディレクトリ内の詳細なリストを得る LISTを提供します。
    /// </summary>
    internal class
    LIST
        : CommandBase
    {
        private string _Path;
        private ConnectionCommandBase _ConnectionCommand;
        /// <summary>
        /// Bytes are kept undecoded until Data is read, so a multibyte character split between two
        /// transfer reads still decodes correctly.
        /// </summary>
        private MemoryStream _LoadData;

        /// <summary>
        /// 取得したディレクトリ/ファイル情報を取得します。
        /// </summary>
        public String Data
        {
            get { return Const.DefaultEncoding.GetString ( this._LoadData.ToArray () ); }
        }

        /// <summary>
        /// LISTのコンストラクタです。
        /// </summary>
        /// <param name="ConnectionCommand">
        /// 使用する接続コマンドインスタンス
        /// </param>
        /// <param name="Path">
        /// リスト取得対象の指定パス
        /// </param>
        public LIST ( ConnectionCommandBase ConnectionCommand , string Path )
            : base ( false )
        {
            this._ConnectionCommand = ConnectionCommand;
            this._LoadData = new MemoryStream ();
            this._Path = Path;
        }

        protected override bool CommandExecution ()
        {
            // The path follows a single space. An empty path gives "LIST " with a trailing space.
            string command = "LIST " + _Path;
            this.Send ( command );
            switch ( this._Response.LastCodeNumber )
            {
                // 125 or 150 means the server is starting the transfer. The reply state is cleared
                // so that the later wait sees only the completion reply.
                case ResponseNumbers.Code_125:
                case ResponseNumbers.Code_150:
                    this._Response.Clear ();
                    // The transfer runs to its end before the control socket is read again. Any
                    // reply the server sends meanwhile waits in the socket and is parsed by the
                    // following Send(null).
                    this._ConnectionCommand.Connection.DataLoad ( this._LoadData );
                    this.Send ( null );
                    switch ( this._Response.LastCodeNumber )
                    {
                        // Only 226 marks a finished transfer. Any other code, for example a
                        // transfer error, becomes a generic CommandException.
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
                // A first reply other than 125 or 150 means no transfer was started, so the data
                // connection is never read.
                default:
                    this._ErrorException = new CommandException (
                        this._Response , command );
                    return false;
            }
        }
    }
}
