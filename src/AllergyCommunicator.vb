''' <summary>
''' Exchanges short text commands through the gUDP base communicator, each message being a command
''' code and one parameter joined by "|". A customer id sent with sendCustomer is queued on the
''' receiving side before openCustomer is raised, and handlers then drain the queue with
''' customerCount and nextCustomer. A table code sent with sendRefresh arrives unchanged as the
''' argument of refreshTable.
''' </summary>
Public Class AllergyCommunicator
    Inherits gUDP.gUDPCommunicator

    ''' <summary>
    ''' Table codes meant as the parameter of sendRefresh; received passes them back unchanged
    ''' through refreshTable.
    ''' </summary>
    Public Shared ReadOnly PARAM_TABLE_PELATES = "1"
    Public Shared ReadOnly PARAM_TABLE_VISITS = "2"
    Public Shared ReadOnly PARAM_TABLE_TESTS = "3"


    Public Delegate Sub openCustomerEventHandler()
    Public Event openCustomer As openCustomerEventHandler
    ''' <summary>
    ''' Command codes are the first piece of every message and are matched exactly in received, so
    ''' each must be distinct.
    ''' </summary>
    Private ReadOnly CMD_OPEN_CUSTOMER As String = "1"

    Public Delegate Sub refreshTableEventHandler(ByVal tableParam As String)
    Public Event refreshTable As refreshTableEventHandler
    Private ReadOnly CMD_REFRESH_TABLE As String = "2"

    'every communication MUST obey to the message format provided here
    Private ReadOnly MSG_SEPARATOR As String = "|"

    'a list to hold all pending customer call notifications
    Private pendingCustomerIds As Queue(Of Integer)

    Public Sub New()
        MyBase.New()

        pendingCustomerIds = New Queue(Of Integer)
    End Sub

    Public Sub sendCustomer(ByVal anId As Integer)
        ' For example, sendCustomer(42) sends "1|42".
        send(encodeMsg(CMD_OPEN_CUSTOMER, anId))
    End Sub

    Public Sub sendRefresh(ByVal tableParam As String)
        send(encodeMsg(CMD_REFRESH_TABLE, tableParam))
    End Sub

    Public Function nextCustomer() As Integer
        ' Ids come out in arrival order, and Queue.Dequeue throws InvalidOperationException when
        ' the queue is empty, so check customerCount first.
        Return pendingCustomerIds.Dequeue()
    End Function

    Public Function customerCount() As Integer
        Return pendingCustomerIds.Count
    End Function

    Private Function encodeMsg(ByVal aCmd As String, ByVal aParam As String) As String
        Return String.Format("{0}{1}{2}", aCmd, MSG_SEPARATOR, aParam)
    End Function

    Private Function decodeMsg(ByVal aMessage As String) As AllergyMessage
        Dim msg As New AllergyMessage

        ' Only the first two pieces are used, so "2|3|x" yields param "3". A message without "|"
        ' has no params(1), and that index fails.
        Dim params As Array = aMessage.Split(MSG_SEPARATOR.ToCharArray())
        msg.cmd = params(0)
        msg.param = params(1)
        Return msg

    End Function

    Public Overrides Sub received(ByVal aMessage As String, ByVal anIp As System.Net.IPAddress)
        Dim msg As AllergyMessage = decodeMsg(aMessage)

        ' Codes other than the two known commands fall through and are ignored.
        Select Case msg.cmd
            Case CMD_OPEN_CUSTOMER
                ' Integer.Parse throws on a non-numeric parameter. The id is queued before the
                ' event is raised, so handlers find it waiting.
                pendingCustomerIds.Enqueue(Integer.Parse(msg.param))
                RaiseEvent openCustomer()
            Case CMD_REFRESH_TABLE
                RaiseEvent refreshTable(msg.param)
        End Select
    End Sub

    Private Structure AllergyMessage
        Dim cmd As String
        Dim param As String
    End Structure

End Class
