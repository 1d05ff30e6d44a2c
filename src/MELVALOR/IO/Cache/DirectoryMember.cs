using MELVALOR.IO;
namespace MELVALOR.IO.Cache
{
	/// <summary>
	/// DirectoryInfoクラスのファイル一覧、ディレクトリ一覧キャッシュを管理するクラスです
	/// </summary>
	internal class DirectoryMember : CacheBase
	{
		/// <summary>
		/// Both arrays stay null until the first Update, so callers must check IsValidity before
		/// reading them.
		/// </summary>
		private MELVALOR.IO.FileInfo[] _Files;
		private DirectoryInfo[] _Directories;

		/// <summary>
		/// ファイル一覧を取得します
		/// </summary>
		public MELVALOR.IO.FileInfo[] Files{
			get{
				return _Files;
			}
		}

		/// <summary>
		/// ディレクトリ一覧を取得します
		/// </summary>
		public DirectoryInfo[] Directories{
			get{
				return _Directories;
			}
		}

		/// <summary>
		/// DirectoryInfo.DirectoryMemberクラスの新しいインスタンスを初期化します。
		/// </summary>
		/// <param name="CacheValidityInterval">キャッシュの有効時間(s)</param>
		public DirectoryMember(int CacheValidityInterval):base(CacheValidityInterval)
		{
		}

		/// <summary>
		/// ファイル一覧を更新します
		/// </summary>
		/// <param name="NewFiles">ファイル一覧</param>
		/// <param name="NewDirectories">ディレクトリ一覧</param>
		public void Update(MELVALOR.IO.FileInfo[] NewFiles, DirectoryInfo[] NewDirectories){
			// The arrays are stored as given and not copied, and both share one expiry.
			_Files = NewFiles;
			_Directories = NewDirectories;
			// The expiry is restarted after both lists are stored, so the cache never reports
			// valid with only one list replaced.
			ValidityTimeUpdate();
		}
	}
}
