Imports AllergyMaster.AllergyDB

''' <summary>
''' Edits the letterhead of the Settings row that the reports print. There is no delete, as in
''' ConnectionForm.
''' </summary>
Public Class SettingsForm
    Inherits gFormPanel

    ''' <summary>
    ''' This is the object the caller passed. Commit writes the edited texts back onto this same
    ''' object, not onto a copy.
    ''' </summary>
    Private currentSettings As Settings

    Private WithEvents tbDrname As gTextBox
    Private WithEvents tbDrtitle As gTextBox
    Private WithEvents tbDrsubtitle As gTextBox
    Private WithEvents tbDraddr As gTextBox
    Private WithEvents tbDrphone As gTextBox
    Private WithEvents tbDrextra As gTextBox

    Public Sub New(ByRef aLabelPanel As gTitlePanel, ByRef aSettings As Settings, ByVal isForUpdate As Boolean)
        MyBase.New(aLabelPanel, isForUpdate, 6)
        currentSettings = aSettings
        prepareForm()
    End Sub

    Private Sub prepareForm()
        tbDrname = New gTextBox(100, 300)
        tbDrtitle = New gTextBox(100, 300)
        tbDrsubtitle = New gTextBox(100, 300)
        tbDraddr = New gTextBox(100, 300)
        tbDrphone = New gTextBox(100, 300)
        tbDrextra = New gTextBox(100, 300)

        ' Each box starts with the stored value, so the form opens on the current letterhead and a
        ' commit without edits writes back the same texts.
        tbDrname.Text = currentSettings.Drname
        tbDrtitle.Text = currentSettings.Drtitle
        tbDrsubtitle.Text = currentSettings.Drsubtitle
        tbDraddr.Text = currentSettings.Draddr
        tbDrphone.Text = currentSettings.Drphone
        tbDrextra.Text = currentSettings.Drextra

        smartAdd("Ιατρός:", tbDrname)
        smartAdd("Τίτλος:", tbDrtitle)
        smartAdd("Υπότιτλος:", tbDrsubtitle)
        smartAdd("Διεύθυνση:", tbDraddr)
        smartAdd("Τηλέφωνο:", tbDrphone)
        smartAdd("Επιπλέον:", tbDrextra)

        ' The Settings row can be edited but never removed.
        showDelete(False)
    End Sub

    ''' <summary>
    ''' All six boxes are copied onto currentSettings before the base commit runs, so the base class
    ''' works with the new values. Calling the base first would hand it the old ones.
    ''' </summary>
    Protected Overrides Sub commitButtonClicked()
        currentSettings.Drname = tbDrname.Text
        currentSettings.Drtitle = tbDrtitle.Text
        currentSettings.Drsubtitle = tbDrsubtitle.Text
        currentSettings.Draddr = tbDraddr.Text
        currentSettings.Drphone = tbDrphone.Text
        currentSettings.Drextra = tbDrextra.Text

        MyBase.commitButtonClicked()
    End Sub

    ''' <summary>
    ''' Focus goes to the first field, the doctor's name.
    ''' </summary>
    Public Overrides Sub gFocus()
        tbDrname.Focus()
    End Sub

End Class
