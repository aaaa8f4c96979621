Imports AllergyMaster.gUDP

Public Class StartTests

    <Fact>
    Public Sub OfflineStartShowsThePleaseWaitAndLeavesOnlyConnectionAndAbout()
        ' The splash is built on the UI thread, because a control belongs to the thread that
        ' creates it.
        Dim splash As SplashScreen = Run(Function() New SplashScreen)
        ' My.Application is the UI thread's own.
        Run(Sub()
                splash.Show()
                ' Once registered, the main window is expected to write the version and the wait
                ' message into this splash, which the assertions after StartMain check. It is
                ' unregistered before closing, so no later window finds a closed splash.
                AllergyMaster.My.MyProject.Application.SplashScreen = splash
            End Sub)
        Dim main = StartMain("127.0.0.2")
        Run(Sub()
                AllergyMaster.My.MyProject.Application.SplashScreen = Nothing
                ' {1:00} pads the minor number to two digits, so version 3.5.120 must show as
                ' "V.3.05.120".
                Assert.Equal(String.Format("V.{0}.{1:00}.{2}", Info.Version.Major, Info.Version.Minor, Info.Version.Build), splash.LBVersion.Text)
                Assert.Equal("παρακαλώ περιμένετε.", splash.SplashMessage.Text)
                splash.Close()
            End Sub)
        Run(Sub()
                ' The item name is the assertion message, so a failure names the button that was
                ' enabled.
                For Each name In {"TSBCustomers", "TSBCalendar", "TSBTests", "TSBSettings"}
                    Assert.False(CType(GetField(main, name), ToolStripItem).Enabled, name)
                Next
                Assert.True(CType(GetField(main, "TSBConnection"), ToolStripItem).Enabled)
                Assert.True(CType(GetField(main, "TSBAbout"), ToolStripItem).Enabled)
                ' Backup is checked through Available, not Enabled: it must be hidden, not only
                ' greyed out.
                Assert.False(CType(GetField(main, "TSBBackup"), ToolStripItem).Available)
                Assert.Equal("AllergyMaster", main.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub ConnectionCardSavesTheHostAndStaysUpWhileOffline()
        Dim main = StartMain("127.0.0.2")
        Run(Sub() Click(main, "TSBConnection"))
        ' The cast fails the test if Connection shows any other form than a ConnectionForm.
        Dim form = CType(Run(Function() GetField(main, "currentPanel")), ConnectionForm)
        Run(Sub()
                Assert.Equal("127.0.0.2", CType(GetField(form, "tbHost"), TextBox).Text)
                CType(GetField(form, "tbHost"), TextBox).Text = "127.0.0.3"
                Click(form, "commitButton")
            End Sub)
        ' Run returns only after the click has finished, so the new host is already in Settings.
        ' Later tests are unaffected because StartMain sets remoteHost every time.
        Assert.Equal("127.0.0.3", Settings.remoteHost)
        ' currentPanel is read again in case the commit replaced the form. While offline it must
        ' still sit in the connection card's panel.
        form = CType(Run(Function() GetField(main, "currentPanel")), ConnectionForm)
        Run(Sub()
                Dim card = Assert.IsType(Of gInsideWindow)(Shown(main))
                Assert.Same(GetField(main, "aConnectionCard"), card)
                Assert.Same(card.getPanel, form.Parent)
                Assert.Equal("127.0.0.3", CType(GetField(form, "tbHost"), TextBox).Text)
                Assert.False(CType(GetField(main, "TSBCustomers"), ToolStripItem).Enabled)
                ' Reset followed by commit must bring the window online, which shows in its title:
                ' a title of "AllergyMaster" on machine PC1 gives "AllergyMaster [PC1]".
                Click(form, "resetButton")
                Click(form, "commitButton")
                Assert.Equal(String.Format("{0} [{1}]", Info.Title, Environment.MachineName), main.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub AboutShowsTitleAndVersion()
        Dim main = StartMain("127.0.0.2")
        ' Post instead of Run, because About is modal and Run would block until it closed.
        Post(Sub() Click(main, "TSBAbout"))
        Dim about = WaitFor(Function() OpenForm("About"), "About")
        Run(Sub()
                Dim text = about.Controls.OfType(Of Label).First.Text
                Assert.Contains(Info.Title, text)
                Assert.Contains(Info.Version.ToString, text)
                Assert.Contains(Info.Description, text)
                ' The test waits below until About has closed, so no later test finds it still
                ' open.
                about.AcceptButton.PerformClick()
            End Sub)
        WaitFor(Function() OpenForm("About") Is Nothing, "About to close")
    End Sub

    <Fact>
    Public Sub LicenceRejectedWarnsAndGoesOnAcceptedClearsAStoredBan()
        Dim warning As String = Nothing
        ' With REJECTED and no stored ban, StartMain presses OK on the warning and hands its text
        ' back through warning.
        Dim main = StartMain("127.0.0.2", warning)
        Assert.Contains(New gProtection().getProperMac, warning)
        Assert.True(Run(Function() main.Visible))
        ' A rejection only warns; it stores no ban.
        Assert.False(Settings.isBanned)
        Settings.isBanned = True
        ' With a ban stored and ACCEPTED, StartMain waits for the window instead of a message box.
        LicenceAnswer = "ACCEPTED"
        Try
            StartMain("127.0.0.2")
            ' The ban is cleared after the window is up, so it is polled rather than read once.
            WaitFor(Function() Not Settings.isBanned, "the ban to be cleared")
        Finally
            ' Without this, every later StartMain would skip the warning it expects, and the
            ' stored ban would stay on.
            LicenceAnswer = "REJECTED"
            Settings.isBanned = False
        End Try
    End Sub

    <Fact>
    Public Sub CommunicatorsOnOneMachineHearEachOther()
        Dim sender As AllergyCommunicator = Run(Function() New AllergyCommunicator)
        Dim receiver As AllergyCommunicator = Run(Function() New AllergyCommunicator)
        Dim opened As Boolean = False
        Dim refreshed As String = Nothing
        ' The handlers set locals that WaitFor polls from the test thread.
        AddHandler receiver.openCustomer, Sub() opened = True
        AddHandler receiver.refreshTable, Sub(table) refreshed = table
        Run(Sub() sender.sendCustomer(42))
        WaitFor(Function() opened, "openCustomer")
        Assert.Equal(1, Run(Function() receiver.customerCount))
        Assert.Equal(42, Run(Function() receiver.nextCustomer))
        Run(Sub() sender.sendRefresh(AllergyCommunicator.PARAM_TABLE_VISITS))
        ' The table arrives as text, so the visits table comes through as "2". WaitFor returns it
        ' as soon as it is no longer Nothing.
        Assert.Equal("2", WaitFor(Function() refreshed, "refreshTable"))
    End Sub
End Class
