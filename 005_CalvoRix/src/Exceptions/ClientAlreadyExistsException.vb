Namespace Exceptions
''' <summary>
''' Message is constant Italian text; no client details are kept.
''' </summary>
Public Class ClientAlreadyExistsException
    Inherits ApplicationException
    Public Sub New()
        'do nothing
    End Sub
    Public Overrides ReadOnly Property Message() As String
        Get
            Return "Un Client è già connesso."
        End Get
    End Property
End Class
End Namespace
