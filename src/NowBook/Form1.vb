' Builds a "now reading" badge for one book from settings in NowBook.ini in the working directory,
' then publishes it by FTP. A send writes a small HTML page that redirects at once to a store link
' for the configured book and uploads it. When an ISBN is set it also downloads the cover image.
' It then redraws the badge PNG over a base image with title, author, date, star rating and cover,
' saves it and uploads it to the same remote directory. Every setting goes through the two
' kernel32 INI wrappers. The FTP client is kept in a field between sends and dropped by the
' settings buttons, by closing the form and by any send error.
Option Strict Off
Imports System.Runtime.InteropServices
Imports MELVALOR.Net
Imports System.IO
Imports System.Net
Imports System.Drawing.Imaging
Public Class Form1

    Public Sub New()
        MyBase.New()

        'この呼び出しは Windows フォーム デザイナで必要です。
        InitializeComponent()

        'InitializeComponent() 呼び出しの後で初期化を追加します。

    End Sub

#Region " 変数 "
    Private Declare Sub Sleep Lib "kernel32" Alias "Sleep" (ByVal dwMilliseconds As Long)

    '設定読み込み
    Public Declare Function GetPrivateProfileString Lib "kernel32" Alias _
        "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As System.Text.StringBuilder, ByVal nSize As UInt32, ByVal lpFileName As String) As UInt32
    '設定書き込み
    Public Declare Function WritePrivateProfileString Lib "kernel32" Alias _
    "WritePrivateProfileStringA" (<MarshalAs(UnmanagedType.LPStr)> ByVal lpApplicationName As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpKeyName As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpString As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpFileName As String) As Integer
    'FTPを使うためのオブジェクト
    Private FtpClient As FtpClient
    'カレントディレクトリ
    Private CurrentDirectory As MELVALOR.IO.DirectoryInfo
    ''' <summary>
    ''' Local and remote base names of the badge PNG and the redirect HTML page. Load, each send and
    ''' (for the HTML name only) a picture click read them again, so edits made in a settings dialog
    ''' take effect without a restart.
    ''' </summary>
    Public PngNameText, HtmlNameText As String
#End Region

#Region "フォームロード"
    ''' <summary>
    ''' Reads the output file names and draws the empty badge so the picture box shows the base
    ''' image before any send. OnLoad has already placed the window, because its MyBase.OnLoad call
    ''' is what raises this event.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        '初期設定
        HtmlNameText = GetINIValue("FTP", "HtmlName", "nr.html", ".\NowBook.ini")
        PngNameText = GetINIValue("FTP", "PNGName", "nr.png", ".\NowBook.ini")
        DrawPngPicture("", "", "", "", False, 0)
    End Sub
#End Region

#Region "フォームクローズ()"
    ''' <summary>
    ''' Clears the kept FTP client once the form has closed, showing a status text meanwhile. Errors
    ''' jump to the empty handler, so closing never raises from here.
    ''' </summary>
    Private Sub Form1_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        On Error GoTo ErrHandle
        If FtpClient IsNot Nothing Then
            'ステータスラベルに接続中と表示
            Me.StatusLabel.Text = "FTP終了処理中..."

            '接続のオブジェクトを開放
            FtpClient = Nothing

            Me.StatusLabel.Text = ""
        End If
        Exit Sub
ErrHandle:
    End Sub
#End Region

#Region "送信ボタン"
    ''' <summary>
    ''' Runs one send: settings, redirect page, HTML upload, cover download, badge drawing and PNG
    ''' upload, in that order. Any runtime error from here on lands in ChkError, as do the explicit
    ''' GoTo jumps, so the button is enabled again on every path.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        On Error GoTo ChkError
        'START -------
        Me.Button1.Enabled = False

        ' The associate tag for the link. An empty value, or the random draw below, puts the
        ' placeholder tag in the link instead.
        Dim AssociateText As String = GetINIValue("Amazon", "AssociateID", "YOUR_ASSOCIATE_ID", ".\NowBook.ini")

        'FTP接続先
        Dim FTPHost As String = GetINIValue("FTP", "Server", "", ".\NowBook.ini")
        Dim FTPUserID As String = GetINIValue("FTP", "UserName", "", ".\NowBook.ini")
        Dim FTPPassword As String = GetINIValue("FTP", "Password", "", ".\NowBook.ini")
        Dim FTPPath As String = GetINIValue("FTP", "Path", "", ".\NowBook.ini")

        ' Read again rather than taken from the fields, since a settings dialog may have changed
        ' them after load.
        HtmlNameText = GetINIValue("FTP", "HtmlName", "nr.html", ".\NowBook.ini")
        PngNameText = GetINIValue("FTP", "PNGName", "nr.png", ".\NowBook.ini")

        ' Without a host or user name there is nothing to connect to. The send stops here, before
        ' any file is written, and shows the FTP error status.
        If (FTPHost = "") Or (FTPUserID = "") Then
            GoTo ChkError
        End If

        '日付
        Dim ArtworkFlg As Boolean
        Dim ArtworkFmt As Long
        Dim NowTime As Date = Now
        Dim ArtistText As String = GetINIValue("Book", "Artist", "", ".\NowBook.ini")
        Dim TitleText As String = GetINIValue("Book", "Title", "", ".\NowBook.ini")
        Dim ISBNText As String = GetINIValue("Book", "ISBN", "", ".\NowBook.ini")
        '読本評価
        Dim RateStr As String = GetINIValue("Book", "MyRate", "0", ".\NowBook.ini")
        Dim Rate As Long
        Dim DisplayRate As Long
        ' Only a numeric MyRate from 0 to 5 shows stars. For example "3" gives three, while "7"
        ' and "abc" give none. "3.6" passes IsNumeric and CLng rounds it to 4.
        If IsNumeric(RateStr) = True Then
            Rate = CLng(RateStr)
            If (Rate >= 0) And (Rate <= 5) Then
                DisplayRate = Rate
            Else
                DisplayRate = 0
            End If
        Else
            DisplayRate = 0
        End If
        ' A raw "&" would start a new query parameter in the search URL, so it is turned into a
        ' space. A '"' would end the page's content attribute and a "#" the URL, so both are
        ' percent-encoded. The unreplaced text is still what gets drawn on the badge.
        Dim ArtistKeyword As String = Replace(Replace(Replace(ArtistText, "&", " "), """", "%22"), "#", "%23")
        Dim TitleKeyword As String = Replace(Replace(Replace(TitleText, "&", " "), """", "%22"), "#", "%23")
        Dim RateString As String
        ' One filled star per rating point. Zero gives an empty string, which DrawPngPicture then
        ' skips drawing.
        If DisplayRate = 0 Then
            RateString = ""
        ElseIf DisplayRate = 1 Then
            RateString = "★"
        ElseIf DisplayRate = 2 Then
            RateString = "★★"
        ElseIf DisplayRate = 3 Then
            RateString = "★★★"
        ElseIf DisplayRate = 4 Then
            RateString = "★★★★"
        Else
            RateString = "★★★★★"
        End If

        Dim Vcontent, VURL, VContentAfter, fullcontent As String
        ' The meta refresh with delay 0 sends the browser straight to VURL. VContentAfter closes
        ' that attribute and adds no-cache headers, so a stale redirect is not reused after the
        ' next upload.
        Vcontent = "<html><head><meta http-equiv=""Refresh"" content=""0;URL="

        Dim VRandom As New Random()
        ' Random.Next(1, 10) returns 1 to 9, so the VRandomInt < 2 branches below fire only for 1.
        ' That is about one send in nine, and those sends use the placeholder tag instead of the
        ' configured associate ID.
        Dim VRandomInt As Integer = VRandom.Next(1, 10)
        ' With an ISBN the link goes to that product page. Without one it becomes a keyword search
        ' built from title and author.
        If ISBNText <> "" Then
            VURL = "http://www.amazon.co.jp/exec/obidos/ASIN/"

            VURL &= ISBNText & "/"

            If AssociateText = "" Then
                VURL &= "YOUR_ASSOCIATE_ID/ref=nosim/"
            ElseIf VRandomInt < 2 Then
                VURL &= "YOUR_ASSOCIATE_ID/ref=nosim/"
            Else
                VURL &= AssociateText & "/" & "ref=nosim/"
            End If
        Else
            If AssociateText = "" Then
                VURL = "http://www.amazon.co.jp/exec/obidos/external-search/249-6679250-2772366?tag=YOUR_ASSOCIATE_ID&mode=books-jp&encoding-string-jp=日本語&keyword="
            ElseIf VRandomInt < 2 Then
                VURL = "http://www.amazon.co.jp/exec/obidos/external-search/249-6679250-2772366?tag=YOUR_ASSOCIATE_ID&mode=books-jp&encoding-string-jp=日本語&keyword="
            Else
                VURL = "http://www.amazon.co.jp/exec/obidos/external-search/249-6679250-2772366?tag=" & AssociateText & "&mode=books-jp&encoding-string-jp=日本語&keyword="
            End If
            ' Title comes first, then author after an encoded space: title "Foo" and author "Bar"
            ' append "Foo%20Bar". Only one of them appends just that one, and with neither the
            ' keyword stays empty.
            If TitleKeyword <> "" Then
                VURL &= TitleKeyword
                If ArtistKeyword <> "" Then
                    VURL &= "%20" + ArtistKeyword
                End If
            Else
                If ArtistKeyword <> "" Then
                    VURL &= ArtistKeyword
                End If
            End If

        End If

        Me.StatusLabel.Text = "HTML Creating..."

        VContentAfter = """><meta http-equiv=""Pragma"" content=""no-cache""><meta http-equiv=""Cache-Control"" content=""no-cache""><meta http-equiv=""Expires"" content=""Thu, 01 Dec 1994 16:00:00 GMT""></head></html>"

        fullcontent = Vcontent & VURL & VContentAfter


        Dim HtmlWriter As StreamWriter
        ' The page is written in Shift_JIS to the working directory. Because append is False, an
        ' earlier copy is overwritten. It is closed before the upload so its content is on disk
        ' when the upload reads the file.
        HtmlWriter = New StreamWriter(".\" & HtmlNameText, False, System.Text.Encoding.GetEncoding("Shift_JIS"))
        HtmlWriter.WriteLine(fullcontent)
        HtmlWriter.Close()

        Me.StatusLabel.Text = "HTML Uploading..."
        ' Reuses the client from an earlier send and reconnects it only if it has dropped.
        ' Otherwise it builds a new client from the settings just read, connecting on port 21 in
        ' extended passive mode. A failed Connect goes to ChkError.
        If FtpClient Is Nothing Then
            On Error GoTo ChkError
            'ログオンオブジェクトを作る。
            Dim FtpLogon As BasicFtpLogon = New BasicFtpLogon(FTPUserID, FTPPassword)
            ' Only the first resolved address of the host is tried.
            Dim FtpIpAddress As IPAddress = System.Net.Dns.Resolve(FTPHost).AddressList(0)
            'FTPクライアントを作る。
            FtpClient = New MELVALOR.Net.FtpClient(FtpLogon, FtpIpAddress, 21)
            FtpClient.ConnectionMode = ConnectionModes.ExtendedPassive
            If FtpClient.Connect = False Then
                'サーバーに接続させる。
                GoTo ChkError
            End If
        ElseIf FtpClient.Connected = False Then
            If FtpClient.Connect = False Then
                'サーバーに接続させる。
                GoTo ChkError
            End If
        End If
        'カレントディレクトリを変更
        CurrentDirectory = New MELVALOR.IO.DirectoryInfo(FtpClient, FTPPath)

        'アップロード開始
        'ファイル名を取得
        Dim vUploadFName As New IO.FileInfo(".\" & HtmlNameText)

        'アップロードできるかチェック
        Dim vFullPath As String = CurrentDirectory.FullName & vUploadFName.Name
        ' ReadFrom is given the full local path of the HTML file; this is the step that moves the
        ' page to the server.
        Dim FtpFileInfo As New MELVALOR.IO.FileInfo(CurrentDirectory.FtpClient, vFullPath)

        '読み込み開始
        FtpFileInfo.ReadFrom(vUploadFName.FullName)

        'アートワーク取得
        If ISBNText <> "" Then
            Dim wc As System.Net.WebClient = New WebClient
            ' FileInfo.Delete does nothing when the file is absent. Removing an earlier cover
            ' first means File.Exists below only sees a file downloaded for this ISBN.
            Dim delInfo As New IO.FileInfo(".\" & "__ab.jpg")
            delInfo.Delete()
            wc.DownloadFile("http://images-jp.amazon.com/images/P/" & ISBNText & ".09.LZZZZZZZ.jpg", ".\" & "__ab.jpg")
            If System.IO.File.Exists(".\" & "__ab.jpg") Then
                ' The cover is opened only to read its size and is disposed at once. This releases
                ' the file so the second download can overwrite it. A result of at most one pixel
                ' each way counts as no cover, and the alternative image name is fetched into the
                ' same file.
                Dim img As Image = Image.FromFile(IO.Path.GetFullPath(".\" & "__ab.jpg"))
                Dim imgW As Long = img.Width
                Dim imgH As Long = img.Height
                img.Dispose()
                If imgW <= 1 And imgH <= 1 Then
                    wc.DownloadFile("http://images-jp.amazon.com/images/P/" & ISBNText & ".09._PE_SCMZZZZZZZ_.jpg", ".\" & "__ab.jpg")
                End If
            End If

            ' Artwork is requested even when the download produced no file. DrawPngPicture then
            ' finds no file and simply draws no cover. Format 1 selects the .jpg file.
            ArtworkFlg = True
            ArtworkFmt = 1
        Else
            ArtworkFlg = False
        End If

        '書き込み
        DrawPngPicture(TitleText, ArtistText, Format(NowTime, "MM/dd, yyyy"), RateString, ArtworkFlg, ArtworkFmt)
        'PNG
        If PngNameText <> "" Then
            'アップロード開始
            PictureBox1.Image.Save(IO.Path.GetFullPath(".\" & PngNameText), ImageFormat.Png)
            'ファイル名を取得
            Dim vUploadPName As New IO.FileInfo(".\" & PngNameText)

            'アップロードできるかチェック
            Dim vFullPPath As String = CurrentDirectory.FullName & vUploadPName.Name

            Dim FtpFileInfo2 As New MELVALOR.IO.FileInfo(CurrentDirectory.FtpClient, vFullPPath)

            '読み込み開始
            FtpFileInfo2.ReadFrom(vUploadPName.FullName)
        End If
        Me.StatusLabel.Text = "Upload Success."

        'END
        Me.Button1.Enabled = True
        Exit Sub
' Reached by the explicit jumps above and, through On Error, by any exception in the send,
' including file writing, download and drawing failures. All of them show the same FTP error text.
ChkError:
        Me.StatusLabel.Text = "ftp接続エラー"
        If FtpClient Is Nothing = False Then
            '接続のオブジェクトを開放
            FtpClient = Nothing
        End If
        DrawPngPicture("", "", "", "", False, 0)
        Me.Button1.Enabled = True
        Exit Sub
    End Sub
#End Region

#Region "環境設定ボタン"
    ''' <summary>
    ''' Drops the FTP client before the settings dialog, so the next send connects afresh with
    ''' possibly changed server settings. It then redraws the empty badge so layout changes show at
    ''' once.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        On Error GoTo ErrHandle
        '設定画面の呼び出し'設定窓を表示
        Me.StatusLabel.Text = ""

        If FtpClient Is Nothing = False Then
            '接続中なら
            'ステータスラベルに接続中と表示
            Me.StatusLabel.Text = "FTP終了処理中..."

            '接続のオブジェクトを開放
            FtpClient = Nothing


            Me.StatusLabel.Text = ""
        End If

        Dim NewForm As New Form2()
        NewForm.ShowDialog(Me)
        NewForm.Dispose()

        DrawPngPicture("", "", "", "", False, 0)
        Exit Sub
ErrHandle:
    End Sub
#End Region

#Region "INIファイルから値を取得  ※kernelより直接読み込み"
    ''' <summary>
    ''' Reads one key through the ANSI variant of GetPrivateProfileString into a 256-character
    ''' buffer. A missing key or file yields Def. Longer values come back cut to fit the buffer with
    ''' its terminator.
    ''' </summary>
    Public Function GetINIValue(ByVal Section As String, _
    ByVal KEY As String, ByVal [Def] As String, _
    ByVal ININame As String) As String
        Dim StrBuff As New System.Text.StringBuilder(256)
        GetPrivateProfileString(Section, _
            KEY, [Def], StrBuff, Convert.ToUInt32(StrBuff.Capacity), ININame)
        Return StrBuff.ToString()
    End Function
