Namespace Exceptions
''' <summary>
''' Message is constant Italian text; the system name is not stored.
''' </summary>
Public Class SystemNotExistsException
    Inherits ApplicationException
    Public Sub New()
        'do nothing
    End Sub
    Public Overrides ReadOnly Property Message() As String
        Get
            Return "Il sistema non esiste."
        End Get
    End Property
End Class
End Namespace
