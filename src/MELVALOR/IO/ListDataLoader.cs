/*
 * Parses Unix-style long listing text into ListData entries, one per line. Each line is split into
 * eight space-separated fields (permissions, link count, owner, group, size, month, day, and time
 * or year), and the remainder is taken as the name. Lines with fewer fields are dropped, as are
 * the "." and ".." entries.
 */
using System;
using System.Collections;
using System.Text.RegularExpressions;
using MELVALOR.Net;

namespace MELVALOR.IO
{
	/// <summary>
	/// ListCommandを解釈するクラス
	/// </summary>
	internal class ListDataLoader:IListDataLoader
	{
		/// <summary>
		/// Minutes of allowed clock difference between client and server when placing year-less
		/// dates.
		/// </summary>
		private const int DATETIME_CLIENT_ERRORVALUE = 60;

		ListData[] IListDataLoader.GetDatas(string StringData){
			ArrayList DataArray = new ArrayList();
			
			// CRLF is turned into LF first, so no line is parsed with a trailing '\r'.
			foreach(string Line in StringData.Replace("\r\n","\n").Split('\n')){
				ListData ResultData = GetData(Line);
				if(ResultData != null){
					DataArray.Add(ResultData);
				}
			}
			return (ListData[])DataArray.ToArray(typeof(ListData));
		}
		
		private ListData GetData(string StringLine){
			ListData Data = new ListData();
			string FileStatusLine = StringLine;

			string[] StringData = new string[9];
			// GetString sets FileStatusLine to null when a token reaches the end of the line. An
			// empty line, or a line with nothing after the eighth field, therefore yields null.
			for(int Count = 0;Count < 8;Count++){
				StringData[Count] = this.GetString(ref FileStatusLine);
				if(FileStatusLine == null){
					return null;
				}
			}

			StringData[8] = FileStatusLine.TrimStart();
			// For a symlink, "name -> target" is cut to the text before the space that precedes
			// the arrow.
			if(StringLine[0] == 'l'){
				StringData[8] = StringData[8].Substring(0,StringData[8].IndexOf("->")-1);
			}

			if(StringData[0][0] == 'd'){
				Data.IsDirectory = true;
			}else{
				Data.IsDirectory = false;
			}

			PermissionFlag User,Group,Other;
			// Each rwx triple becomes one octal digit, so "-rw-r--r--" gives 6, 4 and 4.
			User =	(PermissionFlag)(	((StringData[0][1] == 'r')?4:0) +
						((StringData[0][2] == 'w')?2:0) +
						((StringData[0][3] == 'x')?1:0));
			Group =	(PermissionFlag)(	((StringData[0][4] == 'r')?4:0) +
						((StringData[0][5] == 'w')?2:0) +
						((StringData[0][6] == 'x')?1:0) );
			Other =	(PermissionFlag)(	((StringData[0][7] == 'r')?4:0) +
						((StringData[0][8] == 'w')?2:0) +
						((StringData[0][9] == 'x')?1:0) );
			Data.Permission = new Permission(User,Group,Other);

			// For example, "Jan", "5" and "12:34" give "Jan 5 12:34", which matches the second
			// format. A format without a year takes the current year. A date that matches no
			// format becomes DateTime.MinValue.
			string DateString = StringData[5] + " " + StringData[6] + " " + StringData[7];
			string[] DateFormat = new string[]{	"MMM dd HH':'mm",
												"MMM d HH':'mm",
												"MMM dd yyyy",
												"MMM d yyyy"};
			try{
				Data.Date = DateTime.ParseExact(
					DateString,
					DateFormat,
					System.Globalization.DateTimeFormatInfo.InvariantInfo,
					System.Globalization.DateTimeStyles.None);
			}catch{
				Data.Date = DateTime.MinValue;
			}
			if(DateString.IndexOf(':') != -1){	//年月日が表示されていなかった場合
												//必ず最近の日付になるため、
												//一年未来の日付だった場合、一年昔に戻す作業がおこなわれる
												//LinuxOSの日付表示は、(12月 〜 今月)　(今月の次 〜 11月)
												//の2パターンでしか現在がないため可能
				if(DateTime.Now.AddMinutes(DATETIME_CLIENT_ERRORVALUE) < Data.Date){
					Data.Date = Data.Date.AddYears(-1);
				}
			}
			
			Data.Length = long.Parse(StringData[4]);
			Data.OwnerUser = StringData[2];
			Data.OwnerGroup = StringData[3];
			// Only the part after the last '/' is kept as the name.
			if(StringData[8].IndexOf('/') == -1){
				Data.Name = StringData[8];
			}else{
				Data.Name = StringData[8].Substring(StringData[8].LastIndexOf('/')+1);
			}

			if(Data.Name.Equals(".") || Data.Name.Equals(".."))
				return null;

			return Data;
		}

		private string GetString(ref string Source){
			string Result = string.Empty;
			bool FlagNotSpace = false;
			// Skips leading spaces, collects characters up to the next space, and leaves Source
			// starting at that space. Reaching the end of Source sets it to null.
			for(int Count = 0;Count<Source.Length;Count++){
				char CharData = Source[Count];
				if(FlagNotSpace){
					if(CharData != ' '){
						Result += CharData;
					}else{
						Source = Source.Substring(Count);
						return Result;
					}
				}else{
					if(CharData != ' '){
						Result +=CharData;
						FlagNotSpace = true;
					}
				}
			}
			Source = null;
			return Result;
		}
	}
}
