Option Strict Off
Option Explicit On 
Imports System.ComponentModel

Public Class CustomControl1

    Public Sub New()
        MyBase.New()

        'This call is required by the Control Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Calling the base raises Paint, so handlers attached to this control still run.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal pe As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(pe)
    End Sub

End Class
