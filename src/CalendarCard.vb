' Shows one day's visits in a list under a date picker with previous and next buttons, and reports
' user actions to its host through events without changing data itself. The constructor must store
' the visit array before prepareCalendar fills the list from it. Every date change, whether typed
' or from a button, passes through the picker's ValueChanged and reaches the host as cDateChange.
Imports System.Windows.Forms
Partial Public Class CalendarCard
    Inherits gInsideWindow

    ''' <summary>
    ''' Untyped array of visit objects; each item is expected to expose vEntry for display and vid
    ''' for identity, both read by name at run time.
    ''' </summary>
    Private cVisits As Array

    Public Delegate Sub cVisitOpenEventHandler(vid As Integer)
    Public Event cVisitOpen As cVisitOpenEventHandler

    Public Delegate Sub cVisitEditEventHandler(vid As Integer)
    Public Event cVisitEdit As cVisitEditEventHandler

    Public Delegate Sub cVisitDeleteEventHandler()
    Public Event cVisitDelete As cVisitDeleteEventHandler

    Public Delegate Sub cDateChangeEventHandler(newDate As DateTime)
    Public Event cDateChange As cDateChangeEventHandler


    Public Sub New(aVisits As Array, aDate As DateTime)

        MyBase.New("Επισκέψεις")
        cVisits = aVisits
        prepareToolbox()
        prepareCalendar(aDate)
        getPanel().Controls.Add(PLCalendar)
        
    End Sub

    Private Sub prepareToolbox()

        BTCVisitEdit.ImageScaling = ToolStripItemImageScaling.None
        BTCVisitDelete.ImageScaling = ToolStripItemImageScaling.None

        BTCVisitEdit.ToolTipText = "Επεξεργασία"
        BTCVisitDelete.ToolTipText = "Διαγραφή"

        BTCVisitEdit.Image = My.Resources.pedit
        BTCVisitDelete.Image = My.Resources.pdel

        BTCVisitEdit.Enabled = False
        BTCVisitDelete.Enabled = False

        TSCalendar.Items.Add(BTCVisitEdit)
        TSCalendar.Items.Add(BTCVisitDelete)

        TSCalendar.Dock = DockStyle.Top

    End Sub

    Private Sub prepareCalendar(aDate As DateTime)

        ' Assigning new buttons to these fields binds the Handles clauses below to these
        ' instances.
        BTNext = New gButton(">", 40)
        BTPrevious = New gButton("<", 40)

        ' Set before the handler is attached, so the starting date does not raise cDateChange.
        DTDateChanger.Value = aDate
        DTDateChanger.Dock = DockStyle.Left

        AddHandler DTDateChanger.ValueChanged, AddressOf DTDateChanger_ValueChanged

        LBCVisits = New ListBox
        ' The list stays hidden when the array is empty, leaving only the date controls.
        LBCVisits.Visible = False
        LBCVisits.Dock = DockStyle.Fill
        LBCVisits.Items.AddRange(cVisits)
        LBCVisits.DisplayMember = "vEntry"
        LBCVisits.ValueMember = "vid"
        
        If LBCVisits.Items.Count > 0 Then
            LBCVisits.Visible = True
        End If

        'Calendar panel
        PLCalendar = New TableLayoutPanel
        PLCalendar.RowCount = 2
        PLCalendar.ColumnCount = 1
        PLCalendar.AutoSize = True
        PLCalendar.Dock = DockStyle.Fill

        Dim pnlOptions As TableLayoutPanel = New TableLayoutPanel
        pnlOptions.RowCount = 1
        pnlOptions.ColumnCount = 3
        pnlOptions.AutoSize = True
        pnlOptions.Dock = DockStyle.Left
        pnlOptions.Controls.AddRange( _
                                     {DTDateChanger, _
                                      BTPrevious, _
                                      BTNext})

        PLCalendar.Controls.AddRange( _
                                      {pnlOptions, _
                                       LBCVisits})
    End Sub

    Private Sub DTDateChanger_ValueChanged()
        RaiseEvent cDateChange(DTDateChanger.Value.Date)
    End Sub

    Private Sub BTNext_Click() Handles BTNext.Click
        ' Moves one day and lets ValueChanged raise cDateChange; from 31 January this gives 1
        ' February.
        DTDateChanger.Value = DTDateChanger.Value.AddDays(1)
    End Sub

    Private Sub BTPrevious_Click() Handles BTPrevious.Click
        DTDateChanger.Value = DTDateChanger.Value.AddDays(-1)
    End Sub

    Private Sub LBCVisits_DClick() Handles LBCVisits.DoubleClick
        If Not IsNothing(LBCVisits.SelectedItem) Then
            ' vid is read late-bound from the selected item, so an item without that member fails
            ' here at run time.
            RaiseEvent cVisitOpen(LBCVisits.SelectedItem.vid)
        End If
    End Sub

End Class
