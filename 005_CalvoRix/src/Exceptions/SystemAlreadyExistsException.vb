Namespace Exceptions
''' <summary>
''' Message always returns this Italian text; no name is included.
''' </summary>
Public Class SystemAlreadyExistsException
    Inherits ApplicationException
    Public Sub New()
        'do nothing
    End Sub
    Public Overrides ReadOnly Property Message() As String
        Get
            Return "Un sistema con il medesimo nome già presente."
        End Get
    End Property
End Class
End Namespace
