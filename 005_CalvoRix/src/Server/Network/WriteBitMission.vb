Imports CalvoRix.Common.Network

Namespace Server.Network
Public Class WriteBitMission
    Inherits CalvoRix.Common.Network.ServerMission
    Public NumberOfBit As Byte
    Public BitStatus As Boolean
    Public Overrides Function CreateTCPMissionResponse() As Common.Network.TCPMissionResponse
        Dim msg As New Common.Network.TCPWriteBitResponse(Common.Network.TCPMessage.TypeOfClients.NONE)
        msg.ID = Me.ID
        msg.Source = Me.Source
        msg.NumberOfBit = Me.NumberOfBit
        msg.BitStatus = Me.BitStatus
        msg.Invalid = Me.Invalid
        msg.IDOfClient = Me.IDOfClient
        Return msg
    End Function
End Class
End Namespace
