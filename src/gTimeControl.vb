''' <summary>
''' An hour:minute picker laid out as one row: an hour spinner stepping by 1 over the given hours, a
''' colon label, and a minute spinner from 0 to 55 stepping by the given interval. A change in
''' either spinner raises valueChanged, and callers read the time back with getHour and getMin.
''' </summary>
Public Class gTimeControl
    Inherits TableLayoutPanel

    Public Delegate Sub valueChangedEventHandler()
    Public Event valueChanged As valueChangedEventHandler

    Private WithEvents udHour As NumericUpDown
    Private WithEvents udMin As NumericUpDown
    Private lbColon As Label

    Public Sub New(ByVal aStartHour As Integer, ByVal anEndHour As Integer, ByVal anInterval As Integer)
        MyBase.New()
        udHour = New gSpin(aStartHour, anEndHour, 1)
        ' With an interval of 15, the arrows step through 0, 15, 30 and 45, then stop at the 55
        ' ceiling.
        udMin = New gSpin(0, 55, anInterval)
        udHour.Margin = New Padding(0)
        udMin.Margin = New Padding(0)

        lbColon = New Label()
        lbColon.Text = ":"
        lbColon.Width = 8
        lbColon.Dock = DockStyle.Left
        lbColon.Margin = New Padding(0)

        Me.ColumnCount = 3
        Me.RowCount = 1
        Me.Controls.AddRange(New Control() {udHour, lbColon, udMin})
        Me.AutoSize = True
    End Sub

    Public Function getHour() As Integer
        Return Convert.ToInt32(udHour.Value)
    End Function

    Public Function getMin() As Integer
        Return Convert.ToInt32(udMin.Value)
    End Function

    Public Sub setHour(ByVal anHour As Integer)
        udHour.Value = anHour
    End Sub

    Public Sub setMin(ByVal aMin As Integer)
        udMin.Value = aMin
    End Sub

    Public Sub setTime(ByVal aDate As Date)
        ' Only the minute is clamped, so an hour outside the start-to-end range makes the Value
        ' setter throw.
        udHour.Value = aDate.Hour
        ' The spinner ends at 55, so a later minute shows as 55.
        udMin.Value = Math.Min(aDate.Minute, udMin.Maximum)
    End Sub

    ''' <summary>
    ''' setTime can raise valueChanged twice, once for each spinner whose value actually changes.
    ''' </summary>
    Private Sub hasChanged() Handles udHour.ValueChanged, udMin.ValueChanged
        RaiseEvent valueChanged()
    End Sub

End Class
