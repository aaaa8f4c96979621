Imports AllergyMaster.AllergyDB

''' <summary>
''' These tests work the main window as a user would: the patient card, its search, its forms and
''' the connection settings.
''' </summary>
Public Class PatientTests

    <Fact>
    Public Sub StartsOnlineAsServerOrClientAndReconnects()
        ' The first window runs as the server. Its title is the program title with the machine
        ' name in brackets, and backup is available.
        Dim server = Online()
        Run(Sub()
                Assert.Equal(String.Format("{0} [{1}]", Info.Title, Environment.MachineName), server.Text)
                Assert.True(CType(GetField(server, "TSBBackup"), ToolStripItem).Available)
                Assert.IsType(Of UserCard)(Shown(server))
            End Sub)
        Dim client = StartMain("127.0.0.1")
        Run(Sub()
                Assert.Equal(Info.Title & " -> [127.0.0.1]", client.Text)
                Assert.False(CType(GetField(client, "TSBBackup"), ToolStripItem).Available)
                Assert.True(CType(GetField(client, "TSBCustomers"), ToolStripItem).Enabled)
                Click(client, "TSBConnection")
            End Sub)
        Dim form = CurrentForm(client)
        ' Resetting and committing the connection form empties remoteHost. The client then becomes
        ' a server: it gets the server's title, and backup is available again.
        Run(Sub() Click(form, "resetButton"))
        Commit(form)
        Assert.Equal("", Settings.remoteHost)
        Run(Sub()
                Assert.Equal(server.Text, client.Text)
                Assert.True(CType(GetField(client, "TSBBackup"), ToolStripItem).Available)
            End Sub)
    End Sub

    ''' <summary>Adds a patient through the patient card's form, as the user does.</summary>
    Friend Shared Sub AddPatient(ByVal main As FMain, ByVal lastname As String, ByVal firstname As String)
        ' Commit takes the form and then field name and value pairs, which it fills in before
        ' committing.
        Run(Sub() Click(GetField(main, "aUserCard"), "BTCustomerAdd"))
        Commit(CurrentForm(main), "tbLastname", lastname, "tbFirstname", firstname)
    End Sub

    <Fact>
    Public Sub LeavingAFormWithUnsavedEditsAsksFirst()
        Dim main = Online()
        Run(Sub() Click(GetField(main, "aUserCard"), "BTCustomerAdd"))
        Dim form = CurrentForm(main)
        ' Typing a last name gives the form an unsaved edit, so leaving it asks first.
        Run(Sub() CType(GetField(form, "tbLastname"), TextBox).Text = "Παπαδόπουλος")
        Post(Sub() Click(main, "TSBCalendar"))
        ' Answering No keeps the same form open. The second attempt answers Yes and the calendar
        ' card replaces it.
        Assert.Equal("Δεν έχετε καταχωρήσει τις αλλαγές, είστε σίγουροι;", Answer(DialogResult.No))
        Assert.Same(form, CurrentForm(main))
        Post(Sub() Click(main, "TSBCalendar"))
        Answer(DialogResult.Yes)
        Assert.IsType(Of CalendarCard)(Run(Function() Shown(main)))
    End Sub

    <Fact>
    Public Sub AddSearchOpenEditAndDeleteAPatient()
        Dim main = Online()
        Run(Sub() Click(GetField(main, "aUserCard"), "BTCustomerAdd"))
        Dim form = CurrentForm(main)
        ' A first name of one space counts as missing, so the error shows and nothing is stored.
        Commit(form, "tbLastname", "Παπαδόπουλος", "tbFirstname", " ")
        Assert.Equal("Το όνομα και το επίθετο είναι υποχρεωτικά", FormError(form))
        Assert.Equal(0, Database.Pelates.Count)
        Commit(form, "tbLastname", "Παπαδόπουλος", "tbFirstname", "Γιώργος", "tbPhones", "210 1234567")
        AddPatient(main, "Αντωνίου", "Μαρία")
        Assert.Equal(2, Database.Pelates.Count)

        ' A new card: typing a prefix in any case lists the matches; Enter opens one, Escape clears.
        Run(Sub() Click(main, "TSBCustomers"))
        Dim card = CType(Run(Function() Shown(main)), UserCard)
        Run(Sub()
                Dim search = CType(GetField(card, "TBSearch"), ToolStripTextBox)
                Dim found = CType(GetField(card, "LBCustomers"), ListBox)
                ' A lower-case prefix still finds "Παπαδόπουλος", so the search ignores case. It
                ' is the only match.
                search.Text = "παπ"
                Assert.True(found.Visible)
                Assert.Equal("Παπαδόπουλος Γιώργος", found.GetItemText(found.Items.Cast(Of Object).Single))
                ' Down moves from the search box into the list, and Enter opens the selected
                ' patient, whose name then shows in the title panel.
                CallMethod(card, "TBSearch_KeyUp", search, New KeyEventArgs(Keys.Down))
                CallMethod(card, "LBCustomers_KeyUp", found, New KeyEventArgs(Keys.Enter))
                Assert.Equal("Παπαδόπουλος Γιώργος", CType(GetField(card, "titlePanel"), LabelUserPanel).LBName.Text)
                search.Text = "Α"
                Assert.True(found.Visible)
                ' Escape empties the search box and hides the list.
                CallMethod(card, "TBSearch_KeyUp", search, New KeyEventArgs(Keys.Escape))
                Assert.Equal("", search.Text)
                Assert.False(found.Visible)
                Click(card, "BTCustomerEdit")
            End Sub)
        ' The panel shown before the edit is kept, so the test can check later that reloading
        ' disposed it.
        Dim shownPatient = CType(Run(Function() GetField(card, "pMain")), Control)
        ' Only the phone number changes. The other fields keep the values the form loaded.
        Commit(CurrentForm(main), "tbPhones", "210 7654321")
        Assert.Equal("210 7654321", Database.Pelates.Single(Function(p) p.Lastname = "Παπαδόπουλος").Phones)
        ' The birth date picker, left untouched on adding and on editing, stores no date; the
        ' reloaded patient's panel replaces the one shown before, which is disposed.
        Assert.Null(Database.Pelates.Single(Function(p) p.Lastname = "Παπαδόπουλος").Birthdate)
        Assert.True(Run(Function() shownPatient.IsDisposed))

        ' Deleting asks first, and takes the patient's visits and tests with it.
        Dim pid = Database.Pelates.Single(Function(p) p.Lastname = "Παπαδόπουλος").Pid
        ' A visit and a test are written straight to the database, so the test can check that
        ' deleting the patient takes them too.
        Using db = Database()
            db.Visits.InsertOnSubmit(New Visits With {.Pid = pid, .Vdate = Today.AddHours(9), .Notes = ""})
            db.tests.InsertOnSubmit(New AllergyDB.Tests With {.Pid = pid, .Tdate = Today})
            db.SubmitChanges()
        End Using
        Post(Sub() Click(GetField(main, "aUserCard"), "BTCustomerDelete"))
        ' Answering No deletes nothing, and both patients remain.
        Answer(DialogResult.No)
        Assert.Equal(2, Database.Pelates.Count)
        Post(Sub() Click(GetField(main, "aUserCard"), "BTCustomerDelete"))
        ' The Yes confirmation warns that more will be deleted. Afterwards only the other patient
        ' is left, with no visits or tests.
        Assert.Contains("θα διαγραφούν", Answer(DialogResult.Yes))
        Using db = Database()
            Assert.Equal({"Αντωνίου"}, db.Pelates.Select(Function(p) p.Lastname).ToArray)
            Assert.Equal(0, db.Visits.Count)
            Assert.Equal(0, db.tests.Count)
        End Using
    End Sub
End Class
