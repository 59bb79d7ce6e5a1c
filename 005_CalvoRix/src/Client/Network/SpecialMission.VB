Namespace Client.Network
Public Class SpecialMission
    Inherits Common.Network.ClientMission

    Public BufferToSend() As Byte
    Public BufferReceived() As Byte
    Public Code As Integer

    Public Overrides Sub FillWithResponse(ByVal TCPMessage As Common.Network.TCPMissionResponse)
        Responsed = True
        Invalid = TCPMessage.Invalid
        ToGarbage = True
    End Sub

    Public Sub New(ByVal SourceOfByte As Common.Network.Source, ByVal Code As Integer, ByVal BufferToSend() As Byte, ByVal OkCallback As OkCallBack, ByVal TimeOutCallBack As TimeOutCallBack)
        Me.Code = Code
        Me.BufferToSend = BufferToSend
        Ok = OkCallback
        TimeOut = TimeOutCallBack
    End Sub
End Class
End Namespace
