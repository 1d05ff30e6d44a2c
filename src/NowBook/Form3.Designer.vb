Partial Class Form3
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents FontDialog1 As System.Windows.Forms.FontDialog
    Friend WithEvents FontDialog2 As System.Windows.Forms.FontDialog
    Friend WithEvents FontDialog3 As System.Windows.Forms.FontDialog
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Button8 As System.Windows.Forms.Button
    Friend WithEvents Button9 As System.Windows.Forms.Button
    Friend WithEvents FontDialog4 As System.Windows.Forms.FontDialog
    Friend WithEvents ArtistLabel As System.Windows.Forms.Label
    Friend WithEvents PNGText As System.Windows.Forms.TextBox
    Friend WithEvents ArtistX As System.Windows.Forms.TextBox
    Friend WithEvents ArtistShadow As System.Windows.Forms.CheckBox
    Friend WithEvents ArtistY As System.Windows.Forms.TextBox
    Friend WithEvents ArtistCheck As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ArtistMax As System.Windows.Forms.TextBox
    Friend WithEvents RateX As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents RateMax As System.Windows.Forms.TextBox
    Friend WithEvents RateShadow As System.Windows.Forms.CheckBox
    Friend WithEvents RateFont As System.Windows.Forms.Button
    Friend WithEvents RateLabel As System.Windows.Forms.Label
    Friend WithEvents RateCheck As System.Windows.Forms.CheckBox
    Friend WithEvents RateY As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents ArtworkCheck As System.Windows.Forms.CheckBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents ArtworkX As System.Windows.Forms.TextBox
    Friend WithEvents ArtworkY As System.Windows.Forms.TextBox
    Friend WithEvents ArtworkWidth As System.Windows.Forms.TextBox
    Friend WithEvents ArtworkHeight As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents TitleCheck As System.Windows.Forms.CheckBox
    Friend WithEvents TitleLabel As System.Windows.Forms.Label
    Friend WithEvents TitleShadow As System.Windows.Forms.CheckBox
    Friend WithEvents TitleX As System.Windows.Forms.TextBox
    Friend WithEvents TitleY As System.Windows.Forms.TextBox
    Friend WithEvents DateShadow As System.Windows.Forms.CheckBox
    Friend WithEvents DateLabel As System.Windows.Forms.Label
    Friend WithEvents DateY As System.Windows.Forms.TextBox
    Friend WithEvents DateX As System.Windows.Forms.TextBox
    Friend WithEvents DateCheck As System.Windows.Forms.CheckBox
    Friend WithEvents TitleMax As System.Windows.Forms.TextBox
    Friend WithEvents DateMax As System.Windows.Forms.TextBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    'メモ: Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Form3))
        Me.PNGText = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.Button1 = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.TitleCheck = New System.Windows.Forms.CheckBox
        Me.Button2 = New System.Windows.Forms.Button
        Me.TitleShadow = New System.Windows.Forms.CheckBox
        Me.TitleLabel = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.TitleX = New System.Windows.Forms.TextBox
        Me.TitleY = New System.Windows.Forms.TextBox
        Me.Button4 = New System.Windows.Forms.Button
        Me.ArtistX = New System.Windows.Forms.TextBox
        Me.ArtistShadow = New System.Windows.Forms.CheckBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.ArtistLabel = New System.Windows.Forms.Label
        Me.ArtistY = New System.Windows.Forms.TextBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.DateShadow = New System.Windows.Forms.CheckBox
        Me.Button6 = New System.Windows.Forms.Button
        Me.DateLabel = New System.Windows.Forms.Label
        Me.DateY = New System.Windows.Forms.TextBox
        Me.DateX = New System.Windows.Forms.TextBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.ArtistCheck = New System.Windows.Forms.CheckBox
        Me.DateCheck = New System.Windows.Forms.CheckBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.TitleMax = New System.Windows.Forms.TextBox
        Me.ArtistMax = New System.Windows.Forms.TextBox
        Me.DateMax = New System.Windows.Forms.TextBox
        Me.RateX = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.RateMax = New System.Windows.Forms.TextBox
        Me.RateShadow = New System.Windows.Forms.CheckBox
        Me.RateFont = New System.Windows.Forms.Button
        Me.RateLabel = New System.Windows.Forms.Label
        Me.RateCheck = New System.Windows.Forms.CheckBox
        Me.RateY = New System.Windows.Forms.TextBox
        Me.FontDialog1 = New System.Windows.Forms.FontDialog
        Me.FontDialog2 = New System.Windows.Forms.FontDialog
        Me.FontDialog3 = New System.Windows.Forms.FontDialog
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.Button8 = New System.Windows.Forms.Button
        Me.Button9 = New System.Windows.Forms.Button
        Me.FontDialog4 = New System.Windows.Forms.FontDialog
        Me.ArtworkX = New System.Windows.Forms.TextBox
        Me.Label14 = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.ArtworkCheck = New System.Windows.Forms.CheckBox
        Me.ArtworkY = New System.Windows.Forms.TextBox
        Me.Label16 = New System.Windows.Forms.Label
        Me.ArtworkWidth = New System.Windows.Forms.TextBox
        Me.ArtworkHeight = New System.Windows.Forms.TextBox
        Me.Label17 = New System.Windows.Forms.Label
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.Label18 = New System.Windows.Forms.Label
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'PNGText
        '
        Me.PNGText.Location = New System.Drawing.Point(8, 24)
        Me.PNGText.Name = "PNGText"
        Me.PNGText.Size = New System.Drawing.Size(160, 19)
        Me.PNGText.TabIndex = 0
        Me.PNGText.Text = ""
        '
        'Label6
        '
        Me.Label6.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label6.Location = New System.Drawing.Point(8, 8)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(152, 16)
        Me.Label6.TabIndex = 3
        Me.Label6.Text = "ベースPNGファイル名"
        '
        'Button1
        '
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Button1.Location = New System.Drawing.Point(176, 24)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(64, 24)
        Me.Button1.TabIndex = 1
        Me.Button1.Text = "参照..."
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.TitleCheck)
        Me.GroupBox1.Controls.Add(Me.Button2)
        Me.GroupBox1.Controls.Add(Me.TitleShadow)
        Me.GroupBox1.Controls.Add(Me.TitleLabel)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Controls.Add(Me.TitleX)
        Me.GroupBox1.Controls.Add(Me.TitleY)
        Me.GroupBox1.Controls.Add(Me.Button4)
        Me.GroupBox1.Controls.Add(Me.ArtistX)
        Me.GroupBox1.Controls.Add(Me.ArtistShadow)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.ArtistLabel)
        Me.GroupBox1.Controls.Add(Me.ArtistY)
        Me.GroupBox1.Controls.Add(Me.Label10)
        Me.GroupBox1.Controls.Add(Me.DateShadow)
        Me.GroupBox1.Controls.Add(Me.Button6)
        Me.GroupBox1.Controls.Add(Me.DateLabel)
        Me.GroupBox1.Controls.Add(Me.DateY)
        Me.GroupBox1.Controls.Add(Me.DateX)
        Me.GroupBox1.Controls.Add(Me.Label12)
        Me.GroupBox1.Controls.Add(Me.Label13)
        Me.GroupBox1.Controls.Add(Me.ArtistCheck)
        Me.GroupBox1.Controls.Add(Me.DateCheck)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.TitleMax)
        Me.GroupBox1.Controls.Add(Me.ArtistMax)
        Me.GroupBox1.Controls.Add(Me.DateMax)
        Me.GroupBox1.Controls.Add(Me.RateX)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.Label11)
        Me.GroupBox1.Controls.Add(Me.RateMax)
        Me.GroupBox1.Controls.Add(Me.RateShadow)
        Me.GroupBox1.Controls.Add(Me.RateFont)
        Me.GroupBox1.Controls.Add(Me.RateLabel)
        Me.GroupBox1.Controls.Add(Me.RateCheck)
        Me.GroupBox1.Controls.Add(Me.RateY)
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox1.Location = New System.Drawing.Point(8, 56)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(352, 304)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "フォント設定"
        '
        'TitleCheck
        '
        Me.TitleCheck.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.TitleCheck.Location = New System.Drawing.Point(8, 24)
        Me.TitleCheck.Name = "TitleCheck"
        Me.TitleCheck.Size = New System.Drawing.Size(72, 24)
        Me.TitleCheck.TabIndex = 0
        Me.TitleCheck.Text = "タイトル"
        '
        'Button2
        '
        Me.Button2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Button2.Location = New System.Drawing.Point(296, 24)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(48, 24)
        Me.Button2.TabIndex = 1
        Me.Button2.Text = "Font"
        '
        'TitleShadow
        '
        Me.TitleShadow.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.TitleShadow.Location = New System.Drawing.Point(296, 56)
        Me.TitleShadow.Name = "TitleShadow"
        Me.TitleShadow.Size = New System.Drawing.Size(40, 16)
        Me.TitleShadow.TabIndex = 5
        Me.TitleShadow.Text = "影"
        '
        'TitleLabel
        '
        Me.TitleLabel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.TitleLabel.Location = New System.Drawing.Point(104, 24)
        Me.TitleLabel.Name = "TitleLabel"
        Me.TitleLabel.Size = New System.Drawing.Size(176, 24)
        Me.TitleLabel.TabIndex = 0
        '
        'Label8
        '
        Me.Label8.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label8.Location = New System.Drawing.Point(16, 56)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(24, 24)
        Me.Label8.TabIndex = 0
        Me.Label8.Text = "X"
        '
        'Label9
        '
        Me.Label9.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label9.Location = New System.Drawing.Point(88, 56)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(16, 24)
        Me.Label9.TabIndex = 2
        Me.Label9.Text = "Y"
        '
        'TitleX
        '
        Me.TitleX.Location = New System.Drawing.Point(40, 56)
        Me.TitleX.MaxLength = 4
        Me.TitleX.Name = "TitleX"
        Me.TitleX.Size = New System.Drawing.Size(40, 19)
        Me.TitleX.TabIndex = 2
        Me.TitleX.Text = ""
        '
        'TitleY
        '
        Me.TitleY.Location = New System.Drawing.Point(104, 56)
        Me.TitleY.MaxLength = 4
        Me.TitleY.Name = "TitleY"
        Me.TitleY.Size = New System.Drawing.Size(40, 19)
        Me.TitleY.TabIndex = 3
        Me.TitleY.Text = ""
        '
        'Button4
        '
        Me.Button4.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Button4.Location = New System.Drawing.Point(296, 96)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(48, 24)
        Me.Button4.TabIndex = 7
        Me.Button4.Text = "Font"
        '
        'ArtistX
        '
        Me.ArtistX.Location = New System.Drawing.Point(40, 128)
        Me.ArtistX.MaxLength = 4
        Me.ArtistX.Name = "ArtistX"
        Me.ArtistX.Size = New System.Drawing.Size(40, 19)
        Me.ArtistX.TabIndex = 8
        Me.ArtistX.Text = ""
        '
        'ArtistShadow
        '
        Me.ArtistShadow.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ArtistShadow.Location = New System.Drawing.Point(296, 128)
        Me.ArtistShadow.Name = "ArtistShadow"
        Me.ArtistShadow.Size = New System.Drawing.Size(40, 16)
        Me.ArtistShadow.TabIndex = 11
        Me.ArtistShadow.Text = "影"
        '
        'Label5
        '
        Me.Label5.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label5.Location = New System.Drawing.Point(88, 128)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(16, 24)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "Y"
        '
        'ArtistLabel
        '
        Me.ArtistLabel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ArtistLabel.Location = New System.Drawing.Point(104, 96)
        Me.ArtistLabel.Name = "ArtistLabel"
        Me.ArtistLabel.Size = New System.Drawing.Size(176, 24)
        Me.ArtistLabel.TabIndex = 0
        '
        'ArtistY
        '
        Me.ArtistY.Location = New System.Drawing.Point(104, 128)
        Me.ArtistY.MaxLength = 4
        Me.ArtistY.Name = "ArtistY"
        Me.ArtistY.Size = New System.Drawing.Size(40, 19)
        Me.ArtistY.TabIndex = 9
        Me.ArtistY.Text = ""
        '
        'Label10
        '
        Me.Label10.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label10.Location = New System.Drawing.Point(16, 128)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(24, 24)
        Me.Label10.TabIndex = 0
        Me.Label10.Text = "X"
        '
        'DateShadow
        '
        Me.DateShadow.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.DateShadow.Location = New System.Drawing.Point(296, 200)
        Me.DateShadow.Name = "DateShadow"
        Me.DateShadow.Size = New System.Drawing.Size(40, 16)
        Me.DateShadow.TabIndex = 17
        Me.DateShadow.Text = "影"
        '
        'Button6
        '
        Me.Button6.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Button6.Location = New System.Drawing.Point(296, 168)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(48, 24)
        Me.Button6.TabIndex = 13
        Me.Button6.Text = "Font"
        '
        'DateLabel
        '
        Me.DateLabel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.DateLabel.Location = New System.Drawing.Point(104, 168)
        Me.DateLabel.Name = "DateLabel"
        Me.DateLabel.Size = New System.Drawing.Size(176, 24)
        Me.DateLabel.TabIndex = 0
        '
        'DateY
        '
        Me.DateY.Location = New System.Drawing.Point(104, 200)
        Me.DateY.MaxLength = 4
        Me.DateY.Name = "DateY"
        Me.DateY.Size = New System.Drawing.Size(40, 19)
        Me.DateY.TabIndex = 15
        Me.DateY.Text = ""
        '
        'DateX
        '
        Me.DateX.Location = New System.Drawing.Point(40, 200)
        Me.DateX.MaxLength = 4
        Me.DateX.Name = "DateX"
        Me.DateX.Size = New System.Drawing.Size(40, 19)
        Me.DateX.TabIndex = 14
        Me.DateX.Text = ""
        '
        'Label12
        '
        Me.Label12.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label12.Location = New System.Drawing.Point(16, 200)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(24, 24)
        Me.Label12.TabIndex = 0
        Me.Label12.Text = "X"
        '
        'Label13
        '
        Me.Label13.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label13.Location = New System.Drawing.Point(88, 200)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(16, 24)
        Me.Label13.TabIndex = 0
        Me.Label13.Text = "Y"
        '
        'ArtistCheck
        '
        Me.ArtistCheck.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ArtistCheck.Location = New System.Drawing.Point(8, 96)
        Me.ArtistCheck.Name = "ArtistCheck"
        Me.ArtistCheck.TabIndex = 6
        Me.ArtistCheck.Text = "作者名"
        '
        'DateCheck
        '
        Me.DateCheck.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.DateCheck.Location = New System.Drawing.Point(8, 160)
        Me.DateCheck.Name = "DateCheck"
        Me.DateCheck.TabIndex = 12
        Me.DateCheck.Text = "日付"
        '
        'Label1
        '
        Me.Label1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label1.Location = New System.Drawing.Point(152, 56)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(72, 32)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "最大文字数 (0:制限なし)"
        '
        'Label2
        '
        Me.Label2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label2.Location = New System.Drawing.Point(152, 128)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(72, 24)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "最大文字数 (0:制限なし)"
        '
        'Label3
        '
        Me.Label3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label3.Location = New System.Drawing.Point(152, 200)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(72, 24)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "最大文字数 (0:制限なし)"
        '
        'TitleMax
        '
        Me.TitleMax.Location = New System.Drawing.Point(232, 56)
        Me.TitleMax.MaxLength = 4
        Me.TitleMax.Name = "TitleMax"
        Me.TitleMax.Size = New System.Drawing.Size(40, 19)
        Me.TitleMax.TabIndex = 4
        Me.TitleMax.Text = ""
        '
        'ArtistMax
        '
        Me.ArtistMax.Location = New System.Drawing.Point(232, 128)
        Me.ArtistMax.MaxLength = 4
        Me.ArtistMax.Name = "ArtistMax"
        Me.ArtistMax.Size = New System.Drawing.Size(40, 19)
        Me.ArtistMax.TabIndex = 10
        Me.ArtistMax.Text = ""
        '
        'DateMax
        '
        Me.DateMax.Location = New System.Drawing.Point(232, 200)
        Me.DateMax.MaxLength = 4
        Me.DateMax.Name = "DateMax"
        Me.DateMax.Size = New System.Drawing.Size(40, 19)
        Me.DateMax.TabIndex = 16
        Me.DateMax.Text = ""
        '
        'RateX
        '
        Me.RateX.Location = New System.Drawing.Point(40, 272)
        Me.RateX.MaxLength = 4
        Me.RateX.Name = "RateX"
        Me.RateX.Size = New System.Drawing.Size(40, 19)
        Me.RateX.TabIndex = 20
        Me.RateX.Text = ""
        '
        'Label4
        '
        Me.Label4.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label4.Location = New System.Drawing.Point(16, 272)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(24, 24)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "X"
        '
        'Label7
        '
        Me.Label7.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label7.Location = New System.Drawing.Point(88, 272)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(16, 24)
        Me.Label7.TabIndex = 0
        Me.Label7.Text = "Y"
        '
        'Label11
        '
        Me.Label11.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label11.Location = New System.Drawing.Point(152, 272)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(72, 24)
        Me.Label11.TabIndex = 0
        Me.Label11.Text = "最大文字数 (0:制限なし)"
        '
        'RateMax
        '
        Me.RateMax.Location = New System.Drawing.Point(232, 272)
        Me.RateMax.MaxLength = 4
        Me.RateMax.Name = "RateMax"
        Me.RateMax.Size = New System.Drawing.Size(40, 19)
        Me.RateMax.TabIndex = 22
        Me.RateMax.Text = ""
        '
        'RateShadow
        '
        Me.RateShadow.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RateShadow.Location = New System.Drawing.Point(296, 272)
        Me.RateShadow.Name = "RateShadow"
        Me.RateShadow.Size = New System.Drawing.Size(40, 16)
        Me.RateShadow.TabIndex = 23
        Me.RateShadow.Text = "影"
        '
        'RateFont
        '
        Me.RateFont.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RateFont.Location = New System.Drawing.Point(296, 240)
        Me.RateFont.Name = "RateFont"
        Me.RateFont.Size = New System.Drawing.Size(48, 24)
        Me.RateFont.TabIndex = 19
        Me.RateFont.Text = "Font"
        '
        'RateLabel
        '
        Me.RateLabel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RateLabel.Location = New System.Drawing.Point(104, 240)
        Me.RateLabel.Name = "RateLabel"
        Me.RateLabel.Size = New System.Drawing.Size(176, 24)
        Me.RateLabel.TabIndex = 0
        '
        'RateCheck
        '
        Me.RateCheck.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RateCheck.Location = New System.Drawing.Point(8, 232)
        Me.RateCheck.Name = "RateCheck"
        Me.RateCheck.TabIndex = 18
        Me.RateCheck.Text = "マイレート"
        '
        'RateY
        '
        Me.RateY.Location = New System.Drawing.Point(104, 272)
        Me.RateY.MaxLength = 4
        Me.RateY.Name = "RateY"
        Me.RateY.Size = New System.Drawing.Size(40, 19)
        Me.RateY.TabIndex = 21
        Me.RateY.Text = ""
        '
        'Button8
        '
        Me.Button8.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Button8.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Button8.Location = New System.Drawing.Point(192, 464)
        Me.Button8.Name = "Button8"
        Me.Button8.Size = New System.Drawing.Size(80, 24)
        Me.Button8.TabIndex = 9
        Me.Button8.Text = "OK"
        '
        'Button9
        '
        Me.Button9.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button9.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Button9.Location = New System.Drawing.Point(280, 464)
        Me.Button9.Name = "Button9"
        Me.Button9.Size = New System.Drawing.Size(80, 24)
        Me.Button9.TabIndex = 10
        Me.Button9.Text = "Cancel"
        '
        'ArtworkX
        '
        Me.ArtworkX.Location = New System.Drawing.Point(112, 392)
        Me.ArtworkX.MaxLength = 4
        Me.ArtworkX.Name = "ArtworkX"
        Me.ArtworkX.Size = New System.Drawing.Size(40, 19)
        Me.ArtworkX.TabIndex = 5
        Me.ArtworkX.Text = ""
        '
        'Label14
        '
        Me.Label14.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label14.Location = New System.Drawing.Point(168, 392)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(16, 24)
        Me.Label14.TabIndex = 0
        Me.Label14.Text = "Y"
        '
        'Label15
        '
        Me.Label15.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label15.Location = New System.Drawing.Point(80, 392)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(24, 24)
        Me.Label15.TabIndex = 0
        Me.Label15.Text = "X"
        '
        'ArtworkCheck
        '
        Me.ArtworkCheck.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ArtworkCheck.Location = New System.Drawing.Point(16, 392)
        Me.ArtworkCheck.Name = "ArtworkCheck"
        Me.ArtworkCheck.Size = New System.Drawing.Size(56, 24)
        Me.ArtworkCheck.TabIndex = 4
        Me.ArtworkCheck.Text = "画像"
        '
        'ArtworkY
        '
        Me.ArtworkY.Location = New System.Drawing.Point(200, 392)
        Me.ArtworkY.MaxLength = 4
        Me.ArtworkY.Name = "ArtworkY"
        Me.ArtworkY.Size = New System.Drawing.Size(40, 19)
        Me.ArtworkY.TabIndex = 6
        Me.ArtworkY.Text = ""
        '
        'Label16
        '
        Me.Label16.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label16.Location = New System.Drawing.Point(168, 424)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(32, 24)
        Me.Label16.TabIndex = 0
        Me.Label16.Text = "高さ"
        '
        'ArtworkWidth
        '
        Me.ArtworkWidth.Location = New System.Drawing.Point(112, 424)
        Me.ArtworkWidth.MaxLength = 4
        Me.ArtworkWidth.Name = "ArtworkWidth"
        Me.ArtworkWidth.Size = New System.Drawing.Size(40, 19)
        Me.ArtworkWidth.TabIndex = 7
        Me.ArtworkWidth.Text = ""
        '
        'ArtworkHeight
        '
        Me.ArtworkHeight.Location = New System.Drawing.Point(200, 424)
        Me.ArtworkHeight.MaxLength = 4
        Me.ArtworkHeight.Name = "ArtworkHeight"
        Me.ArtworkHeight.Size = New System.Drawing.Size(40, 19)
        Me.ArtworkHeight.TabIndex = 8
        Me.ArtworkHeight.Text = ""
        '
        'Label17
        '
        Me.Label17.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label17.Location = New System.Drawing.Point(80, 424)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(24, 24)
        Me.Label17.TabIndex = 0
        Me.Label17.Text = "幅"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label18)
        Me.GroupBox2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox2.Location = New System.Drawing.Point(8, 368)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(352, 88)
        Me.GroupBox2.TabIndex = 3
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "画像表示設定"
        '
        'Label18
        '
        Me.Label18.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label18.Location = New System.Drawing.Point(240, 48)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(96, 24)
        Me.Label18.TabIndex = 0
        Me.Label18.Text = "0:自動(幅・高さ、どちらか一方のみ)"
        '
        'Form3
        '
        Me.AcceptButton = Me.Button8
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.CancelButton = Me.Button9
        Me.ClientSize = New System.Drawing.Size(370, 496)
        Me.Controls.Add(Me.Button8)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.PNGText)
        Me.Controls.Add(Me.ArtworkX)
        Me.Controls.Add(Me.ArtworkY)
        Me.Controls.Add(Me.ArtworkWidth)
        Me.Controls.Add(Me.ArtworkHeight)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Button9)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.ArtworkCheck)
        Me.Controls.Add(Me.Label16)
        Me.Controls.Add(Me.Label17)
        Me.Controls.Add(Me.GroupBox2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Form3"
        Me.Text = "NowBook [画面関連設定]"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