#End Region

#Region "PNG変換"
    ''' <summary>
    ''' Starts from a fresh load of the base image on every call, so text from an earlier send never
    ''' piles up. Each text item is drawn only when its value is non-empty and its Disp key is 1. It
    ''' is cut to its Max byte count when that is above 0, and with Shadow 1 it is drawn twice. If
    ''' the base file does not exist nothing is drawn and the previous image stays. The result is
    ''' True in every case.
    ''' </summary>
    Private Function DrawPngPicture(ByVal Titlename As String, ByVal artistname As String, _
        ByVal Datename As String, ByVal ratename As String, ByVal artflg As Boolean, ByVal artfmt As Long) As Boolean

        'ベース画像
        Dim PngBase As String = GetINIValue("PNG", "PNGFName", ".\basemini_g.png", ".\NowBook.ini")

        '書き込み設定
        Dim TitleShadow As String = GetINIValue("PNG", "TitleShadow", "0", ".\NowBook.ini")
        ' CLng and CSng convert these keys, so each must hold a number or the call raises.
        Dim TitleX As Long = CLng(GetINIValue("PNG", "TitleX", "40", ".\NowBook.ini"))
        Dim TitleY As Long = CLng(GetINIValue("PNG", "TitleY", "9", ".\NowBook.ini"))
        Dim TitleMaxBytes As Long = CLng(GetINIValue("PNG", "TitleMax", "22", ".\NowBook.ini"))
        Dim TitleDisp As Long = CLng(GetINIValue("PNG", "TitleDisp", "1", ".\NowBook.ini"))

        Dim DateShadow As String = GetINIValue("PNG", "DateShadow", "1", ".\NowBook.ini")
        Dim DateX As Long = CLng(GetINIValue("PNG", "DateX", "107", ".\NowBook.ini"))
        Dim DateY As Long = CLng(GetINIValue("PNG", "DateY", "47", ".\NowBook.ini"))
        Dim DateMaxBytes As Long = CLng(GetINIValue("PNG", "DateMax", "11", ".\NowBook.ini"))
        Dim DateDisp As Long = CLng(GetINIValue("PNG", "DateDisp", "1", ".\NowBook.ini"))

        Dim ArtistShadow As String = GetINIValue("PNG", "ArtistShadow", "0", ".\NowBook.ini")
        Dim ArtistX As Long = CLng(GetINIValue("PNG", "ArtistX", "47", ".\NowBook.ini"))
        Dim ArtistY As Long = CLng(GetINIValue("PNG", "ArtistY", "26", ".\NowBook.ini"))
        Dim ArtistMaxBytes As Long = CLng(GetINIValue("PNG", "ArtistMax", "18", ".\NowBook.ini"))
        Dim ArtistDisp As Long = CLng(GetINIValue("PNG", "ArtistDisp", "1", ".\NowBook.ini"))

        Dim RateX As Long = CLng(GetINIValue("PNG", "RateX", "53", ".\NowBook.ini"))
        Dim RateY As Long = CLng(GetINIValue("PNG", "RateY", "47", ".\NowBook.ini"))
        ' RateMax defaults to 0, so the star string is never cut unless a limit is configured.
        Dim RateMaxBytes As Long = CLng(GetINIValue("PNG", "RateMax", "0", ".\NowBook.ini"))
        Dim RateDisp As Long = CLng(GetINIValue("PNG", "RateDisp", "1", ".\NowBook.ini"))
        Dim RateShadow As String = GetINIValue("PNG", "RateShadow", "0", ".\NowBook.ini")

        Dim TitleFontName As String = GetINIValue("PNG", "TitleFontName", "MS UI Gothic", ".\NowBook.ini")
        Dim TitleFontSize As Single = CSng(GetINIValue("PNG", "TitleFontSize", "12", ".\NowBook.ini"))

        Dim TitleFontColorStr As String = GetINIValue("PNG", "TitleFontColor", "Gray", ".\NowBook.ini")
        ' FromHtml accepts colour names such as Gray as well as #RRGGBB values, as the defaults
        ' show.
        Dim TitlecolorObj As System.Drawing.Color = System.Drawing.ColorTranslator.FromHtml(TitleFontColorStr)

        Dim DateFontName As String = GetINIValue("PNG", "DateFontName", "MS UI Gothic", ".\NowBook.ini")
        Dim DateFontSize As Single = CSng(GetINIValue("PNG", "DateFontSize", "11", ".\NowBook.ini"))

        Dim DateFontColorStr As String = GetINIValue("PNG", "DateFontColor", "#FFFFFF", ".\NowBook.ini")
        Dim DatecolorObj As System.Drawing.Color = System.Drawing.ColorTranslator.FromHtml(DateFontColorStr)

        Dim ArtistFontName As String = GetINIValue("PNG", "ArtistFontName", "MS UI Gothic", ".\NowBook.ini")
        Dim ArtistFontSize As Single = CSng(GetINIValue("PNG", "ArtistFontSize", "11", ".\NowBook.ini"))

        Dim ArtistFontColorStr As String = GetINIValue("PNG", "ArtistFontColor", "Green", ".\NowBook.ini")
        Dim ArtistcolorObj As System.Drawing.Color = System.Drawing.ColorTranslator.FromHtml(ArtistFontColorStr)

        Dim RateFontName As String = GetINIValue("PNG", "RateFontName", "MS UI Gothic", ".\NowBook.ini")
        Dim RateFontSize As Single = CSng(GetINIValue("PNG", "RateFontSize", "8", ".\NowBook.ini"))

        Dim RateFontColorStr As String = GetINIValue("PNG", "RateFontColor", "Green", ".\NowBook.ini")
        Dim RatecolorObj As System.Drawing.Color = System.Drawing.ColorTranslator.FromHtml(RateFontColorStr)

        If System.IO.File.Exists(PngBase) Then
            PictureBox1.Image = Drawing.Bitmap.FromFile(IO.Path.GetFullPath(PngBase))
            Dim g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(PictureBox1.Image)
            If (Titlename <> "") And TitleDisp = 1 Then
                Dim myFont As System.Drawing.Font = New System.Drawing.Font(TitleFontName, TitleFontSize)
                Dim myBrush As New SolidBrush(TitlecolorObj)
                If TitleMaxBytes > 0 Then
                    Titlename = LeftB(Titlename, TitleMaxBytes)
                End If
                ' With Option Strict Off the string setting is compared with 1 numerically, so "1"
                ' turns the shadow on. The black pass goes at the set position and the coloured
                ' pass one pixel right and down.
                If TitleShadow = 1 Then
                    g.DrawString(Titlename, myFont, System.Drawing.Brushes.Black, TitleX, TitleY)
                    g.DrawString(Titlename, myFont, myBrush, TitleX + 1, TitleY + 1)
                Else
                    g.DrawString(Titlename, myFont, myBrush, TitleX, TitleY)
                End If
                myFont.Dispose()
                myBrush.Dispose()
            End If
            If (artistname <> "") And ArtistDisp = 1 Then
                Dim myFont2 As System.Drawing.Font = New System.Drawing.Font(ArtistFontName, ArtistFontSize)
                Dim myBrush2 As New SolidBrush(ArtistcolorObj)
                If ArtistMaxBytes > 0 Then
                    artistname = LeftB(artistname, ArtistMaxBytes)
                End If
                If ArtistShadow = 1 Then
                    g.DrawString(artistname, myFont2, System.Drawing.Brushes.Black, ArtistX, ArtistY)
                    g.DrawString(artistname, myFont2, myBrush2, ArtistX + 1, ArtistY + 1)
                Else
                    g.DrawString(artistname, myFont2, myBrush2, ArtistX, ArtistY)
                End If
                myFont2.Dispose()
                myBrush2.Dispose()
            End If
            If (Datename <> "") And DateDisp = 1 Then
                Dim myFont3 As System.Drawing.Font = New System.Drawing.Font(DateFontName, DateFontSize)
                Dim myBrush3 As New SolidBrush(DatecolorObj)
                If DateMaxBytes > 0 Then
                    Datename = LeftB(Datename, DateMaxBytes)
                End If
                If DateShadow = 1 Then
                    g.DrawString(Datename, myFont3, System.Drawing.Brushes.Black, DateX, DateY)
                    g.DrawString(Datename, myFont3, myBrush3, DateX + 1, DateY + 1)
                Else
                    g.DrawString(Datename, myFont3, myBrush3, DateX, DateY)
                End If
                myFont3.Dispose()
                myBrush3.Dispose()
            End If
            If (ratename <> "") And RateDisp = 1 Then
                Dim myFont4 As System.Drawing.Font = New System.Drawing.Font(RateFontName, RateFontSize)
                Dim myBrush4 As New SolidBrush(RatecolorObj)
                If RateMaxBytes > 0 Then
                    ratename = LeftB(ratename, RateMaxBytes)
                End If
                If RateShadow = 1 Then
                    g.DrawString(ratename, myFont4, System.Drawing.Brushes.Black, RateX, RateY)
                    g.DrawString(ratename, myFont4, myBrush4, RateX + 1, RateY + 1)
                Else
                    g.DrawString(ratename, myFont4, myBrush4, RateX, RateY)
                End If
                myFont4.Dispose()
                myBrush4.Dispose()
            End If
            ' Artwork settings are read only when a cover is requested. artfmt picks the local
            ' file by extension: 0 .bmp, 1 .jpg, 2 .png; any other value draws no cover.
            If artflg = True Then
                'アートワーク
                Dim ArtworkDisp As Long = CLng(GetINIValue("PNG", "ArtworkDisp", "1", ".\NowBook.ini"))
                If ArtworkDisp = 1 Then
                    Dim ArtX As Long = CLng(GetINIValue("PNG", "ArtworkX", "6", ".\NowBook.ini"))
                    Dim ArtY As Long = CLng(GetINIValue("PNG", "ArtworkY", "5", ".\NowBook.ini"))
                    Dim ArtWidth As Long = CLng(GetINIValue("PNG", "ArtworkWidth", "30", ".\NowBook.ini"))
                    Dim ArtHeight As Long = CLng(GetINIValue("PNG", "ArtworkHeight", "0", ".\NowBook.ini"))
                    Select Case artfmt
                        Case 0
                            Dim vImagepath0 As String = ".\" + "__ab.bmp"
                            If System.IO.File.Exists(vImagepath0) Then
                                Dim img As Image = Image.FromFile(IO.Path.GetFullPath(vImagepath0))
                                ' Size rule shared by all three cases. Both values 0 give a fixed
                                ' 32×32. If only one is 0, it is computed from the other to keep
                                ' the image's aspect ratio. With the defaults, width 30 and height
                                ' 0, a 120×160 cover gets height 160*30/120 = 40; the division is
                                ' floating point and the Long assignment rounds it.
                                If ArtWidth = 0 And ArtHeight = 0 Then
                                    ArtWidth = 32
                                    ArtHeight = 32
                                ElseIf ArtWidth = 0 Then
                                    ArtWidth = img.Width * ArtHeight / img.Height
                                ElseIf ArtHeight = 0 Then
                                    ArtHeight = img.Height * ArtWidth / img.Width
                                End If
                                g.DrawImage(img, ArtX, ArtY, ArtWidth, ArtHeight)
                                img.Dispose()
                            End If
                        Case 1
                            Dim vImagepath0 As String = ".\" + "__ab.jpg"
                            If System.IO.File.Exists(vImagepath0) Then
                                Dim img As Image = Image.FromFile(IO.Path.GetFullPath(vImagepath0))
                                If ArtWidth = 0 And ArtHeight = 0 Then
                                    ArtWidth = 32
                                    ArtHeight = 32
                                ElseIf ArtWidth = 0 Then
                                    ArtWidth = img.Width * ArtHeight / img.Height
                                ElseIf ArtHeight = 0 Then
                                    ArtHeight = img.Height * ArtWidth / img.Width
                                End If
                                g.DrawImage(img, ArtX, ArtY, ArtWidth, ArtHeight)
                                img.Dispose()
                            End If
                        Case 2
                            Dim vImagepath0 As String = ".\" + "__ab.png"
                            If System.IO.File.Exists(vImagepath0) Then
                                Dim img As Image = Image.FromFile(IO.Path.GetFullPath(vImagepath0))
                                If ArtWidth = 0 And ArtHeight = 0 Then
                                    ArtWidth = 32
                                    ArtHeight = 32
                                ElseIf ArtWidth = 0 Then
                                    ArtWidth = img.Width * ArtHeight / img.Height
                                ElseIf ArtHeight = 0 Then
                                    ArtHeight = img.Height * ArtWidth / img.Width
                                End If
                                g.DrawImage(img, ArtX, ArtY, ArtWidth, ArtHeight)
                                img.Dispose()
                            End If
                    End Select
                End If
            End If

            ' Once the Graphics is released, invalidating makes the picture box repaint with the
            ' new drawing.
            g.Dispose()
            PictureBox1.Invalidate()
        End If
        Return True
    End Function
#End Region

#Region "左から指定文字まで切り取る"
    ''' <summary>
    ''' Cuts str to at most leng bytes as counted by LenB, keeping whole characters. It appends "…"
    ''' when anything was cut, and the ellipsis does not count against the limit. The prefix grows
    ''' one character at a time until it exceeds leng, then one character fewer is kept. Example:
    ''' leng 22 and 15 full-width characters (30 bytes) first exceed at 12 characters (24 bytes), so
    ''' 11 characters plus "…" come back. With leng 5, "abcdefg" becomes "abcde…".
    ''' </summary>
    Private Shared Function LeftB(ByVal str As String, ByVal leng As Long) As String
        Dim tmp As String
        Dim i As Long

        If leng >= LenB(str) Then
            Return str
        End If
        Dim result As Long
        Do
            tmp = Strings.Left(str, CInt(i))
            If (LenB(tmp) > leng) Then
                If i > 0 Then
                    result = i - 1
                    LeftB = Strings.Left(str, CInt(result)) & "…"
                    Exit Do
                Else
                    LeftB = ""
                    Exit Do
                End If
            End If
            i = i + 1
        Loop
    End Function
