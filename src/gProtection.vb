Imports System.Net.NetworkInformation
Imports System.Net

''' <summary>
''' Decides whether this machine may run by sending its hardware address to the licence URL and
''' reading the verdict from the reply.
''' </summary>
Public Class gProtection
    Public Shared ReadOnly PROTECTION_ACCEPTED As Integer = 1
    Public Shared ReadOnly PROTECTION_REJECTED As Integer = 2
    Public Shared ReadOnly PROTECTION_BANNED As Integer = 3
    Public Shared ReadOnly PROTECTION_NOT_FOUND As Integer = 4

    'checks the custom permission with the web server by
    'checking the machine address
    Public Function validate() As Integer
        Dim macAddress As String = getProperMac()
        ' The result stays NOT_FOUND when the download fails or the reply names none of the three
        ' verdicts.
        Dim result As Integer = PROTECTION_NOT_FOUND

        Dim webClient = New WebClient()
        Dim responce As String = ""
        Try
            ' licenceUrl is a format string whose {0} receives the address. Only a WebException is
            ' caught, which leaves the reply empty.
            responce = webClient.DownloadString(String.Format(My.Settings.licenceUrl, macAddress))
        Catch ex As WebException
            'ignore and leave the response empty
        End Try

        ' The checks run in this order and are case-sensitive, so a reply containing both REJECTED
        ' and ACCEPTED counts as rejected, and "accepted" matches nothing.
        If responce.IndexOf("REJECTED") >= 0 Then
            result = PROTECTION_REJECTED
        ElseIf responce.IndexOf("ACCEPTED") >= 0 Then
            result = PROTECTION_ACCEPTED
        ElseIf responce.IndexOf("BANNED") >= 0 Then
            result = PROTECTION_BANNED
        End If
        'any other case will return not found
        Return result
    End Function

    'returns the first hard-ware mac
    Public Function getProperMac() As String
        ' This value is returned, and then sent by validate, when no adapter qualifies.
        Dim result As String = "None"
        For Each adapter As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()
            Dim macAddress As String = adapter.GetPhysicalAddress().ToString()
            ' The first adapter in enumeration order wins if its address is non-empty and contains
            ' no run of six zeros, so "AB0000001234" is skipped too.
            If Not macAddress.Contains("000000") And macAddress <> "" Then
                result = macAddress
                Exit For
            End If
        Next

        Return result
    End Function

    Public Function getProtectionWarning() As String
        ' The warning message carries the address on its own line, read again through
        ' getProperMac.
        Return String.Format("Χρειάζεστε άδεια για την χρήση της εφαρμογής. {0} Μπορείτε να αιτηθείτε άδεια με κωδικό: {1}", Environment.NewLine, getProperMac())
    End Function
End Class
