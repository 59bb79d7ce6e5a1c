' A special request for a source: an Int32 code plus a byte payload of any size. It is built from
' a server or client SpecialMission and converts back into a server SpecialMission.
Imports System.Net.Sockets

Imports CalvoRix.Server.Network

Namespace Common.Network
    Public Class TCPSpecial
        Inherits TCPMission

        Public Source As String
        Public Code As Integer
        Public BufferToSend() As Byte


#Region "Constructors"
        Public Sub New(ByVal Mission As CalvoRix.Server.Network.SpecialMission, ByVal TypeofClient As TCPMessage.TypeOfClients)
            MyBase.New(TypeofClient)
            Me.BufferToSend = Mission.BufferToSend
            Me.Code = Mission.Code
            Me.Source = Mission.Source
        End Sub
        Public Sub New(ByVal Mission As CalvoRix.Client.Network.SpecialMission, ByVal TypeofClient As TCPMessage.TypeOfClients)
            MyBase.New(TypeofClient)
            Me.BufferToSend = Mission.BufferToSend
            Me.Code = Mission.Code
            Me.Source = Mission.Source
        End Sub
        Public Sub New(ByVal TypeofClient As TCPMessage.TypeOfClients)
            MyBase.New(TypeofClient)
        End Sub
        Public Overrides Function Length() As Integer
            ' The estimate counts two per Source character, a fixed 4 and the payload, so 5
            ' characters and 100 bytes add 114. Source and BufferToSend must be set first.
            Return MyBase.Length + 2 * Source.Length + 4 + BufferToSend.Length
        End Function

#End Region
        Public Overrides Function CreateMission() As ServerMission

            Dim Mission As New CalvoRix.Server.Network.SpecialMission
            Mission.Requested = True
            Mission.ID = Me.ID
            Mission.Source = Me.Source
            Mission.Code = Me.Code
            Mission.BufferToSend = Me.BufferToSend

            ' IDOfClient comes from the connection, so Connection must be set before CreateMission
            ' is called.
            Mission.IDOfClient = Me.Connection.ID

            Return Mission

        End Function
    End Class



End Namespace
