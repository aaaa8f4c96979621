' Makes a multiline gTextBox with a vertical scrollbar and a character limit passed to the base
' class, sized 350 by 60 pixels unless told otherwise.
Imports System.Windows.Forms

Public Class gTextArea

    Inherits gTextBox

    Public Sub New(ByVal aLength As Integer, _
                   Optional ByVal aWidth As Integer = 350, _
                   Optional ByVal aHeight As Integer = 60)

        MyBase.New(aLength)

        MyBase.Multiline = True
        MyBase.ScrollBars = ScrollBars.Vertical
        MyBase.Width = aWidth
        MyBase.Height = aHeight

    End Sub

End Class
