/*
 * Deletes a server directory by sending RMD with the given path. A 250 reply succeeds, while 550,
 * a timeout or any other code stores a CommandException in _ErrorException and returns false.
 */
namespace MELVALOR.Net.Command
{
	/// <summary>
	/// 指定したフォルダをサーバーから削除します
	/// </summary>
	/// <remarks>
	/// 本クラスはInternal指定です
	/// </remarks>
	internal class RMD : CommandBase
	{
		/// <summary>フォルダのパス</summary>
		private readonly string _DirectoryPath;

		/// <summary>
		/// 新しいインスタンスを初期化
		/// </summary>
		/// <param name="DirectoryPath">削除するフォルダのパス</param>
		public RMD(string DirectoryPath)
			: base(false)
		{
			this._DirectoryPath = DirectoryPath;
		}

        /// <summary>
        /// コマンドを実行します
        /// </summary>
		protected override bool CommandExecution()
		{
			string SendCommand = "RMD " + this._DirectoryPath;
			Send(SendCommand);

			switch (this._Response.LastCodeNumber)
			{
				case ResponseNumbers.Code_250:
					return true;
				case ResponseNumbers.Code_550:
					// A 550 gets a message naming the path as missing or inaccessible. Other
					// failures fall back to the generic CommandException text built from the reply
					// code.
					string eMessage = "ファイル又は、フォルダの削除に失敗しました。\r\n";
					eMessage += "ファイル又は、フォルダ " + this._DirectoryPath + " は存在しないか、アクセスできない状態です。";
					this._ErrorException = new CommandException(this._Response, SendCommand, eMessage);
					return false;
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
