Imports System.Text

''' <summary>
''' Each test writes the INI, starts the main form and sends with Button1. It then checks the status
''' label and the files that reach the FTP folder, read through local disk.
''' </summary>
Public Class SendTests
    ''' <summary>
    ''' The uploaded page is read as Shift_JIS so the Japanese text in its URL compares as written.
    ''' </summary>
    Private Shared ReadOnly ShiftJis As Encoding = Encoding.GetEncoding("Shift_JIS")

    ''' <summary>
    ''' Reads the status right after one message pump, so the send is expected to have finished
    ''' inside the click.
    ''' </summary>
    Private Shared Function Send(main As NowBook.Form1) As String
        Click(main, "Button1")
        Return Find(Of Label)(main, "StatusLabel").Text
    End Function

    Private Shared Function Uploaded(ftpPath As String, name As String) As Bitmap
        Return New Bitmap(Image.FromFile(OnServer(ftpPath & name)))
    End Function

    <Fact>
    Sub SendWithoutIsbnUploadsTheSearchPageAndTheBadgeWithTheText()
        NewFolder()
        Dim ftp As String = NewFtpFolder()
        ' The title holds double quotes and an ampersand and the artist a '#', to check their
        ' escaping in the URL. DateDisp=0 leaves the date off so the badge can be compared with a
        ' fixed image.
        WriteIni(ftp, "[Book]", "Title=本の""題名"" & 続", "Artist=Writer#2", "[PNG]", "DateDisp=0")
        Dim main As NowBook.Form1 = Start()

        Assert.Equal("Upload Success.", Send(main))

        Dim page As String = File.ReadAllText(OnServer(ftp & "nr.html"), ShiftJis)
        Assert.StartsWith("<html><head><meta http-equiv=""Refresh"" content=""0;URL=http://www.amazon.co.jp/exec/obidos/external-search/", page)
        ' In the expected keyword each double quote becomes %22, '&' becomes a space (hence three
        ' spaces), '#' becomes %23, and title and artist are joined by %20.
        Assert.Contains("&mode=books-jp&encoding-string-jp=日本語&keyword=本の%22題名%22   続%20Writer%232""><meta", page)
        ' Default layout: title in grey at size 12 from (40, 9) and artist in green at size 11
        ' from (47, 26), on the unchanged base image.
        Dim badge As Bitmap = DrawOn(DrawOn(BaseImage(), "本の""題名"" & 続", 12, Color.Gray, 40, 9), "Writer#2", 11, Color.Green, 47, 26)
        Assert.True(SamePixels(badge, Uploaded(ftp, "nr.png")))
        main.Close()
    End Sub

    <Fact>
    Sub SendWithAnIsbnRedirectsToTheProductAndDrawsItsCover()
        NewFolder()
        Dim ftp As String = NewFtpFolder()
        ' A ten-character number starting with 49 that changes per run, so the cover file and
        ' product URL belong to this run.
        Dim isbn As String = "49" & New Random().Next(10000000, 99999999).ToString()
        Dim covers As String = If(Environment.GetEnvironmentVariable("NOWBOOK_COVERS"), "/tmp/nowbook-covers")
        ' A plain red 60x90 JPEG named after the ISBN goes in the covers folder; the send is
        ' expected to draw it at ArtworkX, ArtworkY.
        Using cover As New Bitmap(60, 90), g As Graphics = Graphics.FromImage(cover)
            g.Clear(Color.Red)
            cover.Save(Path.Combine(covers, isbn & ".jpg"), Imaging.ImageFormat.Jpeg)
        End Using
        WriteIni(ftp, "[Book]", "ISBN=" & isbn, "[PNG]", "ArtworkX=150", "ArtworkY=30")
        Dim main As NowBook.Form1 = Start()

        Assert.Equal("Upload Success.", Send(main))

        ' With an ISBN the page redirects to the product path; the segment after the ISBN may be
        ' any text without a slash.
        Assert.Matches("URL=http://www\.amazon\.co\.jp/exec/obidos/ASIN/" & isbn & "/[^/]+/ref=nosim/""",
                       File.ReadAllText(OnServer(ftp & "nr.html"), ShiftJis))
        Dim badge As Bitmap = Uploaded(ftp, "nr.png")
        ' Points just inside the cover's area must be red, with slack for JPEG loss.
        For Each corner As Point In {New Point(151, 31), New Point(178, 73)}
            Dim pixel As Color = badge.GetPixel(corner.X, corner.Y)
            Assert.True(pixel.R > 220 AndAlso pixel.G < 40 AndAlso pixel.B < 40, pixel.ToString())
        Next
        ' (149, 29) lies just before (150, 30), and (181, 76) just past the far checked corner, so
        ' the cover must not reach them.
        Assert.Equal(BaseImage().GetPixel(149, 29), badge.GetPixel(149, 29))
        Assert.Equal(BaseImage().GetPixel(181, 76), badge.GetPixel(181, 76))
        main.Close()
    End Sub

    <Fact>
    Sub TheRatingIsRoundedNoStarsOutsideZeroToFiveAndRateShadowIsDrawn()
        NewFolder()
        Dim ftp As String = NewFtpFolder()
        Dim main As NowBook.Form1 = Start()
        ' The same window sends three times, rereading the INI rewritten before each send. 3.6 is
        ' expected to round to four stars, while 9 (above 5) and x (no number) draw none.
        For Each rate As String In {"3.6", "9", "x"}
            WriteIni(ftp, "[Book]", "MyRate=" & rate, "[PNG]", "TitleDisp=0", "ArtistDisp=0", "DateDisp=0")
            Assert.Equal("Upload Success.", Send(main))
            ' Stars are green at size 8 from (53, 47); title, artist and date are off, so the
            ' stars alone differ from the base image.
            Dim expected As Bitmap = If(rate = "3.6", DrawOn(BaseImage(), "★★★★", 8, Color.Green, 53, 47), BaseImage())
            Assert.True(SamePixels(expected, Uploaded(ftp, "nr.png")), rate)
        Next
        ' With RateShadow the stars are drawn in black, then again 1 pixel right and down.
        WriteIni(ftp, "[Book]", "MyRate=1", "[PNG]", "TitleDisp=0", "ArtistDisp=0", "DateDisp=0", "RateShadow=1")
        Assert.Equal("Upload Success.", Send(main))
        Dim shadowed As Bitmap = DrawOn(DrawOn(BaseImage(), "★", 8, Color.Black, 53, 47), "★", 8, Color.Green, 54, 48)
        Assert.True(SamePixels(shadowed, Uploaded(ftp, "nr.png")))
        main.Close()
    End Sub

    <Fact>
    Sub AnEmptyPngNameUploadsOnlyThePage()
        NewFolder()
        Dim ftp As String = NewFtpFolder()
        ' With no header before them, these two lines fall inside the [FTP] section WriteIni
        ' opens; PNGName is present but empty.
        WriteIni(ftp, "HtmlName=page.html", "PNGName=", "[Book]", "Title=T")
        Dim main As NowBook.Form1 = Start()
        Assert.Equal("Upload Success.", Send(main))
        Assert.Equal({"page.html"}, Directory.GetFiles(OnServer(ftp)).Select(AddressOf Path.GetFileName))
        main.Close()
    End Sub

    <Fact>
    Sub TextLongerThanItsMaxBytesIsCutWithAnEllipsis()
        NewFolder()
        Dim ftp As String = NewFtpFolder()
        ' Sizes count one byte per ASCII character and two per Japanese character or star, as in
        ' Shift_JIS: title 10, artist 6, five stars 10.
        WriteIni(ftp, "[Book]", "Title=日本語の題", "Artist=abcdef", "MyRate=5",
                 "[PNG]", "DateDisp=0", "TitleMax=5", "ArtistMax=6", "RateMax=4")
        Dim main As NowBook.Form1 = Start()
        Assert.Equal("Upload Success.", Send(main))
        ' Each text keeps its longest start within its maximum, then gets an ellipsis. 日本 is 4
        ' bytes within 5, where 日本語 would be 6, and ★★ is 4 within 4. abcdef, at exactly 6, is
        ' kept whole.
        Dim badge As Bitmap = DrawOn(DrawOn(DrawOn(BaseImage(), "日本…", 12, Color.Gray, 40, 9),
                                            "abcdef", 11, Color.Green, 47, 26), "★★…", 8, Color.Green, 53, 47)
        Assert.True(SamePixels(badge, Uploaded(ftp, "nr.png")))
        main.Close()
    End Sub

    <Fact>
    Sub AnEmptyServerGivesAConnectionErrorAndNothingIsWrittenOrSent()
        NewFolder()
        Dim ftp As String = NewFtpFolder()
        ' Server is empty and there is no Password line; the send is expected to stop with the
        ' connection error before anything is uploaded.
        File.WriteAllText("NowBook.ini", "[FTP]" & vbLf & "Server=" & vbLf & "UserName=" & FtpUser & vbLf & "Path=" & ftp & vbLf)
        Dim main As NowBook.Form1 = Start()
        Assert.Equal("ftp接続エラー", Send(main))
        Assert.Empty(Directory.GetFiles(OnServer(ftp)))
        ' The page file is not created in the current folder either.
        Assert.False(File.Exists("nr.html"))
        main.Close()
    End Sub

    <Fact>
    Sub ARefusedLogonGivesAConnectionErrorAndTheNextSendWorksOnceThePasswordIsRight()
        NewFolder()
        Dim ftp As String = NewFtpFolder()
        WriteIni(ftp)
        ' The same settings as the later successful send, except for the password, so only the
        ' logon can fail.
        File.WriteAllText("NowBook.ini", Ini().Replace("Password=" & FtpPassword, "Password=wrong-" & FtpPassword))
        Dim main As NowBook.Form1 = Start()
        Assert.Equal("ftp接続エラー", Send(main))
        Assert.Empty(Directory.GetFiles(OnServer(ftp)))
        ' Send stays enabled after the failure, which the retry below relies on.
        Assert.True(Find(Of Button)(main, "Button1").Enabled)

        ' Rewriting the INI is enough; the same window rereads it and uploads both files under
        ' their default names.
        WriteIni(ftp)
        Assert.Equal("Upload Success.", Send(main))
        Assert.Equal({"nr.html", "nr.png"}, Directory.GetFiles(OnServer(ftp)).Select(AddressOf Path.GetFileName).OrderBy(Function(n) n))
        main.Close()
    End Sub
End Class
