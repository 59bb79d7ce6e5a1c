Namespace Common.Network
Public Class ServerMission
    Inherits Mission
    Public Aliving As Boolean = False
    Public ID As Integer
    Public IDOfClient As Integer
    Public Overridable Function CreateTCPMissionResponse() As Common.Network.TCPMissionResponse
        Dim msg As New Common.Network.TCPMissionResponse(Common.Network.TCPMessage.TypeOfClients.NONE)
        msg.ID = Me.ID
        msg.IDOfClient = Me.IDOfClient
        Return msg
    End Function

End Class
End Namespace
