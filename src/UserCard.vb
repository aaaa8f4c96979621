''' <summary>
''' Builds a patient card inside a gInsideWindow. Its top toolbar holds a search box that filters
''' the pNames array by the typed name prefix into a floating drop-down list. Once a patient is
''' loaded, a 2x2 grid shows a details box, a visits list and a tests list. Choosing a match only
''' raises customerChanged with its pid; the card is filled when loadCustomer is called with the
''' patient record and its visit and test arrays, which rebuilds the grid and enables the patient
''' buttons. The clicks on its buttons and the list double-clicks are turned into public events, so
''' all data work is left to their handlers.
''' </summary>
Public Class UserCard
    Inherits gInsideWindow


#Region "Events Handlers"
    ' User events
    Public Event customerChanged(ByVal pid As Integer)
    Public Event customerAdd()
    Public Event customerEdit()
    Public Event customerDelete()
    Public Event customerPrint()

    ' Visit Events
    Public Event visitChange(ByVal vid As Integer)
    Public Event visitAdd()
    Public Event visitEdit()
    Public Event visitDelete()

    ' Test Events
    Public Event testChange(ByVal tid As Integer)
    Public Event testAdd()
    Public Event testEdit()
    Public Event testDelete()

    Public Event testPrint()
    Public Event sendToClients()
#End Region

#Region "Χειριστήρια"
    Private TSMain As New ToolStrip    ' Η γραμμή εργαλείων
    Private WithEvents TBSearch As New ToolStripTextBox
    ''' <summary>
    ''' Floating drop-down of search matches. It is not docked, sits just under the toolbar and is
    ''' hidden when it has no matches, loses focus or a patient is chosen.
    ''' </summary>
    Private WithEvents LBCustomers As New ListBox
    Private WithEvents BTCustomerAdd As New ToolStripButton
    Private WithEvents BTSearch As New ToolStripButton
    Private WithEvents BTCustomerEdit As New ToolStripButton
    Private WithEvents BTCustomerDelete As New ToolStripButton
    Private WithEvents BTCustomerPrint As New ToolStripButton
    Private WithEvents BTCustomerSend As New ToolStripButton
    Private TSVisits As New ToolStrip       ' Η γραμμή εργαλείων των επισκέψεων
    Private WithEvents BTVisitAdd As New ToolStripButton   ' Το κουμπί προσθήκης επίσκεψης
    Private WithEvents BTVisitEdit As New ToolStripButton  ' Το κουμπί Επεξεργασίας επίσκεψης
    Private WithEvents BTVisitDelete As New ToolStripButton
    Private WithEvents LBVisits As New ListBox  ' Η λίστα των επισκέψεων
    Private TSTests As New ToolStrip    ' Η γραμμή εργαλείων για τα τέστ
    Private WithEvents BTTestAdd As New ToolStripButton        ' Το κουμπί προσθήκης νέου τέστ αλλεργίας
    Private WithEvents BTTestEdit As New ToolStripButton       ' Το κουμπί επεξεργασίας
    Private WithEvents BTTestDelete As New ToolStripButton       ' Το κουμπί Διαγραφής
    Private WithEvents BTTestPrint As New ToolStripButton
    Private WithEvents LBTests As New ListBox              ' Η λίστα με τα τέστ
#End Region

#Region "Μεταβλητές"


    Private titlePanel As LabelUserPanel
    ''' <summary>
    ''' Record of the loaded patient, Nothing until loadCustomer sets it, so prepareUserDetailsBox
    ''' must only run after that assignment.
    ''' </summary>
    Private customer As AllergyMaster.AllergyDB.Pelates
    ''' <summary>
    ''' Holds the grid and title of the current patient; it is disposed and rebuilt on each
    ''' loadCustomer.
    ''' </summary>
    Private pMain As Panel
    Private pQuadrant As TableLayoutPanel
    Private WVisits, WPrescriptions, WUserDetails, WTests As gInsideWindow
    ''' <summary>
    ''' Searchable entries given to the constructor; each element is read late-bound for onoma and
    ''' pid, so any element type exposing those members works.
    ''' </summary>
    Private pNames As Array
#End Region


    ' Αρχικοποίηση
    Public Sub New(ByVal aTitle As String, ByRef data As Array)
        MyBase.New(aTitle)
        pNames = data
        ' prepareToolbox reads getPanel.Width, so it runs only after the base constructor has
        ' built the panel.
        prepareToolbox()                ' Προετοιμάζουμε το toolbox της καρτέλας
        getPanel.Controls.Add(TSMain)
        getPanel.Controls.Add(LBCustomers)
        ' Keeps the floating match list above the toolbar and anything docked in the panel.
        LBCustomers.BringToFront()
    End Sub


    Private Sub prepareUserDetailsBox()
        ' Προετοιμάζουμε το box που εμφανίζει τα στοιχεία του ασθενή
        WUserDetails = New gInsideWindow("Στοιχεία Ασθενούς")
        WUserDetails.getPanel.Controls.Clear()

        Dim detailsPanel As New gDisplayPanel(10)
        ' The ?. operator yields Nothing for a missing birth date instead of throwing.
        detailsPanel.smartAdd("Ημ/νία γέννησης:", customer.Birthdate?.ToShortDateString, False)
        detailsPanel.smartAdd("Όνομα πατρός:", customer.Fathersname, False)
        detailsPanel.smartAdd("Όνομα μητρός:", customer.Mothersname, False)
        detailsPanel.smartAdd("Ασφάλεια:", customer.Insurance, False)
        detailsPanel.smartAdd("ΑΜΚΑ:", customer.Amka, False)
        detailsPanel.smartAdd("ΑΦΜ:", customer.Afm, False)
        detailsPanel.smartAdd("Α.Τ.:", customer.At, False)
        detailsPanel.smartAdd("Τηλ:", customer.Phones, False)
        WUserDetails.getPanel.Controls.Add(detailsPanel)
    End Sub

    ' Προετοιμάζουμε τη γραμμή εργαλείων
    Private Sub prepareToolbox()

        ' Πλαίσιο Αναζήτησης
        TBSearch.Size = New System.Drawing.Size(170, 25)
        TBSearch.Multiline = False
        TBSearch.Font = New System.Drawing.Font("Tahoma", 12, FontStyle.Bold)
        TBSearch.ForeColor = Color.DarkSlateGray

        ' Εικονίδιο αναζήρησης
        BTSearch.Image = My.Resources.search
        BTSearch.Enabled = False

        ' Διαχωριστικό
        Dim sep1 As New ToolStripSeparator

        BTCustomerAdd.ToolTipText = "Νέος Ασθενής"
        BTCustomerAdd.Image = My.Resources.padd
        BTCustomerAdd.ImageScaling = ToolStripItemImageScaling.None
        BTCustomerEdit.ImageScaling = ToolStripItemImageScaling.None
        BTCustomerDelete.ImageScaling = ToolStripItemImageScaling.None
        BTCustomerPrint.ImageScaling = ToolStripItemImageScaling.None

        BTCustomerEdit.ToolTipText = "Επεξεργασία Ασθενή"
        BTCustomerDelete.ToolTipText = "Διαγραφή Ασθενή"
        BTCustomerPrint.ToolTipText = "Εκτύπωση Αναμνηστικού"
        BTCustomerEdit.Image = My.Resources.pedit

        BTCustomerDelete.Image = My.Resources.pdel
        BTCustomerPrint.Image = My.Resources.print
        BTCustomerSend.ToolTipText = "Αποστολή"
        BTCustomerSend.Image = My.Resources.send
        BTCustomerSend.ImageScaling = ToolStripItemImageScaling.None

        ' Τα απενεργοποιούμε.. μας απασχολούν μόνο όταν ανοίξουμε τον ασθενή
        BTCustomerEdit.Enabled = False
        BTCustomerDelete.Enabled = False
        BTCustomerPrint.Enabled = False
        BTCustomerSend.Enabled = False

        ' Τη γραμμή των εργαλείων
        TSMain.Items.Add(TBSearch)
        TSMain.Items.Add(BTSearch)
        TSMain.Items.Add(sep1)
        TSMain.Items.Add(BTCustomerAdd)
        TSMain.Items.Add(BTCustomerEdit)
        TSMain.Items.Add(BTCustomerDelete)
        TSMain.Items.Add(BTCustomerPrint)
        TSMain.Items.Add(BTCustomerSend)
        ' Docking to Top then overrides this width and stretches the toolbar across the panel.
        TSMain.Width = getPanel.Width - 2
        TSMain.Dock = DockStyle.Top


        ' Δημιουργούμε το listbox που θα δείχνει τα αποτελέσματα της αναζήτησης
        LBCustomers.Size = New System.Drawing.Size(150, 80)
        LBCustomers.Visible = False
        ' Placed just below the search box with a fixed size, outside the docking layout.
        LBCustomers.Location = New Point(10, 22)

    End Sub


    ' Προετοιμάζουμε το πλαίσιο με τις επισκέψεις του ασθενή
    Private Sub prepareVisitBox(ByRef vDates As Array)


        ' Αντικειμενοστρεφής προγραμματισμός... "ατομικά πακέτα/πλαίσια" 
        WVisits = New gInsideWindow("Επισκέψεις")
        TSVisits.Dock = DockStyle.Top
        ' A fresh ListBox for each patient; because the field is WithEvents, assigning it moves
        ' the SelectedIndexChanged and DoubleClick handlers to the new instance, and the old list
        ' goes away with the previous pMain.
        LBVisits = New ListBox
        LBVisits.Visible = False
        LBVisits.Dock = DockStyle.Fill

        ' Items are the caller's own objects: VDate is shown, and the selection handler reads vid
        ' late-bound.
        LBVisits.Items.AddRange(vDates)
        LBVisits.DisplayMember = "VDate"
        LBVisits.ValueMember = "vid"

        ' An empty array leaves the list hidden, so only the toolbar shows.
        If LBVisits.Items.Count > 0 Then LBVisits.Visible = True

        ' Ανάθεση εικονιδίων στα κουμπιά
        BTVisitAdd.ToolTipText = "Νέα επίσκεψη"
        BTVisitEdit.ToolTipText = "Επεξεργασία"
        BTVisitDelete.ToolTipText = "Διαγραφή"
        BTVisitAdd.Image = My.Resources.add
        BTVisitEdit.Image = My.Resources.edit
        BTVisitDelete.Image = My.Resources.del
        ' Edit and delete stay disabled until a visit with a positive vid is selected.
        BTVisitEdit.Enabled = False
        BTVisitDelete.Enabled = False




        ' Πακετάρισμα
        TSVisits.Items.Add(BTVisitAdd)
        TSVisits.Items.Add(BTVisitEdit)
        TSVisits.Items.Add(BTVisitDelete)
        ' The Fill list goes in before the Top toolbar because docking lays out the last-added
        ' control first, giving the toolbar the top strip and the list the rest.
        WVisits.getPanel.Controls.Add(LBVisits)
        WVisits.getPanel.Controls.Add(TSVisits)
    End Sub


    Private Sub prepareTestBox(ByRef tDates As Array)


        WTests = New gInsideWindow("Τέστ")
        TSTests.Dock = DockStyle.Top
        ' Same fresh-instance rule as the visits list, with handlers following the WithEvents
        ' field.
        LBTests = New ListBox
        LBTests.Visible = False
        LBTests.Dock = DockStyle.Fill

        LBTests.Items.AddRange(tDates)
        LBTests.DisplayMember = "tdate"
        LBTests.ValueMember = "tid"

        ' An empty test array leaves only the toolbar visible.
        If LBTests.Items.Count > 0 Then LBTests.Visible = True


        ' Τα κουμπάκια
        BTTestAdd.ToolTipText = "Νέο τέστ"
        BTTestEdit.ToolTipText = "Επεξεργασία"
        BTTestDelete.ToolTipText = "Διαγραφή"
        BTTestPrint.ToolTipText = "Εκτύπωση"

        BTTestAdd.Image = My.Resources.add
        BTTestEdit.Image = My.Resources.edit
        BTTestDelete.Image = My.Resources.del
        BTTestPrint.Image = My.Resources.print

        ' Edit, delete and print wait for a test with a positive tid to be selected.
        BTTestEdit.Enabled = False
        BTTestDelete.Enabled = False
        BTTestPrint.Enabled = False

        ' Πακετάρισμα
        TSTests.Items.Add(BTTestAdd)
        TSTests.Items.Add(BTTestEdit)
        TSTests.Items.Add(BTTestDelete)
        TSTests.Items.Add(BTTestPrint)
        ' Same docking order as the visits box: Fill list first, Top toolbar second.
        WTests.getPanel.Controls.Add(LBTests)
        WTests.getPanel.Controls.Add(TSTests)

    End Sub

    ''' <summary>
    ''' Shared by Enter and double-click on the match list. It reads pid late-bound from the
    ''' selected item, which reaches the Pid member built by the search since VB ignores case. It
    ''' raises customerChanged only for a positive pid and then hides the list; loading the patient
    ''' is left to the event's handlers.
    ''' </summary>
    Private Sub changeCustomer()


        If Not IsNothing(LBCustomers.SelectedItem) Then
            Dim c As Integer = LBCustomers.SelectedItem.pid
            If c > 0 Then
                RaiseEvent customerChanged(c)
                LBCustomers.Visible = False
            End If
        End If

    End Sub


    Public Sub gFocus()

        ' ToolStripTextBox is not itself a Control, so its hosted TextBox is made the form's
        ' active control; this needs the card to be placed on a form.
        Me.FindForm.ActiveControl = TBSearch.Control

    End Sub

    ''' <summary>
    ''' Order matters: customer is set before prepareUserDetailsBox reads it, and the new visit and
    ''' test boxes are built before the old pMain is disposed.
    ''' </summary>
    Public Sub loadCustomer(ByRef aCustomer As AllergyMaster.AllergyDB.Pelates, ByRef vDates As Array, ByRef tDates As Array)

        ' Clear only detaches; TSMain and LBCustomers are re-added at the end, and the old pMain
        ' is disposed below.
        getPanel.Controls.Clear()

        customer = aCustomer                         ' Κρατάμε αντίγραφο τοπικά
        titlePanel = New LabelUserPanel(customer)  ' Φορτώνουμε κάποια στοιχεία στο titlePanel
        prepareUserDetailsBox()
        prepareVisitBox(vDates)
        prepareTestBox(tDates)
        ' The toolbars have moved to the new boxes, so the previous patient's panel is disposed
        ' with all that is left in it.
        If Not IsNothing(pMain) Then pMain.Dispose()

        WPrescriptions = New gInsideWindow("Φάρμακα")  ' Δημιουργούμε ένα box


        ' ## Πακετάρισμα
        ' 1. Δημιουργούμε έναν πίνακα 2Χ2
        pQuadrant = New TableLayoutPanel()
        pQuadrant.RowCount = 2
        pQuadrant.ColumnCount = 2
        pQuadrant.Dock = DockStyle.Fill

        ' 2. Ανάθεση ιδιοτήτων στις γραμμές και στήλες
        pQuadrant.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))
        pQuadrant.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))
        pQuadrant.RowStyles.Add(New RowStyle(SizeType.Percent, 50))
        ' These 50% styles split the grid evenly. Once WUserDetails is given a row span of 2 it
        ' fills the whole left column, so the automatic flow places WVisits top right and WTests
        ' bottom right.
        pQuadrant.RowStyles.Add(New RowStyle(SizeType.Percent, 50))

        ' 3. Προσθήκη χειριστηρίων (μέχρι 4)
        ' .. να προσέξει πως έχουν φύγει τα πρεσκρίψεις
        pQuadrant.Controls.AddRange({WUserDetails, WVisits, WTests})

        ' 4. Αλλαγή τιμών συγκεκριμένων στοιχείων :D
        pQuadrant.SetRowSpan(WUserDetails, 2) ' 2 γραμμές προς τα κάτω το σκάει, για το πρώτο στταιχείο

        pMain = New Panel
        pMain.Dock = DockStyle.Fill
        pMain.Controls.Add(pQuadrant)
        pMain.Controls.Add(titlePanel)

        ' Το προσθέτουμε στο panel
        getPanel.Controls.Add(pMain)
        ' pMain (Fill) goes in before TSMain (Top) so the toolbar keeps the top strip and pMain
        ' fills the rest; the match list is then brought to front to float over both.
        getPanel.Controls.Add(TSMain)
        getPanel.Controls.Add(LBCustomers)
        LBCustomers.BringToFront()

        ' The patient buttons are only enabled here, so they stay disabled until the first patient
        ' is loaded; Send, which disables itself after use, is also re-enabled here.
        BTCustomerEdit.Enabled = True
        BTCustomerDelete.Enabled = True
        BTCustomerPrint.Enabled = True
        BTCustomerSend.Enabled = True

    End Sub


    ''' <summary>
    ''' Runs on every edit, including the clear done by Escape. Old matches are dropped and hidden
    ''' first, so an empty or blank box leaves nothing shown.
    ''' </summary>
    Private Sub TBSearch_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TBSearch.TextChanged
        LBCustomers.Visible = False
        LBCustomers.Items.Clear()

        ' Matching is a case-insensitive prefix test on each element's onoma, using the untrimmed
        ' text. Typing "ab" lists every name starting with "AB", "Ab" or "ab", each as a new
        ' object carrying onoma and Pid.
        If Not TBSearch.Text.Trim = "" Then

            ' Αρχικά, δημιουργούμε το ερώτημα
            LBCustomers.Items.AddRange((From c In pNames Where c.onoma.toUpper.StartsWith(TBSearch.Text.toUpper) Select New With {.onoma = c.onoma, .Pid = c.pid}).ToArray)

            ' Ορίζουμε πεδίο αναφοράς και πεδί τιμής..
            LBCustomers.DisplayMember = "onoma"
            LBCustomers.ValueMember = "pid"

            ' Αλλάζουμε τις ιδιότητες του LBCustomers!

            If LBCustomers.Items.Count > 0 Then LBCustomers.Visible = True

        End If


    End Sub


    ''' <summary>
    ''' Down hands focus to the match list and selects its first entry; index 0 exists because the
    ''' list is only visible when it has matches.
    ''' </summary>
    Private Sub TBSearch_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TBSearch.KeyUp

        If e.KeyCode = Keys.Down Then
            If LBCustomers.Visible Then
                LBCustomers.Focus()  ' Δίνουμε έλεγχο στο lb
                LBCustomers.SelectedIndex = 0 ' Επιλέγουμε το πρώτο στοιχείο
            End If
        End If

        ' Μηδενίζουμε όλα άμα πατηθεί ΟΥΛΤΙΜΟΕΙΤΟ
        If e.KeyCode = Keys.Escape Then
            ' Setting Text to empty fires TextChanged, which empties and hides the match list.
            TBSearch.Text = ""
            Me.FindForm.ActiveControl = TBSearch.Control
        End If

    End Sub

    Private Sub LBCustomers_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles LBCustomers.KeyUp

        ' Μηδενίζουμε όλα άμα πατηθεί ΟΥΛΤΙΜΟΕΙΤΟ
        If e.KeyCode = Keys.Escape Then
            ' Same reset as in the search box; moving focus back also fires LostFocus here, which
            ' hides the list.
            TBSearch.Text = ""
            Me.FindForm.ActiveControl = TBSearch.Control
        ElseIf e.KeyCode = Keys.Enter Then

            ' Αλλαγή ασθενή... όχι τόσο δύσκολο σκέψου ωραία!
            changeCustomer()
        End If
    End Sub

    Private Sub LBCustomers_DClick() Handles LBCustomers.DoubleClick

        ' Αλλαγή ασθενή... όχι τόσο δύσκολο σκέψου ωραία!
        changeCustomer()

    End Sub

    ''' <summary>
    ''' Any loss of focus, such as a click elsewhere, hides the list, but its matches stay until the
    ''' search text changes again.
    ''' </summary>
    Private Sub LBCustomers_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles LBCustomers.LostFocus
        ' Απόκρυψη του listBox των αποτελεσμάτων αναζήτησης
        LBCustomers.Visible = False
    End Sub

    ''' <summary>
    ''' vid is read late-bound from the caller's visit object. A cleared selection disables edit and
    ''' delete, a positive vid enables them and raises visitChange, and a vid of zero or less leaves
    ''' the buttons as they were.
    ''' </summary>
    Private Sub LBVisits_SelectedIndexChanged() Handles LBVisits.SelectedIndexChanged

        If IsNothing(LBVisits.SelectedItem) Then
            BTVisitEdit.Enabled = False
            BTVisitDelete.Enabled = False

        ElseIf LBVisits.SelectedItem.vid > 0 Then
            BTVisitEdit.Enabled = True
            BTVisitDelete.Enabled = True

            RaiseEvent visitChange(LBVisits.SelectedItem.vid)


        End If
    End Sub

    ''' <summary>
    ''' Raises visitEdit whatever the state of the edit button.
    ''' </summary>
    Private Sub LBVisits_DClick() Handles LBVisits.DoubleClick

        RaiseEvent visitEdit()

    End Sub

    ''' <summary>
    ''' Same rule as for visits, applied to tid and to the edit, delete and print buttons.
    ''' </summary>
    Private Sub LBTests_SelectedIndexChanged() Handles LBTests.SelectedIndexChanged


        If IsNothing(LBTests.SelectedItem) Then
            BTTestEdit.Enabled = False
            BTTestDelete.Enabled = False
            BTTestPrint.Enabled = False

        ElseIf LBTests.SelectedItem.tid > 0 Then

            BTTestEdit.Enabled = True
            BTTestDelete.Enabled = True
            BTTestPrint.Enabled = True

            RaiseEvent testChange(LBTests.SelectedItem.tid)


        End If
    End Sub


    Private Sub LBTests_DClick() Handles LBTests.DoubleClick
        RaiseEvent testEdit()
    End Sub

    ''' <summary>
    ''' Each button handler from here on only raises its matching event; the event's handlers do the
    ''' work.
    ''' </summary>
    Private Sub BTCustomerAdd_Click() Handles BTCustomerAdd.Click
        RaiseEvent customerAdd()
    End Sub

    Private Sub BTCustomerEdit_Click() Handles BTCustomerEdit.Click
        RaiseEvent customerEdit()
    End Sub

    Private Sub BTCustomerDelete_Click() Handles BTCustomerDelete.Click
        RaiseEvent customerDelete()
    End Sub

    Private Sub BTCustomerPrint_click() Handles BTCustomerPrint.Click
        RaiseEvent customerPrint()
    End Sub

    Private Sub BTVisitAdd_click() Handles BTVisitAdd.Click
        RaiseEvent visitAdd()
    End Sub

    Private Sub BTVisitEdit_click() Handles BTVisitEdit.Click
        RaiseEvent visitEdit()
    End Sub

    Private Sub BTVisitDelete_click() Handles BTVisitDelete.Click
        RaiseEvent visitDelete()
    End Sub


    Private Sub BTTestAdd_click() Handles BTTestAdd.Click
        RaiseEvent testAdd()
    End Sub

    Private Sub BTTestEdit_click() Handles BTTestEdit.Click
        RaiseEvent testEdit()
    End Sub


    Private Sub BTTestDelete_click() Handles BTTestDelete.Click
        RaiseEvent testDelete()
    End Sub

    Private Sub BTTestPrint_Click() Handles BTTestPrint.Click

        RaiseEvent testPrint()

    End Sub


    Private Sub BTCustomerSend_Click() Handles BTCustomerSend.Click

        RaiseEvent sendToClients()
        ' Send is disabled after one use and only loadCustomer turns it back on, so each loaded
        ' patient can be sent once from this button.
        BTCustomerSend.Enabled = False

    End Sub



End Class
