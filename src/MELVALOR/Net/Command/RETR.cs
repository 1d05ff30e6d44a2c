using System.IO;

namespace MELVALOR.Net.Command
{
	/// <summary>
	/// 指定したファイルをサーバーからダウンロードします
	/// </summary>
	/// <remarks>
	/// 本クラスはInternal指定です
	/// </remarks>
	internal class RETR : CommandBase
	{
		/// <summary>ファイル名</summary>
		private string _FileName;
		/// <summary>コマンド転送要求用のコネクションオブジェクト</summary>
		private ConnectionCommandBase _ConnectionCommand;
		/// <summary>保存用ストリーム</summary>
		private Stream _LoadData;

		/// <summary>
		/// 新しいインスタンスを初期化
		/// </summary>
		/// <param name="ConnectionCommand">転送で使用するコネクションクラスのインスタンス</param>
		/// <param name="FileName">データファイル名、又はパス</param>
		/// <param name="LoadData">ダウンロードデータの保存先ストリーム</param>
		public RETR(ConnectionCommandBase ConnectionCommand, string FileName, Stream LoadData)
			: base(false)
		{
			this._ConnectionCommand = ConnectionCommand;
			this._FileName = FileName;
			this._LoadData = LoadData;
		}

        /// <summary>
        /// コマンドを実行します
        /// </summary>
		protected override bool CommandExecution()
		{
			// The reply to RETR is read by Send; only a 125 or 150 opens the data transfer, every
			// other code ends the command as a failure.
			string SendCommand = "RETR " + this._FileName;
			Send(SendCommand);

			switch (base._Response.LastCodeNumber)
			{
				case ResponseNumbers.Code_550:
					base._ErrorException = new CommandException(base._Response, SendCommand, "ファイルの読み出しに失敗しました。\r\n" + this._FileName);
					return false;
				case ResponseNumbers.ResponseTimeOut:
					base._ErrorException = new CommandException(base._Response, SendCommand
						, "サーバーからのレスポンスがありませんでした。\r\n通信はタイムアウトしました。");
					return false;
				default:
					base._ErrorException = new CommandException(base._Response, SendCommand);
					return false;
				case ResponseNumbers.Code_125:
				case ResponseNumbers.Code_150:
					// The 125 or 150 reply is cleared so the next LastCodeNumber reflects only the
					// completion reply, not the preliminary one.
					this._Response.Clear();
					// Blocks until the server closes the data connection, so the whole file is in
					// the stream before the final reply is awaited.
					this._ConnectionCommand.Connection.DataLoad(this._LoadData);
					// A null command sends nothing and only waits for the completion reply that
					// follows the transfer.
					Send(null);
					switch (base._Response.LastCodeNumber)
					{
						// 226 means the server finished sending; only then is the download counted
						// as successful.
						case ResponseNumbers.Code_226:
							return true;
						case ResponseNumbers.ResponseTimeOut:
							base._ErrorException = new CommandException(base._Response, SendCommand
								, "サーバーからのレスポンスがありませんでした。\r\n通信はタイムアウトしました。");
							return false;
						default:
							base._ErrorException = new CommandException(base._Response, SendCommand);
							return false;
					}
			}
		}
	}
}
