Namespace Exceptions
''' <summary>
''' Message is constant Italian text; no folder path is kept.
''' </summary>
Public Class ErrorToMoveSystemException
    Inherits ApplicationException
    Public Sub New()
        'do nothing
    End Sub
    Public Overrides ReadOnly Property Message() As String
        Get
            Return "Errore nello spostamento della cartella del sistema."
        End Get
    End Property
End Class
End Namespace
