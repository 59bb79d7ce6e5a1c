' A reply to a write-buffer request, holding the source and a buffer whose size the receiver
' derives from that source.
Imports System.Net.Sockets

Namespace Common.Network
    Public Class TCPWriteBufferResponse
        Inherits TCPMissionResponse

        Public Source As String
        Public Buffer() As Byte

        Public Overrides Function Length() As Integer
            ' For example, a Source of 4 characters with 8 bytes adds 16 to the base length.
            Return MyBase.Length + 2 * Source.Length + Buffer.Length
        End Function

#Region "Constructors"
        Public Sub New(ByVal TypeofClient As TCPMessage.TypeOfClients)
            MyBase.New(TypeofClient)
        End Sub

#End Region


    End Class
End Namespace
