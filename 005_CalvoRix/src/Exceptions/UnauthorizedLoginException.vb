Namespace Exceptions
''' <summary>
''' Message text matches UnknowUserException's, so users see the same error.
''' </summary>
Public Class UnauthorizedLoginException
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
