namespace MELVALOR.Net.Command
{
    /// <summary>
    ///     作業フォルダディレクトリ内の詳細なリストを得る LISTを行うクラスです。
    /// </summary>
    internal class
    LISTLoader
        :ListCommandBase
    {
        private LIST _List;

        /// <summary>
        /// LISTLoaderのコンストラクタです。継承した引数のほか
        /// LIST実行時に接続コマンドインスタンスが必要となります。
        /// </summary>
        /// <param name="Connection">
        /// LISTで使用する接続コマンドインスタンス
        /// </param>
        /// <param name="Path">
        /// リスト取得対象の指定パス
        /// </param>
        /// <param name="Cache">
        /// 使用するキャッシュインスタンス
        /// </param>
        public LISTLoader ( ConnectionCommandBase Connection , string Path , ListCache Cache )
            : base ( Path , Cache )
        {
            this._List = new LIST ( Connection , Path );
            // The data connection command must run before LIST, which reads from the connection it
            // created.
            this.AddCommand ( Connection );
            this.AddCommand ( this._List );
        }

        protected override string GetCommandData ()
        {
            return this._List.Data;
        }
    }
}
