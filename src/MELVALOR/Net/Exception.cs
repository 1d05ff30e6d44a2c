/*
 * Defines the exception types for the FTP client. Connection, active-port and timeout failures
 * carry fixed Japanese messages, and LogonException carries none. CommandException records the
 * reply code, the sent command and the server's message for a failed command. Their constructors
 * are internal, so only this assembly can create them.
 */
using System;
using MELVALOR.Net.Command;

namespace MELVALOR.Net
{
	/// <summary>
	/// サーバー接続に失敗したときに発生します
	/// </summary>
	public class ServerConnectException : Exception
	{
        internal ServerConnectException()
            : base("サーバーへの接続に失敗しました")
        {
        }
	}

	/// <summary>
	/// Active方式のポート登録に失敗したときに発生します
	/// </summary>
	public class ActivePortOpenException : Exception
	{
        internal ActivePortOpenException()
            : base(" Active接続用のポート準備に失敗しました")
        {
        }
	}

	/// <summary>
	/// 自動ログインに失敗したときに発生します
	/// </summary>
	internal class LogonException : Exception
	{
        /// <summary>
        /// No message is passed, so Message is the default text supplied by Exception.
        /// </summary>
        internal LogonException()
        {
        }
	}

	/// <summary>
	/// コマンド実行時に応答がなかったときに発生します
	/// </summary>
	public class ResposeTimeOutException : Exception
	{
        internal ResposeTimeOutException()
            : base("サーバーからのレスポンスがありませんでした。\r\n通信はタイムアウトしました。")
        {
        }
	}

	/// <summary>
	/// コマンド実行時に失敗したときに発生します
	/// </summary>
	internal class CommandException : Exception
	{
		/// <summary>失敗コマンドのレスポンス数値</summary>
		internal readonly ResponseNumbers _ResponseNumber;
		/// <summary>失敗コマンドのレスポンス数値</summary>
		public readonly int ResponseNumber;
		/// <summary>失敗したときに送信したメッセージ</summary>
		public readonly string SendMessage;
		/// <summary>失敗したときに受信したメッセージ</summary>
		public readonly string ReceiveMessage;

        /// <summary>
        /// 新しいインスタンスを初期化
        /// </summary>
        /// <param name="Response">失敗時のレスポンス</param>
        /// <param name="SendMessage">失敗時に送信したメッセージ</param>
        internal CommandException(ResponseCode Response, string SendMessage)
            : base("予期せぬエラーが発生しました(code = " + Response.LastCodeNumber.ToString() + ")\r\n" + SendMessage + "\r\n"
                + Response.GetMessage((int)Response.LastCodeNumber))
        {
			// The base message embeds the code name, e.g. "(code = Code_550)" for a 550 reply,
			// followed by the sent command and the server's reply text.
			this._ResponseNumber = Response.LastCodeNumber;
			this.SendMessage = SendMessage;
			// ReceiveMessage holds the server text for the last code, and ResponseNumber holds the
			// same code as an int.
			this.ReceiveMessage = Response.GetMessage((int)this._ResponseNumber);
			this.ResponseNumber = (int)this._ResponseNumber;
		}

        /// <summary>
        /// 新しいインスタンスを初期化
        /// </summary>
        /// <param name="Response">失敗時のレスポンス</param>
        /// <param name="SendMessage">失敗時に送信したメッセージ</param>
        /// <param name="ErrorMessage">失敗時に通知するエラー詳細メッセージ</param>
        internal CommandException(ResponseCode Response, string SendMessage, string ErrorMessage)
            : base(ErrorMessage)
        {
			// Here Message is the caller's detail text, while the reply code and text are still
			// kept in the fields.
			this._ResponseNumber = Response.LastCodeNumber;
			this.SendMessage = SendMessage;
			this.ReceiveMessage = Response.GetMessage((int)this._ResponseNumber);
			this.ResponseNumber = (int)this._ResponseNumber;
		}

        /// <summary>
        /// 新しいインスタンスを初期化
        /// </summary>
        /// <param name="Code">失敗時のレスポンス数値</param>
        /// <param name="ErrorMessage">失敗時に通知するエラー詳細メッセージ</param>
        internal CommandException(ResponseNumbers Code, string ErrorMessage)
            : base(ErrorMessage)
        {
			this._ResponseNumber = Code;
			// Without a reply to read, both message fields are set to empty strings rather than
			// left null.
			this.SendMessage = String.Empty;
			this.ReceiveMessage = String.Empty;
			this.ResponseNumber = (int)this._ResponseNumber;
		}
	}
}
