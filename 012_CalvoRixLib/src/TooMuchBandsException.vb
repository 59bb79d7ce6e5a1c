''' <summary>
''' Application exception whose Message property always returns the same fixed Italian text about
''' too many bands.
''' </summary>
Public Class TooMuchBandsException
    Inherits System.ApplicationException

    Public Overrides ReadOnly Property Message() As String
        Get
            Return "Troppe bande."
        End Get
    End Property
End Class
