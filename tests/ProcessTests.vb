Imports System.IO
Imports System.Security.Cryptography
Imports System.Text.RegularExpressions
Imports Npgsql

''' <summary>
''' Where the program ends or restarts itself, it runs in a process of its own, with its own Xvfb,
''' home and configuration, on the database, which the test reads afterwards.
''' </summary>
Public Class ProcessTests
    ''' <summary>The user settings of the last run, as it saved them.</summary>
    Private savedSettings As String
    ''' <summary>Whether a process of the last run's program was still running after it ended.</summary>
    Private restarted As Boolean

    Public Sub New()
        ResetDatabase()
    End Sub

    Private Shared Function Sql(ByVal query As String, ByVal ParamArray values As Object()) As Object
        Using db As New NpgsqlConnection("Host=127.0.0.1;Port=5499;Database=allergy;Username=postgres;Pooling=false")
            db.Open()
            Dim command As New NpgsqlCommand(query, db)
            For i = 0 To values.Length - 1
                command.Parameters.AddWithValue("p" & i, values(i))
            Next
            Return command.ExecuteScalar()
        End Using
    End Function

    ''' <summary>
    ''' Runs the program as the server, or as a client of remoteHost, answering its message boxes
    ''' with Return until it ends by itself; returns whether it showed one. The tests' licence server
    ''' gives it answer, REJECTED as the stand-in of a user's start does. Mono still raises Shown on
    ''' a main window closed in its Load, so the licence warning of a program that ends may flash.
    ''' </summary>
    Private Function RunProgram(Optional ByVal remoteHost As String = "", Optional ByVal answer As String = "REJECTED") As Boolean
        startLicenceServer()
        LicenceAnswer = answer
        Dim dir = Path.Combine(Path.GetTempPath(), "allergymaster-" & Guid.NewGuid.ToString("N"))
        Dim home = Path.Combine(dir, "home"), exe = Path.Combine(dir, "AllergyMaster.exe"), bin = AppDomain.CurrentDomain.BaseDirectory
        ' Mono takes no user settings from the exe's configuration, only from its user.config, in a
        ' folder named by the SHA-1 of the exe's URL.
        Dim hash = SHA1.Create().ComputeHash(Text.Encoding.UTF8.GetBytes(New Uri(exe).AbsoluteUri))
        Dim userConfig = Path.Combine(home, ".local/share/AllergyMaster.exe_Url_" & String.Concat(hash.Select(Function(b) b.ToString("x2"))), "user.config")
        Directory.CreateDirectory(Path.GetDirectoryName(userConfig))
        Dim setting = "<setting name=""{0}"" serializeAs=""String""><value>{1}</value></setting>"
        File.WriteAllText(userConfig, "<configuration><userSettings><AllergyMaster.My.MySettings>" &
                          String.Format(setting, "remoteHost", remoteHost) & "</AllergyMaster.My.MySettings></userSettings></configuration>")
        For Each f In Directory.GetFiles(bin)
            File.Copy(f, Path.Combine(dir, Path.GetFileName(f)))
        Next
        File.WriteAllText(exe & ".config", Regex.Replace(File.ReadAllText(Path.Combine(bin, "AllergyMaster.Tests.dll.config")), "<setting name=""licenceUrl"".*?</setting>",
                                                         String.Format(setting, "licenceUrl", Settings.licenceUrl), RegexOptions.Singleline))

        Dim display = ""
        Dim start = Function(file As String, args As String)
                        Dim info As New ProcessStartInfo(file, args) With {.UseShellExecute = False, .RedirectStandardOutput = True}
                        info.EnvironmentVariables("DISPLAY") = display
                        info.EnvironmentVariables("HOME") = home
                        info.EnvironmentVariables("MONO_IOMAP") = "all"
                        Return Process.Start(info)
                    End Function
        Dim xvfb As Process = Nothing, program As Process = Nothing
        Try
            ' Xvfb writes its display number once ready, and ends at once on a display in use.
            For n = 150 To 170
                display = ":" & n
                xvfb = start("Xvfb", display & " -displayfd 1 -screen 0 1024x768x24 -nolisten tcp")
                If xvfb.StandardOutput.ReadLine() IsNot Nothing Then Exit For
            Next
            program = start("mono", exe)
            Dim deadline = Now.AddSeconds(60), shown = False
            Do Until program.WaitForExit(500)
                Assert.True(Now < deadline, "the program has not ended")
                ' A message box is a visible window with a button OK.
                Dim ok = start("xdotool", "search --onlyvisible --name ^OK$").StandardOutput.ReadToEnd.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
                If ok.Any Then start("xdotool", "key Return").WaitForExit()
                shown = shown Or ok.Any
            Loop
            restarted = start("pgrep", "-f " & dir).StandardOutput.ReadToEnd <> ""
            savedSettings = File.ReadAllText(userConfig)
            Return shown
        Finally
            LicenceAnswer = "REJECTED"
            ' Every process of the run, such as one of Application.Restart that is still starting,
            ' ends here: left over, it would take the next run's display of the same number. Xvfb
            ' removes its lock when terminated, not killed, and is waited for.
            Process.Start("pkill", "-f " & dir).WaitForExit()
            If xvfb IsNot Nothing AndAlso Not xvfb.HasExited Then
                Process.Start("kill", CStr(xvfb.Id)).WaitForExit()
                xvfb.WaitForExit()
            End If
            Directory.Delete(dir, True)
        End Try
    End Function

    ''' <summary>Version 4 to 5 numbers each test type's data fields anew, orderid 0 first.</summary>
    <Fact>
    Public Sub ServerUpgradesVersion4AndRestarts()
        Sql("UPDATE settings SET dbversion = 4; INSERT INTO ttypes (ttypeid, description) VALUES (1, 'T');" &
            "INSERT INTO tdatatypes (ttypeid, orderid) VALUES (1, 1), (1, 0), (1, 2), (1, 0)")
        RunProgram()
        Assert.True(restarted)
        Assert.Equal(5, Sql("SELECT dbversion FROM settings"))
        Assert.Equal("3,1,4,2", Sql("SELECT string_agg(orderid::text, ',' ORDER BY tdatatypeid) FROM tdatatypes"))
    End Sub

    <Fact>
    Public Sub ServerUpgradesVersion1ToTheSchemaOfVersion5()
        Dim schema = "SELECT (SELECT string_agg(concat_ws(' ', table_name, column_name, data_type, character_maximum_length, datetime_precision, is_nullable), ', ' ORDER BY table_name, column_name)" &
            " FROM information_schema.columns WHERE table_schema = 'dbo') || ', ' || (SELECT string_agg(indexdef, ', ' ORDER BY indexname) FROM pg_indexes WHERE schemaname = 'dbo')"
        Dim version5 = CStr(Sql(schema))
        ' Version 1 as SQL Server had it: datetime columns, narrower texts, amka required.
        Sql("UPDATE settings SET dbversion = 1; DROP INDEX ix_visits; CREATE INDEX ix_visits ON visits (vdate);" &
            "ALTER TABLE tests ALTER tdate TYPE timestamp(3);" &
            "ALTER TABLE pelates ALTER joindate TYPE timestamp(3), ALTER amka TYPE varchar(11), ALTER amka SET NOT NULL, ALTER hallergy TYPE varchar(100);" &
            "ALTER TABLE visits ALTER vdate TYPE timestamp(3), ALTER vdate SET NOT NULL, ALTER notes TYPE varchar(500)")
        RunProgram()
        Assert.Equal(5, Sql("SELECT dbversion FROM settings"))
        Assert.Equal(version5, CStr(Sql(schema)))
    End Sub

    ''' <summary>A client upgrades nothing, and a newer database does not suit this build.</summary>
    <Theory, InlineData(4, "127.0.0.1"), InlineData(6, "")>
    Public Sub IncompatibleVersionShowsAMessageAndEnds(ByVal version As Integer, ByVal remoteHost As String)
        Sql("UPDATE settings SET dbversion = @p0", version)
        Assert.True(RunProgram(remoteHost))
        Assert.Equal(version, Sql("SELECT dbversion FROM settings"))
    End Sub

    <Fact>
    Public Sub BannedLicenceWarnsEndsAndStoresTheBan()
        Assert.True(RunProgram(answer:="BANNED"))
        Assert.Matches("""isBanned""[^>]*>\s*<value>True</value>", savedSettings)
    End Sub
End Class
