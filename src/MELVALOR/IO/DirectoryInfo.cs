/*
 * Represents a remote directory reached through an FtpClient, and keeps its path normalized so it
 * ends in exactly one '/' with no doubled separators. Existence comes from
 * FtpClient.ExistsDirectory. Date and permission come from listing the parent directory and
 * finding this entry by Name. Child listings are parsed by ListDataLoader into FileInfo and
 * DirectoryInfo objects built straight from list data. All three results sit in time-limited
 * caches (ExistsCache and StatusCache from the base class, _DirectoryMember here), which are
 * reused until their interval passes or Refresh invalidates them. Commands that change the server
 * (MKD, RMD, permission change) clear the client's list cache for this path afterwards.
 */
using System;
using System.IO;
using System.Collections;
using MELVALOR.Net;
using MELVALOR.Net.Command;

namespace MELVALOR.IO
{
	/// <summary>
	/// ディレクトリ情報管理クラス(System.IO.DirectoryInfoベース)。
	/// </summary>
	public sealed class DirectoryInfo : FileSystemInfo
	{
		/// <summary>
		/// <MoreInfo Target="FileInfo.Exists" />
		/// </summary>
		public bool Exists{
			get {
				GetExistsFlag();

				return ExistsCache.Value;
			}
		}

		/// <summary>
		/// <MoreInfo Target="FileInfo.Name" />
		/// </summary>
		public override string Name{
			get {
				// Drops the trailing '/' and takes the last segment. For "/a/b/", Index is 4, Code
				// is "/a/b" and the result is "b". For the root "/", the result is empty.
				int Index = FullPath.LastIndexOf(MELVALOR.IO.Path.DirectorySeparatorChar);
				string Code = FullPath.Substring(0,Index);
				return Code.Substring(Code.LastIndexOf(MELVALOR.IO.Path.DirectorySeparatorChar) + 1);
			}
		}

		/// <summary>
		/// <MoreInfo Target="FileInfo.Parent" />
		/// </summary>
		public DirectoryInfo Parent{
			get{
				// Cuts the trailing '/' and everything after the previous '/', so "/a/b/" gives
				// "/a/" and "/a/" gives "/".
				int Index = FullPath.Length - 1;
				string Code = FullPath.Substring(0,Index);
				Code = Code.Substring(0,Code.LastIndexOf(MELVALOR.IO.Path.DirectorySeparatorChar)+1);

				// Reached only for the root itself, where FullPath "/" leaves Code empty, so the
				// root's parent is the root.
				if(Code.Length == 0)
					Code = MELVALOR.IO.Path.DirectorySeparatorChar.ToString();

				return new DirectoryInfo(FtpClient,Code);
			}
		}

		/// <summary>
		/// <MoreInfo Target="DirectoryInfo.CreationTime" />
		/// </summary>
		public override DateTime CreationTime{
			get{
				// The date is the one shown in the parent's listing line for this entry.
				GetStatus();
				return StatusCache.Date;
			}
		}

		/// <summary>
		/// <MoreInfo Target="DirectoryInfo.Permission" />
		/// </summary>
		public override MELVALOR.IO.Permission Permission{
			get{
				GetStatus();
				return StatusCache.Permission;
			}
			set{
				// After the change, Refresh invalidates both caches, so the next read lists the
				// server again rather than returning the old permission.
				SetPermission(value);
				Refresh();
			}
		}

		/// <summary>
		/// <MoreInfo Target="DirectoryInfo.Root" />
		/// </summary>
		public DirectoryInfo Root{
			get{
				return new DirectoryInfo(FtpClient,MELVALOR.IO.Path.DirectorySeparatorChar.ToString());
			}
		}

		/// <summary>
		/// Cached file and subdirectory arrays from the last listing of this directory.
		/// GetDirectoryMember fills them, Create sets them to empty arrays, and Refresh invalidates
		/// them.
		/// </summary>
		private Cache.DirectoryMember _DirectoryMember;

		/// <summary>
		/// DirectoryInfoクラスの新しいインスタンスを初期化します。
		/// </summary>
		/// <param name="FtpClient">FTPクライアント</param>
		/// <param name="Path">ディレクトリのパス</param>
		public DirectoryInfo(FtpClient FtpClient, string Path):base(FtpClient){
			// Appends a '/' when missing, so every path ends with the separator, which Name and
			// Parent rely on.
			if(Path.EndsWith(MELVALOR.IO.Path.DirectorySeparatorChar.ToString()))
			{
				this.FullPath = Path;
			}
			else
				this.FullPath = Path + MELVALOR.IO.Path.DirectorySeparatorChar;

			//連続する/を1つにする
			string Separator = MELVALOR.IO.Path.DirectorySeparatorChar.ToString();
			string SeparatorPair = Separator + Separator;
			// Loops because one Replace pass on "///" leaves "//". For example, "a//b" becomes
			// "a//b/" above and then "a/b/" here.
			while(FullPath.IndexOf(SeparatorPair) != -1){
				FullPath = FullPath.Replace(SeparatorPair,Separator);
			}

			_DirectoryMember = new Cache.DirectoryMember(FtpClient.FileSystemCacheValidityInterval);
		}
		
