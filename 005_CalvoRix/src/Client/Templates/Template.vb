Namespace Client.Templates

    ''' <summary>
    ''' Template di pagina
    ''' </summary>
    ''' <remarks></remarks>
    Public Class Template
        ''' <summary>
        ''' nome di template
        ''' </summary>
        ''' <remarks></remarks>
        Public Name As String
        ''' <summary>
        ''' Created with the template, so Tags and Icons are not Nothing on a new instance.
        ''' </summary>
        Public Tags As New CalvoRix.Client.SystemStructure.Tags
        Public Icons As New CalvoRix.Client.SystemStructure.Icons
    End Class
End Namespace
