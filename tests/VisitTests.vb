''' <summary>
''' Tests of visits: the check that two visits may not share a time, the day calendar and the
''' printed patient report. Each test starts from Online on a new database. Patients are added
''' through the patient card, or written directly through a separate Database() context and then
''' opened with OpenPatient so the card loads them. Database checks use a context of their own, so
''' they see only what was committed.
''' </summary>
Public Class VisitTests

    ''' <summary>Opens a patient from the search of a new patient card, as the user does.</summary>
    Friend Shared Sub OpenPatient(ByVal main As FMain, ByVal prefix As String)
        ' The search prefix must make the wanted patient the first match, because index 0 is
        ' selected. The double-click handler is called by reflection, since no mouse event is
        ' raised.
        Run(Sub()
                Click(main, "TSBCustomers")
                Dim card = GetField(main, "aUserCard")
                CType(GetField(card, "TBSearch"), ToolStripTextBox).Text = prefix
                CType(GetField(card, "LBCustomers"), ListBox).SelectedIndex = 0
                CallMethod(card, "LBCustomers_DClick")
            End Sub)
    End Sub

    ''' <summary>Fills the open visit form with a time of today and notes, and saves it.</summary>
    Private Shared Sub commitVisit(ByVal main As FMain, ByVal hour As Integer, ByVal minute As Integer, Optional ByVal notes As String = Nothing)
        ' The form is fetched before the values are set, so the commit below goes to the same
        ' form. Commit with no box names only presses commit.
        Dim form = CurrentForm(main)
        Run(Sub()
                ' The date and the time are set separately: the picker gives the day, and
                ' gTimeControl gives the hour and minute.
                CType(GetField(form, "dtVisitTS"), DateTimePicker).Value = Today
                CType(GetField(form, "gtcVisitTime"), gTimeControl).setTime(Today.AddHours(hour).AddMinutes(minute))
                ' When notes is Nothing, the box keeps its text, so an edit that only moves the
                ' time keeps the visit's notes.
                If notes IsNot Nothing Then CType(GetField(form, "tbNotes"), TextBox).Text = notes
            End Sub)
        Commit(form)
    End Sub

    Private Shared Sub selectVisit(ByVal main As FMain, ByVal index As Integer)
        Run(Sub() CType(GetField(GetField(main, "aUserCard"), "LBVisits"), ListBox).SelectedIndex = index)
    End Sub

    <Fact>
    Public Sub AddEditAndDeleteVisitsThatMayNotClash()
        Dim main = Online()
        ' After the second patient is added, the card shows that patient, so the first visit
        ' belongs to them.
        PatientTests.AddPatient(main, "Αντωνίου", "Μαρία")
        PatientTests.AddPatient(main, "Βασιλείου", "Νίκος")
        Run(Sub() Click(GetField(main, "aUserCard"), "BTVisitAdd"))
        commitVisit(main, 10, 30, "Έλεγχος")

        ' Another patient at the very same time: the error names the patient who has it.
        OpenPatient(main, "Αντ")
        Run(Sub() Click(GetField(main, "aUserCard"), "BTVisitAdd"))
        commitVisit(main, 10, 30, "Πρώτη επίσκεψη")
        ' The error names the patient who holds the clashing time as "[lastname firstname]".
        Assert.Equal("Υπάρχει ήδη επίσκεψη τότε απο [Βασιλείου Νίκος]", FormError(CurrentForm(main)))
        ' The form that showed the error stays open and is committed again at 11:00, which
        ' succeeds.
        commitVisit(main, 11, 0)
        Assert.Equal(2, Database.Visits.Count)

        ' Editing: the visit itself is no clash, another one is.
        selectVisit(main, 0)
        Run(Sub() Click(GetField(main, "aUserCard"), "BTVisitEdit"))
        commitVisit(main, 11, 0, "Δεύτερη επίσκεψη")
        ' A successful commit closes the form, so no edit form is left open.
        Assert.Null(CurrentForm(main))
        ' Saving a visit at its own time is no clash, so only its notes change.
        Assert.Equal("Δεύτερη επίσκεψη", Database.Visits.Single(Function(v) v.Vdate = Today.AddHours(11)).Notes)
        selectVisit(main, 0)
        Run(Sub() Click(GetField(main, "aUserCard"), "BTVisitEdit"))
        ' Moving it onto the other patient's 10:30 visit must fail with the same clash error.
        commitVisit(main, 10, 30)
        Assert.Equal("Υπάρχει ήδη επίσκεψη τότε απο [Βασιλείου Νίκος]", FormError(CurrentForm(main)))
        commitVisit(main, 11, 5)

        selectVisit(main, 0)
        ' Post, because deleting asks for confirmation in a modal box.
        Post(Sub() Click(GetField(main, "aUserCard"), "BTVisitDelete"))
        Answer(DialogResult.Yes)
        ' Only the other patient's visit remains.
        Assert.Equal({"Έλεγχος"}, Database.Visits.Select(Function(v) v.Notes).ToArray)

        ' A visit stored at a minute past the time control's last step opens at that step.
        Using db = Database()
            ' The visit is written behind the card's back, so the patient is opened again below to
            ' reload it.
            db.Visits.InsertOnSubmit(New AllergyDB.Visits With {.Pid = db.Pelates.Single(Function(p) p.Lastname = "Αντωνίου").Pid, .Vdate = Today.AddHours(12).AddMinutes(57), .Duration = 10})
            db.SubmitChanges()
        End Using
        OpenPatient(main, "Αντ")
        selectVisit(main, 0)
        Run(Sub() Click(GetField(main, "aUserCard"), "BTVisitEdit"))
        ' A stored minute of 57 must open as 55.
        Assert.Equal(55, Run(Function() CType(GetField(CurrentForm(main), "gtcVisitTime"), gTimeControl).getMin))
    End Sub

    <Fact>
    Public Sub CalendarListsTheVisitsOfADayAndOpensOne()
        Dim main = Online()
        PatientTests.AddPatient(main, "Βασιλείου", "Νίκος")
        Run(Sub() Click(GetField(main, "aUserCard"), "BTVisitAdd"))
        commitVisit(main, 10, 30, "Έλεγχος")
        ' The calendar opens on today, where the 10:30 visit is listed.
        Run(Sub() Click(main, "TSBCalendar"))
        Dim visits = Function() Run(Function()
                                        Dim list = CType(GetField(Shown(main), "LBCVisits"), ListBox)
                                        Return list.Items.Cast(Of Object).Select(Function(i) list.GetItemText(i)).ToArray
                                    End Function)
        ' AddHours(10.5) is 10:30. An item reads as the short time, the lastname in angle
        ' brackets, then the notes.
        Assert.Equal({Today.AddHours(10.5).ToShortTimeString & " <Βασιλείου> Έλεγχος"}, visits())
        ' BTNext must show a day with no visits, and BTPrevious must return to the one that has
        ' the visit.
        Run(Sub() Click(Shown(main), "BTNext"))
        Assert.Empty(visits())
        Run(Sub() Click(Shown(main), "BTPrevious"))
        Run(Sub()
                CType(GetField(Shown(main), "LBCVisits"), ListBox).SelectedIndex = 0
                ' As with patients, the double-click handler is called by reflection, and it must
                ' open a VisitForm with the visit's notes.
                CallMethod(Shown(main), "LBCVisits_DClick")
            End Sub)
        Dim form = CurrentForm(main)
        Assert.IsType(Of VisitForm)(form)
        Assert.Equal("Έλεγχος", Run(Function() CType(GetField(form, "tbNotes"), TextBox).Text))
    End Sub

    <Fact>
    Public Sub PatientReportShowsTheLetterheadOfTheSettingsDataAndVisits()
        Dim main = Online()
        Run(Sub() Click(main, "TSBSettings"))
        Assert.IsType(Of SettingsCard)(Run(Function() Shown(main)))
        ' Commit fills both boxes, then saves them into the single settings row.
        Commit(CurrentForm(main), "tbDrname", "Δρ. Ιωάννου", "tbDrphone", "210 5555555")
        Assert.Equal("210 5555555", Database.settings.Single.Drphone)
        ' A patient and a visit stored with empty fields (the columns allow null) print as well.
        Using db = Database()
            Dim patient As New AllergyDB.Pelates With {.Lastname = "Βασιλείου", .Firstname = "Νίκος", .Birthdate = New Date(1990, 5, 1), .Joindate = Now}
            ' Adding the visits to patient.Visits links them to the patient, so they are stored
            ' together with it. Each visit leaves a different column empty.
            patient.Visits.AddRange({New AllergyDB.Visits With {.Vdate = Today.AddHours(9), .Notes = "Επίσκεψη 9"},
                                     New AllergyDB.Visits With {.Vdate = Today.AddHours(10), .Treatment = "Αντιισταμινικά"}})
            db.Pelates.InsertOnSubmit(patient)
            db.SubmitChanges()
        End Using
        OpenPatient(main, "Βασ")
        ' PrintPreview presses the button through Post and reads the preview's text from its Tag.
        Dim text = PrintPreview(main, "BTCustomerPrint")
        Assert.Contains("Δρ. Ιωάννου", text)
        Assert.Contains("210 5555555", text)
        Assert.Contains("Βασιλείου Νίκος", text)
        ' The expected age is the plain difference of the years, whatever the month and day of
        ' birth.
        Assert.Contains(String.Format("Ηλικία:{0}{1} (1990)", vbTab, Today.Year - 1990), text)
        ' The patient has no AMKA, and its label must not be printed.
        Assert.DoesNotContain("AMKA", text)
        Assert.Contains("Επίσκεψη 9", text)
        ' The treatment is printed after its own label.
        Assert.Contains("Θεραπεία: Αντιισταμινικά", text)
    End Sub
End Class
