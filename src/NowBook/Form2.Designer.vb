<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form2
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents ServerText As System.Windows.Forms.TextBox
    Friend WithEvents UserText As System.Windows.Forms.TextBox
    Friend WithEvents PassText As System.Windows.Forms.TextBox
    Friend WithEvents PathText As System.Windows.Forms.TextBox
    Friend WithEvents HtmlText As System.Windows.Forms.TextBox
    Friend WithEvents AmazonText As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents PNGText As System.Windows.Forms.TextBox
    Friend WithEvents Button3 As System.Windows.Forms.Button

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Form2))
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.ServerText = New System.Windows.Forms.TextBox
        Me.UserText = New System.Windows.Forms.TextBox
        Me.PassText = New System.Windows.Forms.TextBox
        Me.PathText = New System.Windows.Forms.TextBox
        Me.HtmlText = New System.Windows.Forms.TextBox
        Me.AmazonText = New System.Windows.Forms.TextBox
        Me.Button1 = New System.Windows.Forms.Button
        Me.Button2 = New System.Windows.Forms.Button
        Me.PNGText = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Button3 = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label2.Location = New System.Drawing.Point(16, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(112, 16)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "FTPサーバ名"
        '
        'Label3
        '
        Me.Label3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label3.Location = New System.Drawing.Point(16, 56)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(152, 16)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "FTPユーザ名"
        '
        'Label4
        '
        Me.Label4.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label4.Location = New System.Drawing.Point(16, 96)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(152, 16)
        Me.Label4.TabIndex = 1
        Me.Label4.Text = "パスワード"
        '
        'Label5
        '
        Me.Label5.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label5.Location = New System.Drawing.Point(16, 136)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(144, 16)
        Me.Label5.TabIndex = 1
        Me.Label5.Text = "FTP格納パス"
        '
        'Label6
        '
        Me.Label6.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label6.Location = New System.Drawing.Point(16, 176)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(152, 16)
        Me.Label6.TabIndex = 1
        Me.Label6.Text = "アップロードhtmlファイル名"
        '
        'Label7
        '
        Me.Label7.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label7.Location = New System.Drawing.Point(16, 256)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(120, 16)
        Me.Label7.TabIndex = 1
        Me.Label7.Text = "AmazonアソシエイトID"
        '
        'ServerText
        '
        Me.ServerText.Location = New System.Drawing.Point(16, 32)
        Me.ServerText.Name = "ServerText"
        Me.ServerText.Size = New System.Drawing.Size(256, 19)
        Me.ServerText.TabIndex = 0
        Me.ServerText.Text = ""
        '
        'UserText
        '
        Me.UserText.Location = New System.Drawing.Point(16, 72)
        Me.UserText.Name = "UserText"
        Me.UserText.Size = New System.Drawing.Size(160, 19)
        Me.UserText.TabIndex = 1
        Me.UserText.Text = ""
        '
        'PassText
        '
        Me.PassText.Location = New System.Drawing.Point(16, 112)
        Me.PassText.Name = "PassText"
        Me.PassText.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.PassText.Size = New System.Drawing.Size(160, 19)
        Me.PassText.TabIndex = 2
        Me.PassText.Text = ""
        '
        'PathText
        '
        Me.PathText.Location = New System.Drawing.Point(16, 152)
        Me.PathText.Name = "PathText"
        Me.PathText.Size = New System.Drawing.Size(160, 19)
        Me.PathText.TabIndex = 3
        Me.PathText.Text = ""
        '
        'HtmlText
        '
        Me.HtmlText.Location = New System.Drawing.Point(16, 192)
        Me.HtmlText.Name = "HtmlText"
        Me.HtmlText.Size = New System.Drawing.Size(160, 19)
        Me.HtmlText.TabIndex = 4
        Me.HtmlText.Text = ""
        '
        'AmazonText
        '
        Me.AmazonText.Location = New System.Drawing.Point(16, 272)
        Me.AmazonText.Name = "AmazonText"
        Me.AmazonText.Size = New System.Drawing.Size(160, 19)
        Me.AmazonText.TabIndex = 6
        Me.AmazonText.Text = ""
        '
        'Button1
        '
        Me.Button1.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Button1.Location = New System.Drawing.Point(192, 232)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(88, 24)
        Me.Button1.TabIndex = 8
        Me.Button1.Text = "OK"
        '
        'Button2
        '
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Button2.Location = New System.Drawing.Point(192, 264)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(88, 24)
        Me.Button2.TabIndex = 9
        Me.Button2.Text = "Cancel"
        '
        'PNGText
        '
        Me.PNGText.Location = New System.Drawing.Point(16, 232)
        Me.PNGText.Name = "PNGText"
        Me.PNGText.Size = New System.Drawing.Size(160, 19)
        Me.PNGText.TabIndex = 5
        Me.PNGText.Text = ""
        '
        'Label1
        '
        Me.Label1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label1.Location = New System.Drawing.Point(16, 216)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(152, 16)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "アップロードpngファイル名"
        '
        'Button3
        '
        Me.Button3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Button3.Location = New System.Drawing.Point(192, 72)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(88, 48)
        Me.Button3.TabIndex = 7
        Me.Button3.Text = "画像関連設定"
        '
        'Form2
        '
        Me.AcceptButton = Me.Button1
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.CancelButton = Me.Button2
        Me.ClientSize = New System.Drawing.Size(292, 304)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.ServerText)
        Me.Controls.Add(Me.UserText)
        Me.Controls.Add(Me.PassText)
        Me.Controls.Add(Me.PathText)
        Me.Controls.Add(Me.HtmlText)
        Me.Controls.Add(Me.AmazonText)
        Me.Controls.Add(Me.PNGText)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "Form2"
        Me.Text = "NowBook 環境設定]"
        Me.ResumeLayout(False)

    End Sub

End Class
