Namespace Common.Network
Public Class ClientMission
    Inherits Mission
    Public Delegate Sub OkCallBack(ByVal ClientMission As ClientMission)
    Public Delegate Sub TimeOutCallBack(ByVal ClientMission As ClientMission)
    Public Ok As OkCallBack
    Public TimeOut As TimeOutCallBack
    Public Tag As Object
    Public RequestTime As Date = Now
    Public IDOfRequest As Integer
    Public TimedOut As Boolean
    Public Polling As Boolean = False
    Public SystemID As Integer

    Public Sub InvokeOkCallBack()
        If Not Ok Is Nothing Then
            Ok.Invoke(Me)
        End If
    End Sub
    Public Sub InvokeTimeOutCallBack()
        If Not TimeOut Is Nothing Then
            TimeOut.Invoke(Me)
        End If
    End Sub
    Public Overridable Sub FillWithResponse(ByVal TCPMessage As Common.Network.TCPMissionResponse)

    End Sub
End Class
End Namespace
