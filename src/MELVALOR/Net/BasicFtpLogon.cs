/*
 * Answers server replies one at a time to log on with a user ID and password. The caller passes
 * each reply to Connection, which returns true with a line to send, or false when nothing more is
 * sent. A 220 greeting gets USER, a 331 gets PASS, and a 230 sets the flag that Logon reports.
 * Initialize clears that flag again.
 */
using System;

namespace MELVALOR.Net
{
	/// <summary>
	/// 基本ログイン情報読取クラス
	/// </summary>
	public class BasicFtpLogon : IFtpLogon ,ICloneable
	{
		/// <summary>ログインID</summary>
		private string _UserID;
		/// <summary>パスワード</summary>
		private string _Password;
		/// <summary>ログイン状態を確認するためのフラグ</summary>
		private bool _Logon;

        /// <summary>
        /// 新しいインスタンスを初期化
        /// </summary>
        /// <param name="UserID">ログインID</param>
        /// <param name="Password">パスワード</param>
		public BasicFtpLogon(string UserID, string Password)
		{
			this._UserID = UserID;
			this._Password = Password;
			this._Logon = false;
		}

        /// <summary>
        /// ログイン用のシーケンスです
        /// </summary>
		bool IFtpLogon.Connection(string Receive, out string Send, out string LogMessage)
		{
			LogMessage = null;
			if (Receive.Length < 3)
			{
				Send = null;
				return false;
			}

			switch (Receive.Substring(0, 3))
			{
				case "220":
					Send = "USER " + this._UserID;
					return true;
				case "331":
					Send = "PASS " + this._Password;
					// The log line masks the password while Send still carries the real one.
					LogMessage = "PASS ********";
					return true;
				case "230":
					Send = null;
					this._Logon = true;
					// The logon is complete, so false tells the caller there is nothing more to
					// send.
					return false;
			}
			Send = null;
			return false;
		}

        /// <summary>
        /// 終了用のシーケンスです
        /// </summary>
		bool IFtpLogon.Exit(string Receive, out string Send)
		{
			Send = "QUIT";
			return false;
		}

        /// <summary>
        /// 各シーケンスを初期化します
        /// </summary>
		void IFtpLogon.Initialize()
		{
			this._Logon = false;
		}

        /// <summary>
        /// ログイン状態を判断します
        /// </summary>
		bool IFtpLogon.Logon
		{
			get { return this._Logon; }
		}

        public object Clone()
        {
            // The copy starts logged off because the constructor clears the flag.
            return new BasicFtpLogon(this._UserID, this._Password);
        }
	}
}
