using System.Net.Sockets;
using System.IO;

namespace MELVALOR.Net.DataConnection
{
	/// <summary>
	/// コネクションクラスの抽象クラスです。
	/// </summary>
	/// <remarks>
	/// コネクションクラスを作成するときは本クラスを継承します
	/// </remarks>
	internal abstract class ConnectionBase
	{
		#region データ送受信時のイベント接続用セクション

		/// <summary>
		/// データ送信時に発生するイベントです
		/// </summary>
		/// <remarks>
		/// パケットを書き込んだタイミングで発生します
		/// </remarks>
		public event DataForwardHandler DataSend;

        /// <summary>
        /// 送信データ用イベントコールメソッド
        /// </summary>
        /// <param name="e">送信データサイズを有する<see cref="DataForwardArgs"/>クラスのインスタンス</param>
		protected virtual void OnDataSend(DataForwardArgs e)
		{
			if (DataSend != null)
			{
				DataSend(this, e);
			}
		}

        /// <summary>
        /// データ受信時に発生するイベントです
        /// </summary>
        /// <remarks>
        /// パケットを読み取った分のタイミングで発生します
        /// </remarks>
		public event DataForwardHandler DataReceive;

        /// <summary>
        /// 受信データ用イベントコールメソッド
        /// </summary>
        /// <param name="e">受信データサイズを有する<see cref="DataForwardArgs"/>クラスのインスタンス</param>
		protected virtual void OnDataReceive(DataForwardArgs e)
		{
			if (DataReceive != null)
			{
				DataReceive(this, e);
			}
		}
		#endregion

		#region メンバ変数セクション
		/// <summary>コネクションを開始しているか確認するフラグ</summary>
		protected bool _CanConnect = false;
		/// <summary>コネクションが行われているか確認するフラグ</summary>
		protected bool _Connected = false;
		/// <summary>データ転送を終了したか確認するフラグ</summary>
		protected bool _DataLoaded = false;
		/// <summary>ソケットオブジェクト</summary>
		protected TcpClient _TcpSocket;
		/// <summary>読み書き用ストリーム</summary>
		protected NetworkStream _NetStream;
		#endregion

		#region 公開プロパティセクション

		/// <summary>
		/// コネクションの開始が可能か確認する値
		/// </summary>
		public bool CanConnect
		{
			get { return this._CanConnect; }
		}

		/// <summary>
		/// ネットワークへ接続しているかを確認する値
		/// </summary>
		public bool Connected
		{
			get { return this._Connected; }
		}

		/// <summary>
		/// データ転送を終了したかを確認する値
		/// </summary>
		public bool DataLoaded
		{
			get { return _DataLoaded; }
		}
		#endregion

		#region 受信及び送信メソッドセクション

		/// <summary>
		/// 接続を終了します
		/// </summary>
		/// <returns>処理が成功したかどうかを示す値</returns>
		protected bool Close()
		{
			// Marked as finished even when no socket was open, so DataLoaded becomes true after
			// every load or save.
			this._DataLoaded = true;
			// The stream is closed only when a socket exists, because both are set together by
			// Connect or ConnectReady.
			if (this._TcpSocket != null)
			{
				this._NetStream.Close();
				this._TcpSocket.Close();
			}
			this._TcpSocket = null;
			this._Connected = false;

			return true;
		}

		/// <summary>
		/// データをサーバーから取得します
		/// </summary>
		/// <param name="Stream">取得データの出力先ストリーム</param>
		public void DataLoad(Stream Stream)
		{
			this.Connect();

			try
			{
				if (this._Connected)
				{
					// One 200 KB buffer is reused for every read, and each chunk raises DataReceive
					// with the bytes actually read.
					byte[] Data = new byte[204800];
					while (true)
					{
						int Length = this._NetStream.Read(Data, 0, Data.Length);
						if (Length == 0)
						{
							break;
						}
						Stream.Write(Data, 0, Length);

						this.OnDataReceive(new DataForwardArgs(Length));
					}
				}
			}
			finally
			{
				// The data socket is closed even when the transfer throws.
				this.Close();
			}
		}

		/// <summary>
		/// データをサーバーへ送信します
		/// </summary>
		/// <param name="Stream">送信するデータを保持するストリーム</param>
		public void DataSave(Stream Stream)
		{
			this.Connect();

			try
			{
				if (this._Connected)
				{
					while (true)
					{
						// A zero-length read from the source ends the upload, so an empty stream sends
						// no data.
						byte[] Data = new byte[204800];
						int Length = Stream.Read(Data, 0, Data.Length);

						if (Length == 0)
						{
							break;
						}

						this._NetStream.Write(Data, 0, Length);

						this.OnDataSend(new DataForwardArgs(Length));
					}
				}
			}
			finally
			{
				// The data socket is closed even when the transfer throws.
				this.Close();
			}
		}
		#endregion

		#region 抽象メソッド
		/// <summary>
		/// 接続の準備を行います。
		/// </summary>
		/// <remarks>
		/// 画面には接続の準備ができたことを知らせた後に接続處理を開始すると見栄えがよくなる
		/// </remarks>
		/// <returns>接続できる場合はTrue</returns>
		public abstract bool ConnectReady();

		/// <summary>
		/// 接続トランザクションを起動します
		/// </summary>
		/// <returns>正常に起動すれば、True</returns>
		protected abstract bool Connect();
		#endregion
	}
}
