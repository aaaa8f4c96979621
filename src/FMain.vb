Imports System.Data.Linq
Imports System.Data.Linq.SqlClient
Imports System.IO
Imports AllergyMaster.AllergyDB

Public Class FMain

    ' Settings Variables
    Private dbStatus As Integer
    ''' <summary>
    ''' dbStatus holds one of these three values: enableDB sets SERVER or CLIENT from remoteHost and
    ''' falls back to OFFLINE on any connection failure, and most handlers check it before touching
    ''' db.
    ''' </summary>
    Private ReadOnly DB_STATUS_OFFLINE As Integer = 0
    Private ReadOnly DB_STATUS_SERVER As Integer = 1
    Private ReadOnly DB_STATUS_CLIENT As Integer = 2
    ''' <summary>
    ''' Schema version this code is written for; FMain_Load compares it with Settings.Dbversion,
    ''' continues when equal, upgrades a lower one only in server mode and exits for a higher one or
    ''' a failed upgrade.
    ''' </summary>
    Private ReadOnly APP_DB_VERSION = 5

    ' Network variables
    Private WithEvents myNetwork As AllergyCommunicator



    ' Window Variables
    Private WLeft As gInsideWindow
    Private TSLeft As ToolStrip ' Toolstrip Aristera
    ''' <summary>
    ''' WithEvents lets the Click handlers below attach through Handles clauses; the buttons are
    ''' only created in prepareTools, so nothing may touch them before it runs.
    ''' </summary>
    Private WithEvents TSBCustomers As ToolStripButton
    Private WithEvents TSBCalendar As ToolStripButton
    Private WithEvents TSBTests As ToolStripButton
    Private WithEvents TSBInbox As ToolStripButton
    Private WithEvents TSBSettings As ToolStripButton
    Private WithEvents TSBConnection As ToolStripButton
    Private WithEvents TSBAbout As ToolStripButton
    Private WithEvents TSBBackup As ToolStripButton


    ' DB/Panel Variables
    Private db As AllergyDBContext
    ''' <summary>
    ''' Builds every edit panel shown in the cards; FMain passes it the record objects that the
    ''' commit handlers later insert or submit through db.
    ''' </summary>
    Private myBuilder As FormBuilder = New FormBuilder
    Private currentPanel As gFormPanel ' h anagnwristiki forma poy einai sto kentriko parathiro
    ''' <summary>
    ''' The records the open card and panel work on: set from the database by the change* methods or
    ''' as new unsaved objects by the getNew* methods, and all cleared by resetAll.
    ''' </summary>
    Private currentCustomer As Pelates
    Private currentVisit As Visits
    Private currentTest As Tests
    Private currentTType As Ttypes
    Private currentTDataType As Tdatatypes
    Private currentSettings As Settings

    ' Panel Cards
    Private WithEvents aUserCard As UserCard
    ''' <summary>
    ''' Only one card is in mainPanel at a time; because these fields are WithEvents, the Handles
    ''' clauses follow whichever instance is assigned, and setting a field to Nothing detaches those
    ''' handlers.
    ''' </summary>
    Private WithEvents aCalendarCard As CalendarCard
    Private WithEvents aTTypesCard As TTypesCard
    Private WithEvents aConnectionCard As gInsideWindow
    Private WithEvents aSettingsCard As SettingsCard

#Region "Initializations"

    ''' <summary>
    ''' Startup order matters: connect, read Settings, check or upgrade the schema, and only then
    ''' build the toolbar and first card, since the toolbar layout depends on dbStatus.
    ''' </summary>
    Private Sub FMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Upgrade copies user settings from an earlier installed version of the application; the
        ' isUpgraded flag limits this to runs where the flag is still False.
        If My.Settings.isUpgraded = False Then
            My.Settings.Upgrade()
            My.Settings.isUpgraded = True
        End If

        ' Sets db and dbStatus; every later step in Load branches on which mode was reached.
        enableDB()

        If dbStatus <> DB_STATUS_OFFLINE Then
            ' dbLoadSettings reads the Settings row with Setid 1 and needs it to exist, since
            ' First throws on an empty result.
            dbLoadSettings()

            Dim isDBVersionCorrect As Boolean = False
            If currentSettings.Dbversion = APP_DB_VERSION Then
                isDBVersionCorrect = True
            ElseIf currentSettings.Dbversion < APP_DB_VERSION Then
                ' Cleared by any failed upgrade step or a failed save of the version, so only a
                ' fully successful run leaves it True.
                Dim tmpIsDBVersionCorrect As Boolean = True
                ' Only the server instance alters the schema; a client finding an older version
                ' keeps isDBVersionCorrect False and exits below.
                If dbStatus = DB_STATUS_SERVER Then


                    ' ****************************************************
                    ' Αναβαθμίσεις Βάσης Δεδομένων
                    ' ****************************************************
                    Dim myCurrentDBVersion As Integer? = currentSettings.Dbversion

                    ' Each step runs only when the running counter equals its number, and success
                    ' moves the counter on, so the steps chain: a database at version 2 runs steps
                    ' 2, 3 and 4 in one start and ends at 5. A failed step leaves the counter
                    ' unchanged, which also skips every later step because none of them matches.
                    If myCurrentDBVersion = 1 Then
                        Try
                            ' The unique index on visits.vdate is dropped before the column type
                            ' changes and recreated after; with it, two visits cannot share an
                            ' exact vdate, which getVisitingCustomerOn checks before saving.
                            Const queryString1 As String = _
                        "ALTER TABLE [Allergy].[dbo].[tests] " & _
                        "ALTER COLUMN [tdate] [datetime2](7) NULL;" & _
                        "ALTER TABLE [Allergy].[dbo].[Pelates] " & _
                        "ALTER COLUMN [joindate] [datetime2](7) NOT NULL;" & _
                        "DROP INDEX [IX_visits] ON [dbo].[visits] WITH ( ONLINE = OFF );" & _
                        "ALTER TABLE [Allergy].[dbo].[visits] " & _
                        "ALTER COLUMN [vdate] [datetime2](7) NULL;" & _
                        "ALTER TABLE [Allergy].[dbo].[visits] " & _
                        "ALTER COLUMN [notes] [nvarchar](700) NULL;" & _
                        "CREATE UNIQUE NONCLUSTERED INDEX [IX_visits] ON [dbo].[visits] ([vdate] ASC);"
                            ' The whole batch goes to the server as one command; on an exception
                            ' its message is shown and the counter stays at 1.
                            db.ExecuteCommand(queryString1)
                            myCurrentDBVersion += 1
                        Catch myError0 As Exception
                            MessageBox.Show(myError0.Message)
                            tmpIsDBVersionCorrect = False
                        End Try
                    End If

                    If myCurrentDBVersion = 2 Then
                        Try
                            Const queryString2 As String = _
                        "ALTER TABLE [Allergy].[dbo].[Pelates] ALTER COLUMN [amka] [nvarchar](15) NULL;"
                            db.ExecuteCommand(queryString2)
                            myCurrentDBVersion += 1
                        Catch myError02 As Exception
                            MessageBox.Show(myError02.Message)
                            tmpIsDBVersionCorrect = False
                        End Try
                    End If

                    If myCurrentDBVersion = 3 Then
                        Try
                            Const queryString3 As String = "ALTER TABLE [Allergy].[dbo].[Pelates] ALTER COLUMN [hallergy] [nvarchar](200) NULL;"
                            db.ExecuteCommand(queryString3)
                            myCurrentDBVersion += 1
                        Catch myError02 As Exception
                            MessageBox.Show(myError02.Message)
                            tmpIsDBVersionCorrect = False
                        End Try
                    End If

                    If myCurrentDBVersion = 4 Then
                        Try
                            ' Only ttypeid is selected, and only Ttypeid is read from the
                            ' resulting objects.
                            Dim myTTypesArray = db.ExecuteQuery(Of Ttypes)("select ttypeid from Allergy.dbo.ttypes").ToList
                            Dim i As Ttypes
                            For Each i In myTTypesArray
                                ' Rows with orderid 0 of this Ttypeid are moved to the front of
                                ' its order: the other rows are shifted up by their count, then
                                ' the zero rows get 1, 2 and so on. For example orderids 0, 0, 1,
                                ' 2 turn the 1 and 2 into 3 and 4 and the two zeros into 1 and 2.
                                Dim myTDataTypesArray = db.ExecuteQuery(Of Tdatatypes)("select * from tdatatypes where ttypeid={0} and orderid=0", i.Ttypeid).ToList
                                Dim j As Tdatatypes
                                ' The {0} and {1} placeholders are sent by ExecuteCommand as SQL
                                ' parameters, not pasted into the statement text.
                                db.ExecuteCommand("update allergy.dbo.tdatatypes set orderid = orderid+{0} where ttypeid={1} and orderid<>0;", myTDataTypesArray.Count, i.Ttypeid)
                                Dim myCounter As Integer = 1
                                For Each j In myTDataTypesArray
                                    ' The zero rows are numbered in the order ExecuteQuery
                                    ' returned them.
                                    db.ExecuteCommand("update allergy.dbo.tdatatypes set orderid={0} where tdatatypeid={1};", myCounter, j.Tdatatypeid)
                                    myCounter += 1
                                Next
                            Next
                            myCurrentDBVersion += 1
                        Catch myError02 As Exception
                            MessageBox.Show(myError02.Message)
                            tmpIsDBVersionCorrect = False
                        End Try
                    End If








                    ' Τελική αποθήκευση
                    Try
                        ' This stores whatever version was reached, even after a failed step, so
                        ' the next start on the server resumes from that step. Once the last step
                        ' is stored, the program restarts on the upgraded database.
                        Const myQuery As String = "update [Allergy].[dbo].[Settings] set dbversion={0};"
                        db.ExecuteCommand(myQuery, myCurrentDBVersion)
                        ' On the restarted run the stored version equals APP_DB_VERSION, so Load
                        ' takes the first branch of the version check.
                        If myCurrentDBVersion = APP_DB_VERSION Then Application.Restart()
                    Catch myError3 As Exception
                        MessageBox.Show(myError3.Message)
                        tmpIsDBVersionCorrect = False
                    End Try

                    ' Αν ισχύει ο tmpIsDBVersionCorrect τότε όλα πήγαν καλά στις αναβαθμίσεις.
                    If tmpIsDBVersionCorrect Then
                        isDBVersionCorrect = True
                    End If
                End If

            End If

            ' Reached with False for a newer database, for a client facing an older one, and after
            ' any failed upgrade step or failed save.
            If isDBVersionCorrect = False Then
                MessageBox.Show("Η βάση δεδομένων δεν είναι συμβατή με την έκδοση της εφαρμογής.")
                Application.Exit()
            End If

        End If
        ' Application.Exit and Application.Restart above have closed this form: build nothing on it.
        If Me.IsDisposed Then Exit Sub

        ' Δημιουργησε τα αντικειμενα του αριστερου menu
        prepareTools()

        ' Buttons start disabled and are enabled only for a live connection, so an offline start
        ' leaves only Connection and About usable.
        disableDBTools()

        ' Αν είσαι connected, ενεργοποίησε τα υπόλοιπα items
        If dbStatus <> DB_STATUS_OFFLINE Then
            enableDBTools()
            ' The customer card is the first card shown once connected.
            getCustomerCard()
        End If

    End Sub

    ''' <summary>
    ''' The stored isBanned setting decides the outcome: BANNED sets it, ACCEPTED clears it,
    ''' REJECTED leaves it and warns only while it is False, and any other status leaves it as it
    ''' was. Whenever it ends True the warning is shown and the application exits.
    ''' </summary>
    Private Sub form_shown() Handles Me.Shown
        Dim myProtection As gProtection = New gProtection
        Dim status As Integer = myProtection.validate
        ' Example: REJECTED with isBanned False shows one warning and lets the program run; the
        ' same status with isBanned True shows the warning and exits.
        If status = gProtection.PROTECTION_REJECTED Then
            If My.Settings.isBanned = False Then
                ' Δεν είμαστε κλειδωμένοι ακόμη, δείξε το μήνυμα
                MsgBox(myProtection.getProtectionWarning())
            End If
        ElseIf status = gProtection.PROTECTION_BANNED Then
            My.Settings.isBanned = True

        ElseIf status = gProtection.PROTECTION_ACCEPTED Then
            My.Settings.isBanned = False
        End If
        If My.Settings.isBanned = True Then
            MsgBox(myProtection.getProtectionWarning())
            Application.Exit()
        End If
    End Sub

    ''' <summary>
    ''' Creates the communicator whenever the window handle is created; assigning the WithEvents
    ''' field attaches openCustomer and refreshTable to the new instance.
    ''' </summary>
    Private Sub FMain_HandleCreated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.HandleCreated
        myNetwork = New AllergyCommunicator
    End Sub

    Private Sub prepareTools()
        ' Pixel font size for the toolbar text, which the buttons take from the ToolStrip.
        Dim myNewFontSize As Single = 14
        Dim myNewFont As New Font(Me.Font.FontFamily, myNewFontSize, FontStyle.Bold, GraphicsUnit.Pixel)

        ' Left-hand panel holding the toolbar; docking it left stretches it to the form's height.
        WLeft = New gInsideWindow("Διαχείριση", New Size(130, Me.Height - 2), New Point(0, 0))
        WLeft.Dock = DockStyle.Left
        TSLeft = New ToolStrip
        TSLeft.LayoutStyle = ToolStripLayoutStyle.VerticalStackWithOverflow
        TSLeft.Dock = DockStyle.Fill
        TSLeft.Font = myNewFont

        TSBCustomers = New gLeftToolStripButton("Ασθενείς", My.Resources.pelates)
        TSBCalendar = New gLeftToolStripButton("Επισκέψεις", My.Resources.calendar)
        TSBTests = New gLeftToolStripButton("Τέστ", My.Resources.tests)
        TSBSettings = New gLeftToolStripButton("Ρυθμίσεις", My.Resources.settings)
        TSBInbox = New gLeftToolStripButton("Λήψη", My.Resources.sendbig)
        ' Hidden until gotCustomer reports a received customer.
        TSBInbox.Visible = False
        TSBConnection = New gLeftToolStripButton("Σύνδεση", My.Resources.discon)
        TSBBackup = New gLeftToolStripButton("Backup", My.Resources.backup)
        ' Backup only works against the local server, so it is hidden in client and offline mode;
        ' enableDBTools shows it again on a server connection.
        If dbStatus <> DB_STATUS_SERVER Then
            TSBBackup.Visible = False
        End If
        TSBAbout = New gLeftToolStripButton("Σχετικά", My.Resources.about)

        ' The array order is the top-to-bottom order of the buttons.
        TSLeft.Items.AddRange(New ToolStripItem() {TSBCustomers, TSBCalendar, TSBTests, TSBSettings, TSBInbox, TSBConnection, TSBBackup, TSBAbout})
        WLeft.getPanel().Controls.Add(TSLeft)

        ' mainPanel takes the space the left panel leaves and receives every card.
        mainPanel.Dock = DockStyle.Fill
        mainPanel.Padding = New Padding(0)
        mainPanel.Margin = New Padding(0)

        Me.BackColor = Color.White

        Me.Controls.Add(WLeft)
    End Sub

    ''' <summary>
    ''' Leaves Connection and About enabled so the user can still reconnect or open About while
    ''' offline; the Connection image switches to the disconnected picture.
    ''' </summary>
    Private Sub disableDBTools()
        TSBCustomers.Enabled = False
        TSBCalendar.Enabled = False
        TSBTests.Enabled = False
        TSBSettings.Enabled = False
        TSBInbox.Enabled = False
        TSBBackup.Enabled = False
        TSBConnection.Image = My.Resources.discon
    End Sub

    ''' <summary>
    ''' Backup is enabled only for a server connection; after a switch from server to client it
    ''' keeps the disabled state disableDBTools gave it.
    ''' </summary>
    Private Sub enableDBTools()
        TSBCustomers.Enabled = True
        TSBCalendar.Enabled = True
        TSBTests.Enabled = True
        TSBInbox.Enabled = True
        TSBSettings.Enabled = True
        TSBConnection.Image = My.Resources.conn
        If dbStatus = DB_STATUS_SERVER Then
            TSBBackup.Enabled = True
            TSBBackup.Visible = True
        End If
        ' The title names this machine for a server and the remote host for a client; an offline
        ' state leaves the title unchanged.
        If dbStatus = DB_STATUS_SERVER Then
            Me.Text = String.Format("{0} [{1}]", My.Application.Info.Title, Environment.MachineName)
        ElseIf dbStatus = DB_STATUS_CLIENT Then
            Me.Text = String.Format("{0} -> [{1}]", My.Application.Info.Title, My.Settings.remoteHost)
        End If


    End Sub

    ''' <summary>
    ''' An empty remoteHost means this machine holds the database (server), otherwise the remote
    ''' host does (client). The provider and the connection string, with {0} for the host, come from
    ''' the configuration. The connection is opened once to prove it; any failure leaves it offline.
    ''' </summary>
    Private Sub enableDB()
        ' In the VB application framework the splash screen runs on its own thread, so the message
        ' call is marshalled through Invoke.
        Dim mySplash As SplashScreen = TryCast(My.Application.SplashScreen, SplashScreen)
        If Not IsNothing(mySplash) AndAlso mySplash.Visible Then mySplash.Invoke(Sub() mySplash.ShowPleaseWaitMessage())

        Dim myHost As String = My.Settings.remoteHost
        If myHost = "" Then
            myHost = "localhost"
            dbStatus = DB_STATUS_SERVER
        Else
            dbStatus = DB_STATUS_CLIENT
        End If

        Try
            ' A missing connection string entry makes this Nothing and the next line throws, which
            ' the Catch turns into offline mode.
            Dim myConnectionSetting = Configuration.ConfigurationManager.ConnectionStrings("AllergyMaster.My.MySettings.AllergyConnectionString")
            Dim myConnection = Common.DbProviderFactories.GetFactory(myConnectionSetting.ProviderName).CreateConnection()
            ' The configured string carries {0} where the host goes; in server mode it becomes
            ' localhost.
            myConnection.ConnectionString = String.Format(myConnectionSetting.ConnectionString, myHost)
            myConnection.Open()
            myConnection.Close()
            ' The context receives the closed connection and opens it itself whenever it runs a
            ' query.
            db = New AllergyDBContext(myConnection)
        Catch ex As Exception
            db = Nothing
            dbStatus = DB_STATUS_OFFLINE
        End Try
    End Sub

    ''' <summary>
    ''' Clears cards and records before dropping the context, leaving the form as an offline start
    ''' would; it does not reconnect, so updateConnection calls enableDB right after it.
    ''' </summary>
    Private Sub disableDB()
        resetAll()
        db = Nothing
        disableDBTools()
        dbStatus = DB_STATUS_OFFLINE
    End Sub

    ''' <summary>
    ''' Runs before every card switch: empties mainPanel and drops every current record and card, so
    ''' Handles-attached handlers stop receiving events from the old cards and the next card is
    ''' built from fresh queries.
    ''' </summary>
    Private Sub resetAll()
        mainPanel.Controls.Clear()
        currentPanel = Nothing
        currentCustomer = Nothing
        currentVisit = Nothing
        currentTType = Nothing
        currentTDataType = Nothing
        currentTest = Nothing
        currentSettings = Nothing

        aUserCard = Nothing
        aTTypesCard = Nothing
        aSettingsCard = Nothing
        aCalendarCard = Nothing
        aConnectionCard = Nothing
        aSettingsCard = Nothing
    End Sub

    ''' <summary>
    ''' Shows the pending count in the button text, for example three received customers put [3]
    ''' after the label; at zero the button is hidden. Showing the button is left to gotCustomer.
    ''' </summary>
    Private Sub updateInbox()
        Dim myCustomerCount As Integer = myNetwork.customerCount()
        If myCustomerCount > 0 Then
            TSBInbox.Text = String.Format("Λήψη [{0}]", myCustomerCount)
        Else
            TSBInbox.Visible = False
        End If
    End Sub
