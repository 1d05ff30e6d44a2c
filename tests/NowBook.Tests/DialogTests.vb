Imports System.Reflection

''' <summary>
''' Each test opens the main form in a fresh folder and drives the modal dialogs through WhenShown
''' handlers. Each handler is registered before the click that opens its dialog, because ShowDialog
''' does not return until that dialog closes.
''' </summary>
Public Class DialogTests
    ''' <summary>
    ''' Returns one INI section from its header up to, but not including, the newline before the
    ''' next header. For the lines "[FTP]", "Server=a", "[Amazon]", Section("FTP") is "[FTP]" &amp;
    ''' vbLf &amp; "Server=a". The last section keeps its trailing vbLf, and an absent section gives
    ''' "".
    ''' </summary>
    Private Shared Function Section(name As String) As String
        Dim text As String = Ini(), start As Integer = text.IndexOf("[" & name & "]")
        If start < 0 Then Return ""
        Dim finish As Integer = text.IndexOf(vbLf & "[", start)
        Return If(finish < 0, text.Substring(start), text.Substring(start, finish - start))
    End Function

    <Fact>
    Sub TheSettingsDialogShowsTheFtpValuesOkWritesThemForTheNextSendAndCancelDoesNot()
        NewFolder()
        Dim ftp As String = NewFtpFolder(), other As String = NewFtpFolder()
        WriteIni(ftp, "[Amazon]", "AssociateID=tag-22")
        Dim main As NowBook.Form1 = Start()
        ' The seven names line up index by index with the expected values below and with the
        ' values array of the OK round.
        Dim fields As String() = {"ServerText", "UserText", "PassText", "PathText", "HtmlText", "PNGText", "AmazonText"}
        Dim shown As String() = Nothing, ftpSection As String = Section("FTP")

        WhenShown(Of NowBook.Form2)(
            Sub(settings)
                shown = fields.Select(Function(name) Find(Of TextBox)(settings, name).Text).ToArray()
                For Each name As String In fields
                    Find(Of TextBox)(settings, name).Text = "changed"
                Next
                ' Button2 leaves without saving, so the FTP section must come back unchanged even
                ' though every field was edited.
                Click(settings, "Button2")
            End Sub)
        Click(main, "Button2")
        ' HtmlName and PNGName are absent from the INI, so the dialog is expected to show nr.html
        ' and nr.png, the names a send uses when they are missing.
        Assert.Equal({"127.0.0.1", FtpUser, FtpPassword, ftp, "nr.html", "nr.png", "tag-22"}, shown)
        Assert.Equal(ftpSection, Section("FTP"))
        Assert.Contains("AssociateID=tag-22", Section("Amazon"))

        Dim values As String() = {"localhost", FtpUser, FtpPassword, other, "page.html", "badge.png", "mine-22"}
        WhenShown(Of NowBook.Form2)(
            Sub(settings)
                For i As Integer = 0 To fields.Length - 1
                    Find(Of TextBox)(settings, fields(i)).Text = values(i)
                Next
                ' Button1 saves: the FTP keys are expected in the order Server, UserName,
                ' Password, Path, HtmlName, PNGName, and the Amazon field lands in its own section
                ' as AssociateID.
                Click(settings, "Button1")
            End Sub)
        Click(main, "Button2")
        Assert.Contains("Server=localhost" & vbLf & "UserName=" & FtpUser & vbLf & "Password=" & FtpPassword & vbLf &
                        "Path=" & other & vbLf & "HtmlName=page.html" & vbLf & "PNGName=badge.png", Section("FTP"))
        Assert.Contains("AssociateID=mine-22", Section("Amazon"))

        Click(main, "Button1")
        ' The next send follows the saved settings, so exactly the two new file names arrive under
        ' the other FTP folder.
        Assert.Equal({"badge.png", "page.html"}, Directory.GetFiles(OnServer(other)).Select(AddressOf Path.GetFileName).OrderBy(Function(n) n))
        main.Close()
    End Sub

    <Fact>
    Sub TheImageDialogWritesEveryPngKeyWithFallbacksAndTheBadgeFollows()
        NewFolder()
        Dim ftp As String = NewFtpFolder()
        WriteIni(ftp, "[Book]", "Title=Hidden")
        Using other As Bitmap = DrawOn(BaseImage(), "other base", 12, Color.Blue, 5, 5)
            other.Save(Path.GetFullPath("other.png"), Imaging.ImageFormat.Png)
        End Using
        Dim main As NowBook.Form1 = Start()
        ' Set by the first Form3 handler; proves the first image dialog was opened and closed
        ' before the second one was edited.
        Dim cancelled As Boolean = False

        ' Form2's Button3 opens Form3; the settings dialog is then left with Cancel.
        WhenShown(Of NowBook.Form2)(
            Sub(settings)
                Click(settings, "Button3")
                Click(settings, "Button3")
                Click(settings, "Button2")
            End Sub)
        WhenShown(Of NowBook.Form3)(
            Sub(image)
                ' The handler for the second opening is registered only after this one runs, since
                ' each WhenShown stops its timer and fires once.
                Click(image, "Button9")
                cancelled = True
                WhenShown(Of NowBook.Form3)(
                    Sub(again)
                        ' Unticking TitleCheck is what keeps the stored Title=Hidden off the
                        ' badge, so the pixel comparisons below show that the flag was written and
                        ' read.
                        Find(Of CheckBox)(again, "TitleCheck").Checked = False
                        Find(Of CheckBox)(again, "DateCheck").Checked = False
                        ' "left" is no number; the assertions expect TitleX to be stored as 25
                        ' instead, while RateX keeps 7.
                        Find(Of TextBox)(again, "TitleX").Text = "left"
                        Find(Of TextBox)(again, "RateX").Text = "7"
                        Find(Of TextBox)(again, "PNGText").Text = Path.GetFullPath("other.png")
                        Click(again, "Button8")
                    End Sub)
            End Sub)
        Click(main, "Button2")

        Assert.True(cancelled)
        ' Skips the "[PNG]" header and drops empty entries, leaving one key=value string per key.
        ' The dialog is expected to write 38, including untouched ones such as ArtistDisp=1.
        Dim keys As String() = Section("PNG").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Skip(1).ToArray()
        Assert.Equal(38, keys.Length)
        Assert.Contains("TitleDisp=0", keys)
        Assert.Contains("DateDisp=0", keys)
        Assert.Contains("ArtistDisp=1", keys)
        Assert.Contains("TitleX=25", keys)
        Assert.Contains("RateX=7", keys)
        Assert.Contains("TitleY=9", keys)
        Assert.Contains("PNGFName=" & Path.GetFullPath("other.png"), keys)
        ' The main form's preview is expected to switch to the chosen base image at once, before
        ' any send.
        Dim picture As Image = Find(Of PictureBox)(main, "PictureBox1").Image
        Assert.True(SamePixels(Image.FromFile(Path.GetFullPath("other.png")), picture))

        Click(main, "Button1")
        ' With title and date turned off, the uploaded badge is expected to equal other.png pixel
        ' for pixel.
        Assert.True(SamePixels(Image.FromFile(Path.GetFullPath("other.png")), Image.FromFile(OnServer(ftp & "nr.png"))))
        main.Close()
    End Sub

    <Fact>
    Sub AClickOnTheBadgeOpensTheFullPathOfThePage()
        Dim folder As String = NewFolder()
        ' A shell script named xdg-open, put first on PATH, writes the arguments it receives to
        ' the file "opened", so the test sees what the program asked to open.
        Dim opener As String = Path.Combine(folder, "xdg-open"), opened As String = Path.Combine(folder, "opened")
        File.WriteAllText(opener, "#!/bin/sh" & vbLf & "echo ""$@"" > '" & opened & "'" & vbLf)
        Process.Start("chmod", "+x " & opener).WaitForExit()
        Environment.SetEnvironmentVariable("PATH", folder & ":" & Environment.GetEnvironmentVariable("PATH"))
        File.WriteAllText("NowBook.ini", "[FTP]" & vbLf & "HtmlName=page.html" & vbLf)
        File.WriteAllText("page.html", "<html></html>")
        Dim main As NowBook.Form1 = Start()

        ' PictureBox has no PerformClick, so the protected Control.OnClick is called by reflection
        ' to raise its Click event.
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).
            Invoke(Find(Of PictureBox)(main, "PictureBox1"), {EventArgs.Empty})

        ' The script runs as its own process, so the test polls up to 100 times at 50 ms, about
        ' five seconds, until it has written.
        For i As Integer = 1 To 100
            If File.Exists(opened) AndAlso File.ReadAllText(opened) <> "" Then Exit For
            Threading.Thread.Sleep(50)
        Next
        ' The relative HtmlName is expected to be passed as its full path in the current folder;
        ' the trailing vbLf is the newline echo adds.
        Assert.Equal(Path.Combine(folder, "page.html") & vbLf, File.ReadAllText(opened))
        main.Close()
    End Sub

    <Fact>
    Sub EachWindowOpensWhereItWasClosed()
        NewFolder()
        File.WriteAllText("NowBook.ini", "")
        Dim main As NowBook.Form1 = Start()
        ' Expected to be stored on close and used by the second Start below.
        main.Location = New Point(210, 130)
        Dim seen As New List(Of Point)
        ' The first round moves each dialog before closing it; the second round (Point.Empty) only
        ' records where each reopens.
        For Each place As Point In {New Point(300, 220), Point.Empty}
            Dim moveTo As Point = place
            WhenShown(Of NowBook.Form2)(
                Sub(settings)
                    seen.Add(settings.Location)
                    If moveTo <> Point.Empty Then settings.Location = moveTo
                    Click(settings, "Button3")
                    Click(settings, "Button2")
                End Sub)
            WhenShown(Of NowBook.Form3)(
                Sub(image)
                    seen.Add(image.Location)
                    ' Moving the image dialog 40 pixels right and down of the settings position
                    ' means the second round should find it at (340, 260).
                    If moveTo <> Point.Empty Then image.Location = moveTo + New Size(40, 40)
                    Click(image, "Button9")
                End Sub)
            Click(main, "Button2")
        Next
        main.Close()

        ' The first round sees the defaults, Form2 at (150, 100) and Form3 at (200, 150); the
        ' second sees where each was moved before it closed.
        Assert.Equal({New Point(150, 100), New Point(200, 150), New Point(300, 220), New Point(340, 260)}, seen)
        ' A new main form started after Close opens where the first one was moved to.
        Assert.Equal(New Point(210, 130), Start().Location)
    End Sub

    <Fact>
    Sub AStoredPositionThatIsNoNumberOpensEachWindowAtItsDefault()
        NewFolder()
        ' Each X is a letter and each Y is empty, so no stored position parses as a number.
        File.WriteAllText("NowBook.ini", "[Window]" & vbLf & "MainPosX=x" & vbLf & "MainPosY=" & vbLf & "Set1PosX=x" & vbLf &
            "Set1PosY=" & vbLf & "Set2PosX=x" & vbLf & "Set2PosY=" & vbLf)
        Dim main As NowBook.Form1 = Start()
        Dim seen As New List(Of Point) From {main.Location}
        WhenShown(Of NowBook.Form2)(
            Sub(settings)
                seen.Add(settings.Location)
                Click(settings, "Button3")
                Click(settings, "Button2")
            End Sub)
        WhenShown(Of NowBook.Form3)(
            Sub(image)
                seen.Add(image.Location)
                Click(image, "Button9")
            End Sub)
        Click(main, "Button2")
        main.Close()

        ' Expected defaults: main form (50, 10), settings (150, 100), image dialog (200, 150); the
        ' last two match the first round of the previous test.
        Assert.Equal({New Point(50, 10), New Point(150, 100), New Point(200, 150)}, seen)
    End Sub
End Class
