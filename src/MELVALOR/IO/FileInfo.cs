/*
 * Represents a remote file reached through an FtpClient. Existence, size, date and permission are
 * filled by one step, UpdateFileStatus, which lists the file's path and picks the entry whose name
 * matches. Results go into the base class's ExistsCache and StatusCache and are reused until their
 * interval lapses. Downloads and uploads send a TYPE command, a data connection command and RETR
 * or STOR together as one CommandPack. CopyTo, WriteTo, ReadFrom, OpenRead and OpenWrite all go
 * through GetFileData or SaveFileData.
 */
using System;
using System.IO;
using MELVALOR.IO;
using MELVALOR.Net;
using MELVALOR.Net.Command;

namespace MELVALOR.IO
{
	/// <summary>
	/// FileInfo（System.IO.FileInfoベース）
	/// </summary>
	public sealed class FileInfo:MELVALOR.IO.FileSystemInfo
	{
		/// <summary>
		/// Sent as the TYPE command before each transfer. Both constructors set it to BINARY.
		/// </summary>
		private MELVALOR.Net.TransferTypes _TransferType;
		/// <summary>
		/// 転送の形式を取得/変更します
		/// </summary>
		public MELVALOR.Net.TransferTypes TransferType{
			get {
				return _TransferType;
			}
			set {
				_TransferType = value;
			}
		}

		/// <summary>
		/// 現在のパスで指定されたファイルのサイズを取得します。
		/// </summary>
		public long Length{
			get {
				// When Exists has to list, it fills StatusCache and ExistsCache together, so
				// Length reads the size from that same listing.
				if(Exists){
					return StatusCache.Length;
				}else{
					throw new FileNotFoundException();
				}
			}
		}

		/// <summary>
		/// 現在のパスで指定されたファイルが存在するか調べます。
		/// </summary>
		public bool Exists{
			get {
				GetExistsFlag();

				return ExistsCache.Value;
			}
		}

		/// <summary>
		/// 親ディレクトリのパスを取得します。
		/// </summary>
		public string DirectoryName{
			get {
				// Keeps the trailing '/', so "/a/b.txt" gives "/a/". A path with no '/' gives an
				// empty string.
				int Index = FullPath.LastIndexOf(MELVALOR.IO.Path.DirectorySeparatorChar);
				return FullPath.Substring(0,Index + 1);
			}
		}

		/// <summary>
		/// <MoreInfo Target="FileInfo.Directory" />
		/// </summary>
		public DirectoryInfo Directory{
			get{
				// DirectoryInfo adds a trailing '/' when one is missing, so an empty DirectoryName
				// becomes "/".
				return new DirectoryInfo(FtpClient,DirectoryName);
			}
		}

		/// <summary>
		/// <MoreInfo Target="FileInfo.Name" />
		/// </summary>
		public override string Name{
			get {
				// Everything after the last '/': "/a/b.txt" gives "b.txt".
				return FullPath.Substring(FullPath.LastIndexOf(MELVALOR.IO.Path.DirectorySeparatorChar)+1);
			}
		}

		/// <summary>
		/// <MoreInfo Target="FileInfo.CreationTime" />
		/// </summary>
		public override DateTime CreationTime{
			get{
				GetStatus();
				return StatusCache.Date;
			}
		}

		/// <summary>
		/// <MoreInfo Target="FileInfo.Permission" />
		/// </summary>
		public override MELVALOR.IO.Permission Permission{
			get{
				GetStatus();
				return StatusCache.Permission;
			}
			set{
				SetPermission(value);
				Refresh();
			}
		}

		/// <summary>
		/// FileInfoクラスの新しいインスタンスを初期化します。
		/// </summary>
		/// <param name="FtpClient">FTPクライアント</param>
		/// <param name="FileName">ファイルのパス</param>
		public FileInfo(FtpClient FtpClient, string FileName):base(FtpClient){
			// No trailing separator is added, unlike DirectoryInfo. Only doubled separators are
			// collapsed, in repeated passes, because one Replace on "///" leaves "//".
			this.FullPath = FileName;
			this._TransferType = MELVALOR.Net.TransferTypes.BINARY;
			{
				string Separator = MELVALOR.IO.Path.DirectorySeparatorChar.ToString();
				string SeparatorPair = Separator + Separator;
				while(FullPath.IndexOf(SeparatorPair) != -1){
					FullPath = FullPath.Replace(SeparatorPair,Separator);
				}
			}
		}

