Imports System.Diagnostics

' Every test moves the process's current folder, where NowBook keeps .\NowBook.ini.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs NowBook as a user does: a folder of its own as the current one with NowBook.ini and
''' basemini_g.png, the forms under Xvfb, and the test vsftpd (tests/services.sh) seen through its
''' folder on this machine's disk.
''' </summary>
Module Desk
    Public ReadOnly FtpUser As String = If(Environment.GetEnvironmentVariable("NOWBOOK_FTP_USER"), "nbtest")
    Public ReadOnly FtpPassword As String = If(Environment.GetEnvironmentVariable("NOWBOOK_FTP_PASSWORD"), "nbtest-pass")
    Public ReadOnly FtpRoot As String = If(Environment.GetEnvironmentVariable("NOWBOOK_FTP_ROOT"), "/home/" & FtpUser)

    ''' <summary>A new current folder holding a coloured 232x88 base image; returns its path.</summary>
    Function NewFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "nowbook-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Directory.SetCurrentDirectory(folder)
        Using base As New Bitmap(232, 88)
            For x As Integer = 0 To 231
                For y As Integer = 0 To 87
                    base.SetPixel(x, y, Color.FromArgb(255, 200 + x Mod 50, 220, 180 + y Mod 70))
                Next
            Next
            base.Save(Path.Combine(folder, "basemini_g.png"), Imaging.ImageFormat.Png)
        End Using
        Return folder
    End Function

    ''' <summary>A folder on the FTP server, as "/n-…/", that the test user may write to.</summary>
    Function NewFtpFolder() As String
        Dim name As String = "n-" & Guid.NewGuid().ToString("N")
        Directory.CreateDirectory(Path.Combine(FtpRoot, name))
        Process.Start("chown", FtpUser & " " & Path.Combine(FtpRoot, name)).WaitForExit()
        Return "/" & name & "/"
    End Function

    Function OnServer(ftpPath As String) As String
        Return Path.Combine(FtpRoot, ftpPath.TrimStart("/"c))
    End Function

    ''' <summary>[FTP] settings that reach the test vsftpd, then the given lines.</summary>
    Sub WriteIni(ftpPath As String, ParamArray lines() As String)
        File.WriteAllText("NowBook.ini", "[FTP]" & vbLf & "Server=127.0.0.1" & vbLf & "UserName=" & FtpUser & vbLf &
            "Password=" & FtpPassword & vbLf & "Path=" & ftpPath & vbLf & String.Join(vbLf, lines) & vbLf)
    End Sub

    Function Ini() As String
        Return File.ReadAllText("NowBook.ini")
    End Function

    Function Start() As NowBook.Form1
        Dim main As New NowBook.Form1()
        main.Show()
        Application.DoEvents()
        Return main
    End Function

    Function Find(Of T As Control)(form As Form, name As String) As T
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function

    Sub Click(form As Form, name As String)
        Find(Of Button)(form, name).PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Runs action on the first shown form of type T once it is open, for the modal dialogs the
    ''' program opens with ShowDialog (their message loop runs the timer).
    ''' </summary>
    Sub WhenShown(Of T As Form)(action As Action(Of T))
        Dim timer As New Timer() With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                Dim dialog As T = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) f.Visible)
                If dialog Is Nothing Then Return
                timer.Stop()
                action(dialog)
            End Sub
        timer.Start()
    End Sub

    Function SamePixels(a As Image, b As Image) As Boolean
        Dim x As Bitmap = New Bitmap(a), y As Bitmap = New Bitmap(b)
        If x.Size <> y.Size Then Return False
        For i As Integer = 0 To x.Width - 1
            For j As Integer = 0 To x.Height - 1
                If x.GetPixel(i, j) <> y.GetPixel(i, j) Then Return False
            Next
        Next
        Return True
    End Function

    Function BaseImage() As Bitmap
        Return New Bitmap(Image.FromFile(Path.GetFullPath("basemini_g.png")))
    End Function

    ''' <summary>Draws text on picture as the badge draws it, in the default font family.</summary>
    Function DrawOn(picture As Bitmap, text As String, size As Single, colour As Color, x As Single, y As Single) As Bitmap
        Using g As Graphics = Graphics.FromImage(picture), font As New Font("MS UI Gothic", size)
            g.DrawString(text, font, New SolidBrush(colour), x, y)
        End Using
        Return picture
    End Function
End Module
