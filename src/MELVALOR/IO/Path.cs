using System;
using System.IO;

namespace MELVALOR.IO
{
	/// <summary>
	/// ファイルパスを表現する　（System.IO.Pathベース。対応しているのは _safe_ で記載しています）
	/// </summary>
	public class Path
	{
		/// <summary>
		/// _safe_
		/// </summary>
		public static readonly char DirectorySeparatorChar = '/';

		private Path(){

		}

		/// <summary>
		/// _safe_
		/// </summary>
		public static string Combine(string path1, string path2){
			// The local platform's separator, '\\' on Windows, is turned into DirectorySeparatorChar.
			return System.IO.Path.Combine(path1,path2).Replace(System.IO.Path.DirectorySeparatorChar,DirectorySeparatorChar);
		}

		/// <summary>
		/// _safe_
		/// </summary>
		public static String GetExtension(string path){
			return System.IO.Path.GetExtension(path);
		}

	}
}
