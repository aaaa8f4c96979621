''' <summary>
''' Shows the version as V.major.minor.build when the form loads, and on each ShowPleaseWaitMessage
''' call shows a wait message with one more trailing dot.
''' </summary>
Public NotInheritable Class SplashScreen
    Dim waitDots As String = "."

    Private Sub SplashScreen_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Set the text of the label to the application version number
        Me.LBVersion.Text = "V.{0}.{1:00}.{2}"
        ' Minor is padded to two digits, so version 1.2.34 shows as V.1.02.34.
        Me.LBVersion.Text = String.Format(Me.LBVersion.Text, My.Application.Info.Version.Major, My.Application.Info.Version.Minor, My.Application.Info.Version.Build)
    End Sub

    Public Sub ShowPleaseWaitMessage()
        SplashMessage.Text = "παρακαλώ περιμένετε" & waitDots
        waitDots = waitDots & "."
    End Sub
End Class
