/*
 * Wraps one FTP control connection: Connect opens a Connection, wires its events and runs the
 * logon command, after which other code builds commands with the Get…Command helpers and queues
 * them through AddCommand until Close sends QUIT and tears the connection down. Timeout and
 * keep-alive settings live on the client and are copied into each new Connection, and are also
 * pushed to a live one when changed. Each data-connection command it builds feeds the send and
 * receive byte totals. A listing cache, which can be shared with another client, answers directory
 * checks and is pruned by path.
 */
using System;
using System.IO;
using System.Net;
using MELVALOR.IO;
using MELVALOR.Net.Command;

namespace MELVALOR.Net
{
    /// <summary>
	/// FTPクライアントクラス
	/// </summary>
    public class FtpClient
    {
        private IPEndPoint _IPEndPoint;
        private IFtpLogon _FtpLogon;
        private Connection _Connection;
        private PortEntry _PortEntry;
        private bool _Connected;
        private int _TimeOutInterval = 20;//応答監視タイムアウト時間（秒）
        private ConnectionModes _ConnectionMode;
        private MessageLog _MessageLog;
        /// <summary>
        /// The listing cache object; ListCacheSharing can replace it with another client's
        /// instance, so clearing or changing its interval affects every client holding it.
        /// </summary>
        private MELVALOR.Net.Command.ListCache _ListCache;
        private ListType _ListType;
        private string _NLSTCommandOption;
        private MELVALOR.IO.IListDataLoader _ListDataLoader;
        private int _CacheValidityInterval = 5;//一覧取得キャッシュ監視タイマーの更新間隔（秒）
        private int _KeepAliveInterval = 30;//コネクション維持コマンド送信間隔（秒）
        /// <summary>
        /// False by default, so keep-alive requests from the connection are ignored until it is
        /// set.
        /// </summary>
        private bool _KeepAlive;

        /// <summary>
        /// Running totals of data-channel bytes, added to by every connection command this client
        /// builds; they only go back to zero when a caller sets them.
        /// </summary>
        private long _SendDataLength = 0;
        private long _ReceiveDataLength = 0;

        #region event
        /// <summary>
		/// メッセージログ取得イベント
		/// </summary>
        public event MessageReceiveHandler MessageReceive;
		/// <summary>
		/// メッセージログオブジェクト
		/// </summary>
        protected virtual void OnMessageReceive(MessageArgs e)
        {
            if(MessageReceive != null) MessageReceive(this, e);
        }

        /// <summary>
		/// メッセージ送信イベント
		/// </summary>
        public event MessageSendHandler MessageSend;
		/// <summary>
		/// メッセージ送信オブジェクト
		/// </summary>
        protected virtual void OnMessageSend(MessageArgs e)
        {
            if(MessageSend != null) MessageSend(this, e);
        }

        /// <summary>
		/// コネクション開始前イベント
		/// </summary>
        public event EventHandler ConnectionOpening;
		/// <summary>
		/// コネクション開始前オブジェクト
		/// </summary>
        protected virtual void OnConnectionOpening(EventArgs e)
        {
            if(this.ConnectionOpening != null) this.ConnectionOpening(this, e);
        }

        /// <summary>
		/// コネクション開始後イベント
		/// </summary>
        public event EventHandler ConnectionOpened;
		/// <summary>
		/// コネクション開始後オブジェクト
		/// </summary>
        protected virtual void OnConnectionOpened(EventArgs e)
        {
            if(this.ConnectionOpened != null) this.ConnectionOpened(this, e);
        }

        /// <summary>
		/// コネクション切断後イベント
		/// </summary>
        public event EventHandler ConnectionClosed;
		/// <summary>
		/// コネクション切断後オブジェクト
		/// </summary>
        protected virtual void OnConnectionClosed(EventArgs e)
		{
			if(this.ConnectionClosed != null) this.ConnectionClosed(this, e);
		}
        #endregion
        #region property

        internal IPEndPoint IPEndPoint
        {
            get { return _IPEndPoint; }
        }
        internal IFtpLogon FtpLogon
        {
            get { return _FtpLogon; }
        }

        /// <summary>
		/// コマンド制御クラスの応答タイムアウト時間(秒)
		/// </summary>
		public int TimeOutInterval
        {
            get { return _TimeOutInterval; }
            set
            {
                _TimeOutInterval = value;
                // A later Connect copies the stored value into the new Connection, so the setting
                // survives reconnects.
                if(_Connection != null) _Connection.TimeOutInterval = _TimeOutInterval;
            }
        }

