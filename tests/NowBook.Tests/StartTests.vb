''' <summary>
''' Checks the main form at start-up and the book dialog opened with Button3. The first test expects
''' the stored [Window] position to be used and the preview to show basemini_g.png unchanged. The
''' second expects Cancel to leave NowBook.ini exactly as it was and OK to write the four Book keys.
''' It also expects the next send, with an empty ISBN, to search with the new title and artist.
''' </summary>
Public Class StartTests
    <Fact>
    Sub StartsAtTheStoredPositionShowingTheBaseImage()
        NewFolder()
        File.WriteAllText("NowBook.ini", "[Window]" & vbLf & "MainPosX=123" & vbLf & "MainPosY=77" & vbLf)
        Dim main As NowBook.Form1 = Start()
        Assert.Equal(New Point(123, 77), main.Location)
        Assert.True(SamePixels(BaseImage(), Find(Of PictureBox)(main, "PictureBox1").Image))
        main.Close()
    End Sub

    <Fact>
    Sub TheBookChosenWithOkIsWrittenAndSentAndCancelWritesNothing()
        NewFolder()
        Dim ftp As String = NewFtpFolder()
        WriteIni(ftp, "[Book]", "Title=Old title")
        Dim main As NowBook.Form1 = Start()
        Dim before As String = Ini(), shown As String = Nothing
        WhenShown(Of NowBook.Form4)(
            Sub(book)
                shown = Find(Of TextBox)(book, "TitleText").Text & "|" & Find(Of TextBox)(book, "RateText").Text
                Find(Of TextBox)(book, "TitleText").Text = "Cancelled"
                Click(book, "Button2")
            End Sub)
        Click(main, "Button3")
        ' RateText shows 0 because the INI has no MyRate key.
        Assert.Equal("Old title|0", shown)
        Assert.Equal(before, Ini())

        WhenShown(Of NowBook.Form4)(
            Sub(book)
                Find(Of TextBox)(book, "TitleText").Text = "新しい題名"
                Find(Of TextBox)(book, "ArtistText").Text = "Writer"
                Find(Of TextBox)(book, "ISBNText").Text = ""
                Find(Of TextBox)(book, "RateText").Text = "4"
                Click(book, "Button1")
            End Sub)
        Click(main, "Button3")
        ' The old Title is replaced in place, and the keys follow the header in the order the OK
        ' handler writes them.
        Assert.Contains("[Book]" & vbLf & "Title=新しい題名" & vbLf & "Artist=Writer" & vbLf & "ISBN=" & vbLf & "MyRate=4" & vbLf, Ini())

        Click(main, "Button1")
        Assert.Contains("&keyword=新しい題名%20Writer""", File.ReadAllText(OnServer(ftp & "nr.html"), Text.Encoding.GetEncoding("Shift_JIS")))
        main.Close()
    End Sub
End Class
