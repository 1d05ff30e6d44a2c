using System.IO;

namespace MELVALOR.IO.Cache
{
	/// <summary>
	/// MELVALOR.IO.FileSystemInfo.ExistsCache のキャッシュを管理するクラスです。
	/// </summary>
	internal class Exists : CacheBase
	{
		/// <summary>
		/// False until the first Update, so Value means nothing while IsValidity is false.
		/// </summary>
		private bool _Exists;

		/// <summary>
		/// キャッシュ値を取得します。
		/// </summary>
		public bool Value{
			get{
				return _Exists;
			}
		}

		/// <summary>
		/// キャッシュを更新します。
		/// </summary>
		/// <param name="Exists">ファイルの存在フラグ</param>
		public void Update(bool Exists){
			// A stored false is cached as well, so a missing path is not checked again until the
			// interval runs out.
			_Exists = Exists;
			ValidityTimeUpdate();
		}

		/// <summary>
		/// MELVALOR.IO.FileSystemInfo.ExistsCacheクラスの新しいインスタンスを初期化します。
		/// </summary>
		/// <param name="CacheValidityInterval">キャッシュの有効時間(s)</param>
		public Exists(int CacheValidityInterval):base(CacheValidityInterval)
		{
		}

	}
}
