Namespace IO.Exceptions
    ''' <summary>
    ''' Eccezione sollevata quando si verifica un'incongruenza durante la gestione di un canale di comunicazione.
    ''' </summary>
    Public Class CIOChannelException
        Inherits ApplicationException

        ''' <summary>
        ''' A catch of this type also traps IOTimeoutException.
        ''' </summary>
        Public Sub New(ByVal Message As String)
            MyBase.New(Message)
        End Sub

        ''' <summary>
        ''' Preserves the originating exception as InnerException.
        ''' </summary>
        Public Sub New(ByVal Message As String, ByVal InnerException As Exception)
            MyBase.New(Message, InnerException)
        End Sub
    End Class
End Namespace
