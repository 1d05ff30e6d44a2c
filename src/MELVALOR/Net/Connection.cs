/*
 * Runs FTP commands one at a time on a background worker thread over a single control socket,
 * while the calling thread waits for each one to finish. AddCommand queues a command and
 * SyncCommand then polls it, raising MessageSend and MessageReceive on the caller's thread from
 * the command's event queue and calling an optional callback. During execution the worker hooks
 * each command's log events into the shared MessageLog, and it requests a keepalive after a quiet
 * interval. A second background thread and the waiting caller both flush MessageLog when it holds
 * new messages. Connect creates the socket that the worker passes to every command, so it comes
 * first.
 */
using System;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using MELVALOR.Net.Command;
using MELVALOR.Net.DataConnection;
using System.Runtime.CompilerServices;

namespace MELVALOR.Net
{
	/// <summary>
	/// FTPサーバーへの接続を管理するクラス
	/// </summary>
	/// <remarks>
	/// serverとcommandを使用するオブジェクト群の間に立つクラスです
	/// </remarks>
	internal class Connection
	{
        /// <summary>
        /// 非同期コマンドを実行したときに呼ばれるデリゲート
        /// </summary>
        /// <param name="Command">実行したコマンド</param>
        public delegate void CommandSyncMethod(CommandBase Command);
        /// <summary>IPアドレス情報</summary>
        private IPEndPoint _IPEndPoint;
        /// <summary>タイムアウト時間</summary>
        private int _TimeOutInterval = 0;
        /// <summary>コネクションソケット</summary>
        private Socket _Socket = null;
        /// <summary>コマンド待ち行列</summary>
        private CommandQueue _CommandQueue;
        /// <summary>コマンド実行用スレッド</summary>
        private Thread _CommandThread;
        /// <summary>イベント呼出し用スレッド</summary>
        private Thread _EventThread;
        /// <summary>ログボックス</summary>
        private MessageLog _MessageLog;

        /// <summary>メッセージ受信発生時に発生するイベント呼出しメソッド</summary>
        internal event MessageReceiveHandler MessageReceive;

        /// <summary>
        /// メッセージ受信イベント用のメソッド
        /// </summary>
        /// <param name="e">受信メッセージを保持する<see cref="MessageArgs"/>クラスのインスタンス</param>
        private void OnMessageReceive(MessageArgs e)
        {
            if (MessageReceive != null)
            {
                MessageReceive(this, e);
            }
        }

        /// <summary>メッセージ送信発生時に発生するイベント呼出しメソッド</summary>
        internal event MessageSendHandler MessageSend;

        /// <summary>
        /// メッセージ送信イベント用のメソッド
        /// </summary>
        /// <param name="e">送信メッセージを保持する<see cref="MessageArgs"/>クラスのインスタンス</param>
        private void OnMessageSend(MessageArgs e)
        {
            if (MessageSend != null)
            {
                MessageSend(this, e);
            }
        }

        /// <summary>キープアライブを要求するイベント</summary>
		/// <remarks>
		/// 指定した時間ごとにキープアライブを実行する必要がある。
		/// </remarks>
		public event EventHandler RequestKeepAlive;

        /// <summary>
        /// 無通信監視イベント用のメソッド
        /// </summary>
        /// <param name="e"><see cref="EventArgs"/>クラスのインスタンス</param>
		private void OnRequestKeepAlive(EventArgs e)
		{
            if (RequestKeepAlive != null)
			{
                RequestKeepAlive(this, e);
			}
		}

        /// <summary>キープアライブ実行時間</summary>
        private DateTime _KeepAliveTime = DateTime.MaxValue;
        /// <summary>キープアライブ間隔</summary>
        private int _KeepAliveInterval = 0;

        /// <summary>コマンド実行時のタイムアウト時間(秒)を取得または設定します</summary>
        public int TimeOutInterval
        {
            get { return _TimeOutInterval; }
            set { _TimeOutInterval = value; }
        }

