/*
 * Keeps every message as an append-only list with a separate read cursor, so readers step through
 * entries with Dequeue and Eof and can replay them with MoveFirst without removing anything.
 * Enqueue adds an entry and raises a new-message flag that CallEvent clears when it fires
 * MessageNew. Only Clear discards entries, and it also rewinds the cursor.
 */
using System;
using System.Collections;

namespace MELVALOR.Net
{
	/// <summary>
	/// メッセージ情報格納クラス
	/// </summary>
	public class MessageLog
	{
		/// <summary>
		/// Index of the next entry Dequeue will return; it ranges from zero to the entry count.
		/// </summary>
		private int _Counter;
        private ArrayList _LogDatas;
        private bool _NewMessage;

        /// <summary>
        /// メッセージログ保持イベント
        /// </summary>
        public event EventHandler MessageNew;
        /// <summary>
        /// メッセージログ保持オブジェクト
        /// </summary>
        protected virtual void OnMessageNew(EventArgs e)
        {
            if (this.MessageNew != null) this.MessageNew(this, e);
        }

		internal bool NewMessage
		{
			get{ return _NewMessage; }
		}
		internal MessageLog()
		{
			//フィールド初期化
			_LogDatas = new ArrayList();
			_NewMessage = false;
			_Counter = 0;
		}
        /// <summary>
		/// メッセージログの読み出しが終了したか調査
		/// </summary>
		/// <returns>終了した場合TRUE</returns>
        public bool Eof()
        {
            lock (this)
            {
                //カウンタがデータ分のcountを超えていた場合終了
                return (_LogDatas.Count <= _Counter);
            }
        }
        /// <summary>
        /// メッセージログを先頭に戻す
        /// </summary>
        public void MoveFirst()
        {
            lock (this)
            {
                //カウンタを初期化
                _Counter = 0;
            }
        }

		internal void Enqueue(MessageArgs Message)
		{
			lock(this)
			{
				//メッセージ情報の保持
				_LogDatas.Add(Message);

				//新着メッセージフラグを設定
				_NewMessage = true;
			}
		}

		/// <summary>
		/// 読み出し位置にあるメッセージログ情報を1つ取得する
		/// </summary>
		/// <returns>履歴の格納情報。読み出し位置以降にメッセージログがない場合、NULLを返す。</returns>
        public MessageArgs Dequeue()
        {
            // Entries stay in the list after being read, so a cursor of 2 over 3 entries returns
            // the third and then null.
            lock (this)
            {
                //読み込み完了の場合、NULLを返す
                if (_LogDatas.Count <= _Counter) return null;

                //メッセージログを読みだす
                MessageArgs logdata = (MessageArgs)_LogDatas[_Counter];
                _Counter++;

                //情報を返す
                return logdata;
            }
        }
		/// <summary>
		/// メッセージログをクリアする
		/// </summary>
		public void Clear()
		{
            lock (this)
            {
                //メッセージログをすべて削除
                _LogDatas.Clear();
                //カウンタを初期化
                _Counter = 0;
            }
		}

        internal void CallEvent()
        {
            // The flag is cleared before the handlers run, so a message queued during a handler
            // sets it again.
            _NewMessage = false;
            OnMessageNew(EventArgs.Empty);
        }
	}
}
