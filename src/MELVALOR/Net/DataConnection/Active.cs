/*
 * Provides an Active-mode data connection. ConnectReady starts a TcpListener on the local endpoint
 * and sets CanConnect. Connect, run by DataLoad or DataSave, then blocks in AcceptTcpClient until
 * the server connects.
 */
using System.Net;
using System.Net.Sockets;

namespace MELVALOR.Net.DataConnection
{
	/// <summary>
	/// Active方式のコネクションクラス
	/// </summary>
	/// <remarks>
	/// 本クラスはinternal指定です
	/// </remarks>
	internal class Active : ConnectionBase
	{
		/// <summary>自身のIP情報を保持するオブジェクト</summary>
		private IPEndPoint _LocalEndPoint;
		/// <summary>リスナーソケット</summary>
		private TcpListener _Listener;

        /// <summary>
        /// 新しいインスタンスを初期化
        /// </summary>
        /// <param name="EndPoint">自身のIP情報を保持する<see cref="EndPoint"/>のインスタンス</param>
        public Active(IPEndPoint EndPoint)
		{
            _LocalEndPoint = EndPoint;
			_Connected = false;
		}

        /// <summary>
        /// 接続を開始します
        /// </summary>
        /// <returns>処理の成否を示す値</returns>
		public override bool ConnectReady()
		{
			this._Listener = new TcpListener(this._LocalEndPoint);
			try
			{
				this._Listener.Start();
			}
			catch (SocketException)
			{
				// A bind or listen failure returns false and leaves CanConnect false.
				return false;
			}

			this._CanConnect = true;
			return true;
		}

        /// <summary>
        /// 接続トランザクションを起動します
        /// </summary>
        /// <returns>処理の成否を示す値</returns>
		protected override bool Connect()
		{
			this._TcpSocket = this._Listener.AcceptTcpClient();
			// The listener stops after one accept, so only one server connection is accepted per
			// ConnectReady call.
			this._Listener.Stop();
			this._NetStream = this._TcpSocket.GetStream();

			this._Connected = true;

			return true;
		}
	}
}