		//内部使用
		//User権限を使って、DirectoryListCommandで取得した情報
		private DirectoryInfo(FtpClient FtpClient, string ParentPath, ListData ListData):this(FtpClient,String.Empty){
			// The empty path first becomes "/", which SetStatus overwrites with ParentPath plus
			// the listed name, and the separator is then appended. The parent "/a/" and the name
			// "b" give "/a/b/".
			SetStatus(ListData,ParentPath);
			FullPath += MELVALOR.IO.Path.DirectorySeparatorChar;
			// The entry was just seen in its parent's listing, so existence is cached as true
			// without another request.
			ExistsCache.Update(true);
		}

		/// <summary>
		/// <MoreInfo Target="DirectoryInfo.GetDirectories" />
		/// </summary>
		public DirectoryInfo[] GetDirectories(){
			GetDirectoryMember();
			return _DirectoryMember.Directories;
		}
		
		/// <summary>
		/// <MoreInfo Target="DirectoryInfo.GetFiles" />
		/// </summary>
		public MELVALOR.IO.FileInfo[] GetFiles(){
			GetDirectoryMember();
			return _DirectoryMember.Files;
		}

		#region GetInfo

		/// <summary>
		/// パスが指すファイルもしくはディレクトリが存在しているか調べます
		/// </summary>
		private void GetExistsFlag(){
			if(ExistsCache.IsValidity){
				return;
			}
			// Asks the server directly rather than listing the parent, and caches the answer for
			// the cache interval.
			ExistsCache.Update(FtpClient.ExistsDirectory(FullPath));
		}

		/// <summary>
		/// パスが指すディレクトリの情報を取得します
		/// </summary>
		private void GetStatus(){
			if(StatusCache.IsValidity){
				return;
			}

			// The root has no entry in any parent listing, so only its existence is recorded here.
			if(FullPath == MELVALOR.IO.Path.DirectorySeparatorChar.ToString()){//ルート
				ExistsCache.Update(true);
				return;
			}

			// Status is read from the parent's listing, because listing this directory would show
			// its contents rather than its own entry.
			ListCommandBase ListCommand = FtpClient.GetListCommand(Parent.FullPath);

			FtpClient.AddCommand(ListCommand);

			if(ListCommand.CommandError){
				// Maps transport failures to dedicated exceptions. Any other server error is
				// rethrown as the command reported it.
				switch (ListCommand.ErrorException._ResponseNumber) {
					case ResponseNumbers.ResponseTimeOut:
						throw new ResposeTimeOutException();
					case ResponseNumbers.ActivePortOpenError:
						throw new ActivePortOpenException();
					case ResponseNumbers.DataConnectionError:
						throw new ServerConnectException();
					default:
						throw ListCommand.ErrorException;
				}
			}

			foreach(ListData Data in FtpClient.ListDataLoader.GetDatas(ListCommand.Data)){
				if(Data == null)continue;
				// Matches by bare name, and SetStatus(Data) keeps FullPath unchanged. When no
				// entry matches, existence is cached as false and StatusCache is left as it was.
				if(Data.Name.Equals(Name)){
					//一致
					ExistsCache.Update(true);
					SetStatus(Data);
					return;
				}
			}

			ExistsCache.Update(false);
		}
		/// <summary>
		/// サーバー内に存在するこの実体のFileInfo、DirectoryInfoの配列を取得します
		/// </summary>
		/// <exception cref="System.IO.DirectoryNotFoundException">サーバー内にディレクトリがないか、アクセス権がない</exception>
		private void GetDirectoryMember(){
			if(_DirectoryMember.IsValidity){
				return;
			}
			// Exists makes its own request when ExistsCache has lapsed.
			if(!Exists){
				throw new System.IO.DirectoryNotFoundException("このフォルダはサーバー内に存在しないか、権限に問題があります。");
			}

			ListCommandBase ListCommand = FtpClient.GetListCommand(FullPath);

			FtpClient.AddCommand(ListCommand);

			if(ListCommand.CommandError){
				// Empty arrays are stored before throwing, which also restarts the cache interval,
				// so calls within that interval return empty arrays instead of listing again.
				_DirectoryMember.Update(new FileInfo[0],new DirectoryInfo[0]);
				switch (ListCommand.ErrorException._ResponseNumber) {
					case ResponseNumbers.ResponseTimeOut:
						throw new ResposeTimeOutException();
					case ResponseNumbers.ActivePortOpenError:
						throw new ActivePortOpenException();
					case ResponseNumbers.DataConnectionError:
						throw new ServerConnectException();
					default:
						throw ListCommand.ErrorException;
				}				
			}

			ArrayList FilesArray = new ArrayList();
			ArrayList DirectoriesArray = new ArrayList();

			foreach(ListData Data in FtpClient.ListDataLoader.GetDatas(ListCommand.Data)){
				if(Data != null){
					if(Data.IsDirectory){
						// Children get this directory's FullPath as their parent and start with
						// filled caches, so they need no request until those lapse.
						DirectoriesArray.Add(new DirectoryInfo(FtpClient,FullPath,Data));
					}else{
						FilesArray.Add(new MELVALOR.IO.FileInfo(FtpClient,FullPath,Data));
					}
				}
			}
			_DirectoryMember.Update(
				(MELVALOR.IO.FileInfo[])FilesArray.ToArray(typeof(MELVALOR.IO.FileInfo)),
				(DirectoryInfo[])DirectoriesArray.ToArray(typeof(DirectoryInfo)));
		}
		#endregion

