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

    ''' <summary>The title, version and description the program shows, as My.Application gives them.</summary>
    Public Function Info() As ApplicationServices.AssemblyInfo
        Return AllergyMaster.My.MyProject.Application.Info
    End Function

    Public Function Settings() As AllergyMaster.My.MySettings
        Return AllergyMaster.My.MySettings.Default
    End Function

    Public Sub startLicenceServer()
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
        started.Add(main)
        Post(Sub() main.Show())
        If LicenceAnswer = "REJECTED" AndAlso Not Settings.isBanned Then
            warning = Answer(DialogResult.OK)
        Else
            WaitFor(Function() main.Visible, "the main window")
        End If
        Return main
    End Function

    ''' <summary>The repository's folder, or a path in it.</summary>
    Public Function RepoPath(ByVal ParamArray parts As String()) As String
        Return IO.Path.GetFullPath(IO.Path.Combine({AppDomain.CurrentDomain.BaseDirectory, "..", "..", ".."}.Concat(parts).ToArray))
    End Function

    ''' <summary>Recreates the database from the schema, as stubs/postgres.sh reset does.</summary>
    Public Sub ResetDatabase()
        Dim reset = Process.Start(New ProcessStartInfo(RepoPath("stubs", "postgres.sh"), "reset") With {.UseShellExecute = False})
        reset.WaitForExit()
        Assert.Equal(0, reset.ExitCode)
        Npgsql.NpgsqlConnection.ClearAllPools()
    End Sub

    ''' <summary>A data context of its own on the server's database, connected as the program does.</summary>
    Public Function Database() As AllergyDBContext
        Dim connection = Data.Common.DbProviderFactories.GetFactory("AllergyMaster.SqlServerStandIn").CreateConnection()
        connection.ConnectionString = String.Format(System.Configuration.ConfigurationManager.ConnectionStrings("AllergyMaster.My.MySettings.AllergyConnectionString").ConnectionString, "localhost")
        Return New AllergyDBContext(connection)
    End Function

    Private started As New List(Of FMain)

    ''' <summary>
    ''' A new database and a main window on it as the server. The windows of earlier tests are
    ''' hidden and set offline, so they no longer answer the workstations' messages.
    ''' </summary>
    Public Function Online() As FMain
        Run(Sub()
                For Each main In started
                    main.Hide()
                    SetField(main, "dbStatus", 0)
                Next
            End Sub)
        ResetDatabase()
        Return StartMain()
    End Function

    Public Sub SetField(ByVal obj As Object, ByVal name As String, ByVal value As Object)
        obj.GetType.GetField(name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(obj, value)
    End Sub

    ''' <summary>The edit form now open in the main window.</summary>
    Public Function CurrentForm(ByVal main As FMain) As gFormPanel
        Return Run(Function() CType(GetField(main, "currentPanel"), gFormPanel))
    End Function

    ''' <summary>Fills the named text boxes of a form and presses its commit button.</summary>
    Public Sub Commit(ByVal form As gFormPanel, ByVal ParamArray boxesAndTexts As String())
        Run(Sub()
                For i = 0 To boxesAndTexts.Length - 1 Step 2
                    CType(GetField(form, boxesAndTexts(i)), TextBox).Text = boxesAndTexts(i + 1)
                Next
                Click(form, "commitButton")
            End Sub)
    End Sub

    ''' <summary>The error the form's title panel shows, or "" where none is shown.</summary>
    Public Function FormError(ByVal form As gFormPanel) As String
        Return Run(Function()
                       Dim errorLabel = CType(GetField(GetField(form, "labelPanel"), "errorLabel"), Label)
                       Return If(errorLabel.Visible, errorLabel.Text, "")
                   End Function)
    End Function

    ''' <summary>Presses a print button of the patient card and returns the text of the preview it shows.</summary>
    Public Function PrintPreview(ByVal main As FMain, ByVal button As String) As String
        Post(Sub() Click(GetField(main, "aUserCard"), button))
        Dim preview = WaitFor(Function() OpenForm("PrintPreviewDialog"), "the print preview")
        Dim text = CStr(Run(Function() preview.Tag))
        Run(Sub() preview.Close())
        Return text
    End Function

    ''' <summary>The card or form now shown in the main window's panel.</summary>
    Public Function Shown(ByVal main As FMain) As Control
        Return Run(Function() main.mainPanel.Controls.Cast(Of Control).FirstOrDefault)
    End Function
End Module
