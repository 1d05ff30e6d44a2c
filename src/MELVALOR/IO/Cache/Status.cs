using System;
using System.IO;

namespace MELVALOR.IO.Cache
{
	/// <summary>
	/// MELVALOR.IO.FileSystemInfo.StatusCache のキャッシュを管理するクラスです。
	/// </summary>
	internal class Status : CacheBase
	{
		/// <summary>
		/// ファイルサイズを取得します。
		/// </summary>
		public long Length{
			get {
				return _Length;
			}
		}

		/// <summary>
		/// 最終更新日時を取得します。
		/// </summary>
		public DateTime Date{
			get {
				return _Date;
			}
		}

		/// <summary>
		/// パーミッションを取得します。
		/// </summary>
		public MELVALOR.IO.Permission Permission{
			get{
				return _Permission;
			}
		}

		/// <summary>
		/// Owner user and group are stored here but only permission, date and length are exposed.
		/// </summary>
		private MELVALOR.IO.Permission _Permission;
		private string _OwnerUser;
		private string _OwnerGroup;
		private DateTime _Date;
		private long _Length;

		/// <summary>
		/// MELVALOR.IO.FileSystemInfo.StatusCacheクラスの初期化インスタンスを初期化します。
		/// </summary>
		/// <param name="CacheValidityInterval">キャッシュの有効時間(s)</param>
		public Status(int CacheValidityInterval):base(CacheValidityInterval)
		{

		}

		/// <summary>
		/// キャッシュの内容を更新します。
		/// </summary>
		/// <param name="UserPermission">PermissionFlag</param>
		/// <param name="GroupPermission">PermissionFlag</param>
		/// <param name="OtherPermission">PermissionFlag</param>
		/// <param name="OwnerUser">ファイルの所有者</param>
		/// <param name="OwnerGroup">グループ</param>
		/// <param name="Date">最終更新日時</param>
		/// <param name="Length">ファイルサイズ</param>
		public void Update(PermissionFlag UserPermission, PermissionFlag GroupPermission, PermissionFlag OtherPermission, string OwnerUser, string OwnerGroup, DateTime Date, long Length){
			// A new Permission object is built on each update, so a reference read earlier keeps
			// the old rights.
			_Permission = new MELVALOR.IO.Permission(UserPermission, GroupPermission, OtherPermission);
			_OwnerUser = OwnerUser;
			_OwnerGroup = OwnerGroup;
			_Date = Date;
			_Length = Length;
			// The expiry is restarted only after every field is written.
			ValidityTimeUpdate();
		}
	}
}
