' Provides an editing panel for a single Tdatatypes record, with text boxes for its category and
' two descriptions. The constructor keeps both records and builds the fields. In update mode the
' fields start from the record's values; otherwise the new record takes the parent type's Ttypeid.
' Committing needs a non-blank first description, then copies all three boxes back into the record
' before the base commit runs.
Imports AllergyMaster.AllergyDB
Public Class TDataTypeForm
    Inherits gFormPanel

    Private currentTDataType As Tdatatypes
    Private currentTType As Ttypes

    Private WithEvents tbdesc1 As gTextBox
    Private WithEvents tbdesc2 As gTextBox
    Private WithEvents tbcategory As gTextBox

    Public Sub New(ByRef aLabelPanel As gTitlePanel, ByRef aTType As Ttypes, ByRef aTDataType As Tdatatypes, ByVal isForUpdate As Boolean)
        MyBase.New(aLabelPanel, isForUpdate, 8)

        currentTType = aTType
        currentTDataType = aTDataType
        prepareForm()
    End Sub
    Private Sub prepareForm()
        tbcategory = New gTextBox(50, 150)
        tbdesc1 = New gTextBox(50, 200)
        tbdesc2 = New gTextBox(50, 200)

        If forUpdate Then
            tbdesc1.Text = currentTDataType.Desc1
            tbdesc2.Text = currentTDataType.Desc2
            tbcategory.Text = currentTDataType.Category
        Else
            ' A new record has no parent yet, so it is linked here before any commit can run.
            currentTDataType.Ttypeid = currentTType.Ttypeid
        End If

        smartAdd("Κατηγορία:", tbcategory)
        smartAdd("Περιγραφή 1:", tbdesc1)
        smartAdd("Περιγραφή 2:", tbdesc2)
    End Sub

    Protected Overrides Sub commitButtonClicked()
        ' Trimming rejects whitespace-only input, and only the first description is required.
        ' Category and the second description may be left empty.
        If tbdesc1.Text.Trim = "" Then
            labelPanel.setError("Πρέπει να δώσετε μία περιγραφή")
            tbdesc1.Focus()
        Else
            currentTDataType.Category = tbcategory.Text
            currentTDataType.Desc1 = tbdesc1.Text
            currentTDataType.Desc2 = tbdesc2.Text

            MyBase.commitButtonClicked()
        End If
    End Sub
    Private Sub commitUserLostFocusHandler()
        labelPanel.setError("")
    End Sub
    Public Overrides Sub gFocus()
        tbcategory.Focus()
    End Sub
End Class
