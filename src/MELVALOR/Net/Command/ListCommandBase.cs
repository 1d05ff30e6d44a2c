/*
 * Returns a listing from the ListCache when a fresh entry exists for the path. Otherwise it runs
 * the pack's commands, stores the derived class's raw text with SaveDatas and reads the result
 * back from the cache. Data is therefore the cached body for the path, not the raw server text,
 * and it stays null when execution fails.
 */
namespace MELVALOR.Net.Command
{
    /// <summary>
    ///     LIST、NLSTを行うための抽象クラスを提供します。
    /// </summary>
    internal abstract class
    ListCommandBase
        : CommandPack
    {
        private string _Path;
        private ListCache _Cache;
        private string _Data;

        /// <summary>
        /// サーバーから取得したリストデータを取得します。
        /// </summary>
        public string Data
        {
            get { return this._Data; }
        }

        /// <summary>
        /// ListCommandBaseのコンストラクタです。
        /// </summary>
        /// <param name="Path">
        /// リスト取得のサーバーパスを指定
        /// </param>
        /// <param name="Cache">
        /// 使用するキャッシュインスタンス
        /// </param>
        public ListCommandBase ( string Path , ListCache Cache )
        {
            this._Path = Path;
            this._Cache = Cache;
        }

        protected override bool CommandExecution ()
        {
            this._Data = this._Cache.GetData ( this._Path );
            if ( this._Data != null ) { return true; }
            // Runs the children in order, such as the connection command and then LIST or NLST.
            // Their failure stops the command before anything is cached.
            if ( ! base.CommandExecution () ) { return false; }
            this._Cache.SaveDatas ( GetCommandData () , this._Path );
            this._Data = this._Cache.GetData ( this._Path );
            // The read-back succeeds only if SaveDatas stored a block whose normalized header
            // matches the lookup path.
            return ( this._Data != null );
        }

        protected abstract string GetCommandData ();
    }
}
