' Holds a request to set one bit of a byte at a source address; any response marks it answered,
' copies its Invalid flag and sets ToGarbage.
Namespace Client.Network
Public Class WriteBitMission
    Inherits Common.Network.ClientMission

    Public NumberOfBit As Byte
    Public BitStatus As Boolean

    Public Overrides Sub FillWithResponse(ByVal TCPMessage As Common.Network.TCPMissionResponse)

        Responsed = True
        Invalid = TCPMessage.Invalid
        ToGarbage = True

    End Sub

    Public Sub New(ByVal SourceOfByte As Common.Network.Source, ByVal Bit As Byte, ByVal Status As Boolean, ByVal OkCallback As OkCallBack, ByVal TimeOutCallBack As TimeOutCallBack)
        Source = SourceOfByte.ToString
        BitStatus = Status
        NumberOfBit = Bit
        Ok = OkCallback
        TimeOut = TimeOutCallBack
    End Sub
End Class
End Namespace
