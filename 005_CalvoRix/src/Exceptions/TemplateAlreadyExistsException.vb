Namespace Exceptions
''' <summary>
''' Message is constant Italian text; the template name is not stored.
''' </summary>
Public Class TemplateAlreadyExistsException
    Inherits ApplicationException
    Public Sub New()
        'do nothing
    End Sub
    Public Overrides ReadOnly Property Message() As String
        Get
            Return "Un template con il medesimo nome già presente."
        End Get
    End Property
End Class
End Namespace
