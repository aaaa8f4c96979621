' Creates a label preset to 120 by 22 pixels, with its text right-aligned and vertically centered.
Imports System.Windows.Forms

Public Class gLabel

    Inherits Label

    Public Sub New(ByVal aText As String)
        Me.Text = aText
        Me.Width = 120
        Me.Height = 22
        Me.TextAlign = Drawing.ContentAlignment.MiddleRight
    End Sub

End Class
