/*
 * Asks the server for passive mode and opens a Passive data connection to the address and port
 * given in the 227 reply. Once the connection is ready, its data events are forwarded through this
 * command.
 */
using System;
using System.Net;
using System.Net.Sockets;
using MELVALOR.Net.DataConnection;
namespace MELVALOR.Net.Command
{
    /// <summary>
    ///     PassiveモードでのP接続を開始する PASVコマンドを提供します。
    /// </summary>
    internal class
    PASV
        : ConnectionCommandBase
    {
        /// <summary>
        /// PASVのコンストラクタです。
        /// </summary>
        public PASV () { }

        protected override bool CommandExecution ()
        {
            const string command = "PASV";
            this.Send ( command );
            switch ( this._Response.LastCodeNumber )
            {
                case ResponseNumbers.Code_227:
                    string responseText = this._Response.MessageText;
                    // Takes the text between the first '(' and the following ')'. The reply must
                    // hold six comma-separated numbers there, h1 to h4 for the address and p1, p2
                    // for the port.
                    string IpAndPort = responseText.Substring (
                        responseText.IndexOf ( '(' ) + 1 );
                    IpAndPort = IpAndPort.Substring ( 0 , IpAndPort.IndexOf ( ')' ) );
                    string[] IpAndPorts = IpAndPort.Split ( ',' );
                    IPAddress ip = IPAddress.Parse (
                        IpAndPorts [ 0 ] + "." +
                        IpAndPorts [ 1 ] + "." +
                        IpAndPorts [ 2 ] + "." +
                        IpAndPorts [ 3 ] );
                    // When the reply names a host other than the control connection's peer, the
                    // peer's address is used instead. If the remote end point is not an
                    // IPEndPoint, the parsed address is kept.
                    IPEndPoint controlEndPoint = this.Socket.RemoteEndPoint as IPEndPoint;
                    if ( controlEndPoint != null && ! ip.Equals ( controlEndPoint.Address ) )
                    {
                        ip = controlEndPoint.Address;
                    }
                    // The port is p1 * 256 + p2. For example, 19 and 137 give 5001.
                    int port = int.Parse ( IpAndPorts [ 4 ] ) * 256
                        + int.Parse ( IpAndPorts [ 5 ] );
                    this._Connection = new Passive ( new IPEndPoint ( ip , port ) );
                    // A failed connect yields a CommandException built from DataConnectionError
                    // and a message, without a server response.
                    if ( ! this._Connection.ConnectReady () )
                    {
                        this._ErrorException = new CommandException (
                            ResponseNumbers.DataConnectionError
                            , "データコネクションの接続に失敗しました" );
                        return false;
                    }
                    // The handlers are attached only after the connection is ready, so a failed
                    // setup leaves nothing subscribed.
                    this._Connection.DataSend += this._Connection_DataSend;
                    this._Connection.DataReceive += this._Connection_DataReceive;
                    return true;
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