#End Region

#Region "Change/Load Cards"
    ''' <summary>
    ''' Lists every Pelates row as last name and first name, each trimmed and joined by one space,
    ''' sorted by last then first name and paired with its Pid so the card can report a choice
    ''' through customerChanged.
    ''' </summary>
    Private Sub getCustomerCard()
        mainPanel.Controls.Clear()

        Dim pList = db.Pelates.OrderBy(Function(s) s.Lastname).ThenBy(Function(s) s.Firstname).Select(Function(s) New With {.onoma = s.Lastname.Trim & " " & s.Firstname.Trim, .Pid = s.Pid}).ToArray()

        aUserCard = New UserCard("Καρτέλα Ασθενών", pList)
        ' customerChanged has no Handles clause, so it is attached here to each newly built card.
        AddHandler aUserCard.customerChanged, AddressOf changeCustomer
        mainPanel.Controls.Add(aUserCard)
        aUserCard.gFocus()
    End Sub

    Private Sub changeVisit(ByVal vid As Integer) Handles aUserCard.visitChange
        ' First throws when no visit has this id; changeTest below behaves the same for tests.
        currentVisit = Me.db.Visits.Where(Function(s) s.Vid = vid).Select(Function(s) s).First
    End Sub

    Private Sub changeTest(ByVal tid As Integer) Handles aUserCard.testChange
        currentTest = Me.db.tests.Where(Function(s) s.Tid = tid).Select(Function(s) s).First
    End Sub

    ''' <summary>
    ''' Re-reads and redisplays the current customer, or does nothing when none is selected; cancel
    ''' and post-save handlers use it to return to the customer view.
    ''' </summary>
    Private Sub loadCurrentCustomer()
        If IsNothing(currentCustomer) = False Then
            changeCustomer(currentCustomer.Pid)
        End If
    End Sub

    Private Sub getNewCustomerForm() Handles aUserCard.customerAdd
        ' A new unsaved object that only addNewUser inserts, so cancelling rebuilds the whole list
        ' instead of reloading a customer that is not in the database.
        currentCustomer = New Pelates
        currentPanel = myBuilder.getNewCustomerPanel(currentCustomer)
        ' Edit panels replace the card's inner panel, not mainPanel, so the card stays around
        ' them.
        aUserCard.getPanel.Controls.Clear()
        aUserCard.getPanel.Controls.Add(currentPanel)
        AddHandler currentPanel.commitClicked, AddressOf addNewUser
        AddHandler currentPanel.cancelClicked, AddressOf getCustomerCard
        currentPanel.gFocus()
    End Sub

    Private Sub getUpdateCustomerForm() Handles aUserCard.customerEdit
        ' Works on the tracked currentCustomer that updateUser submits; delete, commit and cancel
        ' each lead back to a card view.
        currentPanel = myBuilder.getUpdateCustomerPanel(currentCustomer)
        aUserCard.getPanel.Controls.Clear()
        aUserCard.getPanel.Controls.Add(currentPanel)
        AddHandler currentPanel.deleteClicked, AddressOf deleteUser
        AddHandler currentPanel.commitClicked, AddressOf updateUser
        AddHandler currentPanel.cancelClicked, AddressOf loadCurrentCustomer
        currentPanel.gFocus()
    End Sub

    Private Sub getNewVisitForm() Handles aUserCard.visitAdd
        currentVisit = New Visits
        ' The new visit is built with the current customer; addNewVisit inserts it only after the
        ' same-time check passes.
        currentPanel = myBuilder.getNewVisitPanel(currentCustomer, currentVisit)
        aUserCard.getPanel.Controls.Clear()
        aUserCard.getPanel.Controls.Add(currentPanel)
        AddHandler currentPanel.commitClicked, AddressOf addNewVisit
        AddHandler currentPanel.cancelClicked, AddressOf loadCurrentCustomer
        currentPanel.gFocus()
    End Sub

    Private Sub getUpdateVisitForm() Handles aUserCard.visitEdit
        ' Does nothing until changeVisit has set a visit; the test and Ttypes edit forms below
        ' guard the same way.
        If IsNothing(currentVisit) Then Exit Sub

        currentPanel = myBuilder.getUpdateVisitPanel(currentCustomer, currentVisit)
        aUserCard.getPanel.Controls.Clear()
        aUserCard.getPanel.Controls.Add(currentPanel)
        AddHandler currentPanel.cancelClicked, AddressOf loadCurrentCustomer
        AddHandler currentPanel.deleteClicked, AddressOf deleteVisit
        AddHandler currentPanel.commitClicked, AddressOf updateVisit
        currentPanel.gFocus()
    End Sub

    Private Sub getNewTestForm() Handles aUserCard.testAdd
        currentTest = New Tests
        ' The test panels are the only ones that also receive db.
        currentPanel = myBuilder.getNewTestPanel(currentCustomer, currentTest, db)
        aUserCard.getPanel.Controls.Clear()
        aUserCard.getPanel.Controls.Add(currentPanel)
        AddHandler currentPanel.commitClicked, AddressOf addNewTest
        AddHandler currentPanel.cancelClicked, AddressOf loadCurrentCustomer
        currentPanel.gFocus()
    End Sub

    Private Sub getUpdateTestForm() Handles aUserCard.testEdit
        If IsNothing(currentTest) Then Exit Sub

        currentPanel = myBuilder.getUpdateTestPanel(currentCustomer, currentTest, db)
        aUserCard.getPanel.Controls.Clear()
        aUserCard.getPanel.Controls.Add(currentPanel)
        AddHandler currentPanel.cancelClicked, AddressOf loadCurrentCustomer
        AddHandler currentPanel.deleteClicked, AddressOf deleteTest
        AddHandler currentPanel.commitClicked, AddressOf updateTest
        currentPanel.gFocus()
    End Sub

    Private Sub getCalendarCard(ByVal newDate As Date)
        mainPanel.Controls.Clear()

        ' Joins visits to their Pelates row, keeps visits whose Vdate falls on newDate regardless
        ' of time, sorts them by time, and builds entries of time, last name in angle brackets and
        ' notes, each paired with its Vid for cVisitOpen.
        Dim pList = db.Pelates.Join(db.Visits, Function(p) p.Pid, Function(v) v.Pid, Function(p, v) New With {.p = p, .v = v}).Where(Function(s) s.v.Vdate.Value.Date = newDate).OrderBy(Function(s) s.v.Vdate).Select(Function(s) New With {.vEntry = String.Format("{0} <{1}> {2}", s.v.Vdate.Value.ToShortTimeString(), s.p.Lastname, s.v.Notes), .vid = s.v.Vid}).ToArray()

        aCalendarCard = New CalendarCard(pList, newDate)
        ' Choosing another date in the card rebuilds the whole card for that date through this
        ' same method.
        AddHandler aCalendarCard.cDateChange, AddressOf Me.getCalendarCard
        mainPanel.Controls.Add(aCalendarCard)
    End Sub

    Private Sub openVisit(ByVal aVid As Integer) Handles aCalendarCard.cVisitOpen
        ' After finding the visit's Pid the order matters: changeCustomer builds the customer card
        ' when none exists (a calendar switch has cleared it), changeVisit sets currentVisit, and
        ' only then can getUpdateVisitForm place its panel in aUserCard.
        Dim aPid As Integer = db.Visits.Where(Function(v) v.Vid = aVid).Select(Function(v) v.Pid).First
        changeCustomer(aPid)
        changeVisit(aVid)
        getUpdateVisitForm()
    End Sub

    Private Sub changeTType(ByVal ttypeId As Integer, ByVal selectedDType As Integer) Handles aTTypesCard.ttypeChanged
        currentTType = Nothing
        currentTType = Me.db.ttypes.Where(Function(s) s.Ttypeid = ttypeId).Select(Function(s) s).First
        ' Data rows of this Ttypes in Orderid order, each shown as Orderid, a period, Desc1 and
        ' Category; for example Orderid 2 with Desc1 X gives "2. X " followed by the category.
        Dim tdataTypes = Me.db.tdatatypes.Where(Function(s) s.Ttypeid = ttypeId).OrderBy(Function(s) s.Orderid).Select(Function(s) New With {.description = String.Concat(CStr(s.Orderid), ". ", s.Desc1, " ", s.Category), .Tdatatypeid = s.Tdatatypeid}).ToArray()
        ' The card is rebuilt from scratch before loading, so selectedDType reaches the fresh card
        ' unchanged.
        getTTypesCard()
        aTTypesCard.loadTType(currentTType, tdataTypes, selectedDType)
    End Sub

    Private Sub changeTDataType(ByVal tdatatypeid As Integer) Handles aTTypesCard.tdatatypeChanged
        ' Zero means no data row is selected in the card.
        If tdatatypeid = 0 Then
            currentTDataType = Nothing
        Else
            currentTDataType = Me.db.tdatatypes.Where(Function(s) s.Tdatatypeid = tdatatypeid).Select(Function(s) s).First
        End If
    End Sub

    Private Sub getTTypesCard()
        mainPanel.Controls.Clear()

        ' All Ttypes rows, sorted by Description.
        Dim tData = Me.db.ttypes.Select(Function(s) s).OrderBy(Function(s) s.Description).ToArray()

        aTTypesCard = New TTypesCard("Καρτέλες Τέστ", tData)
        mainPanel.Controls.Add(aTTypesCard)
        aTTypesCard.gFocus()
    End Sub

    Private Sub getNewTestTypeForm() Handles aTTypesCard.addTType
        currentTType = New Ttypes
        currentPanel = myBuilder.getNewTTypePanel(currentTType)
        aTTypesCard.getPanel.Controls.Clear()
        aTTypesCard.getPanel.Controls.Add(currentPanel)
        AddHandler currentPanel.commitClicked, AddressOf addNewTestType
        AddHandler currentPanel.cancelClicked, AddressOf getTTypesCard
        currentPanel.gFocus()
    End Sub

    Private Sub getUpdateTTypeForm() Handles aTTypesCard.editTType
        If IsNothing(currentTType) Then Exit Sub

        currentPanel = myBuilder.getUpdateTTypePanel(currentTType)
        aTTypesCard.getPanel.Controls.Clear()
        aTTypesCard.getPanel.Controls.Add(currentPanel)
        AddHandler currentPanel.cancelClicked, AddressOf loadCurrentTType
        AddHandler currentPanel.deleteClicked, AddressOf deleteTType
        AddHandler currentPanel.commitClicked, AddressOf updateTType
        currentPanel.gFocus()
    End Sub

    Private Sub loadCurrentTType()
        ' Reloads with no particular data row selected by passing 0.
        loadTTypeWithSelectedDType(0)
    End Sub

    Private Sub loadTTypeWithSelectedDType(ByVal selectedTDType As Integer)
        ' Falls back to the plain list when no Ttypes row is current.
        If IsNothing(currentTType) = False Then
            changeTType(currentTType.Ttypeid, selectedTDType)
        Else
            getTTypesCard()
        End If
    End Sub

    Private Sub getNewTDataTypeForm() Handles aTTypesCard.addTDataType
        ' The new row's Orderid is assigned in addNewTDataType, not here.
        currentTDataType = New Tdatatypes
        currentPanel = myBuilder.getNewTDataTypePanel(currentTType, currentTDataType)
        aTTypesCard.getPanel.Controls.Clear()
        aTTypesCard.getPanel.Controls.Add(currentPanel)
        AddHandler currentPanel.commitClicked, AddressOf addNewTDataType
        AddHandler currentPanel.cancelClicked, AddressOf loadCurrentTType
        currentPanel.gFocus()
    End Sub

    Private Sub getUpdateTDataTypeForm() Handles aTTypesCard.editTDataType
        currentPanel = myBuilder.getUpdateTDataTypePanel(currentTType, currentTDataType)
        aTTypesCard.getPanel.Controls.Clear()
        aTTypesCard.getPanel.Controls.Add(currentPanel)
        AddHandler currentPanel.commitClicked, AddressOf updateTDataType
        AddHandler currentPanel.cancelClicked, AddressOf loadCurrentTType
        currentPanel.gFocus()
    End Sub

    Private Sub getConnectionCard()
        mainPanel.Controls.Clear()

        ' The connection card is a plain gInsideWindow holding a FormBuilder panel whose commit
        ' goes to updateConnection.
        aConnectionCard = New gInsideWindow("Σύνδεση")
        mainPanel.Controls.Add(aConnectionCard)

        currentPanel = myBuilder.getUpdateConnectionPanel()
        AddHandler currentPanel.commitClicked, AddressOf updateConnection
        AddHandler currentPanel.cancelClicked, AddressOf returnFromConnection
        aConnectionCard.getPanel.Controls.Clear()
        aConnectionCard.getPanel.Controls.Add(currentPanel)
    End Sub

    Private Sub updateConnection()
        ' Always tears down first, then reconnects with the settings now stored; success enables
        ' the tools and leaves an empty main area, failure shows this card again with the tools
        ' still disabled.
        disableDB()
        enableDB()
        If dbStatus <> DB_STATUS_OFFLINE Then
            enableDBTools()
            returnFromConnection()
        Else
            getConnectionCard()
        End If
    End Sub

    Private Sub returnFromConnection()
        ' Leaves mainPanel empty until the user picks the next card from the toolbar.
        resetAll()
    End Sub

    Private Sub getSettingsCard()
        ' Reloads the Settings row so the panel edits the tracked object that updateSettings
        ' submits.
        dbLoadSettings()

        mainPanel.Controls.Clear()

        aSettingsCard = New SettingsCard("Ρυθμίσεις")
        mainPanel.Controls.Add(aSettingsCard)

        currentPanel = myBuilder.getUpdateSettingsPanel(currentSettings)
        aSettingsCard.getPanel.Controls.Clear()
        aSettingsCard.getPanel.Controls.Add(currentPanel)
        AddHandler currentPanel.commitClicked, AddressOf updateSettings
        AddHandler currentPanel.cancelClicked, AddressOf returnFromSettings
        currentPanel.gFocus()
    End Sub

#End Region

#Region "Customers"
    Private Sub changeCurrentCustomer(ByVal custid As Integer)
        currentCustomer = Nothing
        ' First throws when no row has this Pid; setting Nothing beforehand means a failure leaves
        ' no earlier customer in place.
        currentCustomer = Me.db.Pelates.Where(Function(s) s.Pid = custid).Select(Function(s) s).First
    End Sub

    ''' <summary>
    ''' Loads the patient and hands it, with its visits and tests newest first, to the patient card,
    ''' which is opened first where another card is up.
    ''' </summary>
    Private Sub changeCustomer(ByVal pid As Integer)
        changeCurrentCustomer(pid)
        If IsNothing(aUserCard) Then getCustomerCard()

        ' Visits and tests come newest first, reduced to date and id pairs for the card's lists.
        Dim myVisits = db.Visits.Where(Function(v) v.Pid = pid).OrderByDescending(Function(v) v.Vdate).Select(Function(v) New With {.VDate = v.Vdate, .vid = v.Vid}).ToArray
        Dim myTests = db.tests.Where(Function(t) t.Pid = pid).OrderByDescending(Function(t) t.Tdate).Select(Function(t) New With {.tdate = t.Tdate, .tid = t.Tid}).ToArray
        aUserCard.loadCustomer(currentCustomer, myVisits, myTests)
    End Sub

    Private Sub addNewUser()
        ' Inserted and submitted at once; changeCustomer then reloads by currentCustomer.Pid as it
        ' stands after SubmitChanges.
        db.Pelates.InsertOnSubmit(currentCustomer)
        db.SubmitChanges()
        currentPanel = Nothing
        changeCustomer(currentCustomer.Pid)
    End Sub

    Private Sub updateUser()
        ' Submits the context's pending changes and sends a Pelates refresh through the
        ' communicator before reloading the customer.
        db.SubmitChanges()
        currentPanel = Nothing
        Me.myNetwork.sendRefresh(AllergyCommunicator.PARAM_TABLE_PELATES)
        loadCurrentCustomer()
    End Sub

    Private Sub deleteUser() Handles aUserCard.customerDelete
        ' Button2 (No) is the default, so pressing Enter does not delete; only Yes submits the
        ' removal and returns to a fresh list.
        If MessageBox.Show("Ο ασθενής και όλες οι καταχωρήσεις του θα διαγραφούν, είστε σίγουροι;", "Προσοχή", _
                                                                             MessageBoxButtons.YesNo, _
                                                                             MessageBoxIcon.Exclamation, _
                                                                             MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
            db.Pelates.DeleteOnSubmit(currentCustomer)
            db.SubmitChanges()
            currentCustomer = Nothing
            currentVisit = Nothing
            currentPanel = Nothing
            Me.myNetwork.sendRefresh(AllergyCommunicator.PARAM_TABLE_PELATES)
            getCustomerCard()
        End If

    End Sub
#End Region

#Region "Visits"
    Private Sub addNewVisit()

        ' Any visit of any customer at exactly the same Vdate blocks the insert; the panel then
        ' shows that customer's name and stays open for another time.
        Dim visitingCustomer As Pelates = getVisitingCustomerOn(currentVisit.Vdate)
        If IsNothing(visitingCustomer) Then
            db.Visits.InsertOnSubmit(currentVisit)
            db.SubmitChanges()
            currentPanel = Nothing
            loadCurrentCustomer()
        Else
            currentPanel.setError(String.Format("Υπάρχει ήδη επίσκεψη τότε απο [{0} {1}]", visitingCustomer.Lastname, visitingCustomer.Firstname))
        End If

    End Sub

    ''' <summary>
    ''' Returns the Pelates row owning a visit at exactly aDate, or Nothing. A positive exceptVid
    ''' leaves that visit out: editing visit 7 without moving it finds only visit 7 at that time,
    ''' which is excluded, so Nothing comes back and the save goes on. The default 0 excludes
    ''' nothing.
    ''' </summary>
    Private Function getVisitingCustomerOn(ByVal aDate As DateTime, Optional ByVal exceptVid As Integer = 0) As Pelates
        Dim myCustomer As Pelates = Nothing
        If exceptVid > 0 Then
            myCustomer = db.Pelates. _
            Join(db.Visits, Function(p) p.Pid, Function(v) v.Pid, Function(p, v) New With {.p = p, .v = v}).
            Where(Function(s) s.v.Vdate = aDate And s.v.Vid <> exceptVid).
            Select(Function(s) s.p).
            FirstOrDefault
        Else
            myCustomer = db.Pelates. _
            Join(db.Visits, Function(p) p.Pid, Function(v) v.Pid, Function(p, v) New With {.p = p, .v = v}).
            Where(Function(s) s.v.Vdate = aDate).
            Select(Function(s) s.p).
            FirstOrDefault
        End If
        Return myCustomer
    End Function

    Private Sub addNewTest()
        currentPanel = Nothing
        loadCurrentCustomer()
    End Sub

    Private Sub updateVisit()
        ' Same check as addNewVisit, but the edited visit is excluded by its Vid so keeping its
        ' own time is allowed.
        Dim visitingCustomer As Pelates = getVisitingCustomerOn(currentVisit.Vdate, currentVisit.Vid)
        If IsNothing(visitingCustomer) Then
            db.SubmitChanges()
            currentPanel = Nothing
            Me.myNetwork.sendRefresh(AllergyCommunicator.PARAM_TABLE_VISITS)
            loadCurrentCustomer()
        Else
            currentPanel.setError(String.Format("Υπάρχει ήδη επίσκεψη τότε απο [{0} {1}]", visitingCustomer.Lastname, visitingCustomer.Firstname))
        End If
    End Sub



    Private Sub updateTest()
        currentPanel = Nothing
        Me.myNetwork.sendRefresh(AllergyCommunicator.PARAM_TABLE_TESTS)
        loadCurrentCustomer()
    End Sub

    Private Sub deleteVisit() Handles aUserCard.visitDelete
        If MessageBox.Show("Η επίσκεψη του ασθενούς θα διαγραφεί, είστε σίγουροι;", "Προσοχή", _
                                                                             MessageBoxButtons.YesNo, _
                                                                             MessageBoxIcon.Exclamation, _
                                                                             MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
            ' A confirmed delete is submitted at once and the communicator is told which table
            ' changed.
            db.Visits.DeleteOnSubmit(currentVisit)
            db.SubmitChanges()
            currentVisit = Nothing
            Me.myNetwork.sendRefresh(AllergyCommunicator.PARAM_TABLE_VISITS)
            loadCurrentCustomer()
        End If
    End Sub

    Private Sub deleteTest() Handles aUserCard.testDelete
        If MessageBox.Show("Το τέστ του ασθενούς θα διαγραφεί, είστε σίγουροι;", "Προσοχή", _
                                                                     MessageBoxButtons.YesNo, _
                                                                     MessageBoxIcon.Exclamation, _
                                                                     MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
            db.tests.DeleteOnSubmit(currentTest)
            db.SubmitChanges()
            currentTest = Nothing
            Me.myNetwork.sendRefresh(AllergyCommunicator.PARAM_TABLE_TESTS)
            loadCurrentCustomer()
        End If

    End Sub
#End Region

#Region "TTypes"
    Private Sub addNewTestType()
        db.ttypes.InsertOnSubmit(currentTType)
        db.SubmitChanges()
        currentPanel = Nothing
        ' Shows the new row with no data row selected, using the Ttypeid it holds after
        ' SubmitChanges.
        changeTType(currentTType.Ttypeid, 0)
    End Sub

    Private Sub updateTType()
        db.SubmitChanges()
        currentPanel = Nothing
        loadCurrentTType()
    End Sub

    Private Sub deleteTType()
        If MessageBox.Show("Το είδος τέστ και όλες οι καταχωρήσεις του θα διαγραφούν, είστε σίγουροι;", "Προσοχή", _
                                                                             MessageBoxButtons.YesNo, _
                                                                             MessageBoxIcon.Exclamation, _
                                                                             MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
            db.ttypes.DeleteOnSubmit(currentTType)
            db.SubmitChanges()
            currentTType = Nothing
            getTTypesCard()
        End If
    End Sub
#End Region

#Region "TDataTypes"
    Private Sub addNewTDataType()
        Dim myOrderId As Integer = 0
        ' New data rows go to the end of their Ttypes: existing Orderids 1, 2, 3 give 4, and a
        ' Ttypes with no rows gives 1, because Max is read only when Any is true and would throw
        ' on an empty set.
        Dim myOrderIds = Me.db.tdatatypes.Where(Function(tdt) tdt.Ttypeid = Me.currentTType.Ttypeid).Select(Function(tdt) tdt.Orderid)
        If myOrderIds.Any Then myOrderId = myOrderIds.Max
        currentTDataType.Orderid = myOrderId + 1
        db.tdatatypes.InsertOnSubmit(currentTDataType)
        db.SubmitChanges()
        currentPanel = Nothing
        loadCurrentTType()
    End Sub

    Private Sub updateTDataType()
        db.SubmitChanges()
        currentPanel = Nothing
        loadCurrentTType()
    End Sub

    Private Sub deleteTDataType() Handles aTTypesCard.deleteTDataType
        If MessageBox.Show("Το επιλεγμένο δεδομένο θα διαγραφεί, είστε σίγουροι;", "Προσοχή", _
                                                                             MessageBoxButtons.YesNo, _
                                                                             MessageBoxIcon.Exclamation, _
                                                                             MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
            ' Deletes the row and closes the gap in one transaction: removing Orderid 2 from 1, 2,
            ' 3, 4 turns 3 and 4 into 2 and 3, so the order stays consecutive. The ids are sent as
            ' parameters by ExecuteCommand.
            Dim myOkQuery As String = "begin transaction trans1; delete from tdatatypes where tdatatypeid = {0}; update tdatatypes set orderid = orderid-1 where ttypeid={1} and orderid > {2};commit transaction trans1;"
            Me.db.ExecuteCommand(myOkQuery, _
                                 currentTDataType.Tdatatypeid, _
                                 currentTDataType.Ttypeid, _
                                 currentTDataType.Orderid)
            ' ExecuteCommand bypasses the context's change tracking, so the tracked tdatatypes
            ' objects are refreshed to take the shifted Orderids while keeping any local edits.
            Me.db.Refresh(RefreshMode.KeepChanges, Me.db.tdatatypes)

            currentTDataType = Nothing
            loadCurrentTType()
        End If
    End Sub

    Private Sub raiseTDataType() Handles aTTypesCard.raiseTDataType
        ' Swaps places with the row directly above in the same Ttypes: at Orderid 3, the row at 2
        ' takes 3 and this one takes 2. First throws at Orderid 1, where no row 0 exists.
        Dim myTmpOrderid As Integer = currentTDataType.Orderid
        Dim myOtherTDT As Tdatatypes = Me.db.tdatatypes.Where(Function(s) s.Orderid = currentTDataType.Orderid - 1 And s.Ttypeid = currentTDataType.Ttypeid).Select(Function(s) s).First
        myOtherTDT.Orderid = myTmpOrderid
        currentTDataType.Orderid = myTmpOrderid - 1
        db.SubmitChanges()
        currentTDataType = Nothing
        ' Passes 1 for that example, one less than the row's new Orderid; lowerTDataType passes a
        ' value with the same relation.
        loadTTypeWithSelectedDType(myTmpOrderid - 2)

    End Sub

    Private Sub lowerTDataType() Handles aTTypesCard.lowerTDataType
        ' Swaps with the row directly below: at Orderid 3 the row at 4 takes 3 and this one takes
        ' 4, and 3 is passed on, again one less than the new Orderid. First throws when no row
        ' follows.
        Dim myTmpOrderid As Integer = currentTDataType.Orderid
        Dim myOtherTDT As Tdatatypes = Me.db.tdatatypes.Where(Function(s) s.Orderid = currentTDataType.Orderid + 1 And s.Ttypeid = currentTDataType.Ttypeid).Select(Function(s) s).First
        myOtherTDT.Orderid = myTmpOrderid
        currentTDataType.Orderid = myTmpOrderid + 1
        db.SubmitChanges()
        currentTDataType = Nothing
        loadTTypeWithSelectedDType(myTmpOrderid)
    End Sub
#End Region

#Region "Settings"
    Private Sub updateSettings()
        ' Submits the tracked Settings row loaded by getSettingsCard, then returns to a fresh
        ' customer card.
        db.SubmitChanges()
        currentPanel = Nothing
        returnFromSettings()
    End Sub

    Private Sub returnFromSettings()
        resetAll()
        getCustomerCard()
    End Sub

    Private Sub dbLoadSettings()
        ' Always the row with Setid 1; First throws if it is missing.
        currentSettings = db.settings.Where(Function(s) s.Setid = 1).Select(Function(s) s).First
    End Sub
#End Region

#Region "Print"
    Private Sub printCustomer() Handles aUserCard.customerPrint
        ' Reloads Settings so the report header uses the values currently stored.
        dbLoadSettings()

        ' Every visit of the current customer, in the order the database returns them.
        Dim allVisits = db.Visits.
        Where(Function(s) s.Pid = currentCustomer.Pid).
        Select(Function(s) s).ToArray

        Dim visitsHtml As String = ""
        Dim clientHtml As String = ""

        For Each i In allVisits
            Dim treatment As String = ""
            ' The treatment label is added only for a non-empty Treatment, and line breaks become
            ' <br /> so they show in HTML.
            If i.Treatment <> "" Then treatment = String.Concat("<span class='visitsTreatmentTitle'>Θεραπεία:</span> ", i.Treatment.Replace(vbNewLine, "<br />"))
            ' Null notes print as empty text; Vdate is formatted by String.Format's default date
            ' formatting.
            visitsHtml &= String.Format("<p class='visitsDate'>{0}</p><p class='visitsNotes'>{1}</p><p class='visitsTreatment'>{2}</p>", i.Vdate, If(i.Notes, "").Replace(vbNewLine, "<br />"), treatment)
        Next

        ' The template holds #name# placeholders filled one by one with Replace; a placeholder the
        ' template lacks leaves the text unchanged.
        Dim tmpHTML As String = My.Resources.TMClientReport
        tmpHTML = tmpHTML.Replace("#drname#", currentSettings.Drname)
        tmpHTML = tmpHTML.Replace("#drtitle#", currentSettings.Drtitle)
        tmpHTML = tmpHTML.Replace("#drsubtitle#", currentSettings.Drsubtitle)
        tmpHTML = tmpHTML.Replace("#draddr#", currentSettings.Draddr)
        tmpHTML = tmpHTML.Replace("#drphone#", currentSettings.Drphone)
        tmpHTML = tmpHTML.Replace("#drextra#", currentSettings.Drextra)
        tmpHTML = tmpHTML.Replace("#theDate#", Today)
        tmpHTML = tmpHTML.Replace("#pName#", String.Format("{0} {1} ({2})", currentCustomer.Lastname, currentCustomer.Firstname, currentCustomer.Fathersname))
        ' printGetUserdata returns an empty string for blank values, so only filled fields produce
        ' table rows.
        clientHtml = String.Concat(clientHtml, printGetUserdata("Διεύθυνση", currentCustomer.Address))
        clientHtml = String.Concat(clientHtml, printGetUserdata("Τηλέφωνο", currentCustomer.Phones))
        clientHtml = String.Concat(clientHtml, printGetUserdata("Ασφάλεια", currentCustomer.Insurance))
        clientHtml = String.Concat(clientHtml, printGetUserdata("AMKA", currentCustomer.Amka))
        clientHtml = String.Concat(clientHtml, printGetUserdata("Εργασία", currentCustomer.Job))
        Dim clientAge As String = ""
        ' Age is Today.Year minus the birth year, followed by the birth year in parentheses; month
        ' and day are not considered.
        If IsNothing(currentCustomer.Birthdate) = False Then
            Dim myDateBirth As Date = currentCustomer.Birthdate
            clientAge = String.Format("{0} ({1})", Today.Year - myDateBirth.Year, myDateBirth.Year)
            clientHtml = String.Concat(clientHtml, printGetUserdata("Ηλικία", clientAge))
        End If
        clientHtml = String.Concat(clientHtml, printGetUserdata("Οικ. ιατρός", currentCustomer.Familydoctor))
        clientHtml = String.Concat(clientHtml, printGetUserdata("Οικ. ιστορικό", currentCustomer.Familyhistory))
        clientHtml = String.Concat(clientHtml, printGetUserdata("Συμπτώματα χρονικά", currentCustomer.Yearlysymptoms))
        clientHtml = String.Concat(clientHtml, printGetUserdata("Συμπτώματα ημέρας", currentCustomer.Dailysymptoms))
        clientHtml = String.Concat(clientHtml, printGetUserdata("Επαφή με ζώα", currentCustomer.Animalcontact))
        clientHtml = String.Concat(clientHtml, printGetUserdata("Φαρμ. αλλεργία", currentCustomer.Pallergy))
        clientHtml = String.Concat(clientHtml, printGetUserdata("Τροφ. αλλεργία", currentCustomer.Fallergy))
        clientHtml = String.Concat(clientHtml, printGetUserdata("Αλλ. στα υμενόπτερα", currentCustomer.Hallergy))
        clientHtml = String.Concat(clientHtml, printGetUserdata("Θεραπεία", currentCustomer.Treatment))
        clientHtml = String.Concat(clientHtml, printGetUserdata("Εγχειρήσεις", currentCustomer.Operations))
        clientHtml = String.Concat(clientHtml, printGetUserdata("Απόχρεμψη", currentCustomer.Apoxrempsi))
        clientHtml = String.Concat(clientHtml, printGetUserdata("Κάπνισμα", currentCustomer.Smokinghabit))

        clientHtml = String.Concat(clientHtml, printGetUserdata("Σημειώσεις", currentCustomer.Notes))
        tmpHTML = tmpHTML.Replace("#userData#", clientHtml)

        tmpHTML = tmpHTML.Replace("#visitsData#", visitsHtml)

        Dim wb As New WebBrowser
        ' Navigating to about:blank gives the control a document to write the built HTML into;
        ' parenting it to the form ties the preview dialog to this window, and the control is
        ' disposed once that call returns.
        wb.Navigate("about:blank")

        wb.Document.Write(tmpHTML)

        wb.Parent = Me

        wb.ShowPrintPreviewDialog()
        wb.Dispose()


    End Sub

    Private Sub printTest() Handles aUserCard.testPrint
        Dim testsHtml As String = ""
        Dim testsCat As String = ""

        dbLoadSettings()

        ' These are the distinct test types that have tdata rows in this test. Only myTestTypes(0)
        ' is used, for both the title and the rows, so the test needs at least one tdata row.
        Dim myTestTypes = Me.db.tdata.Join(db.tdatatypes, Function(td) td.Tdatatypeid, Function(dt) dt.Tdatatypeid, Function(td, dt) New With {.td = td, .dt = dt}).Join(db.ttypes, Function(v) v.dt.Ttypeid, Function(t) t.Ttypeid, Function(tmpx, t) New With {.td = tmpx.td, .dt = tmpx.dt, .t = t}).Where(Function(s) s.td.Tid = currentTest.Tid).Select(Function(s) New With {.Description = s.t.Description, .Ttypeid = s.t.Ttypeid}).Distinct.ToArray

        ' A left join through SelectMany and DefaultIfEmpty: every Tdatatypes row of the first
        ' test type, in Orderid order, is paired with this test's tdata value when one exists and
        ' with none otherwise, so rows without a value still print.
        Dim tData = Me.db.tdatatypes.SelectMany(Function(s) Me.db.tdata.Where(Function(v) v.Tdatatypeid = s.Tdatatypeid And v.Tid = Me.currentTest.Tid).DefaultIfEmpty, Function(s, td) New With {.s = s, .td = td}).
                                     Where(Function(x) x.s.Ttypeid = myTestTypes(0).Ttypeid).
                                     OrderBy(Function(x) x.s.Orderid).
                                     Select(Function(x) New With {.ID = x.s.Tdatatypeid, .AA = x.s.Orderid, .Desc1 = x.s.Desc1, .Desc2 = x.s.Desc2, .value = "", .stringValue = x.td.Stringvalue, .Category = x.s.Category}).ToArray


        testsCat = ""
        testsHtml = ""

        For Each i In tData
            ' A category heading is written when a non-empty Category differs from the last
            ' heading, so categories A, A, empty, B print headings before the first A and before
            ' B. Empty categories do not reset the last heading, so A, empty, A prints just one.
            If i.Category <> "" And i.Category <> testsCat Then
                testsHtml &= printGetTestDataCategory(i.Category)
                testsCat = i.Category
            End If

            testsHtml &= printGetTestData(i.AA, i.Desc1, i.Desc2, i.stringValue)
        Next

        Dim tmpHTML As String = My.Resources.TMTestReport
        tmpHTML = tmpHTML.Replace("#drname#", currentSettings.Drname)
        tmpHTML = tmpHTML.Replace("#drtitle#", currentSettings.Drtitle)
        tmpHTML = tmpHTML.Replace("#drsubtitle#", currentSettings.Drsubtitle)
        tmpHTML = tmpHTML.Replace("#draddr#", currentSettings.Draddr)
        tmpHTML = tmpHTML.Replace("#drphone#", currentSettings.Drphone)
        tmpHTML = tmpHTML.Replace("#drextra#", currentSettings.Drextra)
        tmpHTML = tmpHTML.Replace("#theDate#", Today)
        tmpHTML = tmpHTML.Replace("#pName#", String.Format("{0} {1} ({2})", currentCustomer.Lastname, currentCustomer.Firstname, currentCustomer.Fathersname))
        tmpHTML = tmpHTML.Replace("#testTitle#", myTestTypes(0).Description)
        tmpHTML = tmpHTML.Replace("#testData#", testsHtml)


        Dim wb As New WebBrowser
        wb.Navigate("about:blank")

        wb.Document.Write(tmpHTML)

        wb.Parent = Me

        wb.ShowPrintPreviewDialog()
        wb.Dispose()
    End Sub
#End Region

#Region "Printing_Support"
    ''' <summary>
    ''' A blank spacer row, then the category name in the second of four columns, matching the
    ''' layout of printGetTestData.
    ''' </summary>
    Private Function printGetTestDataCategory(ByVal aCat As String) As String
        Return String.Format("<tr><td>&nbsp</td><td>&nbsp</td><td>&nbsp</td><td>&nbsp</td></tr><tr><td>&nbsp</td><td class='testColCat'>{0}</td><td>&nbsp</td><td>&nbsp</td></tr>", aCat)
    End Function

    ''' <summary>
    ''' One four-column row of number with a period, Desc1, Desc2 and value, with non-breaking
    ''' spaces keeping empty cells from collapsing.
    ''' </summary>
    Private Function printGetTestData(ByVal aAA As String, ByVal aDesc1 As String, ByVal aDesc2 As String, ByVal aValue As String) As String
        Return String.Format("<tr><td class='testCol1'>{0}.</td><td class='testCol2'>{1}</td><td class='testCol3'>{2}&nbsp</td><td class='testCol4'>&nbsp{3}</td></tr>", aAA, aDesc1, aDesc2, aValue)
    End Function

    ''' <summary>
    ''' VB Trim returns an empty string for Nothing, so null and whitespace-only values both yield
    ''' no row; otherwise line breaks become &lt;br /&gt;.
    ''' </summary>
    Private Function printGetUserdata(ByVal aDescr As String, ByVal aValue As String) As String
        If (Trim(aValue) <> "") Then
            Return String.Format("<tr><td class='userLeft'>{0}:</td><td>{1}</td></tr>", aDescr, aValue.Replace(vbNewLine, "<br />"))
        Else
            Return ""
        End If
    End Function
#End Region

#Region "Network"
    ''' <summary>
    ''' Sends only the Pid, and nothing without a current customer.
    ''' </summary>
    Private Sub sendCustomer() Handles aUserCard.sendToClients
        If IsNothing(currentCustomer) = False Then
            Me.myNetwork.sendCustomer(currentCustomer.Pid)
        End If
    End Sub

    ''' <summary>
    ''' Updates the count first, then shows the button only while connected.
    ''' </summary>
    Private Sub gotCustomer() Handles myNetwork.openCustomer
        updateInbox()
        If dbStatus <> DB_STATUS_OFFLINE Then
            TSBInbox.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Refreshes the tracked objects of the named table from the database while keeping unsaved
    ''' local edits; a tests message also refreshes tdata, and unknown names or offline mode do
    ''' nothing.
    ''' </summary>
    Private Sub gotRefresh(ByVal tableParam As String) Handles myNetwork.refreshTable
        If dbStatus <> DB_STATUS_OFFLINE Then
            Select Case tableParam
                Case (AllergyCommunicator.PARAM_TABLE_PELATES)
                    Me.db.Refresh(RefreshMode.KeepChanges, Me.db.Pelates)
                Case (AllergyCommunicator.PARAM_TABLE_VISITS)
                    Me.db.Refresh(RefreshMode.KeepChanges, Me.db.Visits)
                Case (AllergyCommunicator.PARAM_TABLE_TESTS)
                    Me.db.Refresh(RefreshMode.KeepChanges, Me.db.tests)
                    Me.db.Refresh(RefreshMode.KeepChanges, Me.db.tdata)
            End Select
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Closing the main window ends the whole application, including any other open forms.
    ''' </summary>
    Private Sub exitApplication() Handles Me.FormClosed
        Application.Exit()
    End Sub


#Region "TSB_Events"
    ''' <summary>
    ''' True when no edit panel is open; otherwise the open panel's confirmAbort decides whether a
    ''' toolbar switch may discard it.
    ''' </summary>
    Private Function allowAbort() As Boolean
        allowAbort = True
        If IsNothing(currentPanel) = False Then allowAbort = currentPanel.confirmAbort()
    End Function

    ''' <summary>
    ''' Every toolbar handler below follows the same order: ask allowAbort, clear everything with
    ''' resetAll, then build the new card.
    ''' </summary>
    Private Sub TSBCustomers_Click() Handles TSBCustomers.Click
        If allowAbort() Then
            resetAll()
            getCustomerCard()
        End If
    End Sub

    Private Sub TSBCalendar_Click() Handles TSBCalendar.Click
        If allowAbort() Then
            resetAll()
            ' Opens the calendar on today's date.
            getCalendarCard(Now.Date)
        End If
    End Sub

    Private Sub TSBInbox_Click() Handles TSBInbox.Click
        If allowAbort() Then
            ' Skips resetAll: changeCustomer reuses the customer card if one is open or builds it,
            ' and updateInbox then refreshes the count.
            changeCustomer(Me.myNetwork.nextCustomer)
            updateInbox()
        End If
    End Sub

    Private Sub TSBTests_Click() Handles TSBTests.Click
        If allowAbort() Then
            resetAll()
            getTTypesCard()
        End If
    End Sub

    Private Sub TSBConnection_Click() Handles TSBConnection.Click
        If allowAbort() Then
            resetAll()
            getConnectionCard()
        End If
    End Sub

    Private Sub TSBBackup_Click() Handles TSBBackup.Click
        ' The backup file is written by the database server itself, which in server mode runs on
        ' this machine.
        If dbStatus = DB_STATUS_SERVER Then
            Try
                Const fName As String = "AM{0}.bak"
                ' Ticks make the file name unique for each click: AM, the tick count, then .bak.
                Dim myBackupLocalFilename As String = String.Format(fName, Now.Ticks)
                Dim myBrowser As FolderBrowserDialog = New FolderBrowserDialog
                If myBrowser.ShowDialog = DialogResult.OK Then
                    ' The server writes into a temp folder at the root of the application's drive,
                    ' then File.Move takes the file to the chosen folder; a missing temp folder or
                    ' a failed move ends in the Catch message.
                    Dim myBackupFilename As String = Path.GetPathRoot(My.Application.Info.DirectoryPath) & String.Format("temp\{0}", myBackupLocalFilename)
                    Dim myBackupCmd As String = "BACKUP DATABASE Allergy TO DISK={0}"
                    ' The path is sent as a command parameter rather than as text in the
                    ' statement.
                    Me.db.ExecuteCommand(myBackupCmd, myBackupFilename)

                    Dim myEndFilename As String = myBrowser.SelectedPath & "\" & myBackupLocalFilename

                    File.Move(myBackupFilename, myEndFilename)
                    MsgBox("Η αντιγραφή ασφαλείας ολοκληρώθηκε.")
                End If
            Catch ex As Exception
                MsgBox("Η αντιγραφή ασφαλείας απέτυχε: " & ex.Message)
            End Try
        End If
    End Sub

    Private Sub TSBSettings_Click() Handles TSBSettings.Click
        If allowAbort() Then
            resetAll()
            getSettingsCard()
        End If
    End Sub

    Private Sub TSBAbout_Click() Handles TSBAbout.Click
        ' Απλά δείξε το παράθυρο about
        About.ShowDialog()
    End Sub
#End Region


End Class
