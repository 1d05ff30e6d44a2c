/*
 * Prepares an active-mode data connection. It creates an Active connection for the given address
 * and a port taken from PortEntry, trying other ports if that fails. It then sends PORT with that
 * address and port, and after a 200 reply waits until the connection reports CanConnect before
 * forwarding its data events. If no port can be prepared, it fails before anything is sent.
 */
using System.Net;
using System.Net.Sockets;
using System.Threading;
using MELVALOR.Net.DataConnection;
namespace MELVALOR.Net.Command
{
    /// <summary>
    ///     ActiveモードでのP接続を開始する PORTコマンドを提供します。
    /// </summary>
    internal class
    PORT
        : ConnectionCommandBase
    {
        private PortEntry _PortEntry;
        private readonly IPAddress _Address;

        /// <summary>
        /// PORTのコンストラクタです
        /// </summary>
        /// <param name="PortEntry">
        /// ポート番号取得と、衝突防止インスタンス
        /// </param>
        /// <param name="Address">
        /// 接続開始のサーバーIPアドレス
        /// </param>
        public PORT ( PortEntry PortEntry , IPAddress Address )
        {
            this._PortEntry = PortEntry;
            this._Address = Address;
        }

        protected override bool CommandExecution ()
        {
            int firstPort = this._PortEntry.GetPortNumber ();
            int Port = firstPort;
            string portstring = null;
            int trycount = 0;
            // Makes at most three attempts. It stops early if PortEntry returns the first port
            // again. Each attempt replaces _Connection with a new Active instance.
            do
            {
                this._Connection = new Active ( new IPEndPoint ( this._Address , Port ) );
                if ( this._Connection.ConnectReady () )
                {
                    portstring = this.GetPortString ( Port );
                    break;
                }
                Port = this._PortEntry.GetPortNumber ();
                trycount++;
            }
            while ( ( 3 > trycount ) && ( Port != firstPort ) );
            // A null portstring means that no attempt reached ConnectReady.
            if ( portstring == null )
            {
                this._ErrorException = new CommandException (
                      ResponseNumbers.ActivePortOpenError
                      , "Activeポートの準備に失敗しました" );
                return false;
            }

            string command = "PORT " + portstring;
            this.Send ( command );
            switch ( this._Response.LastCodeNumber )
            {
                case ResponseNumbers.Code_200:
                    break;
                default:
                    // A timeout gets its own message, and any other non-200 code gets a generic
                    // CommandException.
                    if ( this._Response.LastCodeNumber == ResponseNumbers.ResponseTimeOut )
                    {
                        this._ErrorException = new CommandException (
                            this._Response , command
                            , "サーバーからのレスポンスがありませんでした。\r\n通信はタイムアウトしました。" );
                        return false;
                    }
                    this._ErrorException = new CommandException (
                        this._Response , command );
                    return false;
            }
            // Polls every 10 ms until the connection reports CanConnect.
            while ( ! this._Connection.CanConnect )
            {
                Thread.Sleep ( 10 );
            }
            this._Connection.DataSend +=
                new DataForwardHandler ( this._Connection_DataSend );
            this._Connection.DataReceive +=
                new DataForwardHandler ( this._Connection_DataReceive );
            return true;
        }

        /// <summary>
        /// Builds the h1,h2,h3,h4,p1,p2 argument of PORT. Only the first four address bytes are
        /// used, which matches an IPv4 address.
        /// </summary>
        private string GetPortString ( int Port )
        {
            byte[] ips = this._Address.GetAddressBytes ();
            string portstring = ips [ 0 ].ToString () + ",";
            portstring += ips [ 1 ].ToString () + ",";
            portstring += ips [ 2 ].ToString () + ",";
            portstring += ips [ 3 ].ToString () + ",";
            portstring += ( Port / 256 ).ToString () + ",";
            // This is Port % 256. For example, port 5001 gives "19,137".
            portstring += ( Port - ( ( Port / 256 ) * 256 ) ).ToString ();
            return portstring;
        }
    }
}
