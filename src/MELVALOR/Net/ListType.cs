namespace MELVALOR.Net
{
    /// <summary>
    /// ディレクトリ一覧取得コマンドの種類定義構造体
    /// </summary>
    public enum ListType
    {
		/// <summary>
		/// LIST形式コマンドを使用(規格RFC959遵守)
		/// </summary>
		LIST=0,
		/// <summary>
		/// NLST形式コマンドを使用(規格RFC959遵守)
		/// </summary>
		NLST=1,
		/// <summary>
		/// NLST形式コマンドの戻り値解析を拡張して使用
		/// </summary>
		NLSTExtend=2
	}
}
