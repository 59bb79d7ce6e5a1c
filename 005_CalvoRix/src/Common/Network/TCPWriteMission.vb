' Bit-write request and response messages, plus the shared base of mission responses. A
' TCPWriteBit copies source, bit number and state from either the server or the client
' WriteBitMission. On the server, CreateMission turns the request back into a server
' WriteBitMission tied to the request's ID and its connection. Responses carry an Invalid flag and
' the client's ID, and Details adds a result tag to the base summary.
Imports System.Net, System.Net.Sockets, System.Threading
Imports CalvoRix.Common
Imports CalvoRix.Common.Utils

Namespace Common.Network


    Public Class TCPWriteBit
        Inherits TCPMission
        Public Source As String
        Public NumberOfBit As Byte
        Public BitStatus As Boolean
        ''' <summary>
        ''' Source must be set before this is called, because the constructor taking only the client
        ''' type leaves it Nothing. The two trailing bytes are NumberOfBit and BitStatus.
        ''' </summary>
        Overrides Function Length() As Integer
            Return MyBase.Length + 2 * Source.Length + 1 + 1
        End Function
        Public Sub New(ByVal Mission As CalvoRix.Server.Network.WriteBitMission, ByVal TypeofClient As TCPMessage.TypeOfClients)
            MyBase.New(TypeofClient)
            Me.Source = Mission.Source
            Me.NumberOfBit = Mission.NumberOfBit
            Me.BitStatus = Mission.BitStatus
        End Sub
        Public Sub New(ByVal Mission As CalvoRix.Client.Network.WriteBitMission, ByVal TypeofClient As TCPMessage.TypeOfClients)
            MyBase.New(TypeofClient)
            Me.Source = Mission.Source
            Me.NumberOfBit = Mission.NumberOfBit
            Me.BitStatus = Mission.BitStatus
        End Sub
        ''' <summary>
        ''' Connection must already be set, which BuildMessage does for every received message,
        ''' because its ID becomes IDOfClient. The router uses IDOfClient to avoid answering a
        ''' client from its own missions.
        ''' </summary>
        Overrides Function CreateMission() As ServerMission
            Dim Mission As New CalvoRix.Server.Network.WriteBitMission
            Mission.Requested = True
            Mission.ID = ID
            Mission.Source = Source
            Mission.NumberOfBit = NumberOfBit
            Mission.BitStatus = BitStatus
            Mission.IDOfClient = Connection.ID
            Return Mission
        End Function
        Public Sub New(ByVal TypeofClient As TCPMessage.TypeOfClients)
            MyBase.New(TypeofClient)
        End Sub
    End Class

    Public Class TCPWriteBitResponse
        Inherits TCPMissionResponse
        Public Source As String
        Public NumberOfBit As Byte
        Public BitStatus As Boolean
        Overrides Function Length() As Integer
            Return MyBase.Length + 2 * Source.Length + 1 + 1
        End Function
        Public Sub New(ByVal TypeofClient As TCPMessage.TypeOfClients)
            MyBase.New(TypeofClient)
        End Sub
    End Class


    Public Class TCPMissionResponse
        Inherits TCPMessage
        Public Invalid As Boolean
        Public IDOfClient As Integer
        Overrides Function Length() As Integer
            Return MyBase.Length + 1 + 4
        End Function
        ''' <summary>
        ''' Example: "00042", a tab, "TCPWriteBitResponse(SERVER)", a tab and "&lt;Res.OK&gt;". An
        ''' invalid result shows "&lt;INVALID&gt;" instead.
        ''' </summary>
        Public Overrides Function Details() As String
            Dim strResult As String = IIf(Invalid, "<INVALID>", "<Res.OK>")
            Details = MyBase.Details & vbTab & strResult
        End Function
        Sub New(ByVal TypeofClient As TypeOfClients)
            MyBase.New(TypeofClient)
            Invalid = False
        End Sub
    End Class

End Namespace