        /// <summary>キープアライブ間隔を取得または設定します</summary>
        public int KeepAliveInterval
        {
            get { return _KeepAliveInterval; }
            // The value is in seconds. After each command the next keepalive is due at now plus
            // this value, so 30 asks for one about 30 s after the last command. A value of 0 asks
            // again on nearly every 20 ms idle pass.
            set { _KeepAliveInterval = value; }
        }

        /// <summary>
        /// FTPサーバーとの接続に使っている自身のIP情報を取得します
        /// </summary>
		public IPEndPoint LocalEndPoint
		{
            // _Socket is null before Connect and after Close, so reading this property at those
            // times throws.
            get { return (IPEndPoint)this._Socket.LocalEndPoint; }
		}

        /// <summary>
        /// 新しいインスタンスを初期化
        /// </summary>
        /// <param name="IPEndPoint">ホスト情報を含む<see cref="IPEndPoint"/>クラスのインスタンス</param>
        /// <param name="MessageLog">ログイベントを通知するオブジェクト</param>
        public Connection(IPEndPoint IPEndPoint, MessageLog MessageLog)
		{
			this._IPEndPoint = IPEndPoint;
			this._CommandQueue = new CommandQueue();
			this._KeepAliveTime = DateTime.MaxValue;
			this._MessageLog = MessageLog;
			// Both threads start here and are background threads, so they never keep the process
			// alive. The worker polls an empty queue until commands arrive.
			this._CommandThread = new Thread(this.CommandExecution);
			this._CommandThread.IsBackground = true;
			this._CommandThread.Name = "MELVALOR コネクションスレッド";
			this._CommandThread.Start();
			
            this._EventThread = new Thread(this.EventExecution);
            this._EventThread.IsBackground = true;
			this._EventThread.Start();
		}

        /// <summary>
        /// FTPサーバーへ接続する
        /// </summary>
        /// <returns>FTPサーバーからのレスポンスで情報が含まれるとき、その文字列</returns>
        public string Connect()
        {
            // The control socket is IPv4 TCP only.
            this._Socket = new Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp);
 
            try
            {
                this._Socket.Connect(this._IPEndPoint);
            }
            catch (SocketException)
            {
                // A failed connect closes the new socket and surfaces as ServerConnectException
                // rather than the SocketException.
                this._Socket.Close();
                throw new ServerConnectException();
            }

            Connect Command = new Connect();
            // AddCommand returns only after the command ends, so CommandError and ConnectionString
            // are final when read below.
            this.AddCommand(Command);

            if (Command.CommandError == true)
            {
                throw new ServerConnectException();
            }
            return Command.ConnectionString;
        }

        /// <summary>
        /// FTPサーバーとの接続を終了します
        /// </summary>
        public void Close()
        {
			// Connected is false once the server has dropped the connection; the socket is still
			// closed then.
			if (this._Socket != null)
			{
				this._Socket.Close();
				this._Socket = null;
			}
		}

        /// <summary>
        /// コマンドを送信待ち行列に追加します
        /// </summary>
		/// <param name="Command">送信コマンドを含む<see cref="CommandBase"/>派生クラスのインスタンス</param>
		public void AddCommand(CommandBase Command)
		{
			this.AddCommand(Command, null);
		}

        /// <summary>
        /// 実行を同期させながらコマンドを送信待ち行列に追加します
        /// </summary>
        /// <param name="Command">送信コマンドを含む<see cref="CommandBase"/>派生クラスのインスタンス</param>
        /// <param name="SyncMethod">コマンド実行終了時に実行する処理フォームやコントローラーなど、インスタンスが開放されるまでに実行できないもの</param>
        public void AddCommand(CommandBase Command, CommandSyncMethod SyncMethod)
        {
            this._CommandQueue.Enqueue(Command); //コマンドに対するやりとりを送信する
            // The caller blocks in SyncCommand until the worker has executed this command and all
            // its events are raised.
            this.SyncCommand(Command, SyncMethod);
        }