		/// <summary>
		/// コネクション維持コマンド送信間隔(秒)
		/// </summary>
        public int KeepAliveInterval
        {
            get { return _KeepAliveInterval; }
            set
            {
                _KeepAliveInterval = value;
                if(_Connection != null) _Connection.KeepAliveInterval = _KeepAliveInterval;
            }
        }

        /// <summary>
		/// コネクション維持コマンド送信モード
		/// </summary>
		public bool KeepAlive
        {
            get { return _KeepAlive; }
            set { _KeepAlive = value; }
        }
        /// <summary>
		/// コネクション確立状態プロパティ
		/// </summary>
		public bool Connected
        {
            get { return _Connected; }
        }

        /// <summary>
		/// 接続モード（アクティブ or パッシブ）プロパティ
		/// </summary>
		public ConnectionModes ConnectionMode
        {
            get { return _ConnectionMode; }
            set { _ConnectionMode = value; }
        }
        /// <summary>
		/// リスト取得要求タイププロパティ
		/// </summary>
		public ListType ListType
        {
            get { return _ListType; }
            set { _ListType = value; }
        }
        /// <summary>
		/// リスト取得要求キャッシュ監視タイムアウト時間（秒）
		/// </summary>
		public int ListCacheValidityInterval
        {
            // Reads and writes the cache object itself, so a shared cache has one interval for all
            // clients using it.
            get { return _ListCache.ListValidityInterval; }
            set { _ListCache.ListValidityInterval = value; }
        }
        /// <summary>
		/// リスト取得キャッシュ監視タイムアウト時間（秒）
		/// </summary>
		public int FileSystemCacheValidityInterval
        {
            get { return _CacheValidityInterval; }
            set { _CacheValidityInterval = value; }
        }
        /// <summary>
		/// NLSTコマンドのOption文字列プロパティ
		/// </summary>
		public string NLSTCommandOption
        {
            get { return _NLSTCommandOption; }
            set { _NLSTCommandOption = value; }
        }
        /// <summary>
		/// メッセージ情報セットクラス取得プロパティ
		/// </summary>
		public MessageLog MessageLog
        {
            get { return _MessageLog; }
        }
		public long SendDataLength
		{
			get{return _SendDataLength;}
			set{_SendDataLength=value;}
		}
		public long ReceiveDataLength
		{
			get{return _ReceiveDataLength;}
			set{_ReceiveDataLength=value;}
		}

        internal MELVALOR.IO.IListDataLoader ListDataLoader
        {
            get { return _ListDataLoader; }
            set { _ListDataLoader = value; }
        }
		#endregion
		#region constructor

		/// <summary>
		/// Active-mode data ports default to the range 5000 to 10000.
		/// </summary>
		public FtpClient(IFtpLogon FtpLogon, IPAddress Address, int Port)
            : this(FtpLogon, Address, Port, new PortEntry(5000, 10000))
		{
		}

		/// <summary>
		/// Only stores settings; no network activity happens until Connect.
		/// </summary>
		public FtpClient(IFtpLogon FtpLogon, IPAddress Address, int Port, PortEntry LocalPortEntry)
		{
			_FtpLogon = FtpLogon;

			_IPEndPoint = new IPEndPoint(Address, Port);

			_Connected = false;
			_PortEntry = null;

			_MessageLog = new MessageLog();

            _PortEntry = LocalPortEntry;

            //一覧処理初期化
            _ListCache = new MELVALOR.Net.Command.ListCache();
            _NLSTCommandOption = @"-al";
            _ListDataLoader = new MELVALOR.IO.ListDataLoader();
            _CacheValidityInterval = 5;

            //デフォルトのタイムアウト時間（秒）
            _TimeOutInterval = 20;
            //デフォルトのコネクション維持コマンド送信間隔（秒）
            _KeepAliveInterval = 30;
		}
		#endregion
		#region method
		/// <summary>
		/// コネクションを開く
		/// </summary>
		public bool Connect()
		{
			// The lock serialises concurrent Connect calls, and the flag check makes a second call
			// on a live client return false without reconnecting.
			lock(this)
            {
                if (_Connected) return false;
                OnConnectionOpening(EventArgs.Empty);

                _Connection = new Connection(_IPEndPoint, _MessageLog);
                _Connection.TimeOutInterval = _TimeOutInterval;
                _Connection.KeepAliveInterval = _KeepAliveInterval;
                _Connection.MessageSend += new MessageSendHandler(_Connection_MessageSend);
                _Connection.MessageReceive +=new MessageReceiveHandler(_Connection_MessageReceive);
                _Connection.RequestKeepAlive += new EventHandler(_Connection_RequestKeepAlive);

                // The returned greeting from the server is handed to the logon command as its
                // first response.
                string ConnectionResponse = _Connection.Connect();

                // Marked connected before logon so that Close, which acts only when connected, can
                // send QUIT and release the connection if logon fails.
                _Connected = true;

                _FtpLogon.Initialize();

                //ログオンコマンド送信
                MELVALOR.Net.Command.Logon cmd1= new MELVALOR.Net.Command.Logon(_FtpLogon, ConnectionResponse);
                MELVALOR.Net.Command.CommandBase[] cmds = new MELVALOR.Net.Command.CommandBase[]{cmd1};
                foreach(MELVALOR.Net.Command.CommandBase cmd in cmds)
                {
                    _Connection.AddCommand(cmd);
                    // A failed logon closes the session, which also raises ConnectionClosed, and
                    // Connect reports false without raising ConnectionOpened.
                    if(cmd.CommandError)
                    {
                        this.Close();
                        return false;
                    }
                }

				OnConnectionOpened(EventArgs.Empty);
                return true;
            }
		}

