/*
 * Sets the transfer type: ASCII becomes TYPE A and BINARY becomes TYPE I, the FTP image type for
 * byte-for-byte transfer. A 200 reply succeeds; a timeout or any other code stores a
 * CommandException and returns false.
 */
using System;

namespace MELVALOR.Net.Command
{
	/// <summary>
	/// データの転送タイプを設定します
	/// </summary>
	/// <remarks>
	/// 本クラスはInternal指定です
	/// </remarks>
	internal class TYPE : CommandBase
	{
        /// <summary>転送タイプ</summary>
		private readonly TransferTypes _Type;

        /// <summary>
        /// 新しいインスタンスを初期化
        /// </summary>
        /// <param name="Type">転送タイプ</param>
		public TYPE(TransferTypes Type)
			: base(false)
		{
            this._Type = Type;
		}

        /// <summary>
        /// コマンドを実行します
        /// </summary>
		protected override bool CommandExecution()
		{
			string SendCommand = string.Empty;

			switch (this._Type)
			{
				case TransferTypes.ASCII:
					SendCommand = "TYPE A";
					break;
				case TransferTypes.BINARY:
					SendCommand = "TYPE I";
					break;
			}

			Send(SendCommand);

			// The error records SendCommand, so the message shows which TYPE line the server
			// rejected.
			switch (this._Response.LastCodeNumber)
			{
				case ResponseNumbers.Code_200:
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
