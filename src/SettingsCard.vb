''' <summary>
''' The titled card that holds the settings form, like the connection card.
''' </summary>
Public Class SettingsCard
    Inherits gInsideWindow

    Public Sub New(ByVal aTitle As String)
        MyBase.New(aTitle)
    End Sub

End Class
