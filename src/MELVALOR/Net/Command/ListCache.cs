/*
 * Caches directory listings by directory path, each with the time it was stored, and treats them
 * as expired after ListValidityInterval seconds (10 by default). SaveDatas splits the text it is
 * given into blocks separated by empty lines, where the first line of each block names the
 * directory. This fits recursive listings, whose subdirectory blocks begin with the path followed
 * by a colon. GetData returns a block's body while it is still fresh and removes it once it has
 * expired. Every access to the list is made under lock(this).
 */
using System;
using System.IO;
using System.Collections;
using MELVALOR.IO;
namespace MELVALOR.Net.Command
{
    /// <summary>
    ///     LIST、NLSTのリスト情報を強制的に保持するクラスです。
    ///     このクラスを使用すると選択中のオブジェクトが変更になるまで
    ///     取得したリストを常時参照するためサーバーを毎回参照しません。
    ///     参照を行うコマンド使用時に指定をして使用します。
    /// </summary>
    internal class
    ListCache
    {
        /// <summary>
        /// One cached directory: its normalized path, the listing text below the header line, and
        /// the time of storage.
        /// </summary>
        private class
        ListData
        {
            public readonly string Path;
            public readonly string Data;
            private DateTime _DataTime;

            /// <summary>
            /// The first line is taken as the path and must be non-empty, because the checks below
            /// index into it. For example, "./sub:" loses the colon, gets the separator appended if
            /// missing, and then loses the leading '.', which leaves the separator, then "sub",
            /// then the separator.
            /// </summary>
            public ListData ( string BaseData )
            {
                StringReader reader = new StringReader ( BaseData );
                this.Path = reader.ReadLine ();
                if ( this.Path [ this.Path.Length - 1 ] == ':' )
                { this.Path = this.Path.Substring ( 0 , this.Path.Length - 1 ); }
                if ( this.Path [ Path.Length - 1 ] != MELVALOR.IO.Path.DirectorySeparatorChar )
                { this.Path += MELVALOR.IO.Path.DirectorySeparatorChar; }
                if ( this.Path [ 0 ] == '.' )
                { this.Path = this.Path.Substring ( 1 ); }
                // Each pass halves runs of slashes, so the loop repeats until the length stops
                // changing. For example, "a////b" becomes "a//b" and then "a/b".
                int checklength = -1;
                while ( checklength != this.Path.Length )
                {
                    checklength = this.Path.Length;
                    this.Path = this.Path.Replace ( "//" , "/" );
                }
                // Everything after the header line, including line breaks, becomes the cached
                // body.
                this.Data = reader.ReadToEnd ();
                reader.Close ();
                this._DataTime = DateTime.Now;
            }
            /// <summary>
            /// Fresh only strictly before the stored time plus the interval. An interval of 0 or
            /// less makes every entry stale.
            /// </summary>
            public bool ListValidity ( int ListValidityInterval )
            {
                return System.DateTime.Now <
                    this._DataTime.AddSeconds ( ListValidityInterval );
            }
        }

        private ArrayList _ListDatas;
        private int _ListValidityInterval;

        /// <summary>
        /// リストの有効期間、つまりサーバーを参照しない時間をセット又は取得します。
        /// </summary>
        public int ListValidityInterval
        {
            get { return this._ListValidityInterval; }
            set { this._ListValidityInterval = value; }
        }

        public ListCache ()
        {
            this._ListDatas = new ArrayList ();
            // Listings are served from the cache for 10 seconds unless the interval is changed.
            this._ListValidityInterval = 10;
        }

        public void Clear ()
        {
            lock ( this ) { this._ListDatas.Clear (); }
        }

        /// <summary>
        /// Appends the separator when it is missing, so "x" and "x" plus separator remove the same
        /// entry. The path must be non-empty.
        /// </summary>
        public void Clear ( string Path )
        {
            string path = Path;
            if ( path [ path.Length - 1 ] != MELVALOR.IO.Path.DirectorySeparatorChar )
            { path += MELVALOR.IO.Path.DirectorySeparatorChar; }
            lock ( this )
            {
                foreach ( ListData data in this._ListDatas )
                {
                    if ( data.Path.Equals ( path ) )
                    {
                        this._ListDatas.Remove ( data );
                        // Returning right after Remove avoids continuing a foreach over a list
                        // that has just been modified. Only the first matching entry is removed.
                        return;
                    }
                }
            }
        }

        /// <summary>
        /// Returns the body of a fresh entry. It returns null when there is no entry, or when the
        /// entry has expired, in which case the entry is removed.
        /// </summary>
        public string GetData ( string Path )
        {
            string path = Path;
            if ( path [ path.Length - 1 ] != MELVALOR.IO.Path.DirectorySeparatorChar )
            { path += MELVALOR.IO.Path.DirectorySeparatorChar; }
            lock ( this )
            {
                foreach ( ListData data in this._ListDatas )
                {
                    if ( data.Path.Equals ( path ) )
                    {
                        if ( data.ListValidity ( this._ListValidityInterval ) )
                        {
                            return data.Data;
                        }
                        else
                        {
                            // The stale entry is removed and the method returns at once, so the
                            // enumeration does not continue over the changed list.
                            this._ListDatas.Remove ( data );
                            return null;
                        }
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// The requested path is added as the header of the first block. A block is stored only
        /// when an empty line follows it. When Data ends with a line break, the added "\r\n"
        /// produces that final empty line. For example, path "/a" with "x\r\n" yields the lines
        /// "/a", "x" and "", which stores "/a" with body "x\r\n".
        /// </summary>
        public void SaveDatas ( string Data , string Path )
        {
            StringReader reader =
                new StringReader ( Path + "\r\n" + Data + "\r\n" );

            string buffer = string.Empty;
            while ( -1 != reader.Peek () )
            {
                string readLine = reader.ReadLine ();
                if ( readLine.Length == 0 )
                {
                    ListData newData = new ListData ( buffer );
                    lock ( this )
                    {
                        foreach ( ListData data in this._ListDatas )
                        {
                            // A block for an already cached path replaces the old entry. The break
                            // leaves the foreach before the modified list is enumerated further.
                            if ( data.Path.Equals ( newData.Path ) )
                            {
                                this._ListDatas.Remove ( data );
                                break;
                            }
                        }
                        this._ListDatas.Add ( newData );
                    }
                    buffer = string.Empty;
                }
                else
                {
                    // Lines are rejoined with "\r\n", so ListData can split them again with a
                    // StringReader.
                    buffer += readLine + "\r\n";
                }
            }
            reader.Close ();
        }
    }
}