		/// <summary>
		/// コネクションを閉じる
		/// </summary>
		public void Close()
		{
			// Does nothing on a client that is not connected, so repeated calls are harmless.
			if(_Connected)
			{
				try
				{
					// Any failure while sending QUIT is swallowed so the socket is still closed
					// and the state reset.
					MELVALOR.Net.Command.QUIT cmd = new MELVALOR.Net.Command.QUIT(_FtpLogon);
					_Connection.AddCommand(cmd);
				}
				catch(Exception)
				{
				}

                _Connection.Close();
                // Delegates compare equal by target and method, so these fresh instances remove
                // the handlers added in Connect.
                _Connection.MessageSend -= new MessageSendHandler(_Connection_MessageSend);
                _Connection.MessageReceive -= new MessageReceiveHandler(_Connection_MessageReceive);
                _Connection.RequestKeepAlive -= new EventHandler(_Connection_RequestKeepAlive);
                _Connection = null;

                _Connected = false;

                OnConnectionClosed(EventArgs.Empty);
			}
		}
        /// <summary>
		/// リスト取得キャッシュを共有する
		/// </summary>
		/// <param name="baseclient">リスト取得キャッシュを共有する元のインスタンス</param>
		public void ListCacheSharing(FtpClient baseclient)
		{
			// Both clients then hold the same cache object, so entries cached or cleared by either
			// are seen by the other.
			_ListCache = baseclient._ListCache;
		}
		/// <summary>
		/// リスト取得キャッシュをクリアする
		/// </summary>
		public void ListCacheRefresh()
		{
			//キャッシュ情報のクリア
			_ListCache.Clear();
		}

        /// <summary>
        /// Expects a non-empty path; it clears the path's own entry and its parent's, since a
        /// change inside a directory makes both listings stale.
        /// </summary>
        internal void ListCacheClear(string Path)
        {
            //PATHリストを取得したときに実行される。

            //指定したパスの一覧取得キャッシュを削除
            _ListCache.Clear(Path);

            string parentPath;
            //PATH文字列の末尾にディレクトリ区切り文字がある場合は考慮しない
            if (Path[Path.Length - 1] == MELVALOR.IO.Path.DirectorySeparatorChar)
            {
                parentPath = Path.Substring(0, Path.Length - 1);
            }
            else
            {
                parentPath = Path;
            }
            //ルートディレクトリの場合、ここで終了。
            if (parentPath.Length == 0)
            {
                return;
            }
            //親フォルダのパスを取得
            parentPath = parentPath.Substring(0, parentPath.LastIndexOf(MELVALOR.IO.Path.DirectorySeparatorChar) + 1);

            //一つ上の階層の一覧取得キャッシュを削除
            _ListCache.Clear(parentPath);
        }

