using System.Net;
using System.Net.Sockets;

namespace MELVALOR.Net.DataConnection
{
	/// <summary>
	/// Passive方式のコネクションクラス
	/// </summary>
	/// <remarks>
	/// 本クラスはinternal指定です
	/// </remarks>
	internal class Passive : ConnectionBase
	{
		/// <summary>接続相手のIP情報を保持するオブジェクト</summary>
		private IPEndPoint _ConnectEndPoint;

        /// <summary>
        /// 新しいインスタンスを初期化
        /// </summary>
        /// <param name="EndPoint">接続相手のIP情報を保持する<see cref="EndPoint"/>のインスタンス</param>
		public Passive(IPEndPoint EndPoint)
		{
            _ConnectEndPoint = EndPoint;
			_Connected = false;
			// Passive mode can always try to connect, so CanConnect is true from construction.
			this._CanConnect = true;
		}

        /// <summary>
        /// 接続を開始します
        /// </summary>
        /// <returns>処理の成否を示す値</returns>
		public override bool ConnectReady()
		{
			this._TcpSocket = new TcpClient();
			try
			{
				// Any connection failure is reported only as false, with the exception discarded.
				this._TcpSocket.Connect(this._ConnectEndPoint);
			}
			catch
			{
				return false;
			}

			this._NetStream = this._TcpSocket.GetStream();

			return true;
		}

        /// <summary>
        /// コネクションが準備できていることを知らせる
        /// </summary>
        /// <remarks>
        /// Passiveは一度接続のトランザクションを作ってしまえば、何もする必要がなくなる
        /// </remarks>
        /// <returns>必要なものの準備が完了した場合はTrue</returns>
		protected override bool Connect()
		{
			// The socket and stream were already opened by ConnectReady, so this only sets the
			// flag.
			this._Connected = true;

			return true;
		}
	}
}
