Namespace Exceptions
''' <summary>
''' Message is fixed Italian text; the constructor takes no details.
''' </summary>
Public Class ConfigurationFileCorruptsException
    Inherits ApplicationException
    Public Sub New()
        'do nothing
    End Sub
    Public Overrides ReadOnly Property Message() As String
        Get
            Return "Il file di configurazione lato client è corrotto."
        End Get
    End Property
End Class
End Namespace
