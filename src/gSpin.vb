''' <summary>
''' A NumericUpDown with a fixed range and step that fills its parent cell; being read-only, it
''' changes only through its arrows.
''' </summary>
Public Class gSpin
    Inherits NumericUpDown

    Public Sub New(ByVal aMinimum As Integer, ByVal aMaximum As Integer, ByVal anIncrement As Integer)
        MyBase.New()
        Me.Minimum = aMinimum
        Me.Maximum = aMaximum
        Me.Increment = anIncrement
        Me.ReadOnly = True
        Me.Dock = DockStyle.Fill
    End Sub
End Class
