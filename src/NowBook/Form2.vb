' A settings dialog that keeps its values in NowBook.ini. On load it places itself at a saved
' position and fills the FTP and associate-ID text boxes from the file, using defaults for missing
' keys. Button1 writes all seven boxes back to the file, and closing saves the position.
' GetINIValue and SetINIValue wrap the kernel32 ANSI profile calls.
Imports System.Runtime.InteropServices

Public Class Form2
    Inherits System.Windows.Forms.Form

#Region " Win32API宣言 "
    ''' <summary>
    ''' The "A" entry point with LPStr marshaling passes every string as single-byte ANSI text in
    ''' the system code page.
    ''' </summary>
    Declare Function GetPrivateProfileString Lib "kernel32" Alias _
            "GetPrivateProfileStringA" (<MarshalAs(UnmanagedType.LPStr)> ByVal lpApplicationName As String, _
            <MarshalAs(UnmanagedType.LPStr)> ByVal lpKeyName As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpDefault As String, _
            <MarshalAs(UnmanagedType.LPStr)> ByVal lpReturnedString As System.Text.StringBuilder, _
            ByVal nSize As UInteger, <MarshalAs(UnmanagedType.LPStr)> ByVal lpFileName As String) As UInteger

    ''' <summary>
    ''' Returns nonzero on success, which SetINIValue turns into a Boolean.
    ''' </summary>
    Declare Function WritePrivateProfileString Lib "kernel32" Alias _
            "WritePrivateProfileStringA" (<MarshalAs(UnmanagedType.LPStr)> ByVal lpApplicationName As String, _
            <MarshalAs(UnmanagedType.LPStr)> ByVal lpKeyName As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpString As String, _
            <MarshalAs(UnmanagedType.LPStr)> ByVal lpFileName As String) As Integer

#End Region

#Region " Windows フォーム デザイナで生成されたコード "

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' ".\NowBook.ini" resolves against the current working directory, which need not be the
        ' executable's folder.
        SetINIValue("FTP", "Server", ServerText.Text(), ".\NowBook.ini")
        SetINIValue("FTP", "UserName", UserText.Text(), ".\NowBook.ini")
        SetINIValue("FTP", "Password", PassText.Text(), ".\NowBook.ini")
        SetINIValue("FTP", "Path", PathText.Text(), ".\NowBook.ini")
        SetINIValue("FTP", "HtmlName", HtmlText.Text(), ".\NowBook.ini")
        SetINIValue("FTP", "PNGName", PNGText.Text(), ".\NowBook.ini")
        SetINIValue("Amazon", "AssociateID", AmazonText.Text(), ".\NowBook.ini")
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click

    End Sub

    Private Sub Form2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim xPos As String
        Dim yPos As String
        ' The defaults 150 and 100 apply when the key is missing. The IsNumeric checks below fall
        ' back to the same numbers when the stored text is not numeric.
        xPos = GetINIValue("Window", "Set1PosX", "150", ".\NowBook.ini")
        yPos = GetINIValue("Window", "Set1PosY", "100", ".\NowBook.ini")

        If IsNumeric(yPos) = True Then
            ' For example, a stored "320" gives Top = 320. The Long from CLng is narrowed to
            ' Integer for Top.
            Me.Top = CLng(yPos)
        Else
            Me.Top = 100
        End If

        If IsNumeric(xPos) = True Then
            Me.Left = CLng(xPos)
        Else
            Me.Left = 150
        End If

        ServerText.Text = GetINIValue("FTP", "Server", "", ".\NowBook.ini")
        UserText.Text = GetINIValue("FTP", "UserName", "", ".\NowBook.ini")
        PassText.Text = GetINIValue("FTP", "Password", "", ".\NowBook.ini")
        PathText.Text = GetINIValue("FTP", "Path", "", ".\NowBook.ini")
        ' Only the two file names and the associate ID have non-empty defaults, so a fresh file
        ' still proposes nr.html and nr.png.
        HtmlText.Text = GetINIValue("FTP", "HtmlName", "nr.html", ".\NowBook.ini")
        PNGText.Text = GetINIValue("FTP", "PNGName", "nr.png", ".\NowBook.ini")
        AmazonText.Text = GetINIValue("Amazon", "AssociateID", "example-22", ".\NowBook.ini")

    End Sub

#End Region

    ''' <summary>
    ''' With a 256-character buffer, a longer value comes back cut to 255 characters, since the API
    ''' null-terminates it. A missing key or file yields Def.
    ''' </summary>
    Public Function GetINIValue(ByVal Section As String, ByVal KEY As String, ByVal Def As String, ByVal ININame As String) As String
        '文字列を取得するためのバッファを確保
        Dim Buf As New System.Text.StringBuilder(256)
        'iniファイルから文字列を取得
        GetPrivateProfileString(Section, KEY, Def, Buf, Convert.ToUInt32(Buf.Capacity), ININame)
        '結果をString型として返す
        Return Buf.ToString()
    End Function

    Public Function SetINIValue(ByVal Section As String, ByVal KEY As String, ByVal Value As String, ByVal ININame As String) As Boolean
        '書き込む
        Dim ret As Long
        ' The API creates the file and section if they are absent.
        ret = WritePrivateProfileString(Section, KEY, Value, ININame)

        If ret <> 0 Then
            '0以外のとき
            SetINIValue = True
        Else
            'ファイルを作成できなかったときなど
            SetINIValue = False
        End If

    End Function

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim f As Form3
        f = New Form3
        f.ShowDialog(Me)
        ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here.
        f.Dispose()
    End Sub

    Private Sub Form2_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        ' Written on every close and read back by Form2_Load under the same keys, so the dialog
        ' reopens where it was left.
        SetINIValue("Window", "Set1PosX", CStr(Me.Left), ".\NowBook.ini")
        SetINIValue("Window", "Set1PosY", CStr(Me.Top), ".\NowBook.ini")

    End Sub

End Class
