' A reply to a read-buffer request, carrying the source, the bytes read and a timestamp.
Imports System.Net.Sockets

Namespace Common.Network
    Public Class TCPReadBufferResponse
        Inherits TCPMissionResponse

        Public Source As String
        Public Buffer() As Byte
        Public TimeStamp As DateTime

        Public Overrides Function Length() As Integer
            ' The estimate counts two per Source character, the buffer bytes and a fixed 40, so 3
            ' characters and 8 bytes add 54.
            Return MyBase.Length + 2 * Source.Length + Buffer.Length + 40
        End Function
        Public Overrides Function Details() As String
            Return MyBase.Details & vbTab & Me.Source
        End Function

#Region "Constructors"
        Public Sub New(ByVal TypeofClient As TCPMessage.TypeOfClients)
            MyBase.New(TypeofClient)
        End Sub

#End Region

    End Class
End Namespace
