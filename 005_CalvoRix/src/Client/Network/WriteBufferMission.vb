' Holds a request to write bytes to a source address; any response records Invalid and sets
' ToGarbage.
Namespace Client.Network
Public Class WriteBufferMission
    Inherits Common.Network.ClientMission

    Public Buffer() As Byte

    Public Overrides Sub FillWithResponse(ByVal TCPMessage As Common.Network.TCPMissionResponse)

        Responsed = True
        Invalid = TCPMessage.Invalid
        ToGarbage = True

    End Sub

    Public Sub New(ByVal SourceOfBuffer As Common.Network.Source, ByVal BufferToSend() As Byte, ByVal OkCallback As OkCallBack, ByVal TimeOutCallBack As TimeOutCallBack)
        Source = SourceOfBuffer.ToString
        ' The copy takes Source.Length bytes, so BufferToSend must hold at least that many: for
        ' length 4, a 6-byte input keeps its first 4 bytes and a 3-byte input throws.
        ReDim Buffer(SourceOfBuffer.Length - 1)
        Array.Clear(Buffer, 0, Buffer.Length)
        Array.Copy(BufferToSend, Buffer, Buffer.Length)
        Ok = OkCallback
        TimeOut = TimeOutCallBack
    End Sub

End Class
End Namespace
