Imports System.Windows.Forms

Partial Class CalendarCard
    Inherits gInsideWindow

    Private TSCalendar As New System.Windows.Forms.ToolStrip
    Private WithEvents BTCVisitEdit As New ToolStripButton
    Private WithEvents BTCVisitDelete As New ToolStripButton
    Private WithEvents LBCVisits As New ListBox
    Private WithEvents DTDateChanger As New System.Windows.Forms.DateTimePicker
    Private WithEvents BTNext As gButton
    Private WithEvents BTPrevious As gButton
    Private PLCalendar As System.Windows.Forms.TableLayoutPanel

End Class