#End Region

#Region "バイト数測定"
    ''' <summary>
    ''' Counts bytes in code page 932, where ASCII letters and digits take one byte and full-width
    ''' characters such as ★ take two; "★★★" is 6 bytes.
    ''' </summary>
    Private Shared Function LenB(ByVal str As String) As Integer
        Return System.Text.Encoding.GetEncoding(932).GetByteCount(str)
    End Function
#End Region

    ''' <summary>
    ''' Opens the local copy of the redirect page written by the last send. The name is read again
    ''' first, since settings may have changed.
    ''' </summary>
    Private Sub PictureBox1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox1.Click
        HtmlNameText = GetINIValue("FTP", "HtmlName", "nr.html", ".\NowBook.ini")
        ' Mono's shell open tries to run the page itself and never reaches the desktop's opener, so
        ' on Linux the full path goes to xdg-open.
        If Environment.OSVersion.Platform = PlatformID.Unix Then
            Process.Start("xdg-open", """" & IO.Path.GetFullPath(".\" + HtmlNameText) & """")
        Else
            Process.Start(".\" + HtmlNameText)
        End If
    End Sub

    ''' <summary>
    ''' Stores the window's top-left corner as text in the Window section, so OnLoad can restore it
    ''' at the next start.
    ''' </summary>
    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        SetINIValue("Window", "MainPosX", CStr(Me.Left), ".\NowBook.ini")
        SetINIValue("Window", "MainPosY", CStr(Me.Top), ".\NowBook.ini")
    End Sub
    ''' <summary>
    ''' True when the write call returns non-zero, False when it returns 0.
    ''' </summary>
    Public Function SetINIValue(ByVal Section As String, ByVal KEY As String, ByVal Value As String, ByVal ININame As String) As Boolean
        ' INIファイルへの書込み処理
        Return CBool(WritePrivateProfileString(Section, KEY, Value, ININame))
    End Function

    ''' <summary>
    ''' Same release-and-redraw sequence as Button2_Click, here around the Form4 dialog.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        On Error GoTo ErrHandle
        Me.StatusLabel.Text = ""

        If Not (FtpClient Is Nothing) Then
            '接続中なら
            'ステータスラベルに接続中と表示
            Me.StatusLabel.Text = "FTP終了処理中..."

            '接続のオブジェクトを開放
            FtpClient = Nothing


            Me.StatusLabel.Text = ""
        End If

        Dim NewForm As New Form4()
        NewForm.ShowDialog(Me)
        NewForm.Dispose()
        DrawPngPicture("", "", "", "", False, 0)
        Exit Sub
ErrHandle:
    End Sub
    ''' <summary>
    ''' Places the form before MyBase.OnLoad raises Load. A non-numeric saved value falls back to 50
    ''' or 10, matching the INI defaults. A value such as "12.7" passes IsNumeric and CInt rounds it
    ''' to 13.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        Dim xpt As String = GetINIValue("Window", "MainPosX", "50", ".\NowBook.ini")
        Dim ypt As String = GetINIValue("Window", "MainPosY", "10", ".\NowBook.ini")

        If IsNumeric(ypt) Then
            Me.Top = CInt(ypt)
        Else
            Me.Top = 10
        End If
        If IsNumeric(xpt) Then
            Me.Left = CInt(xpt)
        Else
            Me.Left = 50
        End If
        MyBase.OnLoad(e)
    End Sub
End Class