		/// <summary>
		/// <MoreInfo Target="DirectoryInfo.Create" />
		/// </summary>
		public void Create(){
			if(Exists){
				throw new System.IO.IOException("ディレクトリはすでに存在します。");
			}

			MKD SendCommand = new MKD(FullPath);
			FtpClient.AddCommand(SendCommand);

			if(SendCommand.CommandError){
				switch(SendCommand.ErrorException._ResponseNumber){
					case ResponseNumbers.Code_550:
						throw new System.IO.IOException("親ディレクトリ存在しない、又はアクセス権がありません");
					case ResponseNumbers.ResponseTimeOut:
						throw new ResposeTimeOutException();
					default:
						throw SendCommand.ErrorException;
				}
			}
			// A newly made directory has no members, so the member cache is filled with empty
			// arrays and existence is set to true without listing.
			_DirectoryMember.Update(new FileInfo[0],new DirectoryInfo[0]);
			ExistsCache.Update(true);
			FtpClient.ListCacheClear(FullPath);
		}
		
		/// <summary>
		/// <MoreInfo Target="DirectoryInfo.CreateSubdirectory" />
		/// </summary>
		public DirectoryInfo CreateSubdirectory(string path){
			// Joins the relative path onto FullPath, so "/a/" and "b/c" give "/a/b/c", which the
			// constructor turns into "/a/b/c/".
			string NewpathCode = MELVALOR.IO.Path.Combine(FullPath,path);
			DirectoryInfo NewDirectory = new DirectoryInfo(FtpClient,NewpathCode);
			if(NewDirectory.Exists){
				throw new System.IO.IOException("ディレクトリはすでに存在します。");
			}

			// Creates any missing ancestors first, so "b/c" under "/a/" also makes "/a/b/" if it
			// is absent.
			NewDirectory.CreateAll();

			FtpClient.ListCacheClear(FullPath);
			return NewDirectory;
		}

		private void CreateAll(){
			DirectoryInfo ParentDirectory = Parent;

			// Recurses upward until an existing ancestor is found. Each Create then runs on the
			// way back down, parent before child.
			if(!ParentDirectory.Exists)
				ParentDirectory.CreateAll();

			FtpClient.ListCacheClear(FullPath);
			this.Create();
		}

		/// <summary>
		/// <MoreInfo Target="DirectoryInfo.Delete" />
		/// </summary>
		public void Delete(bool recursive){
			if(!Exists){
				throw new System.IO.DirectoryNotFoundException("ディレクトリ " + FullPath + " が見つかりません。");
			}

			// Files are deleted first, then each subdirectory recursively, so RMD is sent only
			// after the contents are gone. Without recursive, a 550 reply from the server becomes
			// an IOException.
			if(recursive){
				foreach(MELVALOR.IO.FileInfo SubFile in GetFiles()){
					SubFile.Delete();
				}
				foreach(DirectoryInfo SubDirectory in GetDirectories()){
					SubDirectory.Delete(true);
				}
			}

			{
				RMD SendCommand = new RMD(FullPath);
				FtpClient.AddCommand(SendCommand);

				if(SendCommand.CommandError){
					switch (SendCommand.ErrorException._ResponseNumber) {
						case ResponseNumbers.Code_550:
							throw new System.IO.IOException("ディレクトリが空でない、又はアクセス権がありません");
						case ResponseNumbers.ResponseTimeOut:
							throw new ResposeTimeOutException();
						default:
							throw SendCommand.ErrorException;
					}
				}
				ExistsCache.Update(false);
				FtpClient.ListCacheClear(FullPath);
			}
		}

		/// <summary>
		/// <MoreInfo Target="DirectoryInfo.Refresh" />
		/// </summary>
		public override void Refresh(){
			// Clears this path's listing and the member cache; the base class then invalidates
			// status and existence.
			FtpClient.ListCacheClear(FullPath);
			_DirectoryMember.Refresh();
			
			base.Refresh();
		}
	}
}