        /// <summary>
        /// Every data command gets its own PORT, PASV or EPSV command with byte counters attached; an
        /// unknown mode returns null.
        /// </summary>
        internal MELVALOR.Net.Command.ConnectionCommandBase GetConnectionCommand()
		{
			//コネクションモードによる判別
			MELVALOR.Net.Command.ConnectionCommandBase cmd=null;
			// The active case reads the control connection's local address, so it needs a live
			// connection.
			switch(_ConnectionMode)
			{
				case ConnectionModes.Active :
					cmd = new MELVALOR.Net.Command.PORT(_PortEntry, _Connection.LocalEndPoint.Address);
					break;
				case ConnectionModes.Passive :
					cmd = new MELVALOR.Net.Command.PASV();
					break;
				case ConnectionModes.ExtendedPassive :
					cmd = new MELVALOR.Net.Command.EPSV();
					break;
				default :
					return null;
			}

			// Handlers are attached to each new command, so every transfer adds its byte count to
			// the client totals.
			cmd.DataSend += new DataForwardHandler(ConnectionCommandBase_DataSend);
			cmd.DataReceive += new DataForwardHandler(ConnectionCommandBase_DataReceive);

			return cmd;
		}

        internal MELVALOR.Net.Command.ListCommandBase GetListCommand(string Path)
        {
            // The two NLST cases differ only in the flag passed to the loader; LIST and any other
            // value fall through to the LIST loader.
            switch (_ListType)
            {
                case ListType.NLSTExtend:
                    // If the connection mode is unknown, the null from GetConnectionCommand is
                    // passed on as is.
                    return new MELVALOR.Net.Command.NLSTLoader(GetConnectionCommand(), _NLSTCommandOption, true, Path, _ListCache);
                case ListType.NLST:
                    return new MELVALOR.Net.Command.NLSTLoader(GetConnectionCommand(), _NLSTCommandOption, false, Path, _ListCache);
                case ListType.LIST:
                default:
                    return new MELVALOR.Net.Command.LISTLoader(GetConnectionCommand(), Path, _ListCache);
            }
        }

        internal MELVALOR.Net.Command.CommandBase GetChangePermissionCommand(Permission Permission, string Path)
		{
			//SITEコマンドをPATHの権限パラメータで実行させる
			string parameter = "CHMOD " + Permission.PermissionCode + " " + Path;
			return new MELVALOR.Net.Command.SITE(parameter);
		}

		/// <summary>
		/// ディレクトリの存在を調査する
		/// </summary>
        /// <param name="Path">調査するパス</param>
        /// <returns>存在した場合はTrue</returns>
        internal bool ExistsDirectory(string Path)
		{
			//キャッシュを参照
            string data = _ListCache.GetData(Path);
			// A cached listing for the path counts as proof of existence without asking the
			// server.
			if(data != null) return true;

			// Otherwise the server is asked to change into the path, which also moves its working
			// directory there; success means the directory exists.
			MELVALOR.Net.Command.CWD cmd = new MELVALOR.Net.Command.CWD(Path);
			this.AddCommand(cmd);

			return !cmd.CommandError;
		}

        internal void AddCommand(MELVALOR.Net.Command.CommandBase Command)
		{
            // Both checks are needed: the flag is set before logon finishes, and the connection
            // field is null after Close.
            if ((_Connection == null) || (!_Connected)) throw new InvalidOperationException("FTPセッションが確立していません");
            
			_Connection.AddCommand(Command);
		}
		#endregion
		#region private event method
		private void _Connection_MessageSend(object sender, MessageArgs e)
		{
			// Re-raises the connection's message events with this client as the sender.
			this.OnMessageSend(e);
		}

		private void _Connection_MessageReceive(object sender, MessageArgs e)
		{
			this.OnMessageReceive(e);
		}

		private void ConnectionCommandBase_DataSend(object sender, DataForwardArgs e)
		{
			_SendDataLength += e.DataLength;
		}

		private void ConnectionCommandBase_DataReceive(object sender, DataForwardArgs e)
		{
			_ReceiveDataLength += e.DataLength;
		}

        private void _Connection_RequestKeepAlive(object sender, EventArgs e)
        {
            //NOOPコマンドを実行する（コネクション維持のため）

            //コネクション維持フラグを見て、処理を抜けるか判定する
            if (_KeepAlive == false) return;

            //他の処理で実行されたときに、NOOPコマンドを処理しないために、スレッドを分岐させる
            System.Threading.Thread th = new System.Threading.Thread(new System.Threading.ThreadStart(this.SendKeepAliveCommand));
            // A background thread does not keep the process alive if a keep-alive is still pending
            // at exit.
            th.IsBackground = true;
            th.Start();
        }

        private void SendKeepAliveCommand()
        {
            MELVALOR.Net.Command.NOOP cmd = new MELVALOR.Net.Command.NOOP();
            // Close may clear _Connection on another thread at any moment, so it is read once.
            Connection connection = _Connection;
            if (connection != null) connection.AddCommand(cmd);
        }
		#endregion
	}
}
