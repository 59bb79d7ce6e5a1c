' Event notice sent as a TCPMessage, with a description, time, broadcast flag, event kind, user,
' group, notify type, system and argument. Length adds two bytes per string character and fixed
' sizes for the other fields, in field order. The constructor stamps the current time and starts
' the event as INFO and not broadcast.
Imports System.Net, System.Net.Sockets, System.Threading
Imports CalvoRix.Common
Imports CalvoRix.Common.Utils

Namespace Common.Network

    Public Class TCPEvent
        Inherits TCPMessage
        Public Description As String = ""
        Public [Date] As DateTime
        Public BroadCast As Boolean
        Public TypeOfEvent As [Event].TypeOfEvent
        Public UserName As String = ""
        Public EventGroup As [Event].EventGroup
        Public Notify As [Event].NotifyType = [Event].NotifyType.GENERIC
        Public SystemName As String = ""
        Public Argument As String = ""

        Overrides Function Length() As Integer
            Return MyBase.Length + 2 * Description.Length + 40 + 1 + 4 + 2 * UserName.Length + 4 + 4 + 2 * SystemName.Length + 2 * Argument.Length
        End Function
        Sub New(ByVal TypeofClient As TypeOfClients)
            MyBase.new(TypeofClient)
            BroadCast = False
            [Date] = Now
            TypeOfEvent = [Event].TypeOfEvent.INFO
            UserName = ""
        End Sub

    End Class


End Namespace