		/// <summary>
		/// Builds an entry from a parent listing. The empty path is replaced by ParentPath plus the
		/// listed name, and existence is cached as true, so no request is needed until the caches
		/// lapse.
		/// </summary>
		internal FileInfo(FtpClient FtpClient, string ParentPath, ListData ListData):this(FtpClient,String.Empty){
			SetStatus(ListData,ParentPath);
			ExistsCache.Update(true);
			_TransferType = MELVALOR.Net.TransferTypes.BINARY;
		}

		#region GetInfo
		/// <summary>
		/// 現在のパスで指定されたファイルもしくはディレクトリが存在しているか調べます。
		/// </summary>
		private void GetExistsFlag(){
			if(ExistsCache.IsValidity){
				return;
			}

			// One listing answers both existence and status, so GetExistsFlag and GetStatus share
			// UpdateFileStatus.
			UpdateFileStatus();
		}

		/// <summary>
		/// 現在のパスで指定されたファイルの情報を取得します。
		/// </summary>
		private void GetStatus(){
			if(StatusCache.IsValidity){
				return;
			}

			UpdateFileStatus();
		}

		private void UpdateFileStatus(){
			// Lists the file's own path. The matching entry is then found by Name, because the
			// parsed entries hold bare names.
			ListCommandBase ListCommand = FtpClient.GetListCommand(FullPath);

			FtpClient.AddCommand(ListCommand);

			if(ListCommand.CommandError){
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
				// On a match both caches are filled, and SetStatus(Data) keeps FullPath. With no
				// match, only existence is cached, as false.
				if(Data.Name.Equals(Name)){
					//一致
					ExistsCache.Update(true);
					SetStatus(Data);
					return;
				}
			}

			ExistsCache.Update(false);
		}
		#endregion

		/// <summary>
		/// <MoreInfo Target="FileInfo.Delete" />
		/// </summary>
		public void Delete(){
			if(!Exists){
				throw new System.IO.FileNotFoundException("ファイル " + FullPath + " が見つかりません。",FullPath);
			}

			// DELE is sent only after the existence check, so a missing file raises
			// FileNotFoundException rather than a server error.
			DELE SendCommand = new DELE(FullPath);
			FtpClient.AddCommand(SendCommand);

			if(SendCommand.CommandError){
				ResponseNumbers err = SendCommand.ErrorException._ResponseNumber;
				if(err == ResponseNumbers.ResponseTimeOut){
					throw new ResposeTimeOutException();
				}else{
					throw SendCommand.ErrorException;
				}
			}
			// Existence is cached as false, and the client's listing for this path is cleared.
			ExistsCache.Update(false);
			FtpClient.ListCacheClear(FullPath);
		}

		/// <summary>
		/// <MoreInfo Target="FileInfo.CopyTo(destFileName,overwrite)" />
		/// </summary>
		public System.IO.FileInfo CopyTo(string destFileName, bool overwrite){
			System.IO.FileInfo WriteFileInfo = new System.IO.FileInfo(destFileName);
			// An existing destination is rejected unless overwrite is true. FileMode.Create below
			// then truncates it.
			if(WriteFileInfo.Exists && !overwrite){
				throw new System.IO.IOException();
			}
			
			using(System.IO.FileStream WriteFileStream = WriteFileInfo.Open(FileMode.Create,FileAccess.Write)){
				try{
					GetFileData(WriteFileStream);
				}catch(CommandException exp){
					WriteFileStream.Close();
					WriteFileInfo.Delete();
					throw exp;
				}

				return WriteFileInfo;
			}
		}

		/// <summary>
		/// <MoreInfo Target="FileInfo.CopyTo(destFileName)" />
		/// </summary>
		public System.IO.FileInfo CopyTo(string destFileName){
			return this.CopyTo(destFileName,false);
		}
		
		/// <summary>
		/// 指定したファイルに読み取り専用でアクセスするFileStreamオブジェクトを作成します。
		/// </summary>
		public FileStream OpenRead(){
			// The whole file is downloaded into memory before the stream is returned. The
			// FileStream constructor rewinds it to position 0 for reading.
			System.IO.MemoryStream Stream = new System.IO.MemoryStream();
			GetFileData(Stream);

			return new FileStream(Stream);
		}

