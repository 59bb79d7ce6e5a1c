Namespace Exceptions
''' <summary>
''' Message is constant Italian text; no file path is kept.
''' </summary>
Public Class LoginsCorruptsException
    Inherits ApplicationException
    Public Sub New()
        'do nothing
    End Sub
    Public Overrides ReadOnly Property Message() As String
        Get
            Return "Il file di security è stato corrotto."
        End Get
    End Property
End Class
End Namespace
