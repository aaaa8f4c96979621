''' <summary>
''' A ToolStripButton showing its text with an unscaled image aligned middle-left.
''' </summary>
Public Class gLeftToolStripButton
    Inherits ToolStripButton

    Public Sub New(ByVal aText As String, ByVal anImage As Image)
        MyBase.New()
        Me.Text = aText
        Me.Image = anImage
        Me.ImageScaling = ToolStripItemImageScaling.None
        Me.ImageAlign = ContentAlignment.MiddleLeft
    End Sub
End Class
