Public Class UIChartOptions

#Region " Codice generato da Progettazione Windows Form "

    Public Sub New()
        MyBase.New()

        'Chiamata richiesta da Progettazione Windows Form
        InitializeComponent()

        'Aggiungere il codice di inizializzazione dopo la chiamata a InitializeComponent

    End Sub

#End Region

    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click
        ' Equal bounds are rejected too.
        If Me.txtMinY.Value >= Me.txtMaxY.Value Then
            LibMessages.ShowMessageDialog(Me, LibMessages.MessageNames.MinValueSupMaxValueY)
            Exit Sub
        End If
        If Me.txtTotalMinutes.Value < 1 Then
            LibMessages.ShowMessageDialog(Me, LibMessages.MessageNames.MinutesNot0)
            Exit Sub
        End If

        ' Setting DialogResult closes the modal form; each Exit Sub above keeps it open for
        ' correction.
        Me.DialogResult = DialogResult.OK
    End Sub

End Class
