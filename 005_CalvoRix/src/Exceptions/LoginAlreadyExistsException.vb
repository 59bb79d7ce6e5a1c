Namespace Exceptions
''' <summary>
''' Message is constant Italian text; the login name is not stored.
''' </summary>
Public Class LoginAlreadyExistsException
    Inherits ApplicationException
    Public Sub New()
        'do nothing
    End Sub
    Public Overrides ReadOnly Property Message() As String
        Get
            Return "La login già esiste."
        End Get
    End Property
End Class
End Namespace
