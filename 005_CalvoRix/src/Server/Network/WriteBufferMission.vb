Imports CalvoRix.Common.Network

Namespace Server.Network
Public Class WriteBufferMission
    Inherits CalvoRix.Common.Network.ServerMission
    Public Buffer() As Byte
    Public Overrides Function CreateTCPMissionResponse() As Common.Network.TCPMissionResponse
        Dim msg As New Common.Network.TCPWriteBufferResponse(Common.Network.TCPMessage.TypeOfClients.NONE)
        msg.ID = Me.ID
        msg.Source = Me.Source
        msg.Buffer = Me.Buffer
        msg.Invalid = Me.Invalid
        msg.IDOfClient = Me.IDOfClient
        Return msg
    End Function
End Class
End Namespace
