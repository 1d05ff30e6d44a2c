namespace MELVALOR.Net.Command
{
    /// <summary>
    /// サーバ応応答コードプロパティ（通信規格RFC959順守）
    /// </summary>
    internal enum ResponseNumbers
    {
		/// <summary>
		/// データコネクションは既に開いている、データのやり取りを開始
		/// </summary>
		Code_125=125,
		/// <summary>
		/// ファイルステータスが良好、データのやり取りを開始
		/// </summary>
		Code_150=150,
		/// <summary>
		/// コマンド終了
		/// </summary>
		Code_200=200,
		/// <summary>
		/// ステータス情報
		/// </summary>
		Code_213=213,
		/// <summary>
		/// リクエスト終了
		/// </summary>
		Code_226=226,
		/// <summary>
		/// パッシブモード接続番号
		/// </summary>
		Code_227=227,
		/// <summary>
		/// 拡張パッシブモード接続番号
		/// </summary>
		Code_229=229,
		/// <summary>
		/// リクエスト終了
		/// </summary>
		Code_250=250,
		/// <summary>
		/// パス名が作成された
		/// </summary>
		Code_257=257,
		/// <summary>
		/// 保留中の情報がある
		/// </summary>
		Code_350=350,
		/// <summary>
		/// FTPデーモンはデータの保護を拒否した
		/// ※サーバ独自の拡張応答コード
		/// </summary>
		Code_521=521,
        /// <summary>
		/// ディレクトリ検索できない状態
		/// </summary>
		Code_550=550,
		/// <summary>
		/// ファイル名が不許可
		/// </summary>
		Code_553=553,
		/// <summary>
		/// レスポンス応答待ちタイムアウト
		/// </summary>
		ResponseTimeOut=10001,
		/// <summary>
		/// アクティブポートオープンエラー
		/// </summary>
		ActivePortOpenError=10002,
		/// <summary>
		/// データコネクションエラー
		/// </summary>
		DataConnectionError=10003,
    }
}
