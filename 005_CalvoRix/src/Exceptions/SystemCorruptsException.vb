Namespace Exceptions
''' <summary>
''' Message is constant Italian text; the underlying cause is not kept.
''' </summary>
Public Class SystemCorruptsException
    Inherits ApplicationException
    Public Sub New()
        'do nothing
    End Sub
    Public Overrides ReadOnly Property Message() As String
        Get
            Return "Impossibile leggere la configurazione del sistema."
        End Get
    End Property
End Class
End Namespace
