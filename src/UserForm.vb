' Shows an editable form for the personal and medical fields of a Pelates record, used both to
' enter a new record and to edit an existing one. The constructor stores the record and calls
' prepareForm, which builds the input controls, fills them from the record in update mode, and
' adds them to the panel with labels through smartAdd. On commit, commitButtonClicked checks that
' first and last name are present, copies the controls' values back into the same record, and then
' hands over to the base class's commit. The birth date is copied back only after the picker has
' raised ValueChanged, which birthdateChanged tracks.
Imports System
Imports System.Windows.Forms
Imports AllergyMaster.AllergyDB

Public Class UserForm
    Inherits gFormPanel

    ''' <summary>
    ''' Record being edited: prepareForm reads it to fill the controls, and commitButtonClicked
    ''' writes the edits back into it rather than into a new object.
    ''' </summary>
    Private currentUser As Pelates

    Private WithEvents tbFirstname As gTextBox
    Private WithEvents tbLastname As gTextBox
    Private WithEvents tbFathersname As gTextBox
    Private WithEvents tbMothersname As gTextBox
    Private WithEvents tbAfm As gTextBox
    Private WithEvents tbAT As gTextBox
    Private WithEvents tbPhones As gTextBox
    Private WithEvents tbAddress As gTextBox
    Private WithEvents tbAmka As gTextBox
    Private WithEvents tbJob As gTextBox
    Private WithEvents tbInsurance As gTextBox
    Private WithEvents tbFamilyDoctor As gTextBox
    Private WithEvents tbTreatment As gTextBox
    Private WithEvents tbApoxrempsi As gTextBox
    Private WithEvents tbSmokingHabit As gTextBox
    Private WithEvents tbYearlySymptoms As gTextBox
    Private WithEvents tbImprovement As gTextBox
    Private WithEvents tbDailySymptoms As gTextBox
    Private WithEvents tbFamilyHistory As gTextBox
    Private WithEvents tbAnimalContact As gTextBox
    Private WithEvents tbPAllergy As gTextBox
    Private WithEvents tbFAllergy As gTextBox
    Private WithEvents tbHAllergy As gTextBox
    Private WithEvents tbOperations As gTextBox
    Private WithEvents mcBirthdate As DateTimePicker
    Private WithEvents tbNotes As gTextArea

    Private WithEvents xbFamilySmokers As CheckBox
    Private WithEvents cbSmoking As ComboBox
    ''' <summary>
    ''' Set by birthdateChangedHandler and read in commitButtonClicked, so the picker's value
    ''' reaches the record only after the picker has changed.
    ''' </summary>
    Private birthdateChanged As Boolean = False

    Public Sub New(ByRef aLabelPanel As gTitlePanel, ByRef aUser As Pelates, ByVal isForUpdate As Boolean)
        MyBase.New(aLabelPanel, isForUpdate, 30)
        ' Must be assigned before prepareForm runs, because in update mode prepareForm reads every
        ' field from this record.
        currentUser = aUser
        prepareForm()
    End Sub

    Private Sub prepareForm()
        tbLastname = New gTextBox(20)
        tbFirstname = New gTextBox(20)
        tbFathersname = New gTextBox(20)
        tbMothersname = New gTextBox(20)
        tbAfm = New gTextBox(15)
        tbAT = New gTextBox(20)
        tbPhones = New gTextBox(50, 150)
        tbAddress = New gTextBox(100, 200)
        tbAmka = New gTextBox(15)
        tbJob = New gTextBox(50)
        tbInsurance = New gTextBox(10, 80, {"ΙΚΑ", "ΤΕΒΕ", "Δημόσιο", "ΟΓΑ"})
        tbFamilyDoctor = New gTextBox(50, 100)
        tbTreatment = New gTextBox(200, 300)
        tbApoxrempsi = New gTextBox(100, 300)
        tbSmokingHabit = New gTextBox(100, 300)
        tbYearlySymptoms = New gTextBox(200, 300)
        tbDailySymptoms = New gTextBox(200, 300)
        tbImprovement = New gTextBox(200, 300, {"θάλασσα", "βουνό", "πάντα στις διακοπές", "καλοκαίρι", "υγρές καλοκαιρινές μέρες"})
        tbFamilyHistory = New gTextBox(500, 300)
        tbAnimalContact = New gTextBox(100, 200, {"σκύλος", "γάτα", "κότες", "άλογα", "καναρίνη", "παπαγαλάκι", "κουνέλι", "πρόβατο", "αγελάδα", "κατσίκα", "περιστέρι"})
        tbPAllergy = New gTextBox(100, 200)
        tbFAllergy = New gTextBox(100, 200, {"ψάρι", "οστρακοειδή", "αυγό", "σοκολάτα", "πορτοκάλι", "τομάτα", "χόρτα", "χυμοί βιομ.", "τυρί γιαούρ.", "γάλα αγ. πρόβ.", "μήλο", "ξηροί καρποί", "φρούτα", "όσπρια", "οινόπν.", "κονσέρβες"})
        tbHAllergy = New gTextBox(200, 300)
        tbOperations = New gTextBox(100, 200)
        mcBirthdate = New DateTimePicker()
        tbNotes = New gTextArea(1000, 450, 250)
        xbFamilySmokers = New CheckBox()
        ' In update mode the date row shows the stored Joindate. For a new record it shows the
        ' current time, but commitButtonClicked stamps Joindate with Now again at commit, so the
        ' stored value can be later than the one displayed.
        If (forUpdate) Then
            smartAdd("Ημ/νία:", currentUser.Joindate.ToString)

            tbLastname.Text = currentUser.Lastname
            tbFirstname.Text = currentUser.Firstname
            tbFathersname.Text = currentUser.Fathersname
            tbMothersname.Text = currentUser.Mothersname
            tbAfm.Text = currentUser.Afm
            tbAT.Text = currentUser.At
            tbPhones.Text = currentUser.Phones
            tbAddress.Text = currentUser.Address
            tbAmka.Text = currentUser.Amka
            tbJob.Text = currentUser.Job
            tbInsurance.Text = currentUser.Insurance
            tbFamilyDoctor.Text = currentUser.Familydoctor
            tbTreatment.Text = currentUser.Treatment
            tbApoxrempsi.Text = currentUser.Apoxrempsi
            tbSmokingHabit.Text = currentUser.Smokinghabit
            tbYearlySymptoms.Text = currentUser.Yearlysymptoms
            tbDailySymptoms.Text = currentUser.Dailysymptoms
            tbImprovement.Text = currentUser.Improvement
            tbFamilyHistory.Text = currentUser.Familyhistory
            tbAnimalContact.Text = currentUser.Animalcontact
            tbPAllergy.Text = currentUser.Pallergy
            tbFAllergy.Text = currentUser.Fallergy
            tbHAllergy.Text = currentUser.Hallergy
            tbOperations.Text = currentUser.Operations
            ' When no birth date is stored, the picker keeps its own default value. Commit writes
            ' the picker's value back only once it has changed, so no date is invented.
            If Not IsNothing(currentUser.Birthdate) Then
                mcBirthdate.Value = currentUser.Birthdate
            End If
            tbNotes.Text = currentUser.Notes
            xbFamilySmokers.Checked = currentUser.Familysmokers
        Else
            smartAdd("Ημ/νία:", Now.ToString)
        End If

        ' The date row was added above in both branches, so it comes before these rows. The
        ' remaining rows are added in the order of these calls.
        smartAdd("* Επίθετο:", tbLastname)
        smartAdd("* Όνομα:", tbFirstname)
        smartAdd("Όνομα πατρός:", tbFathersname)
        smartAdd("Όνομα μητρός:", tbMothersname)
        smartAdd("Ημ/νία γέννησης:", mcBirthdate)
        smartAdd("ΑΦΜ:", tbAfm)
        smartAdd("Τηλέφωνα:", tbPhones)
        smartAdd("Δ/νση:", tbAddress)
        smartAdd("ΑΜΚΑ:", tbAmka)
        smartAdd("Α.Τ.:", tbAT)
        smartAdd("Ασφάλεια:", tbInsurance)
        smartAdd("Επάγγελμα:", tbJob)
        smartAdd("Οικ. Ιατρός:", tbFamilyDoctor)
        smartAdd("Συμπτώματα χρονικά:", tbYearlySymptoms)
        smartAdd("Συμπτώματα ημέρας:", tbDailySymptoms)
        smartAdd("Παρ. καλυτέρευση:", tbImprovement)
        smartAdd("Οικ. ιστορικό:", tbFamilyHistory)
        smartAdd("Επαφή με ζώα:", tbAnimalContact)
        smartAdd("Φαρμ. αλλεργία:", tbPAllergy)
        smartAdd("Τροφική αλλεργία:", tbFAllergy)
        smartAdd("Αλλ. στα υμενόπτερα:", tbHAllergy)
        smartAdd("Θεραπευτική αγωγή:", tbTreatment)
        smartAdd("Εγχειρήσεις:", tbOperations)
        smartAdd("Απόχρεμψη:", tbApoxrempsi)
        smartAdd("Καπνίζοντες στο σπίτι:", xbFamilySmokers)
        smartAdd("Κάπνισμα:", tbSmokingHabit)
        smartAdd("Σημειώσεις:", tbNotes)
    End Sub

    Protected Overrides Sub commitButtonClicked()
        ' Trim is used only for this check, so a name of spaces alone is rejected. The stored text
        ' is the untrimmed input, so " Maria " is saved with its spaces. On failure the method
        ' returns before any field is copied, which leaves the record untouched.
        If (tbFirstname.Text.Trim = "" Or tbLastname.Text.Trim = "") Then
            labelPanel.setError("Το όνομα και το επίθετο είναι υποχρεωτικά")
            Return
        End If

        currentUser.Lastname = tbLastname.Text
        currentUser.Firstname = tbFirstname.Text
        currentUser.Fathersname = tbFathersname.Text
        currentUser.Mothersname = tbMothersname.Text
        currentUser.Afm = tbAfm.Text
        currentUser.At = tbAT.Text
        currentUser.Phones = tbPhones.Text
        currentUser.Address = tbAddress.Text
        currentUser.Amka = tbAmka.Text
        currentUser.Job = tbJob.Text
        currentUser.Insurance = tbInsurance.Text
        currentUser.Familydoctor = tbFamilyDoctor.Text
        currentUser.Treatment = tbTreatment.Text
        currentUser.Apoxrempsi = tbApoxrempsi.Text
        currentUser.Smokinghabit = tbSmokingHabit.Text
        currentUser.Yearlysymptoms = tbYearlySymptoms.Text
        currentUser.Dailysymptoms = tbDailySymptoms.Text
        currentUser.Improvement = tbImprovement.Text
        currentUser.Familyhistory = tbFamilyHistory.Text
        currentUser.Animalcontact = tbAnimalContact.Text
        currentUser.Pallergy = tbPAllergy.Text
        currentUser.Fallergy = tbFAllergy.Text
        currentUser.Hallergy = tbHAllergy.Text
        currentUser.Operations = tbOperations.Text
        ' Without this check, a record that had no birth date would receive the picker's default
        ' date just because the form was committed.
        If birthdateChanged Then currentUser.Birthdate = mcBirthdate.Value
        currentUser.Notes = tbNotes.Text
        currentUser.Familysmokers = xbFamilySmokers.Checked
        ' Only new records get a join date. An existing record keeps the Joindate it was loaded
        ' with.
        If (Not forUpdate) Then
            currentUser.Joindate = Now
        End If
        ' The base commit runs last, after the record holds all the edited values, and never runs
        ' when the name check fails.
        MyBase.commitButtonClicked()
    End Sub

    Private Sub commitUserLostFocusHandler()
        labelPanel.setError("")
    End Sub

    ''' <summary>
    ''' Attached through WithEvents when prepareForm assigns mcBirthdate. Both user edits and the
    ''' programmatic load in update mode set the flag.
    ''' </summary>
    Private Sub birthdateChangedHandler() Handles mcBirthdate.ValueChanged
        birthdateChanged = True
    End Sub

    ''' <summary>
    ''' Focus starts on the last name, which is the first row after the date and one of the two
    ''' fields that commit requires.
    ''' </summary>
    Public Overrides Sub gFocus()
        tbLastname.Focus()
    End Sub

End Class
