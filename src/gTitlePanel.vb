''' <summary>
''' A 45-pixel header docked to the top, showing a grey bold title above a hidden orange-red error
''' banner, with a line drawn under the title. setTitle replaces the title and clears any error,
''' while setError shows the banner for a non-empty message and hides it for an empty one.
''' </summary>
Public Class gTitlePanel
    Inherits Panel

    Private titleLabel As Label
    Private errorLabel As Label

    Public Sub New()
        MyBase.New()
        titleLabel = New Label()
        errorLabel = New Label()
        ' This placeholder is never seen, because the label stays hidden until setError replaces
        ' the text.
        errorLabel.Text = "Error! No error detected!"
        errorLabel.Font = New Font("Tahoma", 12, FontStyle.Bold, GraphicsUnit.Pixel, CType(161, Byte))
        errorLabel.ForeColor = Color.WhiteSmoke
        errorLabel.BackColor = Color.OrangeRed
        errorLabel.TextAlign = ContentAlignment.MiddleCenter
        errorLabel.Dock = DockStyle.Fill
        errorLabel.Visible = False
        Me.Controls.Add(errorLabel)

        titleLabel.Font = New Font("Tahoma", 16, FontStyle.Bold, GraphicsUnit.Pixel, CType(161, Byte))
        titleLabel.ForeColor = Color.FromArgb(92, 92, 92)
        titleLabel.Dock = DockStyle.Top
        ' titleLabel is added after errorLabel, so it is docked first and takes the top band; the
        ' Fill label then gets only the space below it.
        Me.Controls.Add(titleLabel)
        Me.Dock = DockStyle.Top
        Me.Height = 45
    End Sub

    Public Sub setTitle(ByVal aTitle As String)
        titleLabel.Text = aTitle
        ' Each new title starts without an error banner.
        setError("")
    End Sub

    Public Sub setError(ByVal anError As String)
        errorLabel.Text = anError
        If anError = "" Then
            errorLabel.Visible = False
        Else
            errorLabel.Visible = True
        End If
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        Dim bottomBorderPen As New Pen(Color.FromArgb(141, 214, 217))
        ' The coordinates are fixed, so the line runs from x 4 to 570 at y 25 whatever the panel's
        ' width.
        e.Graphics.DrawLine(bottomBorderPen, New Point(4, 25), New Point(570, 25))
        bottomBorderPen.Dispose()
    End Sub
End Class
