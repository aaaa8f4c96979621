' Edits the remote host address kept in the application settings. The text box is filled from the
' saved value only when the base form is in update mode. Saving writes the box back to the setting
' before the base commit runs.
Imports System.Windows.Forms

Partial Public Class ConnectionForm
    Inherits gFormPanel

    Public Sub New(ByRef aLabelPanel As gTitlePanel)
        MyBase.New(aLabelPanel, True, 4)
        prepareForm()
    End Sub

    Private Sub prepareForm()

        tbHost = New gTextBox(100, 200)

        If forUpdate Then
            tbHost.Text = My.Settings.remoteHost
        End If

        smartAdd("Κεντρικός Η/Υ:", tbHost)

        showDelete(False)

        resetButton = New gButton("Επαναφορά")
        toolsPanel.Controls.Add(resetButton)

    End Sub

    Protected Overrides Sub commitButtonClicked()

        My.Settings.remoteHost = tbHost.Text

        MyBase.commitButtonClicked()

    End Sub

    ''' <summary>
    ''' An empty host makes this machine the server again once the form is saved.
    ''' </summary>
    Private Sub resetButtonClicked() Handles resetButton.Click
        tbHost.Text = ""
    End Sub

    Private Sub commitUserLostFocusHandler()
        labelPanel.setError("")
    End Sub

    ''' <summary>
    ''' Puts the cursor in the host box when the form is asked to take focus.
    ''' </summary>
    Public Overrides Sub gFocus()

        tbHost.Focus()

    End Sub

End Class
