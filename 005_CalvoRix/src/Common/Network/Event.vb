Namespace Common.Network
Public Class [Event]
    Public Enum TypeOfEvent
        NONE
        ALARM
        WARNING
        INFO
        WARNINGINFO
    End Enum
    Public Enum NotifyType
        GENERIC 'Do not open any type of window
        SYSTEMOPEN
        SYSTEMCLOSE
        LOGIN
        LOGOUT
        COMINITIALIZED
        COMINITIALIZEDFAILED
        COMBREAK
    End Enum
    Public Enum EventGroup
        NONE 'Do not store this event
        ALARM
        MODIFY
        LOGIN
        COMMUNICATION
        OTHERS = 999
        ALLGROUPS = 1000
    End Enum
    Sub New(ByVal GroupToAssign As EventGroup)
        Group = GroupToAssign
    End Sub
    Public Sound As Boolean = True
    Public Type As TypeOfEvent
    Public Notify As NotifyType = NotifyType.GENERIC
    Public Description As String = ""
    Public [Date] As Date = Now
    Public Node As String = ""
    Public UserName As String = ""
    Public Broadcast As Boolean
    Public ConnectionID As Integer
    Public SystemName As String = ""
    Public Argument As String = ""
    Public Group As EventGroup
    Public Sub FillWithTCPMessage(ByVal TCPEvent As TCPEvent)
        With Me
            .Description = TCPEvent.Description
            .Date = TCPEvent.Date
            .Node = TCPEvent.Node
            .Notify = TCPEvent.Notify
            .Argument = TCPEvent.Argument
            .SystemName = TCPEvent.SystemName
            .Type = TCPEvent.TypeOfEvent
            .UserName = TCPEvent.UserName
            .Broadcast = TCPEvent.BroadCast
            .Group = TCPEvent.EventGroup
            .ConnectionID = TCPEvent.Connection.ID
        End With
    End Sub
    Public Function CreateTCPMessage() As TCPEvent
        Dim Message As New TCPEvent(TCPMessage.TypeOfClients.NONE)
        With Me
            Message.Node = .Node
            Message.Description = .Description
            Message.TypeOfEvent = .Type
            Message.Date = .Date
            Message.SystemName = .SystemName
            Message.EventGroup = .Group
            Message.Notify = .Notify
            Message.Argument = .Argument
            Message.UserName = .UserName
            Message.BroadCast = .Broadcast
        End With
        Return Message
    End Function
End Class
End Namespace
