Namespace Exceptions
''' <summary>
''' Message is constant Italian text; the project name is not stored.
''' </summary>
Public Class ProjectNotExistsException
    Inherits ApplicationException
    Public Sub New()
        'do nothing
    End Sub
    Public Overrides ReadOnly Property Message() As String
        Get
            Return "Il progetto non esiste."
        End Get
    End Property
End Class
End Namespace
