Imports CalvoRix.Common.Network

Namespace Server.Network
Public Class ReadBufferMission
    Inherits CalvoRix.Common.Network.ServerMission
    Private mBuffer() As Byte
#Region "Properties"

#Region "Buffer"
    Public Property Buffer() As Byte()
        Get
            Return mBuffer
        End Get
        Set(ByVal Value() As Byte)
            Dim NewSource As Common.Network.Source = Common.Network.Source.Parse(Me.Source)
            mBuffer = Value
        End Set
    End Property
#End Region
#End Region
    Public Overrides Function CreateTCPMissionResponse() As Common.Network.TCPMissionResponse
        Dim msg As New Common.Network.TCPReadBufferResponse(Common.Network.TCPMessage.TypeOfClients.NONE)
        msg.ID = Me.ID
        msg.Source = Me.Source
        msg.TimeStamp = TimeStamp
        msg.Buffer = Me.Buffer
        msg.Invalid = Me.Invalid
        msg.IDOfClient = Me.IDOfClient
        Return msg
    End Function
    Public TimeStamp As Date

End Class
End Namespace
