Namespace Exceptions
''' <summary>
''' Message is constant Italian text; the underlying cause is not kept.
''' </summary>
Public Class ProjectCorruptsException
    Inherits ApplicationException
    Public Sub New()
        'do nothing
    End Sub
    Public Overrides ReadOnly Property Message() As String
        Get
            Return "Impossibile leggere la configurazione del progetto."
        End Get
    End Property
End Class
End Namespace
