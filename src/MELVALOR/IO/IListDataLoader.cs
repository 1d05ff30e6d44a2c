namespace MELVALOR.IO
{
    /// <summary>
    /// Parses the raw text of a directory listing into entries; a result that cannot be parsed
    /// yields null instead of throwing.
    /// </summary>
    internal interface IListDataLoader
    {
        /// <summary>
        /// リスト取得データからFTPフォルダの格納情報を取得する。
        /// </summary>
        /// <param name="StringData">リスト取得結果データ</param>
        /// <returns>FTPフォルダの格納情報。取得できない場合はnull。</returns>
        ListData[] GetDatas(string StringData);
    }
}
