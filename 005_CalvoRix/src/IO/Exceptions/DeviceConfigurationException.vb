Namespace IO.Exceptions
    ''' <summary>
    ''' Eccezione sollevata quando un dispositivo di comunicazione si configura in modo errato.
    ''' </summary>
    Public Class DeviceConfigurationException
        Inherits ApplicationException

        ''' <summary>
        ''' The overridden Message ignores any base text; every instance reports this same sentence.
        ''' </summary>
        Public Overrides ReadOnly Property Message() As String
            Get
                Return "La configurazione del dispositivo è errata."
            End Get
        End Property
    End Class
End Namespace
