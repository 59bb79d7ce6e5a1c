Namespace Common.UserInterfaces
Partial Class UIChart
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Private components As System.ComponentModel.IContainer

    'Required method for Designer support - do not modify
    'the contents of this method with the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(UIChart))
        Me.chart = New CalvoRix.Lib.TYChart
        Me.SuspendLayout()
        '
        'chart
        '
        Me.chart.Digital = False
        Me.chart.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chart.GraphBackColor = System.Drawing.Color.Black
        Me.chart.GridColor = System.Drawing.Color.LightGray
        Me.chart.LabelFont = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.chart.LegendFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.chart.Location = New System.Drawing.Point(0, 0)
        Me.chart.Name = "chart"
        Me.chart.Size = New System.Drawing.Size(392, 271)
        Me.chart.TabIndex = 0
        Me.chart.XLabelColor = System.Drawing.Color.White
        Me.chart.XLegendColor = System.Drawing.Color.LightGreen
        Me.chart.YLabelColor = System.Drawing.Color.White
        Me.chart.YLegendColor = System.Drawing.Color.LemonChiffon
        '
        'UIChart
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(392, 271)
        Me.Controls.Add(Me.chart)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(400, 250)
        Me.Name = "UIChart"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Grafico"
        Me.ResumeLayout(False)

    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents chart As CalvoRix.Lib.TYChart
#End Region

End Class
End Namespace
