' Partial form that runs base loading and then, once at load, passes a null tag through its
' icon-update override to the base handler.
Namespace Client.UserInterfaces

Partial Public Class UIRunTimeModuloIconProperties

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Protected Overrides Sub LoadForm(ByVal sender As Object, ByVal e As System.EventArgs)
        MyBase.LoadForm(Nothing, Nothing)
        ' Runs after base loading, so the base IconUpdated sees a form that is already loaded.
        IconUpdated(Nothing)
    End Sub

    Public Overrides Function InvalidData() As Boolean
    End Function

    Public Overrides Sub IconUpdated(ByVal Tag As CalvoRix.Client.SystemStructure.Tag)
        If mStatus <> TypeOfStatus.View Then
        End If

        ' Reached for every status, including a null tag from LoadForm.
        MyBase.IconUpdated(Tag)
    End Sub

End Class

End Namespace
