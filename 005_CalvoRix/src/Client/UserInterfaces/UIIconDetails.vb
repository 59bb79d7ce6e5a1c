Namespace Client.UserInterfaces
''' <summary>
''' Read-only text window; its owner fills txtDetails on each update.
''' </summary>
Public Class UIIconDetails

    Public Sub New()
        MyBase.New()

        'Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

    End Sub

End Class
End Namespace
