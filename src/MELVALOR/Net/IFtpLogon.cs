using System;

namespace MELVALOR.Net
{
	/// <summary>
	/// FTPログオン判別インターフェイス
	/// </summary>
	public interface IFtpLogon : ICloneable
	{
		/// <summary>
		/// FTPログオン、ログオフコマンドを初期化する
		/// </summary>
		void Initialize();
		/// <summary>
		/// ログオン処理を行う
		/// </summary>
		/// <param name="Receive">サーバ応答</param>
		/// <param name="Send">応答メッセージ</param>
		/// <returns>ログオン成功でTrue。失敗、または継続してほかの情報を送信する場合はFalse。</returns>
		bool Connection(string Receive, out string Send, out string LogMessage);

		/// <summary>
		/// ログオフ処理を行う
		/// </summary>
		/// <param name="Receive">サーバ応答</param>
		/// <param name="Send">応答メッセージ</param>
		/// <returns>ログオフ成功でTrue。継続してほかの情報を送信する場合はFalse。</returns>
		bool Exit(string Receive, out string Send);

		/// <summary>
		/// ログオン判定属性
		/// </summary>
		bool Logon{get;}

	}
}
