/*
 * Holds what files and directories share: the FtpClient, the FullPath, and two caches, StatusCache
 * and ExistsCache. Both caches are created with the client's FileSystemCacheValidityInterval.
 * Subclasses fill the caches through SetStatus from parsed list data. SetPermission and ReName
 * send commands and then clear the client's list cache for the affected path. Refresh invalidates
 * both caches along with the client's list cache.
 */
using System;
using System.IO;
using MELVALOR.Net;
using MELVALOR.Net.Command;

namespace MELVALOR.IO
{
	/// <summary>
	/// FileInfo、DirectoryInfoの共通クラス。
	/// </summary>
	public abstract class FileSystemInfo
	{
		/// <summary>
		/// <MoreInfo Target="FileInfo.Name" />
		/// </summary>
		public abstract string Name{get;}

		/// <summary>
		/// <MoreInfo Target="FileInfo.CreationTime" />
		/// </summary>
		public abstract DateTime CreationTime{get;}

		/// <summary>
		/// <MoreInfo Target="FileInfo.LastWriteTime" />
		/// </summary>
		public DateTime LastWriteTime{
			get {
				// A listing entry carries a single date, so this returns the same value as
				// CreationTime.
				return CreationTime;
			}
		}

		/// <summary>
		/// <MoreInfo Target="FileInfo.FullName" />
		/// </summary>
		public string FullName{
			get{
				return FullPath;
			}
		}

		/// <summary>
		/// <MoreInfo Target="FileInfo.Extension" />
		/// </summary>
		public string Extension{
			get {
				return MELVALOR.IO.Path.GetExtension(Name);
			}
		}

		/// <summary>
		/// <MoreInfo Target="FileInfo.Permission" />
		/// </summary>
		public abstract MELVALOR.IO.Permission Permission{get;set;}

		private const int DATETIME_CLIENT_ERRORVALUE = 60;

		/// <summary>
		/// FTPクライアント。
		/// </summary>
		public readonly FtpClient FtpClient;

		/// <summary>
		/// Status情報のキャッシュ。
		/// </summary>
		internal readonly Cache.Status StatusCache;

		/// <summary>
		/// ファイル、ディレクトリの存在の有無情報のキャッシュ。
		/// </summary>
		internal readonly Cache.Exists ExistsCache;

		/// <summary>
		/// 実体のフルパス。
		/// </summary>
		protected string FullPath;

		/// <summary>
		/// コンストラクタ。
		/// </summary>
		/// <param name="FtpClient">FTPクライアント</param>
		protected FileSystemInfo(FtpClient FtpClient){
			this.FtpClient = FtpClient;
			// Both caches start with a validity time of DateTime.MinValue, so the first read of
			// any cached property goes to the server.
			StatusCache = new Cache.Status(FtpClient.FileSystemCacheValidityInterval);
			ExistsCache = new Cache.Exists(FtpClient.FileSystemCacheValidityInterval);
		}

		/// <summary>
		/// パラメータで指定したListDataの情報を取得した実例に保存する。
		/// </summary>
		/// <param name="ListData">保存するデータ</param>
		/// <param name="ParentPath">親ディレクトリ(ex /ftp)</param>
		internal void SetStatus(ListData ListData, string ParentPath){
			StatusCache.Update(ListData.Permission.User,
				ListData.Permission.Group,
				ListData.Permission.Other,
				ListData.OwnerUser,
				ListData.OwnerGroup,
				ListData.Date,
				ListData.Length);
			// No separator is inserted between ParentPath and the name, so callers pass a path
			// ending in '/'. For example, "/ftp/" and "a.txt" give "/ftp/a.txt".
			FullPath				= ParentPath + ListData.Name;
		}

		/// <summary>
		/// パラメータで指定したListDataの情報を取得した実例に保存する。
		/// </summary>
		/// <param name="ListData"></param>
		internal void SetStatus(ListData ListData){
			// Used when the object already has its path. Status is stored, and FullPath is
			// restored after the other overload overwrites it with the bare name.
			string OldPath = FullPath;
			SetStatus(ListData,string.Empty);
			FullPath = OldPath;
		}

		/// <summary>
		/// 実体のパーミッションを変更します。
		/// </summary>
		/// <param name="Permission">変更するパーミッション</param>
		internal void SetPermission(Permission Permission){
			CommandBase SendCommand = FtpClient.GetChangePermissionCommand(Permission,FullPath);
			FtpClient.AddCommand(SendCommand);

			if(SendCommand.CommandError){
				ResponseNumbers err = SendCommand.ErrorException._ResponseNumber;
				if(err == ResponseNumbers.ResponseTimeOut){
					throw new ResposeTimeOutException();
				}else{
					throw SendCommand.ErrorException;
				}
			}
			FtpClient.ListCacheClear(FullPath);
		}

		/// <summary>
		/// 実体をリネームします。
		/// </summary>
		/// <param name="NewName">変更後の名前</param>
		public void ReName(string NewName){
			string OldName = FullPath;

			string PathCode = FullPath;
			// A directory's trailing '/' is dropped first so the last segment can be found, so
			// "/a/b/" becomes "/a/b".
			if(PathCode[PathCode.Length-1] == MELVALOR.IO.Path.DirectorySeparatorChar)
				PathCode = PathCode.Substring(0,PathCode.Length-1);

			// Keeps the parent part and appends NewName, so "/a/b" with "c" gives "/a/c".
			string NewFullPath = PathCode.Substring(0,PathCode.LastIndexOf(MELVALOR.IO.Path.DirectorySeparatorChar)+1) + NewName;
			RNFRAndRNTO SendCommand = new RNFRAndRNTO(OldName,NewFullPath);
			FtpClient.AddCommand(SendCommand);
			if(SendCommand.CommandError){
				ResponseNumbers err = SendCommand.ErrorException._ResponseNumber;
				if(err == ResponseNumbers.ResponseTimeOut){
					throw new ResposeTimeOutException();
				}else{
					throw SendCommand.ErrorException;
				}
			}
			// FullPath changes only after the server accepts the rename. For directories the
			// trailing '/' is restored, so "/a/b/" renamed to "c" becomes "/a/c/".
			FullPath = NewFullPath;
			if(OldName[OldName.Length-1] == Path.DirectorySeparatorChar)
				FullPath += Path.DirectorySeparatorChar;
			// The listing cleared is the one for the old path.
			FtpClient.ListCacheClear(OldName);
		}

		/// <summary>
		/// <MoreInfo Target="FileInfo.Refresh" />
		/// </summary>
		public virtual void Refresh(){
			StatusCache.Refresh();
			ExistsCache.Refresh();
			// Refreshes the client's whole list cache and also clears the entry for this path.
			FtpClient.ListCacheRefresh();
			FtpClient.ListCacheClear(FullPath);
		}
	}
}
