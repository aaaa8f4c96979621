' Stands in for the licence server that gProtection.validate asks (isvalid.php?amid=MAC): it
' refuses every licence, answering REJECTED to every request until killed.
' Usage: LicenceServer.exe [port], default 8089.
Imports System.Net

Module LicenceServer
    Sub Main(args As String())
        Dim listener As New HttpListener
        listener.Prefixes.Add(String.Format("http://127.0.0.1:{0}/", If(args.Length > 0, args(0), "8089")))
        listener.Start()
        Dim answer = Text.Encoding.ASCII.GetBytes("REJECTED")
        Do
            Dim r = listener.GetContext().Response
            Try
                r.ContentType = "text/plain"
                r.ContentLength64 = answer.Length
                r.OutputStream.Write(answer, 0, answer.Length)
                r.Close()
            Catch ex As Exception ' a client that went away
            End Try
        Loop
    End Sub
End Module
