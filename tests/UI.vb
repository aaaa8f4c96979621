Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' One thread runs the program's windows with a real message loop, as the program does; the tests
''' hand it work and read the results back.
''' </summary>
Friend Module UI
    Private host As Form
    Private lastError As Exception
    ''' <summary>The posted work not yet done.</summary>
    Private pending As Integer

    Private Sub ensureStarted()
        If host IsNot Nothing Then Return
        Dim ready As New ManualResetEvent(False)
        Dim uiThread As New Thread(Sub()
                                       Application.SetUnhandledExceptionMode(UnhandledExceptionMode.CatchException)
                                       AddHandler Application.ThreadException, Sub(s, e) lastError = e.Exception
                                       host = New Form
                                       Dim handle = host.Handle
                                       ready.Set()
                                       Application.Run()
                                   End Sub)
        uiThread.SetApartmentState(ApartmentState.STA)
        uiThread.IsBackground = True
        uiThread.Start()
        ready.WaitOne()
    End Sub

    ''' <summary>Runs f on the UI thread and returns its result.</summary>
    Public Function Run(Of T)(ByVal f As Func(Of T)) As T
        ensureStarted()
        Try
            Return CType(host.Invoke(f), T)
        Catch ex As Exception
            Throw New Exception("on the UI thread: " & ex.Message, ex)
        End Try
    End Function

    Public Sub Run(ByVal a As Action)
        Run(Function()
                a()
                Return True
            End Function)
    End Sub

    ''' <summary>Starts a on the UI thread without waiting, for work that opens a modal window.</summary>
    Public Sub Post(ByVal a As Action)
        ensureStarted()
        lastError = Nothing
        Interlocked.Increment(pending)
        host.BeginInvoke(Sub()
                             Try
                                 a()
                             Finally
                                 Interlocked.Decrement(pending)
                             End Try
                         End Sub)
    End Sub

    ''' <summary>Polls f on the UI thread until it gives something, or fails after the timeout.</summary>
    Public Function WaitFor(Of T)(ByVal f As Func(Of T), Optional ByVal what As String = "", Optional ByVal seconds As Integer = 30) As T
        Dim deadline = Now.AddSeconds(seconds)
        Do
            Dim result As T = Run(f)
            If lastError IsNot Nothing Then Throw New Exception("UI thread: " & lastError.ToString)
            If result IsNot Nothing AndAlso Not result.Equals(False) Then Return result
            If Now > deadline Then Throw New TimeoutException("waiting for " & what)
            Thread.Sleep(100)
        Loop
    End Function

    ''' <summary>Waits for a message box, presses its button of that result and returns its text.</summary>
    Public Function Answer(ByVal aResult As DialogResult) As String
        Dim box = WaitFor(Function() OpenForm("MessageBoxForm"), "a message box")
        Dim press = Function()
                        For Each b As Button In GetField(box, "buttons")
                            If b IsNot Nothing AndAlso b.Text = aResult.ToString Then b.PerformClick()
                        Next
                        Return CStr(GetField(box, "msgbox_text"))
                    End Function
        Dim text = Run(press)
        ' A press that comes while Mono is still showing the box can be lost, so the box is pressed
        ' again while it stays up. The windows under a modal box are enabled again only once it has
        ' closed, and the work that showed it goes on after that.
        Dim polls = 0
        WaitFor(Function()
                    polls += 1
                    If box.Visible AndAlso polls Mod 10 = 0 Then press()
                    Return OpenForm("MessageBoxForm") Is Nothing AndAlso pending = 0
                End Function, "the message box to close")
        Return text
    End Function

    ''' <summary>The open form of that type, or Nothing.</summary>
    Public Function OpenForm(ByVal typeName As String) As Form
        Return Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.GetType.Name = typeName AndAlso f.Visible)
    End Function

    Public Function GetField(ByVal obj As Object, ByVal name As String) As Object
        Dim t As Type = obj.GetType
        Do While t IsNot Nothing
            ' A WithEvents field is compiled as _name behind a property.
            Dim fi = If(t.GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.IgnoreCase),
                        t.GetField("_" & name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.IgnoreCase))
            If fi IsNot Nothing Then Return fi.GetValue(obj)
            t = t.BaseType
        Loop
        Throw New MissingFieldException(obj.GetType.Name, name)
    End Function

    Public Function CallMethod(ByVal obj As Object, ByVal name As String, ByVal ParamArray args As Object()) As Object
        Return obj.GetType.GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.IgnoreCase).Invoke(obj, args)
    End Function

    ''' <summary>Clicks a button field of a card, form or the main window.</summary>
    Public Sub Click(ByVal obj As Object, ByVal name As String)
        Dim b = GetField(obj, name)
        If TypeOf b Is ToolStripItem Then CType(b, ToolStripItem).PerformClick() Else CType(b, Button).PerformClick()
    End Sub
End Module
