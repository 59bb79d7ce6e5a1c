Namespace Exceptions
''' <summary>
''' Message is constant Italian text; no server details are kept.
''' </summary>
Public Class AccessToDataServerNotPermittedException
    Inherits ApplicationException
    Public Sub New()
        'do nothing
    End Sub
    Public Overrides ReadOnly Property Message() As String
        Get
            Return "Il data server non permette l'accesso"
        End Get
    End Property
End Class
End Namespace