        /// <summary>
        /// コマンド実行を同期させます
        /// </summary>
        /// <remarks>
        /// 各々のコマンドが実行されるクラスのイベントを呼出し、同期したイベントフローの制御を行う
        /// メソッドはすべてnoneブロッキングであること
        /// </remarks>
		/// <param name="Command">送信コマンドを含む<see cref="CommandBase"/>派生クラスのインスタンス</param>
		/// <param name="SyncMethod">コマンド実行終了時に実行する処理フォームやコントローラーなど、インスタンスが開放されるまでに実行できないもの</param>
		private void SyncCommand(CommandBase Command, CommandSyncMethod SyncMethod)
		{
            // The loop keeps running while events are pending, so messages queued just before
            // CommandEnd still reach MessageSend or MessageReceive.
            while (Command.CommandEnd == false || Command.EventQueue.Count != 0)
            {
                while (Command.EventQueue.Count != 0)
                {
                    EventSyncQueue.EventData eventdata = Command.EventQueue.Dequeue();
                    switch (eventdata.Type)
                    {
                        case EventSyncQueue.EventData.Types.Send:
                            this.OnMessageSend(eventdata.e);
                            break;

                        case EventSyncQueue.EventData.Types.Receive:
                            this.OnMessageReceive(eventdata.e);
                            break;
                    }
                }

				// SyncMethod runs on every polling pass, about every 10 ms while the command runs,
				// not only once at its end.
				if (SyncMethod != null)
				{
					SyncMethod(Command);
				}

				Thread.Sleep(10);

				// The log is flushed from this caller thread as well as from EventExecution.
				if (this._MessageLog.NewMessage == true)
				{
					this._MessageLog.CallEvent();
				}
			}
		}

        /// <summary>
        /// 単一スレッドによるコマンド実行を行う
        /// </summary>
        /// <remarks>
        /// スレッド開始直後は、CommandQueueの値が0になっているため、
        /// そのままループして、コマンドが追加されるのを待つようになっている。
        /// また、無通信監視の処理も行っている
        /// </remarks>
		private void CommandExecution()
		{
			while (true)
			{
				if (this._CommandQueue.Count != 0)
				{
					CommandBase Command = this._CommandQueue.Dequeue();
					// Handlers are attached only for this command's run and removed afterwards, so
					// each command feeds MessageLog only while it executes.
					Command.MessageSend += Command_MessageSend;
					Command.MessageReceive += Command_MessageReceive;
					// _Socket is whatever Connect left, and null if Connect has not run.
					Command.Execution(this._Socket, this._TimeOutInterval); //実行
					
                    Command.MessageSend -= Command_MessageSend;
					Command.MessageReceive -= Command_MessageReceive;

                    // A terminating command ends the worker thread, and no queued command runs
                    // after it.
                    if (Command.IsTerminate == true)
					{
						//接続を終了する
						return;
					}
					else
					{
						//無通信監視タイミング更新
						this._KeepAliveTime = DateTime.Now.AddSeconds(this._KeepAliveInterval);
					}
				}
				else
				{
					Thread.Sleep(20);
					// _KeepAliveTime is DateTime.MaxValue until the first command finishes, so no
					// keepalive is requested before then.
					if (this._KeepAliveTime < DateTime.Now)
					{
						//無通信キープアライブを送信
						this.OnRequestKeepAlive(EventArgs.Empty);
						// Rescheduling here spaces repeated requests by KeepAliveInterval while
						// the connection stays idle.
						this._KeepAliveTime = DateTime.Now.AddSeconds(this._KeepAliveInterval);
					}
				}
			}
		}

        /// <summary>
        /// 非同期処理のイベント専用のスレッド
        /// </summary>
		private void EventExecution()
		{
			while (true)
			{
				// Polls the log every 50 ms for the lifetime of the process, since the loop never
				// exits.
				Thread.Sleep(50);
				if (this._MessageLog.NewMessage == true)
				{
					this._MessageLog.CallEvent();
				}
			}
		}

        /// <summary>
        /// 送信ログ通知イベント
        /// </summary>
		private void Command_MessageSend(object sender, MessageArgs e)
		{
			// Sent and received messages go into the same MessageLog.
			this._MessageLog.Enqueue(e);
		}

        /// <summary>
        /// 受信ログ通知イベント
        /// </summary>
		private void Command_MessageReceive(object sender, MessageArgs e)
		{
			this._MessageLog.Enqueue(e);
		}
	}
}