		/// <summary>
		/// <MoreInfo Target="FileInfo.OpenWrite" />
		/// </summary>
		public FileStream OpenWrite(){
			// Nothing is sent here. The buffered bytes are uploaded through SaveFileData when the
			// stream is closed.
			return new FileStream(this);
		}

		/// <summary>
		/// 任意のストリーム内にデータを書き込みます。
		/// </summary>
		/// <param name="WriteStream">書き込み先ストリーム</param>
		public void WriteTo(System.IO.Stream WriteStream){
			// Fails before any request is made when the target stream can't be written.
			if(!WriteStream.CanWrite){
				throw new System.NotSupportedException();
			}
			GetFileData(WriteStream);
		}

		/// <summary>
		/// 指定したファイルにデータを書き込みます
		/// </summary>
		/// <param name="path">書き込み先ファイルのパス</param>
		public void WriteTo(string path){
			System.IO.FileInfo WriteFile = new System.IO.FileInfo(path);
			
			// FileMode.Create truncates an existing file, so no old bytes stay after the new ones.
			System.IO.Stream WriteStream = WriteFile.Open(FileMode.Create,FileAccess.Write);
			try{
				this.WriteTo(WriteStream);
			}finally{
				WriteStream.Close();
			}
		}

		/// <summary>
		/// 任意のストリーム内データを送信します。
		/// </summary>
		/// <param name="ReadStream">送信のストリーム</param>
		public void ReadFrom(System.IO.Stream ReadStream){
			if(!ReadStream.CanRead){
				throw new System.NotSupportedException();
			}
			SaveFileData(ReadStream);
		}

		/// <summary>
		/// 指定したファイルからデータを送信します
		/// </summary>
		/// <param name="path">送信するファイル</param>
		public void ReadFrom(string path){
			System.IO.FileInfo ReadFile = new System.IO.FileInfo(path);
			// A missing local file throws, and nothing is uploaded.
			if(ReadFile.Exists){
				System.IO.Stream ReadStream = ReadFile.OpenRead();
				try{
					this.ReadFrom(ReadStream);
				}finally{
					ReadStream.Close();
				}
			}else{
				throw new System.IO.FileNotFoundException("ファイル " + path + " が見つかりません。",path);
			}
		}

		//ファイル情報ベースから、ファイルを取得
		private void GetFileData(System.IO.Stream WriteStream){
			// TYPE, the connection command and RETR go to the client as one CommandPack, with
			// WriteStream given to RETR as the destination of the file's bytes.
			TYPE SendTypeCommand = new TYPE(this._TransferType);
			ConnectionCommandBase ConnectionCommand = FtpClient.GetConnectionCommand();
			RETR SendCommand = new RETR(ConnectionCommand,FullPath,WriteStream);
			CommandPack SendPack = new CommandPack(SendTypeCommand,ConnectionCommand,SendCommand);
			FtpClient.AddCommand(SendPack);

			if(SendPack.CommandError){				
				switch (SendPack.ErrorException._ResponseNumber) {
					case ResponseNumbers.ResponseTimeOut:
						throw new ResposeTimeOutException();
					case ResponseNumbers.ActivePortOpenError:
						throw new ActivePortOpenException();
					case ResponseNumbers.DataConnectionError:
						throw new ServerConnectException();
					default:
						throw SendPack.ErrorException;
				}
			}
		}

		internal void SaveFileData(System.IO.Stream Stream){
			TYPE SendTypeCommand = new TYPE(this._TransferType);
			ConnectionCommandBase ConnectionCommand = FtpClient.GetConnectionCommand();
			// Same pack as GetFileData, but STOR is given Stream as the source of the upload.
			STOR SendCommand = new STOR(ConnectionCommand,FullPath,Stream);
			CommandPack SendPack = new CommandPack(SendTypeCommand,ConnectionCommand,SendCommand);
			FtpClient.AddCommand(SendPack);
			
			if(SendPack.CommandError){	
				switch (SendPack.ErrorException._ResponseNumber) {
					case ResponseNumbers.ResponseTimeOut:
						throw new ResposeTimeOutException();
					case ResponseNumbers.ActivePortOpenError:
						throw new ActivePortOpenException();
					case ResponseNumbers.DataConnectionError:
						throw new ServerConnectException();
					default:
						throw SendPack.ErrorException;
				}
			}
			// Clears the client's listing for this path, so a later listing of it is fetched anew.
			FtpClient.ListCacheClear(FullPath);
		}
	}
}
