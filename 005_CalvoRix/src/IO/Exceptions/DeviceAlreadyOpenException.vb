Namespace IO.Exceptions
    ''' <summary>
    ''' Eccezione sollevata quando si accede a un dispositivo di comunicazione già aperto.
    ''' </summary>
    Public Class DeviceAlreadyOpenException
        Inherits ApplicationException

        ''' <summary>
        ''' Every instance reports this fixed text; no constructor takes a custom message.
        ''' </summary>
        Public Overrides ReadOnly Property Message() As String
            Get
                Return "Il dispositivo di comunicazione è già aperto."
            End Get
        End Property
    End Class
End Namespace
