Namespace Exceptions
''' <summary>
''' Message is constant Italian text; the page name is not stored.
''' </summary>
Public Class PageAlreadyExistsException
    Inherits ApplicationException
    Public Sub New()
        'do nothing
    End Sub
    Public Overrides ReadOnly Property Message() As String
        Get
            Return "La pagina già esiste."
        End Get
    End Property
End Class
End Namespace
