' A request to read a buffer from a named source that travels over TCP, built from a server or
' client ReadBufferMission and convertible into a server ReadBufferMission.
Imports System.Net.Sockets

Imports CalvoRix.Server.Network

Namespace Common.Network
    Public Class TCPReadBuffer
        Inherits TCPMission

        Public Source As String
        Public Buffer() As Byte

        Public Overrides Function Length() As Integer
            ' Size estimate used for batching: the base length, plus the buffer bytes, plus two
            ' per Source character. For example, a 4-character Source and 16 bytes add 24. Source
            ' and Buffer must be set before this is called.
            Return MyBase.Length + Buffer.Length + 2 * Source.Length
        End Function
        Public Overrides Function Details() As String
            Return MyBase.Details & vbTab & Me.Source
        End Function

#Region "Constructors"
        Public Sub New(ByVal Mission As CalvoRix.Server.Network.ReadBufferMission, ByVal TypeofClient As TCPMessage.TypeOfClients)
            MyBase.New(TypeofClient)
            Buffer = Mission.Buffer
            Source = Mission.Source

        End Sub
        Public Sub New(ByVal Mission As CalvoRix.Client.Network.ReadBufferMission, ByVal TypeofClient As TCPMessage.TypeOfClients)
            MyBase.New(TypeofClient)
            Buffer = Mission.Buffer
            Source = Mission.Source

        End Sub
        Public Sub New(ByVal TypeofClient As TCPMessage.TypeOfClients)
            MyBase.New(TypeofClient)
        End Sub

#End Region
        Public Overrides Function CreateMission() As ServerMission
            Dim Mission As New CalvoRix.Server.Network.ReadBufferMission
            ' Marks the mission as requested and keys it by this message's ID and by its
            ' connection's ID, so Connection must be set before this is called.
            Mission.Requested = True
            Mission.ID = Me.ID
            Mission.Source = Me.Source
            Mission.Buffer = Me.Buffer
            Mission.IDOfClient = Me.Connection.ID

            Return Mission

        End Function
    End Class
End Namespace
