''' <summary>
''' Shows the program's title, version and description, with an OK button.
''' </summary>
Public Class About
    Inherits Form

    ''' <summary>
    ''' The form's look is fixed here: a fixed dialog border with no maximize or minimize box,
    ''' centred on the window that shows it.
    ''' </summary>
    Public Sub New()
        Me.Text = "Σχετικά"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(360, 130)
        Me.BackColor = Color.White

        Dim myInfo = My.Application.Info
        Dim LBInfo As New Label
        LBInfo.Dock = DockStyle.Fill
        LBInfo.TextAlign = ContentAlignment.MiddleCenter
        ' Argument {3} is the line break, so the label shows three lines: the assembly title, the
        ' version after "Έκδοση", then the description.
        LBInfo.Text = String.Format("{0}{3}Έκδοση {1}{3}{2}", myInfo.Title, myInfo.Version, myInfo.Description, Environment.NewLine)

        Dim okButton As New gButton("OK")
        okButton.Dock = DockStyle.Bottom
        ' Shown modally, a click closes the dialog with OK, and AcceptButton makes Enter do the
        ' same.
        okButton.DialogResult = DialogResult.OK
        Me.AcceptButton = okButton

        ' Docking takes the last added control first, so the button gets its bottom strip before
        ' the Fill label takes what is left. In the other order the label would lie under the
        ' button.
        Me.Controls.Add(LBInfo)
        Me.Controls.Add(okButton)
    End Sub

End Class
