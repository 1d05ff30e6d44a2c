namespace MELVALOR.IO
{
	/// <summary>
	/// ファイルに設定された権限を管理するクラス
	/// </summary>
	public class Permission
	{
		/// <summary>
		/// User権限(rwx)
		/// </summary>
		public readonly PermissionFlag User;

		/// <summary>
		/// Group権限(rwx)
		/// </summary>
		public readonly PermissionFlag Group;

		/// <summary>
		/// Other権限(rwx)
		/// </summary>
		public readonly PermissionFlag Other;

		/// <summary>
		/// MELVALOR.IO.Permissionクラスの新しいインスタンスを初期化します
		/// </summary>
		public Permission(PermissionFlag UserPermission, PermissionFlag GroupPermission, PermissionFlag OtherPermission){
			User = UserPermission;
			Group = GroupPermission;
			Other = OtherPermission;
		}

		/// <summary>
		/// 変更に使うパーミッションコードを取得します
		/// </summary>
		public string PermissionCode{
			get{
				// Gives three octal digits for a permission-change command, e.g. rwx,r-x,r-x gives
				// "755".
				string Result = string.Empty;
				Result += ((int)User).ToString();
				Result += ((int)Group).ToString();
				Result += ((int)Other).ToString();
				return Result;
			}
		}
	}
}
