namespace MELVALOR.Net
{
	/// <summary>
	/// メッセージタイプ定義列挙型
	/// </summary>
	public enum MessageTypes{
		/// <summary>
		/// クライアント側からサーバ側へのメッセージ送信
		/// </summary>
		Send=0,
		/// <summary>
		/// サーバ側からクライアント側へのメッセージ送信
		/// </summary>
		Receive=1
	}
}
