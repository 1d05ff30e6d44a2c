/*
 * Sends SITE followed by the caller's parameter unchanged and treats a 200 or 250 reply as
 * success. A timeout or any other code stores a CommandException and returns false.
 */
namespace MELVALOR.Net.Command
{
	/// <summary>
	/// サイト固有の命令とリモートのサーバーが定義しているパラメータを送信します。
	/// </summary>
	/// <remarks>
	/// 本クラスはInternal指定です
	/// </remarks>
	internal class SITE : CommandBase
	{
		/// <summary>パラメータ</summary>
		private readonly string _Parameter;

        /// <summary>
        /// 新しいインスタンスを初期化
        /// </summary>
        /// <param name="Parameter">サイト固有の命令とリモートのサーバーが定義しているパラメータ</param>
		public SITE(string Parameter)
			: base(false)
		{
			this._Parameter = Parameter;
		}

        /// <summary>
        /// コマンドを実行します
        /// </summary>
		protected override bool CommandExecution()
		{
			string SendCommand = "SITE " + this._Parameter;
			Send(SendCommand);

			switch (this._Response.LastCodeNumber)
			{
				// Either 200 or 250 is accepted, so the caller cannot tell from the result which
				// one the server sent.
				case ResponseNumbers.Code_200:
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
