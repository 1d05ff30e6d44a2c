using System;

namespace MELVALOR.IO
{
	/// <summary>
	/// ListCommandで取得したファイル1件分の情報
	/// </summary>
	internal class ListData
	{
		/// <summary>
		/// ディレクトリかどうか
		/// </summary>
		public bool IsDirectory;

		/// <summary>
		/// パーミッション
		/// </summary>
		public Permission Permission;

		/// <summary>
		/// 最終更新日時
		/// </summary>
		public DateTime Date;

		/// <summary>
		/// ファイルサイズ
		/// </summary>
		public long Length;

		/// <summary>
		/// ファイルの所有者
		/// </summary>
		public string OwnerUser;

		/// <summary>
		/// グループ
		/// </summary>
		public string OwnerGroup;

		/// <summary>
		/// ファイル名
		/// </summary>
		public string Name;

		/// <summary>
		/// ListDataクラスの新しいインスタンスを初期化します。
		/// </summary>
		public ListData(){
			// The defaults are set so a line with a date that cannot be parsed still gives a
			// complete entry.
			this.Permission = new Permission(PermissionFlag.none, PermissionFlag.none, PermissionFlag.none);
			Date = DateTime.MinValue;
			Length = 0;
			OwnerUser = string.Empty;
			OwnerGroup = string.Empty;
			Name = string.Empty;
			IsDirectory = false;
		}
	}
}
