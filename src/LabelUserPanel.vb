''' <summary>
''' Builds one fixed-height row that shows a customer's last and first name on the left and their
''' join date in an 80-pixel strip on the right; with top docking, such panels stack as a list.
''' </summary>
Public Class LabelUserPanel
    Inherits Panel
    Public LBName As New Label
    Public LBJoinDate As New Label
    Dim dateWidth As Integer = 80
    Dim nameWidth As Integer = 400
    Dim myHeight As Integer = 30

    Public Sub New(ByRef aCustomer As AllergyDB.Pelates)
        Me.Dock = DockStyle.Top
        Me.Height = myHeight

        'Label name
        LBName.Dock = DockStyle.Fill
        LBName.TextAlign = ContentAlignment.MiddleLeft
        LBName.Font = New Font(Font.FontFamily, 12)
        LBName.Text = aCustomer.Lastname & " " & aCustomer.Firstname
        ' Has no visible effect while the label is docked to Fill.
        LBName.Width = nameWidth

        'Label Join date
        LBJoinDate.Dock = DockStyle.Right
        LBJoinDate.Width = dateWidth
        LBJoinDate.TextAlign = ContentAlignment.MiddleRight
        LBJoinDate.Text = aCustomer.Joindate

        ' Docking is laid out from the last control added, so the date claims its right strip
        ' first and the name fills what remains.
        Controls.AddRange(New Control() {LBName, LBJoinDate})
    End Sub
End Class
