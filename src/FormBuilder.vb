' Builds the editor panels for Pelates, Visits, Tests, Ttypes, Tdatatypes and Settings records and
' for the connection. Each call sets the title on one shared title panel and hands that panel to
' the new form's constructor, together with the record and, where one exists, a flag for new
' versus edit. The caller gets back a Panel to host. The builder holds no state except that title
' panel, so the title always reflects the most recent request.
Imports System.Windows.Forms
Public Class FormBuilder

    ''' <summary>
    ''' Every panel this builder creates receives this same instance, and each setTitle call
    ''' overwrites whatever title the earlier panel showed.
    ''' </summary>
    Private labelPanel As New gTitlePanel

    Public Function getNewCustomerPanel(ByRef aNewUser As AllergyDB.Pelates) As Panel
        ' The title is set before the form is constructed, so the shared panel already carries it
        ' when it is handed over.
        labelPanel.setTitle("Νέος ασθενής")
        ' False marks a new record; the matching update method below passes True for the same
        ' record type.
        Dim myPNewUserForm As New UserForm(Me.labelPanel, aNewUser, False)
        Return myPNewUserForm
    End Function

    Public Function getUpdateCustomerPanel(ByRef aUser As AllergyDB.Pelates) As Panel
        labelPanel.setTitle("Επεξεργασία ασθενή")
        Dim myPEditUserForm As New UserForm(Me.labelPanel, aUser, True)
        Return myPEditUserForm
    End Function

    Public Function getNewVisitPanel(ByRef aCustomer As AllergyDB.Pelates, ByRef aNewVisit As AllergyDB.Visits) As Panel
        ' The title is composed from the record's Lastname and Firstname, so Lastname "A" and
        ' Firstname "B" give "A B | " followed by the fixed suffix.
        labelPanel.setTitle(aCustomer.Lastname & " " & aCustomer.Firstname & " | Επίσκεψη")
        ' Only the Pid is passed, which links the visit to its owner; the Pelates object itself
        ' stays with the caller.
        Dim myPNewVisitPanel As New VisitForm(Me.labelPanel, aNewVisit, aCustomer.Pid, False)
        Return myPNewVisitPanel
    End Function

    Public Function getUpdateVisitPanel(ByRef aCustomer As AllergyDB.Pelates, ByRef aVisit As AllergyDB.Visits) As Panel
        labelPanel.setTitle(aCustomer.Lastname & " " & aCustomer.Firstname & " | Διόρθωση επίσκεψης")
        Dim myPUVisitPanel As New VisitForm(Me.labelPanel, aVisit, aCustomer.Pid, True)
        Return myPUVisitPanel
    End Function

    Public Function getNewTestPanel(ByRef aCustomer As AllergyDB.Pelates, ByRef aNewTest As AllergyDB.Tests, ByRef aDb As AllergyDBContext) As Panel
        labelPanel.setTitle(aCustomer.Lastname & " " & aCustomer.Firstname & " | Τέστ")
        ' Unlike the visit forms, the test forms also receive the database context, and the
        ' builder does not keep a reference to it.
        Dim myPNewTestPanel As New TestForm(Me.labelPanel, aNewTest, aCustomer.Pid, False, aDb)
        Return myPNewTestPanel
    End Function

    Public Function getUpdateTestPanel(ByRef aCustomer As AllergyDB.Pelates, ByRef aTest As AllergyDB.Tests, ByRef aDb As AllergyDBContext) As Panel
        labelPanel.setTitle(aCustomer.Lastname & " " & aCustomer.Firstname & " | Διόρθωση τέστ")
        Dim myPUpdateTestPanel As New TestForm(Me.labelPanel, aTest, aCustomer.Pid, True, aDb)
        Return myPUpdateTestPanel
    End Function

    Public Function getNewTTypePanel(ByRef aNewTestType As AllergyDB.Ttypes) As Panel
        labelPanel.setTitle("Νέο είδος τέστ")
        Dim myTTypePanel As New TTypeForm(Me.labelPanel, aNewTestType, False)
        Return myTTypePanel
    End Function

    Public Function getUpdateTTypePanel(ByRef aTestType As AllergyDB.Ttypes) As Panel
        labelPanel.setTitle("Αλλαγή ονόματος τέστ")
        Dim myTTypePanel As New TTypeForm(Me.labelPanel, aTestType, True)
        Return myTTypePanel
    End Function

    Public Function getNewTDataTypePanel(ByRef aTestType As AllergyDB.Ttypes, ByRef aTDataType As AllergyDB.Tdatatypes) As Panel
        labelPanel.setTitle("Νέο δεδομένο τεστ")
        ' Both the parent Ttypes record and the Tdatatypes record go to the form.
        Dim myTDataTypePanel As New TDataTypeForm(Me.labelPanel, aTestType, aTDataType, False)
        Return myTDataTypePanel
    End Function

    Public Function getUpdateTDataTypePanel(ByRef aTestType As AllergyDB.Ttypes, ByRef aTDataType As AllergyDB.Tdatatypes) As Panel
        labelPanel.setTitle("Επεξεργασία δεδομένου τεστ")
        Dim myTDataTypePanel As New TDataTypeForm(Me.labelPanel, aTestType, aTDataType, True)
        Return myTDataTypePanel
    End Function

    Public Function getUpdateSettingsPanel(ByRef aSettings As AllergyDB.Settings) As Panel
        labelPanel.setTitle("Επεξεργασία ρυθμίσεων")
        ' Settings has only an update variant, so the flag here is always True.
        Dim mySettingsPanel As New SettingsForm(Me.labelPanel, aSettings, True)
        Return mySettingsPanel
    End Function

    Public Function getUpdateConnectionPanel() As Panel
        labelPanel.setTitle("Επεξεργασία Σύνδεσης")
        ' Only the title panel is passed; the builder supplies no record to the connection form.
        Dim myConnectionPanel As New ConnectionForm(Me.labelPanel)
        Return myConnectionPanel
    End Function

End Class
