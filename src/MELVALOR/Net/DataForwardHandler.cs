namespace MELVALOR.Net
{
    /// <summary>
    /// データチャネルウォッチドッグクラスのイベント呼出デリゲート
    /// </summary>
	internal delegate void DataForwardHandler(object sender, DataForwardArgs e);
}
