' Lets the user enter a new visit for a customer or edit an existing one. The constructor stores
' the visit and customer id, then builds the controls. In update mode the controls are filled from
' the visit; otherwise the date defaults to now and the visit is linked to the customer. On commit
' the control values are written back into the same visit object before the base class takes over.
Imports Microsoft.VisualBasic
Imports System
Imports System.Windows.Forms

Public Class VisitForm
    Inherits gFormPanel

    'Declarations
    Private currentVisit As AllergyDB.Visits
    Private customerId As Integer

    Private WithEvents gtcVisitTime As gTimeControl
    Private WithEvents dtVisitTS As DateTimePicker
    Private WithEvents udDuration As NumericUpDown
    Private WithEvents tbNotes As gTextArea
    Private WithEvents tbTreatment As gTextArea


    Public Sub New(ByRef aLabelPanel As gTitlePanel, ByRef aVisit As AllergyDB.Visits, ByVal aCustomerId As Integer, ByVal isForUpdate As Boolean)
        MyBase.New(aLabelPanel, isForUpdate, 8)

        'Definitions
        Me.currentVisit = aVisit
        Me.customerId = aCustomerId

        ' prepareForm reads currentVisit and customerId, so both must be assigned before this
        ' call.
        Call Me.prepareForm()

    End Sub

    Private Sub prepareForm()

        Me.gtcVisitTime = New gTimeControl(6, 23, 5)
        Me.gtcVisitTime.Dock = DockStyle.Left

        ' gSpin is stored in a NumericUpDown field, so it must derive from NumericUpDown.
        Me.udDuration = New gSpin(10, 240, 10)
        Me.udDuration.Dock = DockStyle.Left

        Me.dtVisitTS = New DateTimePicker
    
        Me.tbNotes = New gTextArea(700, 350, 60)
        Me.tbTreatment = New gTextArea(500, 350, 60)

        ' In update mode Vdate supplies both the calendar date and the time of day.
        If (Me.forUpdate = True) Then

            Me.dtVisitTS.Value = Me.currentVisit.Vdate
            Me.gtcVisitTime.setTime(Me.currentVisit.Vdate)
            Me.udDuration.Value = Me.currentVisit.Duration
            Me.tbNotes.Text = Me.currentVisit.Notes
            Me.tbTreatment.Text = Me.currentVisit.Treatment

        Else
            'Default Values
            Me.dtVisitTS.Value = Now()

            ' For a new visit only Pid is set here; the remaining fields are written at commit.
            Me.currentVisit.Pid = Me.customerId
        End If

        'Add at form
        Me.smartAdd("Ημ/νία:", Me.dtVisitTS)
        Me.smartAdd("Ώρα:", Me.gtcVisitTime)
        Me.smartAdd("Διάρκεια:", Me.udDuration)
        Me.smartAdd("Σημειώσεις:", Me.tbNotes)
        Me.smartAdd("Θεραπεία:", Me.tbTreatment)

    End Sub

    ''' <summary>
    ''' Vdate takes the day from the date picker and the time from the time control, so hour 9 and
    ''' minute 30 give that day at 09:30:00, with seconds always zero.
    ''' </summary>
    Protected Overrides Sub commitButtonClicked()
        'User has attempted to either register or 
        'update the visit records

        'Fill in missing data
        Me.currentVisit.Vdate = New Date(Me.dtVisitTS.Value.Year, Me.dtVisitTS.Value.Month, Me.dtVisitTS.Value.Day,
                            Me.gtcVisitTime.getHour, Me.gtcVisitTime.getMin, 0)

        ' The spinner's Value is a Decimal, so it is converted to Integer for Duration.
        Me.currentVisit.Duration = Convert.ToInt32(Me.udDuration.Value)
        Me.currentVisit.Notes = Me.tbNotes.Text
        currentVisit.Treatment = tbTreatment.Text

        'And hand over to base class
        MyBase.commitButtonClicked()

    End Sub

    Private Sub commitUserLostFocusHandler()

        'Reset any previous error messages
        Me.labelPanel.setError("")

    End Sub

    'Gets the first focus
    Public Overrides Sub gFocus()
        ' The notes box gets first focus rather than the date picker.
        Me.tbNotes.Focus()

    End Sub

End Class
