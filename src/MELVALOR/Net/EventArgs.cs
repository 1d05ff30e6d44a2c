using System;

namespace MELVALOR.Net
{
    /// <summary>
    /// 送受信メッセージを保持する<see cref="EventArgs"/>派生クラス
    /// </summary>
    public class MessageArgs : EventArgs
    {
        /// <summary>
        /// Text of the sent or received message.
        /// </summary>
        public readonly string Message;

        public readonly MessageTypes Type;

        /// <summary>
        /// Time when the instance was created, taken from the local clock.
        /// </summary>
        public readonly DateTime Date;

        /// <summary>
        /// 新しいインスタンスを初期化
        /// </summary>
        /// <param name="Message">送受信メッセージ</param>
        /// <param name="Type">メッセージの種類</param>
        public MessageArgs(string Message, MessageTypes Type)
        {
            this.Message = Message;
            this.Type = Type;
            this.Date = DateTime.Now;
        }
    }

    /// <summary>
    /// 転送したデータのサイズを保持する<see cref="EventArgs"/>派生クラス
    /// </summary>
    internal class DataForwardArgs : EventArgs
    {
        /// <summary>
        /// Bytes moved in one read or write, at most the 204800-byte buffer size.
        /// </summary>
        public readonly long DataLength;

        /// <summary>
        /// 新しいインスタンスを初期化
        /// </summary>
        /// <param name="DataLength">転送したデータのサイズ</param>
        public DataForwardArgs(long DataLength)
        {
            this.DataLength = DataLength;
        }
    }

}
