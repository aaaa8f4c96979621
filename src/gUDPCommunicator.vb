Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Namespace gUDP
    ''' <summary>
    ''' Sends each message as one UDP datagram to the broadcast address of the settings, so every
    ''' workstation gets it, the sender too. Every instance listens on one fixed port with address
    ''' reuse, so several can run on one machine. Each datagram that arrives is handed to received,
    ''' with the sender's address, on the thread that created the communicator.
    ''' </summary>
    Public MustInherit Class gUDPCommunicator

        Private Const UDP_PORT As Integer = 11011

        Private myClient As UdpClient
        Private myContext As SynchronizationContext

        Public Sub New()
            myContext = SynchronizationContext.Current
            myClient = New UdpClient()
            myClient.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
            myClient.EnableBroadcast = True
            myClient.Client.Bind(New IPEndPoint(IPAddress.Any, UDP_PORT))
            myClient.BeginReceive(AddressOf receiveCallback, Nothing)
        End Sub

        Public Sub send(ByVal aMessage As String)
            Dim myBytes As Byte() = Text.Encoding.UTF8.GetBytes(aMessage)
            myClient.Send(myBytes, myBytes.Length, My.Settings.broadcastAddress, UDP_PORT)
        End Sub

        Private Sub receiveCallback(ByVal ar As IAsyncResult)
            Dim mySender As New IPEndPoint(IPAddress.Any, 0)
            Dim myMessage As String = Text.Encoding.UTF8.GetString(myClient.EndReceive(ar, mySender))
            myContext.Post(Sub() received(myMessage, mySender.Address), Nothing)
            myClient.BeginReceive(AddressOf receiveCallback, Nothing)
        End Sub

        Public MustOverride Sub received(ByVal aMessage As String, ByVal anIp As IPAddress)

    End Class
End Namespace
