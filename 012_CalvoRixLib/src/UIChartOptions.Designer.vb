<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UIChartOptions
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents fraY As System.Windows.Forms.GroupBox
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents fraX As System.Windows.Forms.GroupBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Public WithEvents txtMinY As CalvoRixDigitalNumber
    Public WithEvents txtMaxY As CalvoRixDigitalNumber
    Public WithEvents txtTotalMinutes As CalvoRixDigitalNumber
    Friend WithEvents cmbTotalSamples As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Public WithEvents colBackground As CalvoRix.Lib.ColorChoicer
    Public WithEvents colGrid As CalvoRix.Lib.ColorChoicer
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents fraColors As System.Windows.Forms.GroupBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Public WithEvents colLegendX As CalvoRix.Lib.ColorChoicer
    Public WithEvents colLegendY As CalvoRix.Lib.ColorChoicer
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Public WithEvents colLabelY As CalvoRix.Lib.ColorChoicer
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Public WithEvents colLabelX As CalvoRix.Lib.ColorChoicer
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Public WithEvents txtYFilter As CalvoRixDigitalNumber
    Public WithEvents txtXFilter As CalvoRixDigitalNumber
    Friend WithEvents fraFilter As System.Windows.Forms.GroupBox

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'Editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.fraY = New System.Windows.Forms.GroupBox
        Me.txtMaxY = New CalvoRixDigitalNumber
        Me.txtMinY = New CalvoRixDigitalNumber
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnOk = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.fraX = New System.Windows.Forms.GroupBox
        Me.txtTotalMinutes = New CalvoRixDigitalNumber
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.cmbTotalSamples = New System.Windows.Forms.ComboBox
        Me.fraColors = New System.Windows.Forms.GroupBox
        Me.colLabelY = New ColorChoicer
        Me.Label9 = New System.Windows.Forms.Label
        Me.colLabelX = New ColorChoicer
        Me.Label10 = New System.Windows.Forms.Label
        Me.colLegendY = New ColorChoicer
        Me.Label8 = New System.Windows.Forms.Label
        Me.colLegendX = New ColorChoicer
        Me.Label7 = New System.Windows.Forms.Label
        Me.colGrid = New ColorChoicer
        Me.Label6 = New System.Windows.Forms.Label
        Me.colBackground = New ColorChoicer
        Me.Label5 = New System.Windows.Forms.Label
        Me.fraFilter = New System.Windows.Forms.GroupBox
        Me.txtXFilter = New CalvoRixDigitalNumber
        Me.Label12 = New System.Windows.Forms.Label
        Me.txtYFilter = New CalvoRixDigitalNumber
        Me.Label11 = New System.Windows.Forms.Label
        Me.fraY.SuspendLayout()
        Me.fraX.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.fraColors.SuspendLayout()
        Me.fraFilter.SuspendLayout()
        Me.SuspendLayout()
        '
        'fraY
        '
        Me.fraY.Controls.Add(Me.txtMaxY)
        Me.fraY.Controls.Add(Me.txtMinY)
        Me.fraY.Controls.Add(Me.Label2)
        Me.fraY.Controls.Add(Me.Label1)
        Me.fraY.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.fraY.Location = New System.Drawing.Point(4, 56)
        Me.fraY.Name = "fraY"
        Me.fraY.Size = New System.Drawing.Size(224, 76)
        Me.fraY.TabIndex = 0
        Me.fraY.TabStop = False
        Me.fraY.Text = "Asse Y"
        '
        'txtMaxY
        '
        Me.txtMaxY.Digits = CType(4, Short)
        Me.txtMaxY.Location = New System.Drawing.Point(120, 16)
        Me.txtMaxY.MaxLength = 13
        Me.txtMaxY.Name = "txtMaxY"
        Me.txtMaxY.Signed = True
        Me.txtMaxY.Size = New System.Drawing.Size(96, 20)
        Me.txtMaxY.TabIndex = 0
        Me.txtMaxY.Text = "100.0000"
        Me.txtMaxY.Value = 100
        '
        'txtMinY
        '
        Me.txtMinY.Digits = CType(4, Short)
        Me.txtMinY.Location = New System.Drawing.Point(120, 48)
        Me.txtMinY.MaxLength = 13
        Me.txtMinY.Name = "txtMinY"
        Me.txtMinY.Signed = True
        Me.txtMinY.Size = New System.Drawing.Size(96, 20)
        Me.txtMinY.TabIndex = 1
        Me.txtMinY.Text = "0.0000"
        Me.txtMinY.Value = 0
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 20)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(108, 16)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Valore Massimo"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 52)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(108, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Valore Minimo"
        '
        'btnOk
        '
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOk.Location = New System.Drawing.Point(8, 224)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(68, 28)
        Me.btnOk.TabIndex = 2
        Me.btnOk.Text = "Ok"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(84, 224)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(68, 28)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "Annulla"
        '
        'fraX
        '
        Me.fraX.Controls.Add(Me.txtTotalMinutes)
        Me.fraX.Controls.Add(Me.Label4)
        Me.fraX.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.fraX.Location = New System.Drawing.Point(4, 4)
        Me.fraX.Name = "fraX"
        Me.fraX.Size = New System.Drawing.Size(224, 48)
        Me.fraX.TabIndex = 3
        Me.fraX.TabStop = False
        Me.fraX.Text = "Asse X"
        '
        'txtTotalMinutes
        '
        Me.txtTotalMinutes.Digits = CType(0, Short)
        Me.txtTotalMinutes.Location = New System.Drawing.Point(120, 16)
        Me.txtTotalMinutes.MaxLength = 13
        Me.txtTotalMinutes.Name = "txtTotalMinutes"
        Me.txtTotalMinutes.Signed = False
        Me.txtTotalMinutes.Size = New System.Drawing.Size(96, 20)
        Me.txtTotalMinutes.TabIndex = 0
        Me.txtTotalMinutes.Text = "5"
        Me.txtTotalMinutes.Value = 5
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(8, 20)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(112, 16)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "Minuti Visualizzati"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(8, 20)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(92, 16)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Campioni Totali"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cmbTotalSamples)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox1.Location = New System.Drawing.Point(232, 4)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(204, 48)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Memorizzazione"
        '
        'cmbTotalSamples
        '
        Me.cmbTotalSamples.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTotalSamples.Items.AddRange(New Object() {"50", "100", "200", "300", "400", "500", "1000", "2000", "3000", "5000"})
        Me.cmbTotalSamples.Location = New System.Drawing.Point(112, 16)
        Me.cmbTotalSamples.Name = "cmbTotalSamples"
        Me.cmbTotalSamples.Size = New System.Drawing.Size(84, 21)
        Me.cmbTotalSamples.TabIndex = 0
        '
        'fraColors
        '
        Me.fraColors.Controls.Add(Me.colLabelY)
        Me.fraColors.Controls.Add(Me.Label9)
        Me.fraColors.Controls.Add(Me.colLabelX)
        Me.fraColors.Controls.Add(Me.Label10)
        Me.fraColors.Controls.Add(Me.colLegendY)
        Me.fraColors.Controls.Add(Me.Label8)
        Me.fraColors.Controls.Add(Me.colLegendX)
        Me.fraColors.Controls.Add(Me.Label7)
        Me.fraColors.Controls.Add(Me.colGrid)
        Me.fraColors.Controls.Add(Me.Label6)
        Me.fraColors.Controls.Add(Me.colBackground)
        Me.fraColors.Controls.Add(Me.Label5)
        Me.fraColors.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.fraColors.Location = New System.Drawing.Point(232, 56)
        Me.fraColors.Name = "fraColors"
        Me.fraColors.Size = New System.Drawing.Size(204, 160)
        Me.fraColors.TabIndex = 4
        Me.fraColors.TabStop = False
        Me.fraColors.Text = "Colori"
        '
        'colLabelY
        '
        Me.colLabelY.Location = New System.Drawing.Point(148, 132)
        Me.colLabelY.Name = "colLabelY"
        Me.colLabelY.SelectedColor = System.Drawing.Color.Empty
        Me.colLabelY.Size = New System.Drawing.Size(40, 24)
        Me.colLabelY.TabIndex = 11
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(8, 136)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(128, 16)
        Me.Label9.TabIndex = 10
        Me.Label9.Text = "Colore Label asse Y"
        '
        'colLabelX
        '
        Me.colLabelX.Location = New System.Drawing.Point(148, 108)
        Me.colLabelX.Name = "colLabelX"
        Me.colLabelX.SelectedColor = System.Drawing.Color.Empty
        Me.colLabelX.Size = New System.Drawing.Size(40, 24)
        Me.colLabelX.TabIndex = 9
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(8, 112)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(128, 16)
        Me.Label10.TabIndex = 8
        Me.Label10.Text = "Colore Label asse X"
        '
        'colLegendY
        '
        Me.colLegendY.Location = New System.Drawing.Point(148, 84)
        Me.colLegendY.Name = "colLegendY"
        Me.colLegendY.SelectedColor = System.Drawing.Color.Empty
        Me.colLegendY.Size = New System.Drawing.Size(40, 24)
        Me.colLegendY.TabIndex = 7
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(8, 88)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(128, 16)
        Me.Label8.TabIndex = 6
        Me.Label8.Text = "Colore Legenda asse Y"
        '
        'colLegendX
        '
        Me.colLegendX.Location = New System.Drawing.Point(148, 60)
        Me.colLegendX.Name = "colLegendX"
        Me.colLegendX.SelectedColor = System.Drawing.Color.Empty
        Me.colLegendX.Size = New System.Drawing.Size(40, 24)
        Me.colLegendX.TabIndex = 5
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(8, 64)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(128, 16)
        Me.Label7.TabIndex = 4
        Me.Label7.Text = "Colore Legenda asse X"
        '
        'colGrid
        '
        Me.colGrid.Location = New System.Drawing.Point(148, 36)
        Me.colGrid.Name = "colGrid"
        Me.colGrid.SelectedColor = System.Drawing.Color.Empty
        Me.colGrid.Size = New System.Drawing.Size(40, 24)
        Me.colGrid.TabIndex = 3
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(8, 40)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(112, 16)
        Me.Label6.TabIndex = 2
        Me.Label6.Text = "Colore Griglia"
        '
        'colBackground
        '
        Me.colBackground.Location = New System.Drawing.Point(148, 12)
        Me.colBackground.Name = "colBackground"
        Me.colBackground.SelectedColor = System.Drawing.Color.Empty
        Me.colBackground.Size = New System.Drawing.Size(40, 24)
        Me.colBackground.TabIndex = 1
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(8, 16)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(112, 16)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "Colore Sfondo"
        '
        'fraFilter
        '
        Me.fraFilter.Controls.Add(Me.txtXFilter)
        Me.fraFilter.Controls.Add(Me.Label12)
        Me.fraFilter.Controls.Add(Me.txtYFilter)
        Me.fraFilter.Controls.Add(Me.Label11)
        Me.fraFilter.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.fraFilter.Location = New System.Drawing.Point(4, 136)
        Me.fraFilter.Name = "fraFilter"
        Me.fraFilter.Size = New System.Drawing.Size(224, 80)
        Me.fraFilter.TabIndex = 5
        Me.fraFilter.TabStop = False
        Me.fraFilter.Text = "Filtri"
        '
        'txtXFilter
        '
        Me.txtXFilter.Digits = CType(0, Short)
        Me.txtXFilter.Location = New System.Drawing.Point(120, 48)
        Me.txtXFilter.MaxLength = 13
        Me.txtXFilter.Name = "txtXFilter"
        Me.txtXFilter.Signed = False
        Me.txtXFilter.Size = New System.Drawing.Size(96, 20)
        Me.txtXFilter.TabIndex = 7
        Me.txtXFilter.Text = "0"
        Me.txtXFilter.Value = 0
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(8, 52)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(104, 16)
        Me.Label12.TabIndex = 6
        Me.Label12.Text = "Filtro X (sec)"
        '
        'txtYFilter
        '
        Me.txtYFilter.Digits = CType(4, Short)
        Me.txtYFilter.Location = New System.Drawing.Point(120, 16)
        Me.txtYFilter.MaxLength = 13
        Me.txtYFilter.Name = "txtYFilter"
        Me.txtYFilter.Signed = False
        Me.txtYFilter.Size = New System.Drawing.Size(96, 20)
        Me.txtYFilter.TabIndex = 0
        Me.txtYFilter.Text = "0.0000"
        Me.txtYFilter.Value = 0
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(8, 20)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(104, 16)
        Me.Label11.TabIndex = 1
        Me.Label11.Text = "Filtro Y"
        '
        'UIChartOptions
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(438, 255)
        Me.Controls.Add(Me.fraFilter)
        Me.Controls.Add(Me.fraColors)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.fraX)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.fraY)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "UIChartOptions"
        Me.Text = "Opzioni Trend"
        Me.fraY.ResumeLayout(False)
        Me.fraX.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.fraColors.ResumeLayout(False)
        Me.fraFilter.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
