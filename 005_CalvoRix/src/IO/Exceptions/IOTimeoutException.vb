' Signals an expired time-out, and deriving from CIOChannelException lets handlers of channel
' errors catch it too.
Namespace IO.Exceptions
    ''' <summary>
    ''' Eccezione sollevata quando scade un time-out.
    ''' </summary>
    Public Class IOTimeoutException
        Inherits CIOChannelException

        Public Sub New(ByVal Message As String)
            MyBase.New(Message)
        End Sub

        ''' <summary>
        ''' Keeps the underlying cause as InnerException.
        ''' </summary>
        Public Sub New(ByVal Message As String, ByVal InnerException As Exception)
            MyBase.New(Message, InnerException)
        End Sub
    End Class
End Namespace
