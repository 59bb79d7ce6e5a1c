Namespace Exceptions
''' <summary>
''' Message is constant Italian text; the login tried is not stored.
''' </summary>
Public Class UnknowUserException
    Inherits ApplicationException
    Public Sub New()
        'do nothing
    End Sub
    Public Overrides ReadOnly Property Message() As String
        Get
            Return "Nessun utente registrato con questa login."
        End Get
    End Property
End Class
End Namespace
