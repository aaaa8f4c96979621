Imports System.Net
Imports System.Threading

''' <summary>
''' Starts the program's main window as the program does, with the tests' own licence server.
''' </summary>
Friend Module Program
    Public ReadOnly LICENCE_PORT As Integer = 8090

    ''' <summary>What the tests' licence server answers.</summary>
    Public LicenceAnswer As String = "REJECTED"
    Private licenceServer As HttpListener

    Public Function Settings() As AllergyMaster.My.MySettings
        Return AllergyMaster.My.MySettings.Default
    End Function

    Private Sub startLicenceServer()
        If licenceServer IsNot Nothing Then Return
        ' The settings count as upgraded already: Upgrade would reload them over the tests' values.
        Settings.isUpgraded = True
        Settings()("licenceUrl") = String.Format("http://127.0.0.1:{0}/isvalid.php?amid={{0}}", LICENCE_PORT)
        licenceServer = New HttpListener
        licenceServer.Prefixes.Add(String.Format("http://127.0.0.1:{0}/", LICENCE_PORT))
        licenceServer.Start()
        Dim serve As New Thread(Sub()
                                    Do
                                        Dim context = licenceServer.GetContext()
                                        Dim answer = Text.Encoding.ASCII.GetBytes(LicenceAnswer)
                                        context.Response.OutputStream.Write(answer, 0, answer.Length)
                                        context.Response.Close()
                                    Loop
                                End Sub)
        serve.IsBackground = True
        serve.Start()
    End Sub

    ''' <summary>
    ''' Shows a new main window. With the licence server's REJECTED and no stored ban, the licence
    ''' warning is answered and returned in warning.
    ''' </summary>
    Public Function StartMain(Optional ByVal remoteHost As String = "", Optional ByRef warning As String = Nothing) As FMain
        startLicenceServer()
        Settings.remoteHost = remoteHost
        Dim main As FMain = Run(Function() New FMain)
        Post(Sub() main.Show())
        If LicenceAnswer = "REJECTED" AndAlso Not Settings.isBanned Then
            warning = Answer(DialogResult.OK)
        Else
            WaitFor(Function() main.Visible, "the main window")
        End If
        Return main
    End Function

    ''' <summary>The card or form now shown in the main window's panel.</summary>
    Public Function Shown(ByVal main As FMain) As Control
        Return Run(Function() main.mainPanel.Controls.Cast(Of Control).FirstOrDefault)
    End Function
End Module
