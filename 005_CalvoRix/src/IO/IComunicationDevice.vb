' Declares a communication channel that is opened, configured from a setting string, closed and
' re-speeded. It has three timeout properties, sends bytes or text, receives a requested number of
' bytes, and can report on a remote connection attempt.
Namespace IO
    Public Interface IComunicationDevice
        Sub Open()
        Sub Close()
        Sub Configure(Optional ByVal Setting As String = "")
        Sub ChangeSpeed(ByVal newSpeed As Integer)

        ReadOnly Property CurrentSpeed() As Integer

        Property ReceiveTimeOut() As Integer
        Property ReceiveDelayTimeOut() As Integer
        Property SendDelayTimeOut() As Integer

        Sub Send(ByVal Data() As Byte)
        Sub Send(ByVal Data As String)

        Function RemoteConnection(ByVal Configuration As String, ByVal Address As String) As Boolean
        Function Receive(ByVal nb As Integer) As Byte()

    End Interface
End Namespace
