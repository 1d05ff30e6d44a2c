/*
 * Parses FTP reply text one line per ResponseCheck call and groups lines by their three-digit code
 * into Response records. A record stays open (NoEndMessage) while its latest line had '-' after
 * the code or had no code at all. Count reports closed records, which CommandBase uses to stop
 * waiting. LastCodeNumber gives the code of the most recent line, cast to ResponseNumbers for the
 * command switches. MessageText keeps every parsed line verbatim, line ends included.
 */
using System;
namespace MELVALOR.Net.Command
{
    /// <summary>
    ///     サーバー応答コードを取得するクラスを提供します。
    /// </summary>
    internal class
    ResponseCode
    {
        /// <summary>
        /// One record per distinct code. Lines with the same code are appended to the same record.
        /// </summary>
        private class
            Response
        {
            public readonly int Code;
            /// <summary>
            /// True while more lines of this reply are expected.
            /// </summary>
            public bool NoEndMessage;
            private string _Message;
            public string Message { get { return this._Message; } }
            public Response ( int Code )
            {
                this.Code = Code;
            }
            public void AddMessage ( string Message )
            {
                // _Message starts out null, and concatenating null with a string gives that
                // string, so the first line needs no special case.
                this._Message += Message;
            }
        }

        private string _MessageText;
        private int _LastCodeNumber;

        private System.Collections.ArrayList _Messages;

        /// <summary>
        /// リクエスト数と終了していない応答数を取得します。
        /// </summary>
        public int Count
        {
            // Counts closed records only. After "220-Hi\r\n" the count is 0, and after a following
            // "220 ok\r\n" it is 1.
            get
            {
                int count = 0;
                foreach ( Response response in this._Messages )
                {
                    if ( ! response.NoEndMessage ) { count++; }
                }
                return count;
            }
        }

        /// <summary>
        /// 応答メッセージの最後を取得します。
        /// </summary>
        public string MessageText
        {
            get { return this._MessageText; }
        }

        /// <summary>
        /// 指定したコードの応答を取得します。
        /// </summary>
        public string GetMessage ( int Code )
        {
            // Returns the text of the first record with the code, without the code and the
            // character after it. Returns null when no such record exists.
            foreach ( Response response in this._Messages )
            {
                if ( response.Code == Code ) { return response.Message; }
            }
            return null;
        }

        /// <summary>
        /// 最後のコードを取得します。
        /// </summary>
        public ResponseNumbers LastCodeNumber
        {
            get
            {
                // The value is 0 until the first coded line is parsed, and again after Clear.
                return ( ResponseNumbers ) this._LastCodeNumber;
            }
        }

        /// <summary>
        /// ResponseCodeのコンストラクタです。
        /// </summary>
        public ResponseCode ()
        {
            this._Messages = new System.Collections.ArrayList ();
            this._MessageText = string.Empty;
        }

        /// <summary>
        /// ResponseCodeのコンストラクタです。応答時間切れなどの
        /// 最終コードがセット出来ます。
        /// </summary>
        public ResponseCode ( ResponseCode BaseResponse , ResponseNumbers LastCode )
        {
            // The copy shares the same list object as BaseResponse, so records added later through
            // either instance appear in both until one of them calls Clear.
            this._Messages = BaseResponse._Messages;
            this._MessageText = BaseResponse._MessageText;
            this._LastCodeNumber = ( int ) LastCode;
        }

        /// <summary>
        /// すべてのデータをクリアします。
        /// </summary>
        public void Clear ()
        {
            this._Messages = new System.Collections.ArrayList ();
            this._MessageText = string.Empty;
            this._LastCodeNumber = 0;
        }

        /// <summary>
        /// 引数の応答が存在するかチェックします。
        /// </summary>
        public bool InCodeNumber ( ResponseNumbers CodeNumber )
        {
            // Only closed records count. An open multi-line reply with the code returns false.
            foreach ( Response response in this._Messages )
            {
                if ( response.Code == ( int ) CodeNumber
                    && ! response.NoEndMessage ) { return true; }
            }
            return false;
        }

        /// <summary>
        /// 応答を完了した応答コードのみで残りを返却します。
        /// </summary>
        /// <param name="ResponseText">
        /// サーバーから受け取ったデータを指定
        /// </param>
        /// <param name="LineEndCode">
        /// 応答の文末記号を指定 "\r\n"など
        /// </param>
        public string ResponseCheck ( string ResponseText , string LineEndCode )
        {
            // Consumes at most one complete line per call and returns the rest. Text with no line
            // end is returned unchanged. For example, "150 Go\r\n226 Done\r\n" returns "226
            // Done\r\n" after the first call.
            string buffer = ResponseText;
            if ( buffer.IndexOf ( LineEndCode ) != -1 )
            {
                string linetext = buffer.Substring ( 0 , buffer.IndexOf ( LineEndCode ) + LineEndCode.Length );
                buffer = buffer.Substring ( linetext.Length );
                int code;
                bool noendmessage;
                string message;
                if ( NumberStringCheck ( linetext , 0 , 3 ) )
                {
                    code = int.Parse ( linetext.Substring ( 0 , 3 ) );
                    // A '-' after the code opens a multi-line reply. The line always ends with
                    // LineEndCode, so index 3 exists: "200\r\n" gives '\r' there.
                    noendmessage = ( '-' == linetext [ 3 ] );
                    // The code and the character after it are dropped from the message.
                    message = linetext.Substring ( 4 );
                }
                else
                {
                    // A line without a code belongs to the most recent record. At least one record
                    // must exist already, or the index is -1.
                    code = ( ( Response ) this._Messages [
                        this._Messages.Count - 1 ] ).Code;
                    noendmessage = true;
                    // A continuation line without a code is kept whole.
                    message = linetext;
                }
                Response newResponse = new Response ( code );
                // An existing record with the same code takes the line and its open or closed
                // state. This also happens when a later reply repeats a code that an earlier reply
                // already closed.
                foreach ( Response response in this._Messages )
                {
                    if ( response.Code == code )
                    {
                        response.AddMessage ( message );
                        response.NoEndMessage = noendmessage;
                        newResponse = null;
                        break;
                    }
                }
                if ( newResponse != null )
                {
                    newResponse.AddMessage ( message );
                    newResponse.NoEndMessage = noendmessage;
                    this._Messages.Add ( newResponse );
                }
                // The whole line, code and line end included, is appended to MessageText.
                this._MessageText += linetext;
                this._LastCodeNumber = code;
            }
            return buffer;
        }

        /// <summary>
        /// Returns true only if each of the length characters starting at startindex is an ASCII
        /// digit. Text that is too short returns false. For example, "22\r\n" fails at index 2.
        /// </summary>
        private bool NumberStringCheck ( string text , int startindex , int length )
        {
            for ( int i = startindex ; i < startindex + length ; i++ )
            {
                if ( text.Length <= i ) { return false; }
                char n = text [ i ];
                if ( n != '0' && n != '1' && n != '2' && n != '3' && n != '4'
                    && n != '5' && n != '6' && n != '7' && n != '8' && n != '9' )
                { return false; }
            }
            return true;
        }
    }
}
