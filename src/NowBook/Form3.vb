' Edits the settings for a PNG image that shows a title, artist, date, rate and artwork, kept in
' the PNG and Window sections of NowBook.ini through the kernel32 profile-string functions that
' GetINIValue and SetINIValue wrap. Form3_Load fills every control from the file, using a default
' for each missing key, and Button8 writes the control values back; until Button8 is clicked,
' edits exist only in the controls. The font buttons keep the chosen font and color on the preview
' labels themselves, and Button8 reads them from there. Each check box makes its item's number
' boxes read-only and disables its other controls when cleared.
Imports System.Runtime.InteropServices

''' <summary>
''' Every file access uses the same path, .\NowBook.ini. The Window keys Set2PosX and Set2PosY are
''' written only by OnClosing and read only by Form3_Load; every other key is written only by
''' Button8.
''' </summary>
Public Class Form3

    Public Sub New()
        MyBase.New()

        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        'InitializeComponent() 呼び出しの後で初期化処理を追加します。

    End Sub

    ''' <summary>
    ''' Lets the user pick the title font and color. The dialog starts from the label's current font
    ''' and color, so OK with no change keeps them, and Cancel leaves the label untouched.
    ''' TitleLabel is both preview and storage: Button8 later reads its Font.Name, Font.Size and
    ''' ForeColor, so a choice made here is lost if the form closes before Button8 runs. Button2 is
    ''' disabled while TitleCheck is cleared.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        '// 色の指定
        With Me.FontDialog1
            .ShowColor = True '指定可能で
            .MinSize = 4 '最小 4 pt
            .MaxSize = 72 '最大 72 pt
            Dim fntName As String = Me.TitleLabel.Font.Name '現在のラベルのフォント名を取得
            Dim fntSize As Single = Me.TitleLabel.Font.Size '現在のラベルの文字サイズを取得
            ' Style is forced to Regular here and again when the choice is applied, so bold or
            ' italic picked in the dialog are dropped. Only name, size and color survive, and
            ' those are the three values Button8 stores.
            .Font = New System.Drawing.Font(fntName, fntSize, FontStyle.Regular) '確認ダイアログを表示する前に現在のフォント、スタイルを選択したものにする
            .Color = Me.TitleLabel.ForeColor '今の色を選択状態にしておく
            '// フォント選択ダイアログを表示
            If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                'TitleLabel.Text内の文字列を表示
                Me.TitleLabel.Text = .Font.Name
                '選択されたフォント、スタイルをラベルに適用
                Me.TitleLabel.Font = New System.Drawing.Font(.Font.Name, .Font.Size, FontStyle.Regular)
                ' The dialog offers a color only because ShowColor is set above; this color is
                ' what Button8 later turns into text with ColorTranslator.ToHtml.
                Me.TitleLabel.ForeColor = .Color
            End If
        End With

    End Sub

    ' INIのGetKey関数
    Declare Ansi Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (<MarshalAs(UnmanagedType.LPStr)> ByVal lpApplicationName As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpKeyName As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpDefault As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpReturnedString As System.Text.StringBuilder, ByVal nSize As UInt32, <MarshalAs(UnmanagedType.LPStr)> ByVal lpFileName As String) As UInt32
    ' INIのSetKey関数
    Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (<MarshalAs(UnmanagedType.LPStr)> ByVal lpApplicationName As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpKeyName As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpString As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' Reads one key as text. When the section or key is missing, Def is copied into the buffer
    ''' instead, e.g. GetINIValue("PNG", "TitleX", "40", ...) returns "40" on a new file. The
    ''' character count the API returns is ignored, so a caller cannot tell a stored value from the
    ''' default. The declaration uses the ANSI entry point, so text passes through the system code
    ''' page on read and write.
    ''' </summary>
    Public Function GetINIValue(ByVal Section As String, ByVal KEY As String, ByVal Def As String, ByVal ININame As String) As String
        ' The API writes at most nSize minus one characters plus a terminator, so with a capacity
        ' of 256 a longer stored value comes back cut to 255 characters.
        Dim sRet As New System.Text.StringBuilder(256)
        'KEYに対応するVALUE値を取得
        GetPrivateProfileString(Section, KEY, Def, sRet, Convert.ToUInt32(sRet.Capacity), ININame)
        Return sRet.ToString
    End Function

    ''' <summary>
    ''' Writes one key, creating the section, key or file if needed. The API returns nonzero on
    ''' success, which CBool turns into True. Every caller in this form ignores the result, so a
    ''' failed write is not reported. Some callers pass a Single or Integer; implicit conversion
    ''' hands them over as text.
    ''' </summary>
    Public Function SetINIValue(ByVal Section As String, ByVal KEY As String, ByVal Value As String, ByVal ININame As String) As Boolean
        Return CBool(WritePrivateProfileString(Section, KEY, Value, ININame))
    End Function

    ''' <summary>
    ''' Same flow as Button2_Click, applied to ArtistLabel through its own FontDialog2. Button4 is
    ''' disabled while ArtistCheck is cleared.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        '// 色の指定
        With Me.FontDialog2
            .ShowColor = True '指定可能で
            .MinSize = 4 '最小 4 pt
            .MaxSize = 72 '最大 72 pt
            Dim fntName As String = Me.ArtistLabel.Font.Name '現在のラベルのフォント名を取得
            Dim fntSize As Single = Me.ArtistLabel.Font.Size '現在のラベルの文字サイズを取得
            .Font = New System.Drawing.Font(fntName, fntSize, FontStyle.Regular) '確認ダイアログを表示する前に現在のフォント、スタイルを選択したものにする
            .Color = Me.ArtistLabel.ForeColor '今の色を選択状態にしておく
            '// フォント選択ダイアログを表示
            If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                'ArtistLabel.Text内の文字列を表示
                Me.ArtistLabel.Text = .Font.Name
                '選択されたフォント、スタイルをラベルに適用
                Me.ArtistLabel.Font = New System.Drawing.Font(.Font.Name, .Font.Size, FontStyle.Regular)
                Me.ArtistLabel.ForeColor = .Color
            End If
        End With
    End Sub

    ''' <summary>
    ''' Same flow as Button2_Click, applied to DateLabel through FontDialog3. Button6 is disabled
    ''' while DateCheck is cleared, so this runs only for a shown date.
    ''' </summary>
    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        '// 色の指定
        With Me.FontDialog3
            .ShowColor = True '指定可能で
            .MinSize = 4 '最小 4 pt
            .MaxSize = 72 '最大 72 pt
            Dim fntName As String = Me.DateLabel.Font.Name '現在のラベルのフォント名を取得
            Dim fntSize As Single = Me.DateLabel.Font.Size '現在のラベルの文字サイズを取得
            .Font = New System.Drawing.Font(fntName, fntSize, FontStyle.Regular) '確認ダイアログを表示する前に現在のフォント、スタイルを選択したものにする
            .Color = Me.DateLabel.ForeColor '今の色を選択状態にしておく
            '// フォント選択ダイアログを表示
            If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                'DateLabel.Text内の文字列を表示
                Me.DateLabel.Text = .Font.Name
                '選択されたフォント、スタイルをラベルに適用
                Me.DateLabel.Font = New System.Drawing.Font(.Font.Name, .Font.Size, FontStyle.Regular)
                Me.DateLabel.ForeColor = .Color
            End If
        End With
    End Sub

    ''' <summary>
    ''' Chooses the base PNG file and only puts its path into PNGText; the path reaches the INI file
    ''' when Button8 runs. Cancel keeps the previous text.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        With Me.OpenFileDialog1
            'タイトルを設定する
            .Title = "NowBook [ベースPNGファイル]"
            'はじめに表示されるフォルダを指定する
            .InitialDirectory = ".\"
            'はじめに「ファイル名」で表示される文字列を指定する
            .FileName = "basemini_g.png"
            'ファイルの種類を指定する
            .Filter = "PNGファイル|*.png|すべてのファイル|*.*"
            'ダイアログを閉じる前に現在のディレクトリを復元する
            .RestoreDirectory = True
            ' RestoreDirectory above puts the process's current directory back after the dialog,
            ' which relative paths such as .\ depend on. Single selection keeps FileName to one
            ' path, the value PNGText holds.
            .Multiselect = False
            '存在しないファイルのファイル名が指定された場合に警告を表示する
            .CheckFileExists = True
            ' With both checks on, the dialog does not return OK for a path or file that does not
            ' exist.
            .CheckPathExists = True
            '選択されたファイル名を保存
            If .ShowDialog() = DialogResult.OK Then
                ' FileName holds the full path of the chosen file, so the stored value is absolute
                ' even though the key's default in Form3_Load is relative.
                PNGText.Text = .FileName
            End If
        End With
    End Sub

    ''' <summary>
    ''' Writes every setting in the PNG section, one API call per key, in this order: the PNG path,
    ''' five show flags, four shadow flags, sixteen numbers, then name, size and color for each of
    ''' the four labels. It does not close the form, and the window position is left to OnClosing.
    ''' </summary>
    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button8.Click
        ' The path is stored as it stands in the box, with no check that the file exists.
        SetINIValue("PNG", "PNGFName", Me.PNGText.Text, ".\NowBook.ini")
        ' 表示設定の書き込み
        If Me.TitleCheck.Checked = False Then
            ' Check boxes are stored as 0 or 1. Form3_Load treats any value other than 0 as
            ' checked.
            SetINIValue("PNG", "TitleDisp", "0", ".\NowBook.ini")
        Else
            SetINIValue("PNG", "TitleDisp", "1", ".\NowBook.ini")
        End If
        If Me.DateCheck.Checked = False Then
            SetINIValue("PNG", "DateDisp", "0", ".\NowBook.ini")
        Else
            SetINIValue("PNG", "DateDisp", "1", ".\NowBook.ini")
        End If
        If Me.ArtistCheck.Checked = False Then
            SetINIValue("PNG", "ArtistDisp", "0", ".\NowBook.ini")
        Else
            SetINIValue("PNG", "ArtistDisp", "1", ".\NowBook.ini")
        End If
        If Me.RateCheck.Checked = False Then
            SetINIValue("PNG", "RateDisp", "0", ".\NowBook.ini")
        Else
            SetINIValue("PNG", "RateDisp", "1", ".\NowBook.ini")
        End If
        If Me.ArtworkCheck.Checked = False Then
            SetINIValue("PNG", "ArtworkDisp", "0", ".\NowBook.ini")
        Else
            SetINIValue("PNG", "ArtworkDisp", "1", ".\NowBook.ini")
        End If
        ' Shadowの書き込み
        If Me.TitleShadow.Checked = False Then
            ' Shadow flags are written whatever the show flag is, so a hidden item keeps its
            ' shadow setting for the next load.
            SetINIValue("PNG", "TitleShadow", "0", ".\NowBook.ini")
        Else
            SetINIValue("PNG", "TitleShadow", "1", ".\NowBook.ini")
        End If
        If Me.DateShadow.Checked = False Then
            SetINIValue("PNG", "DateShadow", "0", ".\NowBook.ini")
        Else
            SetINIValue("PNG", "DateShadow", "1", ".\NowBook.ini")
        End If
        If Me.ArtistShadow.Checked = False Then
            SetINIValue("PNG", "ArtistShadow", "0", ".\NowBook.ini")
        Else
            SetINIValue("PNG", "ArtistShadow", "1", ".\NowBook.ini")
        End If
        If Me.RateShadow.Checked = False Then
            SetINIValue("PNG", "RateShadow", "0", ".\NowBook.ini")
        Else
            SetINIValue("PNG", "RateShadow", "1", ".\NowBook.ini")
        End If
        ' 数値の書き込み
        If IsNumeric(Me.TitleX.Text) Then
            ' IsNumeric accepts text such as 12.5 or -3, so decimals and negatives are stored as
            ' typed; text such as abc writes the fallback 25 instead. These fallbacks are separate
            ' from the defaults Form3_Load uses for a missing key (40 for TitleX), so a rejected
            ' entry and a missing key reload as different values. Read-only boxes keep their text,
            ' so numbers are saved even for an item whose check box is cleared.
            SetINIValue("PNG", "TitleX", Me.TitleX.Text, ".\NowBook.ini")
        Else
            SetINIValue("PNG", "TitleX", "25", ".\NowBook.ini")
        End If
        If IsNumeric(Me.TitleY.Text) Then
            SetINIValue("PNG", "TitleY", Me.TitleY.Text, ".\NowBook.ini")
        Else
            SetINIValue("PNG", "TitleY", "9", ".\NowBook.ini")
        End If
        If IsNumeric(Me.TitleMax.Text) Then
            SetINIValue("PNG", "TitleMax", Me.TitleMax.Text, ".\NowBook.ini")
        Else
            SetINIValue("PNG", "TitleMax", "0", ".\NowBook.ini")
        End If
        If IsNumeric(Me.DateX.Text) Then
            SetINIValue("PNG", "DateX", Me.DateX.Text, ".\NowBook.ini")
        Else
            SetINIValue("PNG", "DateX", "95", ".\NowBook.ini")
        End If
        If IsNumeric(Me.DateY.Text) Then
            SetINIValue("PNG", "DateY", Me.DateY.Text, ".\NowBook.ini")
        Else
            SetINIValue("PNG", "DateY", "38", ".\NowBook.ini")
        End If
        If IsNumeric(Me.DateMax.Text) Then
            SetINIValue("PNG", "DateMax", Me.DateMax.Text, ".\NowBook.ini")
        Else
            SetINIValue("PNG", "DateMax", "0", ".\NowBook.ini")
        End If
        If IsNumeric(Me.ArtistX.Text) Then
            SetINIValue("PNG", "ArtistX", Me.ArtistX.Text, ".\NowBook.ini")
        Else
            SetINIValue("PNG", "ArtistX", "40", ".\NowBook.ini")
        End If
        If IsNumeric(Me.ArtistY.Text) Then
            SetINIValue("PNG", "ArtistY", Me.ArtistY.Text, ".\NowBook.ini")
        Else
            SetINIValue("PNG", "ArtistY", "27", ".\NowBook.ini")
        End If
        If IsNumeric(Me.ArtistMax.Text) Then
            SetINIValue("PNG", "ArtistMax", Me.ArtistMax.Text, ".\NowBook.ini")
        Else
            SetINIValue("PNG", "ArtistMax", "0", ".\NowBook.ini")
        End If
        If IsNumeric(Me.RateX.Text) Then
            SetINIValue("PNG", "RateX", Me.RateX.Text, ".\NowBook.ini")
        Else
            SetINIValue("PNG", "RateX", "50", ".\NowBook.ini")
        End If
        If IsNumeric(Me.RateY.Text) Then
            SetINIValue("PNG", "RateY", Me.RateY.Text, ".\NowBook.ini")
        Else
            SetINIValue("PNG", "RateY", "38", ".\NowBook.ini")
        End If
        If IsNumeric(Me.RateMax.Text) Then
            SetINIValue("PNG", "RateMax", Me.RateMax.Text, ".\NowBook.ini")
        Else
            SetINIValue("PNG", "RateMax", "0", ".\NowBook.ini")
        End If
        If IsNumeric(Me.ArtworkX.Text) Then
            SetINIValue("PNG", "ArtworkX", Me.ArtworkX.Text, ".\NowBook.ini")
        Else
            SetINIValue("PNG", "ArtworkX", "2", ".\NowBook.ini")
        End If
        If IsNumeric(Me.ArtworkY.Text) Then
            SetINIValue("PNG", "ArtworkY", Me.ArtworkY.Text, ".\NowBook.ini")
        Else
            SetINIValue("PNG", "ArtworkY", "2", ".\NowBook.ini")
        End If
        ' Width and height fall back to 10 each here, while Form3_Load's defaults for missing keys
        ' are 30 and 0.
        If IsNumeric(Me.ArtworkWidth.Text) Then
            SetINIValue("PNG", "ArtworkWidth", Me.ArtworkWidth.Text, ".\NowBook.ini")
        Else
            SetINIValue("PNG", "ArtworkWidth", "10", ".\NowBook.ini")
        End If
        If IsNumeric(Me.ArtworkHeight.Text) Then
            SetINIValue("PNG", "ArtworkHeight", Me.ArtworkHeight.Text, ".\NowBook.ini")
        Else
            SetINIValue("PNG", "ArtworkHeight", "10", ".\NowBook.ini")
        End If

        ' 文字フォント・色の変更
        SetINIValue("PNG", "TitleFontName", Me.TitleLabel.Font.Name, ".\NowBook.ini")
        ' Font.Size is a Single in points and becomes text through implicit conversion, e.g. 9.75
        ' is written as "9.75"; Form3_Load converts it back the same way into fntS.
        SetINIValue("PNG", "TitleFontSize", Me.TitleLabel.Font.Size, ".\NowBook.ini")
        ' ToHtml gives a name for a known color and #RRGGBB otherwise, e.g. red 255, green 128,
        ' blue 0 is written as #FF8000; alpha is not kept. FromHtml in Form3_Load reads both
        ' forms.
        SetINIValue("PNG", "TitleFontColor", System.Drawing.ColorTranslator.ToHtml(Me.TitleLabel.ForeColor), ".\NowBook.ini")
        SetINIValue("PNG", "DateFontName", Me.DateLabel.Font.Name, ".\NowBook.ini")
        SetINIValue("PNG", "DateFontSize", Me.DateLabel.Font.Size, ".\NowBook.ini")
        SetINIValue("PNG", "DateFontColor", System.Drawing.ColorTranslator.ToHtml(Me.DateLabel.ForeColor), ".\NowBook.ini")
        SetINIValue("PNG", "ArtistFontName", Me.ArtistLabel.Font.Name, ".\NowBook.ini")
        SetINIValue("PNG", "ArtistFontSize", Me.ArtistLabel.Font.Size, ".\NowBook.ini")
        SetINIValue("PNG", "ArtistFontColor", System.Drawing.ColorTranslator.ToHtml(Me.ArtistLabel.ForeColor), ".\NowBook.ini")
        SetINIValue("PNG", "RateFontName", Me.RateLabel.Font.Name, ".\NowBook.ini")
        SetINIValue("PNG", "RateFontSize", Me.RateLabel.Font.Size, ".\NowBook.ini")
        SetINIValue("PNG", "RateFontColor", System.Drawing.ColorTranslator.ToHtml(Me.RateLabel.ForeColor), ".\NowBook.ini")
    End Sub

    ''' <summary>
    ''' Fills every control from the file in this order: window position, PNG path, shadow flags,
    ''' show flags, numbers, then fonts and colors. Each key has its own default passed to
    ''' GetINIValue, used only when the key is missing; a stored value is taken as it is, without
    ''' the numeric check Button8 applies. Nothing here writes to the file.
    ''' </summary>
    Private Sub Form3_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim ArtistDisp As String
        Dim DateDisp As String
        Dim TitleDisp As String
        Dim ArtworkDisp As String
        Dim strN As String
        Dim fntS As Single
        ' These locals share names with check boxes on the form and hide those fields inside this
        ' method, which is why the controls are always reached through Me below.
        Dim TitleShadow, DateShadow, ArtistShadow, RateShadow As String
        Dim RateDisp As String

        '位置を決める
        Dim x, y As String
        ' A missing key or a stored non-numeric value gives Left 200 and Top 150. CLng rounds a
        ' fractional value to a whole pixel.
        x = GetINIValue("Window", "Set2PosX", "200", ".\NowBook.ini")
        y = GetINIValue("Window", "Set2PosY", "150", ".\NowBook.ini")
        If IsNumeric(y) Then
            Me.Top = CLng(y)
        Else
            Me.Top = 150
        End If
        If IsNumeric(x) Then
            Me.Left = CLng(x)
        Else
            Me.Left = 200
        End If


        ' ベースPNGファイル名の読み込み
        Me.PNGText.Text = GetINIValue("PNG", "PNGFName", ".\basemini_g.png", ".\NowBook.ini")

        ' Shadowの読み込み
        TitleShadow = GetINIValue("PNG", "TitleShadow", "0", ".\NowBook.ini")
        ' Only the exact text 0 clears a box; any other stored value, e.g. 1 or 2, checks it.
        If TitleShadow = "0" Then
            Me.TitleShadow.Checked = False
        Else
            Me.TitleShadow.Checked = True
        End If
        ' DateShadow alone defaults to 1, so with a new file the date starts with its shadow box
        ' checked.
        DateShadow = GetINIValue("PNG", "DateShadow", "1", ".\NowBook.ini")
        If DateShadow = "0" Then
            Me.DateShadow.Checked = False
        Else
            Me.DateShadow.Checked = True
        End If
        ArtistShadow = GetINIValue("PNG", "ArtistShadow", "0", ".\NowBook.ini")
        If ArtistShadow = "0" Then
            Me.ArtistShadow.Checked = False
        Else
            Me.ArtistShadow.Checked = True
        End If
        RateShadow = GetINIValue("PNG", "RateShadow", "0", ".\NowBook.ini")
        If RateShadow = "0" Then
            Me.RateShadow.Checked = False
        Else
            Me.RateShadow.Checked = True
        End If

        ' 表示設定の読み込み
        TitleDisp = GetINIValue("PNG", "TitleDisp", "1", ".\NowBook.ini")
        ' Sets the same control states as TitleCheck_CheckedChanged. Assigning Checked raises that
        ' handler only when the value actually changes, so these explicit settings cover the case
        ' where the stored flag matches the designer's starting state.
        If TitleDisp = "0" Then
            Me.TitleCheck.Checked = False
            Me.TitleX.ReadOnly = True
            Me.TitleY.ReadOnly = True
            Me.TitleMax.ReadOnly = True
            Me.TitleShadow.Enabled = False
            Me.Button2.Enabled = False
            Me.TitleLabel.Visible = False
        Else
            Me.TitleCheck.Checked = True
            Me.TitleX.ReadOnly = False
            Me.TitleY.ReadOnly = False
            Me.TitleMax.ReadOnly = False
            Me.TitleShadow.Enabled = True
            Me.Button2.Enabled = True
            Me.TitleLabel.Visible = True
        End If
        DateDisp = GetINIValue("PNG", "DateDisp", "1", ".\NowBook.ini")
        If DateDisp = "0" Then
            Me.DateCheck.Checked = False
            Me.DateX.ReadOnly = True
            Me.DateY.ReadOnly = True
            Me.DateMax.ReadOnly = True
            Me.DateShadow.Enabled = False
            Me.Button6.Enabled = False
            Me.DateLabel.Visible = False
        Else
            Me.DateCheck.Checked = True
            Me.DateX.ReadOnly = False
            Me.DateY.ReadOnly = False
            Me.DateMax.ReadOnly = False
            Me.DateShadow.Enabled = True
            Me.Button6.Enabled = True
            Me.DateLabel.Visible = True
        End If
        ArtistDisp = GetINIValue("PNG", "ArtistDisp", "1", ".\NowBook.ini")
        If ArtistDisp = "0" Then
            Me.ArtistCheck.Checked = False
            Me.ArtistX.ReadOnly = True
            Me.ArtistY.ReadOnly = True
            Me.ArtistMax.ReadOnly = True
            Me.ArtistShadow.Enabled = False
            Me.Button4.Enabled = False
            Me.ArtistLabel.Visible = False
        Else
            Me.ArtistCheck.Checked = True
            Me.ArtistX.ReadOnly = False
            Me.ArtistY.ReadOnly = False
            Me.ArtistMax.ReadOnly = False
            Me.ArtistShadow.Enabled = True
            Me.Button4.Enabled = True
            Me.ArtistLabel.Visible = True
        End If
        RateDisp = GetINIValue("PNG", "RateDisp", "1", ".\NowBook.ini")
        ' The rate item's font button is RateFont, so it is the one enabled or disabled here.
        If RateDisp = "0" Then
            Me.RateCheck.Checked = False
            Me.RateX.ReadOnly = True
            Me.RateY.ReadOnly = True
            Me.RateMax.ReadOnly = True
            Me.RateShadow.Enabled = False
            Me.RateFont.Enabled = False
            Me.RateLabel.Visible = False
        Else
            Me.RateCheck.Checked = True
            Me.RateX.ReadOnly = False
            Me.RateY.ReadOnly = False
            Me.RateMax.ReadOnly = False
            Me.RateShadow.Enabled = True
            Me.RateFont.Enabled = True
            Me.RateLabel.Visible = True
        End If
        ArtworkDisp = GetINIValue("PNG", "ArtworkDisp", "1", ".\NowBook.ini")
        ' The artwork item has no label, shadow box or font button, so only its four number boxes
        ' change.
        If ArtworkDisp = "0" Then
            Me.ArtworkCheck.Checked = False
            Me.ArtworkX.ReadOnly = True
            Me.ArtworkY.ReadOnly = True
            Me.ArtworkWidth.ReadOnly = True
            Me.ArtworkHeight.ReadOnly = True
        Else
            Me.ArtworkCheck.Checked = True
            Me.ArtworkX.ReadOnly = False
            Me.ArtworkY.ReadOnly = False
            Me.ArtworkWidth.ReadOnly = False
            Me.ArtworkHeight.ReadOnly = False
        End If
        ' 数値の初期化
        Me.TitleX.Text = GetINIValue("PNG", "TitleX", "40", ".\NowBook.ini")
        Me.TitleY.Text = GetINIValue("PNG", "TitleY", "9", ".\NowBook.ini")
        Me.TitleMax.Text = GetINIValue("PNG", "TitleMax", "22", ".\NowBook.ini")
        Me.DateX.Text = GetINIValue("PNG", "DateX", "107", ".\NowBook.ini")
        Me.DateY.Text = GetINIValue("PNG", "DateY", "47", ".\NowBook.ini")
        Me.DateMax.Text = GetINIValue("PNG", "DateMax", "11", ".\NowBook.ini")
        Me.ArtistX.Text = GetINIValue("PNG", "ArtistX", "47", ".\NowBook.ini")
        Me.ArtistY.Text = GetINIValue("PNG", "ArtistY", "26", ".\NowBook.ini")
        Me.ArtistMax.Text = GetINIValue("PNG", "ArtistMax", "18", ".\NowBook.ini")
        Me.RateX.Text = GetINIValue("PNG", "RateX", "53", ".\NowBook.ini")
        Me.RateY.Text = GetINIValue("PNG", "RateY", "47", ".\NowBook.ini")
        Me.RateMax.Text = GetINIValue("PNG", "RateMax", "0", ".\NowBook.ini")
        Me.ArtworkX.Text = GetINIValue("PNG", "ArtworkX", "6", ".\NowBook.ini")
        Me.ArtworkY.Text = GetINIValue("PNG", "ArtworkY", "5", ".\NowBook.ini")
        Me.ArtworkWidth.Text = GetINIValue("PNG", "ArtworkWidth", "30", ".\NowBook.ini")
        Me.ArtworkHeight.Text = GetINIValue("PNG", "ArtworkHeight", "0", ".\NowBook.ini")

        '以下はフォント・色の読み込み
        'タイトル
        strN = GetINIValue("PNG", "TitleFontName", "MS UI Gothic", ".\NowBook.ini")
        ' The string result is converted to Single implicitly, e.g. "12" gives 12 and "9.75" gives
        ' 9.75. A stored size that is not a number makes this conversion throw, and the rest of
        ' this method does not run.
        fntS = GetINIValue("PNG", "TitleFontSize", "12", ".\NowBook.ini")
        ' TitleLabelに反映
        Me.TitleLabel.Text = strN
        ' The label shows its own font name in its own font, with Regular style, matching what the
        ' font buttons do after OK.
        Me.TitleLabel.Font = New System.Drawing.Font(strN, fntS, FontStyle.Regular)
        ' FromHtml reads a color name such as Gray or #RRGGBB text, the two forms Button8 writes;
        ' text it cannot read raises an exception.
        Me.TitleLabel.ForeColor = System.Drawing.ColorTranslator.FromHtml(GetINIValue("PNG", "TitleFontColor", "Gray", ".\NowBook.ini"))
        'Date
        strN = GetINIValue("PNG", "DateFontName", "MS UI Gothic", ".\NowBook.ini")
        ' Default sizes are 12 points for the title, 11 for date and artist, and 8 for rate.
        fntS = GetINIValue("PNG", "DateFontSize", "11", ".\NowBook.ini")
        ' DateLabelに反映
        Me.DateLabel.Text = strN
        Me.DateLabel.Font = New System.Drawing.Font(strN, fntS, FontStyle.Regular)
        Me.DateLabel.ForeColor = System.Drawing.ColorTranslator.FromHtml(GetINIValue("PNG", "DateFontColor", "#FFFFFF", ".\NowBook.ini"))
        'Artist
        strN = GetINIValue("PNG", "ArtistFontName", "MS UI Gothic", ".\NowBook.ini")
        fntS = GetINIValue("PNG", "ArtistFontSize", "11", ".\NowBook.ini")
        ' ArtistLabelに反映
        Me.ArtistLabel.Text = strN
        Me.ArtistLabel.Font = New System.Drawing.Font(strN, fntS, FontStyle.Regular)
        Me.ArtistLabel.ForeColor = System.Drawing.ColorTranslator.FromHtml(GetINIValue("PNG", "ArtistFontColor", "Green", ".\NowBook.ini"))
        'Rate
        strN = GetINIValue("PNG", "RateFontName", "MS UI Gothic", ".\NowBook.ini")
        fntS = GetINIValue("PNG", "RateFontSize", "8", ".\NowBook.ini")
        ' RateLabelに反映
        Me.RateLabel.Text = strN
        Me.RateLabel.Font = New System.Drawing.Font(strN, fntS, FontStyle.Regular)
        Me.RateLabel.ForeColor = System.Drawing.ColorTranslator.FromHtml(GetINIValue("PNG", "RateFontColor", "Green", ".\NowBook.ini"))
    End Sub

    ''' <summary>
    ''' Clearing the box makes the number boxes read-only rather than disabled, so their text stays
    ''' and Button8 still saves it. The shadow box and font button are disabled and the preview
    ''' label hidden. Form3_Load applies the same states when it loads the show flag.
    ''' </summary>
    Private Sub TitleCheck_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TitleCheck.CheckedChanged
        If Me.TitleCheck.Checked = True Then
            Me.TitleX.ReadOnly = False
            Me.TitleY.ReadOnly = False
            Me.TitleMax.ReadOnly = False
            Me.TitleShadow.Enabled = True
            Me.Button2.Enabled = True
            Me.TitleLabel.Visible = True
        Else
            Me.TitleX.ReadOnly = True
            Me.TitleY.ReadOnly = True
            Me.TitleMax.ReadOnly = True
            Me.TitleShadow.Enabled = False
            Me.Button2.Enabled = False
            Me.TitleLabel.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Same rule as TitleCheck_CheckedChanged for the artist item, whose font button is Button4.
    ''' </summary>
    Private Sub ArtistCheck_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ArtistCheck.CheckedChanged
        If Me.ArtistCheck.Checked = True Then
            Me.ArtistX.ReadOnly = False
            Me.ArtistY.ReadOnly = False
            Me.ArtistMax.ReadOnly = False
            Me.ArtistShadow.Enabled = True
            Me.Button4.Enabled = True
            Me.ArtistLabel.Visible = True
        Else
            Me.ArtistX.ReadOnly = True
            Me.ArtistY.ReadOnly = True
            Me.ArtistMax.ReadOnly = True
            Me.ArtistShadow.Enabled = False
            Me.Button4.Enabled = False
            Me.ArtistLabel.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Same rule as TitleCheck_CheckedChanged for the date item, whose font button is Button6.
    ''' </summary>
    Private Sub DateCheck_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DateCheck.CheckedChanged
        If Me.DateCheck.Checked = True Then
            Me.DateX.ReadOnly = False
            Me.DateY.ReadOnly = False
            Me.DateMax.ReadOnly = False
            Me.DateShadow.Enabled = True
            Me.Button6.Enabled = True
            Me.DateLabel.Visible = True
        Else
            Me.DateX.ReadOnly = True
            Me.DateY.ReadOnly = True
            Me.DateMax.ReadOnly = True
            Me.DateShadow.Enabled = False
            Me.Button6.Enabled = False
            Me.DateLabel.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Same rule as TitleCheck_CheckedChanged for the rate item, whose font button is RateFont.
    ''' </summary>
    Private Sub RateCheck_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RateCheck.CheckedChanged
        If Me.RateCheck.Checked = True Then
            Me.RateX.ReadOnly = False
            Me.RateY.ReadOnly = False
            Me.RateMax.ReadOnly = False
            Me.RateShadow.Enabled = True
            Me.RateFont.Enabled = True
            Me.RateLabel.Visible = True
        Else
            Me.RateX.ReadOnly = True
            Me.RateY.ReadOnly = True
            Me.RateMax.ReadOnly = True
            Me.RateShadow.Enabled = False
            Me.RateFont.Enabled = False
            Me.RateLabel.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Same flow as Button2_Click, applied to RateLabel through FontDialog4. RateFont is disabled
    ''' while RateCheck is cleared.
    ''' </summary>
    Private Sub RateFont_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RateFont.Click
        '// 色の指定
        With Me.FontDialog4
            .ShowColor = True '指定可能で
            .MinSize = 4 '最小 4 pt
            .MaxSize = 72 '最大 72 pt
            Dim fntName As String = Me.RateLabel.Font.Name '現在のラベルのフォント名を取得
            Dim fntSize As Single = Me.RateLabel.Font.Size '現在のラベルの文字サイズを取得
            .Font = New System.Drawing.Font(fntName, fntSize, FontStyle.Regular) '確認ダイアログを表示する前に現在のフォント、スタイルを選択したものにする
            .Color = Me.RateLabel.ForeColor '今の色を選択状態にしておく
            '// フォント選択ダイアログを表示
            If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                'RateLabel.Text内の文字列を表示
                Me.RateLabel.Text = .Font.Name
                '選択されたフォント、スタイルをラベルに適用
                Me.RateLabel.Font = New System.Drawing.Font(.Font.Name, .Font.Size, FontStyle.Regular)
                Me.RateLabel.ForeColor = .Color
            End If
        End With
    End Sub

    ''' <summary>
    ''' Only read-only state changes here, because the artwork item has no shadow box, font button
    ''' or preview label.
    ''' </summary>
    Private Sub ArtworkCheck_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ArtworkCheck.CheckedChanged
        If Me.ArtworkCheck.Checked = True Then
            Me.ArtworkX.ReadOnly = False
            Me.ArtworkY.ReadOnly = False
            Me.ArtworkWidth.ReadOnly = False
            Me.ArtworkHeight.ReadOnly = False
        Else
            Me.ArtworkX.ReadOnly = True
            Me.ArtworkY.ReadOnly = True
            Me.ArtworkWidth.ReadOnly = True
            Me.ArtworkHeight.ReadOnly = True
        End If
    End Sub

    ''' <summary>
    ''' Runs for OK, Cancel and the close box, so the position is saved even when the settings are
    ''' not. Left and Top are converted to text when passed to SetINIValue.
    ''' </summary>
    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        ' フォームを閉じる位置の書き込み
        SetINIValue("Window", "Set2PosX", Me.Left, ".\NowBook.ini")
        ' Form3_Load reads these two keys back into Left and Top, so the next opening starts where
        ' this one closed.
        SetINIValue("Window", "Set2PosY", Me.Top, ".\NowBook.ini")
    End Sub
End Class
