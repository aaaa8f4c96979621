''' <summary>
''' A Button whose caption is set by both constructors; one sizes it to its text, the other gives it
''' a fixed width.
''' </summary>
Public Class gButton
    Inherits Button

    Public Sub New(ByVal aTitle As String)
        MyBase.New()
        Me.AutoSize = True
        Me.Text = aTitle
    End Sub

    Public Sub New(ByVal aTitle As String, ByVal aWidth As Integer)
        MyBase.New()
        Me.Text = aTitle
        Me.Width = aWidth
    End Sub

End Class
