''' <summary>
''' Chooses the book that the next send writes and draws: section Book of .\NowBook.ini, through
''' the INI calls of Form1.
''' </summary>
Public Class Form4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Button1's DialogResult is OK, so the dialog closes right after these writes. Cancel writes
    ''' nothing.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Form1.SetINIValue("Book", "Title", TitleText.Text(), ".\NowBook.ini")
        Form1.SetINIValue("Book", "Artist", ArtistText.Text(), ".\NowBook.ini")
        Form1.SetINIValue("Book", "ISBN", ISBNText.Text(), ".\NowBook.ini")
        Form1.SetINIValue("Book", "MyRate", RateText.Text(), ".\NowBook.ini")
    End Sub

    Private Sub Form4_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The defaults are those the send uses for a missing key.
        TitleText.Text = Form1.GetINIValue("Book", "Title", "", ".\NowBook.ini")
        ArtistText.Text = Form1.GetINIValue("Book", "Artist", "", ".\NowBook.ini")
        ISBNText.Text = Form1.GetINIValue("Book", "ISBN", "", ".\NowBook.ini")
        RateText.Text = Form1.GetINIValue("Book", "MyRate", "0", ".\NowBook.ini")
    End Sub

End Class
