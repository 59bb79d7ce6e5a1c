Namespace Exceptions
''' <summary>
''' Always the same Italian message; the channel number is not included.
''' </summary>
Public Class ChannelAlreadyExistsException
    Inherits ApplicationException
    Public Sub New()
        'do nothing
    End Sub
    Public Overrides ReadOnly Property Message() As String
        Get
            Return "Un canale con il medesimo numero già presente."
        End Get
    End Property

End Class
End Namespace
