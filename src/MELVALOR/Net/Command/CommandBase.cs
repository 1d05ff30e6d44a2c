/*
 * Sends one text line at a time over a socket that Execution hands in, then reads until
 * ResponseCode reports a finished reply or the timeout runs out. Execution is the entry point: it
 * stores the socket and the timeout, runs the derived CommandExecution, records the result and
 * drops the socket. Once CommandEnd is set, any further call does nothing. Every line sent and
 * every text block received is queued in EventQueue and also raised to MessageSend and
 * MessageReceive subscribers. Unparsed text stays in _ReceiveStr between Send calls, so a later
 * wait parses it first.
 */
using System;
using System.Text;
using System.Net.Sockets;
using System.Threading;
using MELVALOR.Net.DataConnection;
namespace MELVALOR.Net.Command
{
    /// <summary>
    ///     FTPサーバーのコマンド送受信を行う抽象クラスを提供します。
    /// </summary>
    internal abstract class
    CommandBase
    {
        /// <summary>
        /// Received text that has not yet been parsed into reply lines. It survives across Send
        /// calls, so lines left over from one read are checked at the start of the next
        /// ReceiveWait.
        /// </summary>
        private string _ReceiveStr = string.Empty;
        private const string ENDCODE = "\r\n";
        /// <summary>
        /// Size of the buffer for each Socket.Receive call. One read never returns more than this
        /// many bytes.
        /// </summary>
        private const int _ReceiveBlockSize = 10240; // 10KByte
        // Keeps the bytes of a character split across two reads until its rest arrives.
        private readonly Decoder _Decoder = Const.DefaultEncoding.GetDecoder ();

        private MessageReceiveHandler MessageReceiveEvent;
        private MessageSendHandler MessageSendEvent;

        /// <summary>
        /// Collects one EventData for every message sent or received through this instance. This
        /// includes child traffic that CommandPack forwards.
        /// </summary>
        public readonly EventSyncQueue EventQueue;
        public readonly bool CanCommandCancel;

        private Socket _Socket;
        private int _TimeOutInterval;
        /// <summary>
        /// Set once Execution has finished. It blocks the command from running a second time.
        /// </summary>
        private bool _CommandEnd;
        private bool _CommandError;
        protected CommandException _ErrorException = null;
        protected ResponseCode _Response;

        /// <summary>
        /// コマンド送受信データを受け取るイベントを設定又は解除します。
        /// </summary>
        internal event MessageReceiveHandler MessageReceive
        {
            add
            {
                // Subscriptions are changed under lock(this), so adding and removing handlers from
                // several threads does not lose a delegate.
                lock ( this ) { this.MessageReceiveEvent += value; }
            }
            remove
            {
                lock ( this ) { this.MessageReceiveEvent -= value; }
            }
        }

        /// <summary>
        /// The message is queued before the event is raised, so the queue holds it even when no
        /// handler is attached.
        /// </summary>
        protected void OnMessageReceive ( MessageArgs e )
        {
            EventQueue.Enqueue (
                new EventSyncQueue.EventData (
                EventSyncQueue.EventData.Types.Receive , e )
                );
            if ( this.MessageReceiveEvent != null )
            {
                this.MessageReceiveEvent ( this , e );
            }
        }

        /// <summary>
        /// コマンド送信データを受け取るイベントを設定又は解除します。
        /// </summary>
        internal event MessageSendHandler MessageSend
        {
            add
            {
                lock ( this ) { this.MessageSendEvent += value; }
            }
            remove
            {
                lock ( this ) { this.MessageSendEvent -= value; }
            }
        }

        protected void OnMessageSend ( MessageArgs e )
        {
            EventQueue.Enqueue (
                new EventSyncQueue.EventData (
                EventSyncQueue.EventData.Types.Send , e )
                );
            if ( this.MessageSendEvent != null )
            {
                this.MessageSendEvent ( this , e );
            }
        }

        /// <summary>
        /// コマンドの実行完了状態を取得します。
        /// </summary>
        public bool CommandEnd
        {
            get { return this._CommandEnd; }
        }

        /// <summary>
        /// コマンドの実行がエラーで終了したかを取得します。
        /// </summary>
        public bool CommandError
        {
            get { return this._CommandError; }
        }

        /// <summary>
        /// 実行中のコマンドに適用されているソケットを取得します。
        /// </summary>
        protected Socket Socket
        {
            get { return this._Socket; }
        }

        /// <summary>
        /// Seconds of silence allowed while waiting for a reply. It is valid only during Execution.
        /// </summary>
        protected int TimeOutInterval
        {
            get { return this._TimeOutInterval; }
        }

        /// <summary>
        /// コマンドの実行がエラーで終了した場合、その原因となった
        /// CommandExceptionを取得します。
        /// </summary>
        public CommandException ErrorException
        {
            get { return this._ErrorException; }
        }

        /// <summary>
        /// 接続を終了させるコマンドかどうかを取得します。
        /// </summary>
        public virtual bool IsTerminate
        {
            // False by default. QUIT overrides it to return true.
            get { return false; }
        }

        /// <summary>
        /// CommandBaseのコンストラクタです。引数は実行コマンドのキャンセル
        /// 指定を行います。
        /// </summary>
        /// <param name="CommandCancel">
        /// コマンドがキャンセル可能かどうか
        /// </param>
        public CommandBase ( bool CommandCancel )
        {
            this.CanCommandCancel = CommandCancel;
            EventQueue = new EventSyncQueue ();
            this._Response = new ResponseCode ();
        }

        /// <summary>
        /// 他のソケットのもとでコマンドを実行します。
        /// </summary>
        /// <param name="ConnectionSocket">
        /// コマンドの実行に使用するソケット
        /// </param>
        /// <param name="TimeOutInterval">
        /// 応答なしでコマンドの実行を中断するタイムアウト秒数
        /// </param>
        public void Execution ( Socket ConnectionSocket , int TimeOutInterval )
        {
            // A command instance runs at most once. A repeated call keeps the earlier CommandError
            // and ErrorException.
            if ( this._CommandEnd ) { return; }
            this._Socket = ConnectionSocket;
            this._TimeOutInterval = TimeOutInterval;
            // CommandError is the inverse of the value CommandExecution returns.
            this._CommandError = ! this.CommandExecution ();
            this._CommandEnd = true;
            // The socket is held only during the run, so Socket and ExecutionRelay are usable only
            // from inside CommandExecution.
            this._Socket = null;
        }

        /// <summary>
        /// Runs a child command on this command's socket and timeout. It only makes sense while
        /// this command's own Execution is in progress, because _Socket is set only then.
        /// </summary>
        protected void ExecutionRelay ( CommandBase Command )
        {
            Command.Execution ( _Socket , _TimeOutInterval );
        }

        /// <summary>
        /// 親のコマンドインスタンスの中で各コマンドを実行するメソッドを実装します。
        /// </summary>
        protected abstract bool CommandExecution ();

        /// <summary>
        /// メッセージを送信し、サーバーからのメッセージを受け取ります。
        /// </summary>
        /// <param name="Message">
        /// 送信するメッセージ
        /// </param>
        protected bool Send ( string Message )
        {
            return Send ( Message , null );
        }

        /// <summary>
        /// メッセージを送信し、サーバーからのメッセージを受け取ります。
        /// </summary>
        /// <param name="Message">
        /// 送信するメッセージ
        /// </param>
        /// <param name="LogMessage">
        /// 送信して取得するメッセージが見やすいようにソケットに送信しないメッセージを挿入
        /// </param>
        protected bool Send ( string Message , string LogMessage )
        {
            // A null Message sends nothing and only waits for a reply. Connect uses this to read
            // the greeting, and LIST uses it to read the closing reply after a transfer.
            if ( Message != null ) { this.SendString ( Message , LogMessage ); }
            if ( this.ReceiveWait () ) { return true; }
            // The rebuilt response keeps the collected messages and text but sets ResponseTimeOut
            // as the last code. A lost connection ends up here as well, because ReceiveWait
            // returns false when the socket is no longer connected.
            this._Response = new ResponseCode (
                this._Response , ResponseNumbers.ResponseTimeOut );
            return false;
        }

        private void SendString ( string Message , string LogMessage )
        {
            // Only str is written to the socket. When LogMessage is given, subscribers and
            // EventQueue see it instead of the real line.
            string str = Message + ENDCODE;
            if ( LogMessage == null )
            {
                this.OnMessageSend (
                    new MessageArgs ( str , MessageTypes.Send ) );
            }
            else
            {
                this.OnMessageSend ( new MessageArgs (
                    LogMessage + ENDCODE , MessageTypes.Send ) );
            }
            byte[] writeBuffer = Const.DefaultEncoding.GetBytes ( str );
            // A SocketException from the write is ignored. The wait that follows then decides the
            // outcome.
            try
            {
                this._Socket.Send ( writeBuffer );
            }
            catch ( SocketException ) { }
        }

        /// <summary>
        /// First parses any leftover text. Then it polls the socket until at least one reply is
        /// complete (Count &gt; 0), the socket disconnects or TimeOutInterval seconds pass without
        /// new data.
        /// </summary>
        private bool ReceiveWait ()
        {
            this._ReceiveStr = this._Response.ResponseCheck (
                this._ReceiveStr , ENDCODE );
            if ( 0 < this._Response.Count ) { return true; }

            // Length of _ReceiveStr at the last parse. The inner loop calls ResponseCheck, which
            // removes at most one line per call, until the length stops changing. For example,
            // "150-a\r\n150 b\r\n" needs two passes, and the second one closes code 150 and
            // returns true.
            int checkpoint = 0;
            DateTime timeoutStart = System.DateTime.Now;
            while ( true )
            {
                if ( ! this._Socket.Connected ) { return false; }
                if ( timeoutStart.AddSeconds ( this._TimeOutInterval )
                    < System.DateTime.Now )
                {
                    return ( this._ReceiveStr.Length == 0
                        && 0 < this._Response.Count );
                }
                if ( 0 != this._Socket.Available )
                {
                    // The timer restarts on every read, so the timeout counts seconds of silence,
                    // not the total time of the reply.
                    timeoutStart = System.DateTime.Now;
                    this._ReceiveStr += this.GetReceiveString ();
                    while ( checkpoint != this._ReceiveStr.Length )
                    {
                        checkpoint = this._ReceiveStr.Length;
                        this._ReceiveStr = this._Response.ResponseCheck (
                            this._ReceiveStr , ENDCODE );
                        if ( 0 < this._Response.Count ) { return true; }
                    }
                }
                else
                {
                    // With no data available, the derived hook runs, then the loop sleeps 5 ms
                    // before polling again.
                    this.ReceiveWaitCallBack ();
                    Thread.Sleep ( 5 );
                }
            }
        }

        /// <summary>
        /// Reads one block, decodes it through the shared Decoder, raises it as a Receive message
        /// and returns the text. A SocketException returns an empty string, and nothing is raised.
        /// </summary>
        private string GetReceiveString ()
        {
            byte[] ReadBuffer = new byte[ _ReceiveBlockSize ];
            string data;
            try
            {
                // One read takes up to 10240 bytes. A multibyte character split across two reads
                // is decoded once its second part arrives.
                int length = this._Socket.Receive ( ReadBuffer );
                char[] chars = new char[ this._Decoder.GetCharCount ( ReadBuffer , 0 , length ) ];
                this._Decoder.GetChars ( ReadBuffer , 0 , length , chars , 0 );
                data = new string ( chars );
                this.OnMessageReceive ( new MessageArgs (
                    data , MessageTypes.Receive ) );
            }
            catch ( SocketException )
            {
                data = string.Empty;
            }
            return data;
        }

        /// <summary>
        /// Called on every idle poll in ReceiveWait. The base version does nothing.
        /// </summary>
        virtual protected void ReceiveWaitCallBack () { }
    }
}
