namespace MELVALOR.Net.Command
{
    /// <summary>
    ///     指定フォルダ内ファイルのファイル名だけのリストを取得する NLSTを
    ///     行うためのクラスです。
    /// </summary>
    internal class
    NLSTLoader
        : ListCommandBase
    {
        private NLST _Nlst;

        /// <summary>
        /// NLSTLoaderのコンストラクタです。継承した引数のほか
        /// NLST実行時に接続コマンドインスタンスが必要となります。
        /// </summary>
        /// <param name="Connection">
        /// NLSTで使用する接続コマンドインスタンス
        /// </param>
        /// <param name="Path">
        /// リスト取得対象の指定パス
        /// </param>
        /// <param name="Cache">
        /// 使用するキャッシュインスタンス
        /// </param>
        public NLSTLoader ( ConnectionCommandBase Connection , string Option
            , bool Recursive , string Path , ListCache Cache )
            : base ( Path , Cache )
        {
            if ( Recursive )
            {
                // A recursive listing appends "R" to the option letters;
                // ListCache splits the result into path blocks. With no options it becomes "-R".
                this._Nlst = new NLST (
                    Connection , ( string.IsNullOrEmpty ( Option ) ? "-" : Option ) + "R" , Path );
            }
            else
            {
                this._Nlst = new NLST ( Connection , Option , Path );
            }
            // The connection command must run before NLST.
            this.AddCommand ( Connection );
            this.AddCommand ( this._Nlst );
        }

        protected override string GetCommandData ()
        {
            return this._Nlst.Data;
        }
    }
}
