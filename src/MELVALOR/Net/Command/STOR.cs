/*
 * Uploads a stream to a server file. STOR is sent, and after a 125 or 150 reply the stream is
 * written through the data connection held by the ConnectionCommandBase. The completion reply is
 * then read, and only 226 counts as success. Every failure stores a CommandException in
 * _ErrorException and returns false.
 */
using System.IO;

namespace MELVALOR.Net.Command
{
	/// <summary>
	/// 指定したファイルをサーバーへアップロードします
	/// </summary>
	/// <remarks>
	/// 本クラスはInternal指定です
	/// </remarks>
	internal class STOR : CommandBase
	{
		/// <summary>ファイル名</summary>
		private string _FileName;
		/// <summary>コマンド転送要求用のコネクションオブジェクト</summary>
		private ConnectionCommandBase _ConnectionCommand;
		/// <summary>送信用ストリーム</summary>
		private Stream _SaveData;

        /// <summary>
        /// 新しいインスタンスを初期化
        /// </summary>
        /// <param name="ConnectionCommand">転送で使用するコネクションクラスのインスタンス</param>
        /// <param name="FileName">データファイル名、又はパス</param>
        /// <param name="SaveData">アップロードするデータを保持するストリーム</param>
		public STOR(ConnectionCommandBase ConnectionCommand, string FileName, Stream SaveData)
			: base(false)
		{
			this._ConnectionCommand = ConnectionCommand;
			this._FileName = FileName;
			this._SaveData = SaveData;
		}

        /// <summary>
        /// コマンドを実行します
        /// </summary>
		protected override bool CommandExecution()
		{
			// Only a 125 or 150 opens the upload; 553 gets a message naming the file, other codes a
			// generic error.
			string SendCommand = "STOR " + this._FileName;
			Send(SendCommand);

			switch (this._Response.LastCodeNumber)
			{
				case ResponseNumbers.Code_553:
					this._ErrorException = new CommandException(this._Response, SendCommand, "ファイルの書込みに失敗しました。\r\n" + this._FileName);
					return false;
				case ResponseNumbers.ResponseTimeOut:
					this._ErrorException = new CommandException(this._Response, SendCommand
						, "サーバーからのレスポンスがありませんでした。\r\n通信はタイムアウトしました。");
					return false;
				default:
					this._ErrorException = new CommandException(this._Response, SendCommand);
					return false;
				// These labels sit after default, but C# matches case labels by value, so the
				// order does not change which branch runs.
				case ResponseNumbers.Code_125:
				case ResponseNumbers.Code_150:
					// Clearing drops the 125 or 150 so LastCodeNumber after the next Send reflects
					// the completion reply.
					this._Response.Clear();
					// DataSave reads the stream until Read returns 0 and writes each chunk to the
					// data socket. It closes that socket even if the transfer throws.
					this._ConnectionCommand.Connection.DataSave(this._SaveData);
					Send(null);
					switch (this._Response.LastCodeNumber)
					{
						case ResponseNumbers.Code_226:
							return true;
						case ResponseNumbers.ResponseTimeOut:
							this._ErrorException = new CommandException(this._Response, SendCommand
								, "サーバーからのレスポンスがありませんでした。\r\n通信はタイムアウトしました。");
							return false;
						default:
							this._ErrorException = new CommandException(this._Response, SendCommand);
							return false;
					}
			}
		}
	}
}
