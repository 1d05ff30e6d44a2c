/*
 * Sends EPSV on the control connection and, on reply 229, opens a Passive data connection to the
 * control connection's peer address on the port taken from the reply text. On success the data
 * connection's send and receive events are wired to this command's handlers and true is returned.
 * A failed connect, a timeout or any other reply stores a CommandException in _ErrorException and
 * returns false.
 */
using System.Net;
using MELVALOR.Net.DataConnection;
namespace MELVALOR.Net.Command
{
    /// <summary>
    ///     拡張PassiveモードでのP接続を開始する EPSVコマンドを提供します。
    /// </summary>
    internal class
    EPSV
        : ConnectionCommandBase
    {
        /// <summary>
        /// EPSVのコンストラクタです。
        /// </summary>
        public EPSV () { }

        protected override bool CommandExecution ()
        {
            const string command = "EPSV";
            this.Send ( command );
            switch ( this._Response.LastCodeNumber )
            {
                case ResponseNumbers.Code_229:
                    // The reply carries only the port, as "(|||port|)"; the data connection goes
                    // to the control connection's peer address.
                    string responseText = this._Response.MessageText;
                    // For example, the text "229 Entering Extended Passive Mode (|||50001|)"
                    // yields "50001|)" here, and the next line cuts it at the first '|' to give
                    // "50001".
                    string port = responseText.Substring (
                        responseText.IndexOf ( "(|||" ) + 4 );
                    port = port.Substring ( 0 , port.IndexOf ( '|' ) );
                    // The cast needs the control socket to have an IP endpoint; its address is
                    // reused for the data connection with the port from the reply.
                    IPEndPoint controlEndPoint = ( IPEndPoint ) this.Socket.RemoteEndPoint;
                    this._Connection = new Passive (
                        new IPEndPoint ( controlEndPoint.Address , int.Parse ( port ) ) );
                    // If the data connection cannot be made ready, the command fails with
                    // DataConnectionError instead of the server's reply code.
                    if ( ! this._Connection.ConnectReady () )
                    {
                        this._ErrorException = new CommandException (
                            ResponseNumbers.DataConnectionError
                            , "データコネクションの接続に失敗しました" );
                        return false;
                    }
                    // The handlers are attached only after ConnectReady succeeds, so a failed
                    // attempt leaves no event wiring behind.
                    this._Connection.DataSend += this._Connection_DataSend;
                    this._Connection.DataReceive += this._Connection_DataReceive;
                    return true;
                // A timeout gets its own message because there is no server reply text to report.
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
