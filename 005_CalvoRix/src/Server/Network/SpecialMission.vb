Imports CalvoRix.Common.Network

Namespace Server.Network
Public Class SpecialMission
    Inherits CalvoRix.Common.Network.ServerMission
    Public BufferReceived() As Byte
    Public BufferToSend() As Byte
    Public Code As Integer
    Public Overrides Function CreateTCPMissionResponse() As Common.Network.TCPMissionResponse
        Dim msg As New Common.Network.TCPSpecialResponse(Common.Network.TCPMessage.TypeOfClients.NONE)
        msg.ID = Me.ID
        msg.Source = Me.Source
        msg.BufferReceived = Me.BufferReceived
        msg.Invalid = Me.Invalid
        msg.IDOfClient = Me.IDOfClient
        Return msg
    End Function
End Class
End Namespace
