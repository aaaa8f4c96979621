''' <summary>
''' Edits the description of an AllergyDB.Ttypes record through one text box on a gFormPanel. The
''' constructor keeps the record and builds the form, filling in the box only in update mode. On
''' commit, blank text shows an error and puts focus back in the box; otherwise the text is written
''' to the record before the base commit runs.
''' </summary>
Public Class TTypeForm
    Inherits gFormPanel

    Private currentTType As AllergyDB.Ttypes
    Private WithEvents tbdesc As gTextBox


    Public Sub New(ByRef aLabelPanel As gTitlePanel, ByRef aTType As AllergyDB.Ttypes, _
                   ByVal isForUpdate As Boolean)

        MyBase.New(aLabelPanel, isForUpdate, 8)

        currentTType = aTType

        prepareForm()
    End Sub

    Private Sub prepareForm()

        'create the text box
        tbdesc = New gTextBox(100, 200)

        If forUpdate Then
            tbdesc.Text = currentTType.Description
        End If

        smartAdd("Όνομα τέστ:", tbdesc)
    End Sub

    Protected Overrides Sub commitButtonClicked()

        'if the name is empty
        If tbdesc.Text.Trim = "" Then
            labelPanel.setError("Πρέπει να δώσετε ένα όνομα")
            tbdesc.Focus()
            Exit Sub
        End If

        ' The text is stored untrimmed, since only the emptiness check trims it.
        currentTType.Description = tbdesc.Text

        MyBase.commitButtonClicked()
    End Sub


    Private Sub commitUserLostFocusHandler()
        labelPanel.setError("")
    End Sub


    Public Overrides Sub gFocus()
        tbdesc.Focus()
    End Sub
End Class
