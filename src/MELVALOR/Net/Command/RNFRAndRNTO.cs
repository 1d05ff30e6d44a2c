/*
 * Renames a file on the server in two steps: RNFR with the old name must draw a 350 before RNTO
 * with the new name is sent, and a 250 to RNTO is success. Any other reply or a timeout stores a
 * CommandException and returns false.
 */
namespace MELVALOR.Net.Command
{
	/// <summary>
	/// 指定したファイルの名前をサーバー上で変更します
	/// </summary>
	/// <remarks>
	/// 本クラスはInternal指定です
	/// </remarks>
	internal class RNFRAndRNTO : CommandBase
	{
		/// <summary>変更前の名前</summary>
		private readonly string _OldName;
		private readonly string _NewName;

		/// <summary>
		/// 新しいインスタンスを初期化
		/// </summary>
		public RNFRAndRNTO(string OldName, string NewName)
			: base(false)
		{
			this._OldName = OldName;
			this._NewName = NewName;
		}

        /// <summary>
        /// コマンドを実行します
        /// </summary>
		protected override bool CommandExecution()
		{
			string SendCommand = "RNFR " + this._OldName;
			Send(SendCommand);

			// Any reply other than 350 stops here, so RNTO is never sent after a rejected RNFR.
			if (this._Response.LastCodeNumber != ResponseNumbers.Code_350)
			{
				if (this._Response.LastCodeNumber == ResponseNumbers.ResponseTimeOut)
				{
                    this._ErrorException = new CommandException(this._Response, SendCommand
                    , "サーバーからのレスポンスがありませんでした。\r\n通信はタイムアウトしました。");
					return false;
				}
				else
				{
                    this._ErrorException = new CommandException(this._Response, SendCommand);
					return false;
				}
			}
			// Clearing drops the 350 so the check below sees only the RNTO reply.
			this._Response.Clear();

			SendCommand = "RNTO " + this._NewName;
			Send(SendCommand);
			switch (this._Response.LastCodeNumber)
			{
				case ResponseNumbers.Code_250:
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
