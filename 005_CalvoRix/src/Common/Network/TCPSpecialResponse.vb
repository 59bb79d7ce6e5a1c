' A reply to a special request, holding the source and the bytes received back.
Imports System.Net.Sockets

Namespace Common.Network
    Public Class TCPSpecialResponse
        Inherits TCPMissionResponse

        Public Source As String
        Public BufferReceived() As Byte

        Public Overrides Function Length() As Integer
            ' For example, a Source of 2 characters with 10 bytes adds 14 to the base length.
            Return MyBase.Length + 2 * Source.Length + BufferReceived.Length
        End Function

#Region "Constructors"
        Public Sub New(ByVal TypeofClient As TCPMessage.TypeOfClients)
            MyBase.New(TypeofClient)
        End Sub

#End Region


    End Class
End Namespace
