/*
 * A base for commands that set up a separate data connection. A derived command stores a
 * ConnectionBase in _Connection and subscribes the two protected handlers to it. The handlers
 * re-raise the connection's DataSend and DataReceive through this command's own events. Connection
 * is null until the derived command has created one.
 */
using System.Net.Sockets;
using MELVALOR.Net.DataConnection;
namespace MELVALOR.Net.Command
{
    /// <summary>
    ///     別に接続するソケットを使用するコマンドの抽象クラスを提供します。
    /// </summary>
    internal abstract class
        ConnectionCommandBase
        : CommandBase
    {
        /// <summary>
        /// 別に接続したソケットより送信データを受け取るイベントを設定又は解除します。
        /// </summary>
        public event DataForwardHandler DataSend;

        /// <summary>
        /// Raises the event with this command as sender, not the connection that produced the data.
        /// </summary>
        protected virtual void OnDataSend ( DataForwardArgs e )
        {
            if ( this.DataSend != null ) { this.DataSend ( this , e ); }
        }

        /// <summary>
        /// 別に接続したソケットより受信データを受け取るイベントを設定又は解除します。
        /// </summary>
        public event DataForwardHandler DataReceive;

        protected virtual void OnDataReceive ( DataForwardArgs e )
        {
            if ( this.DataReceive != null ) { this.DataReceive ( this , e ); }
        }

        /// <summary>
        /// ファクトリが作成した派生クラスのインスタンスを取得します。
        /// </summary>
        public ConnectionBase Connection
        {
            get { return this._Connection; }
        }
        /// <summary>
        /// Set by PASV or PORT during execution. LIST reads it through Connection to run the
        /// transfer.
        /// </summary>
        protected ConnectionBase _Connection;

        /// <summary>
        /// ConnectionCommandBaseのコンストラクタです。
        /// CommandBaseの設定と同等です。
        /// </summary>
        public ConnectionCommandBase ()
            : base ( false ) { }

        /// <summary>
        /// PASV and PORT attach this handler and _Connection_DataReceive only after the data
        /// connection is ready.
        /// </summary>
        protected void _Connection_DataSend ( object sender , DataForwardArgs e )
        {
            this.OnDataSend ( e );
        }

        protected void _Connection_DataReceive ( object sender , DataForwardArgs e )
        {
            this.OnDataReceive ( e );
        }    
    }
}
