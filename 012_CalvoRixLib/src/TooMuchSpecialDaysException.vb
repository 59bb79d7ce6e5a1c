''' <summary>
''' Application exception whose Message property always returns the same fixed Italian text,
''' whatever message a caller supplies.
''' </summary>
Public Class TooMuchSpecialDaysException
    Inherits ApplicationException

    Public Overrides ReadOnly Property Message() As String
        Get
            Message = "Troppi giorni speciali."
        End Get
    End Property

End Class
