namespace MELVALOR.Net
{
    /// <summary>
    /// ファイルの転送モードを定義する列挙型
    /// </summary>
    public enum TransferTypes
	{
        /// <summary>
		/// ASCIIモード
		/// </summary>
		ASCII=0,
        /// <summary>
		/// BINARYモード
		/// </summary>
		BINARY=1
	}
}
