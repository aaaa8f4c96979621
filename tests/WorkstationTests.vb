''' <summary>
''' Drives the running application through two cases: a patient sent between two main windows, and a
''' database backup. The tests reach into private form fields by name and click controls inside Run
''' or Post. They then poll with WaitFor until an effect that arrives later becomes visible. The
''' backup case restores the written dump into a new database with the psql client and reads a row
''' back through Npgsql.
''' </summary>
Public Class WorkstationTests

    <Fact>
    Public Sub SendAPatientAndRefreshTheOtherWorkstations()
        Dim first = Online()
        PatientTests.AddPatient(first, "Βασιλείου", "Νίκος")
        Dim other = StartMain()
        Dim inbox = CType(Run(Function() GetField(other, "TSBInbox")), ToolStripItem)
        ' The inbox button stays hidden until a patient has been sent.
        Assert.False(Run(Function() inbox.Available))
        Run(Sub() Click(GetField(first, "aUserCard"), "BTCustomerSend"))
        ' The lambda yields Nothing until the button appears, so WaitFor keeps polling until then.
        Assert.Equal("Λήψη [1]", WaitFor(Function() If(inbox.Available, inbox.Text, Nothing), "the inbox button"))
        Run(Sub() inbox.PerformClick())
        Run(Sub()
                Assert.Equal("Βασιλείου Νίκος", CType(GetField(GetField(other, "aUserCard"), "titlePanel"), LabelUserPanel).LBName.Text)
                Assert.False(inbox.Available)
                Click(GetField(first, "aUserCard"), "BTCustomerEdit")
            End Sub)

        ' An edit on the first workstation reloads the patients on the other.
        Commit(CurrentForm(first), "tbPhones", "210 7654321")
        ' Polled rather than asserted once, because the other window reloads its current patient
        ' later.
        WaitFor(Function() CType(GetField(other, "currentCustomer"), AllergyDB.Pelates).Phones = "210 7654321", "the refresh")
    End Sub

    <Fact>
    Public Sub BackupWritesARestorableDumpIntoTheChosenFolder()
        Dim main = Online()
        PatientTests.AddPatient(main, "Βασιλείου", "Νίκος")
        Dim folder = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath, "allergymaster-backup")).FullName
        ' The folder is reused between runs, so old files are deleted and the later Single sees
        ' only this run's dump.
        Array.ForEach(IO.Directory.GetFiles(folder), AddressOf IO.File.Delete)
        ' Post is used because the click opens a modal folder browser, which is found and answered
        ' next.
        Post(Sub() Click(main, "TSBBackup"))
        Dim browser = WaitFor(Function() OpenForm("DialogForm"), "the folder browser")
        Run(Sub()
                Dim dialog = CType(GetField(browser, "owner"), FolderBrowserDialog)
                dialog.SelectedPath = folder
                CType(GetField(dialog, "okButton"), Button).PerformClick()
            End Sub)
        Assert.Equal("Η αντιγραφή ασφαλείας ολοκληρώθηκε.", Answer(DialogResult.OK))
        ' Single fails if no file, or more than one, matches the pattern.
        Dim dump = IO.Directory.GetFiles(folder, "AM*.bak").Single

        psql("postgres", "-c", "DROP DATABASE IF EXISTS allergy_restored", "-c", "CREATE DATABASE allergy_restored")
        psql("allergy_restored", "-f", dump)
        Using restored As New Npgsql.NpgsqlConnection("Host=127.0.0.1;Port=5499;Username=postgres;Database=allergy_restored")
            restored.Open()
            Assert.Equal("Βασιλείου", New Npgsql.NpgsqlCommand("SELECT lastname FROM dbo.pelates", restored).ExecuteScalar)
        End Using
    End Sub

    Private Shared Sub psql(ByVal database As String, ByVal ParamArray args As String())
        ' Joining on `" "` inside outer quotes quotes every argument, so {"-f", dump} becomes "-f"
        ' "dump". ON_ERROR_STOP makes a failing statement give a nonzero exit code.
        Dim info As New ProcessStartInfo("psql", String.Format("-h 127.0.0.1 -p 5499 -U postgres -q -v ON_ERROR_STOP=1 -d {0} ""{1}""", database, String.Join(""" """, args))) With {.UseShellExecute = False}
        Dim run = Process.Start(info)
        run.WaitForExit()
        Assert.Equal(0, run.ExitCode)
    End Sub
End Class
