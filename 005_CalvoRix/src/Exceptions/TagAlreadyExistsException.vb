Namespace Exceptions
''' <summary>
''' The parameterless constructor leaves mtagname empty, so Message shows no tag name.
''' </summary>
Public Class TagAlreadyExistsException
    Inherits ApplicationException
    Private mtagname As String = ""
    Public Overrides ReadOnly Property Message() As String
        Get
            Return String.Format("Il Tag {0} già esiste.", mtagname)
        End Get
    End Property
    Public Sub New(ByVal tagname As String)
        mtagname = tagname
    End Sub
    Public Sub New()
        'do nothing
    End Sub
End Class
End Namespace
