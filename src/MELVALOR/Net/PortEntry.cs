/*
 * Hands out local port numbers in rotation across an inclusive range, for use as listening ports
 * in active-mode transfers.
 */
using System;

namespace MELVALOR.Net
{
	/// <summary>
	/// ポート番号取得クラス
	/// </summary>
	public class PortEntry
	{
		private int _Port;
        private int _StartPort;
        private int _EndPort;

        /// <summary>
		/// 開始ポート番号プロパティ
		/// </summary>
		public int StartPort
        {
            get { return _StartPort; }
        }

		/// <summary>
		/// 終了ポート番号プロパティ
		/// </summary>
		public int EndPort
        {
            get { return _EndPort; }
        }

		/// <summary>
		/// コンストラクタ
		/// </summary>
		/// <param name="StartPort">開始ポート番号</param>
		/// <param name="EndPort">終了ポート番号</param>
		public PortEntry(int StartPort, int EndPort)
		{
			//エンドポイントが開始ポートより値が小さかったら
            if(EndPort < StartPort)
            {
                // An equal start and end is allowed and gives a single port that is returned every
                // time.
                throw new Exception("接続待ちポートの設定が不適切です");
            }

            _StartPort = StartPort;
            _EndPort = EndPort;

			_Port = this._StartPort;
		}

		internal int GetPortNumber()
		{
			// The lock keeps concurrent callers from receiving the same number; with range 5000 to
			// 5002 the calls return 5000, 5001, 5002, then 5000 again.
			lock(this)
			{
				//ポート番号を取得
				int Port = _Port;
				//ポート番号を更新
				_Port += 1;

				//最大ポート番号を超えた場合、初期ポート番号に戻す
				if (_EndPort < _Port) _Port = _StartPort;
                
				return Port;
			}
		}
	}
}
