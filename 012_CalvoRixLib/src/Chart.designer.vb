Partial Class Chart
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Chart))
        Me.imlToolBar = New System.Windows.Forms.ImageList(Me.components)
        Me.tlb = New System.Windows.Forms.ToolBar()
        Me.tlbOpen = New System.Windows.Forms.ToolBarButton()
        Me.tlbSave = New System.Windows.Forms.ToolBarButton()
        Me.tlbPrint = New System.Windows.Forms.ToolBarButton()
        Me.tlbSeparator6 = New System.Windows.Forms.ToolBarButton()
        Me.tlbBtnZoomX = New System.Windows.Forms.ToolBarButton()
        Me.tlbBtnZoomY = New System.Windows.Forms.ToolBarButton()
        Me.tlbSeparator4 = New System.Windows.Forms.ToolBarButton()
        Me.tlbOptions = New System.Windows.Forms.ToolBarButton()
        Me.tlbAutoscaleX = New System.Windows.Forms.ToolBarButton()
        Me.tlbAutoscaleY = New System.Windows.Forms.ToolBarButton()
        Me.tlbSeparator2 = New System.Windows.Forms.ToolBarButton()
        Me.tlbBtnCursor = New System.Windows.Forms.ToolBarButton()
        Me.tlbBtnStatistic = New System.Windows.Forms.ToolBarButton()
        Me.tlbBtnGraphs = New System.Windows.Forms.ToolBarButton()
        Me.mnuGraphs = New System.Windows.Forms.ContextMenu()
        Me.tlbSeparator5 = New System.Windows.Forms.ToolBarButton()
        Me.tlbCancel = New System.Windows.Forms.ToolBarButton()
        Me.tlbStopUpdating = New System.Windows.Forms.ToolBarButton()
        Me.picXYGraph = New System.Windows.Forms.PictureBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.txtMax = New System.Windows.Forms.TextBox()
        Me.lblMax = New System.Windows.Forms.Label()
        Me.txtMin = New System.Windows.Forms.TextBox()
        Me.lblMin = New System.Windows.Forms.Label()
        Me.txtStandardDeviation = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtAverage = New System.Windows.Forms.TextBox()
        Me.lblAverage = New System.Windows.Forms.Label()
        Me.txtSamples = New System.Windows.Forms.TextBox()
        Me.txtMinXSpan = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtMaxXSpan = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.fraSample = New System.Windows.Forms.GroupBox()
        Me.txtY = New System.Windows.Forms.TextBox()
        Me.txtX = New System.Windows.Forms.TextBox()
        Me.lblX = New System.Windows.Forms.Label()
        Me.lblY = New System.Windows.Forms.Label()
        Me.scrSample = New System.Windows.Forms.HScrollBar()
        Me.GroupBox1.SuspendLayout()
        Me.fraSample.SuspendLayout()
        Me.SuspendLayout()
        '
        'imlToolBar
        '
        Me.imlToolBar.ColorDepth = System.Windows.Forms.ColorDepth.Depth24Bit
        Me.imlToolBar.ImageSize = New System.Drawing.Size(22, 22)
        Me.imlToolBar.ImageStream = CType(resources.GetObject("imlToolBar.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imlToolBar.TransparentColor = System.Drawing.Color.Purple
        '
        'tlb
        '
        Me.tlb.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.tlb.AutoSize = False
        Me.tlb.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.tlbOpen, Me.tlbSave, Me.tlbPrint, Me.tlbSeparator6, Me.tlbBtnZoomX, Me.tlbBtnZoomY, Me.tlbSeparator4, Me.tlbOptions, Me.tlbAutoscaleX, Me.tlbAutoscaleY, Me.tlbSeparator2, Me.tlbBtnCursor, Me.tlbBtnStatistic, Me.tlbBtnGraphs, Me.tlbSeparator5, Me.tlbCancel, Me.tlbStopUpdating})
        Me.tlb.ButtonSize = New System.Drawing.Size(40, 27)
        Me.tlb.Dock = System.Windows.Forms.DockStyle.None
        Me.tlb.DropDownArrows = True
        Me.tlb.ImageList = Me.imlToolBar
        Me.tlb.Location = New System.Drawing.Point(8, 28)
        Me.tlb.Name = "tlb"
        Me.tlb.ShowToolTips = True
        Me.tlb.Size = New System.Drawing.Size(432, 32)
        Me.tlb.TabIndex = 2
        Me.tlb.Visible = False
        '
        'tlbOpen
        '
        Me.tlbOpen.ImageIndex = 15
        Me.tlbOpen.ToolTipText = "Importa un grafico"
        '
        'tlbSave
        '
        Me.tlbSave.ImageIndex = 12
        Me.tlbSave.ToolTipText = "Esporta il grafico"
        '
        'tlbPrint
        '
        Me.tlbPrint.ImageIndex = 13
        Me.tlbPrint.ToolTipText = "Stampa"
        '
        'tlbSeparator6
        '
        Me.tlbSeparator6.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tlbBtnZoomX
        '
        Me.tlbBtnZoomX.ImageIndex = 1
        Me.tlbBtnZoomX.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.tlbBtnZoomX.ToolTipText = "Zoom asse X"
        Me.tlbBtnZoomX.Visible = False
        '
        'tlbBtnZoomY
        '
        Me.tlbBtnZoomY.ImageIndex = 2
        Me.tlbBtnZoomY.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.tlbBtnZoomY.ToolTipText = "Zoom asse Y"
        Me.tlbBtnZoomY.Visible = False
        '
        'tlbSeparator4
        '
        Me.tlbSeparator4.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        Me.tlbSeparator4.Visible = False
        '
        'tlbOptions
        '
        Me.tlbOptions.ImageIndex = 11
        Me.tlbOptions.ToolTipText = "Opzioni"
        '
        'tlbAutoscaleX
        '
        Me.tlbAutoscaleX.ImageIndex = 8
        Me.tlbAutoscaleX.Pushed = True
        Me.tlbAutoscaleX.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.tlbAutoscaleX.ToolTipText = "Scala Automatica Asse X"
        '
        'tlbAutoscaleY
        '
        Me.tlbAutoscaleY.ImageIndex = 9
        Me.tlbAutoscaleY.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.tlbAutoscaleY.ToolTipText = "Scala Automatica Asse Y"
        '
        'tlbSeparator2
        '
        Me.tlbSeparator2.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tlbBtnCursor
        '
        Me.tlbBtnCursor.ImageIndex = 5
        Me.tlbBtnCursor.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.tlbBtnCursor.ToolTipText = "Visualizza Cursore"
        Me.tlbBtnCursor.Visible = False
        '
        'tlbBtnStatistic
        '
        Me.tlbBtnStatistic.ImageIndex = 7
        Me.tlbBtnStatistic.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.tlbBtnStatistic.ToolTipText = "Visualizza Statistica"
        '
        'tlbBtnGraphs
        '
        Me.tlbBtnGraphs.DropDownMenu = Me.mnuGraphs
        Me.tlbBtnGraphs.ImageIndex = 6
        Me.tlbBtnGraphs.Style = System.Windows.Forms.ToolBarButtonStyle.DropDownButton
        '
        'mnuGraphs
        '
        '
        'tlbSeparator5
        '
        Me.tlbSeparator5.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tlbCancel
        '
        Me.tlbCancel.ImageIndex = 14
        Me.tlbCancel.ToolTipText = "Cancella contenuto del grafico"
        '
        'tlbStopUpdating
        '
        Me.tlbStopUpdating.ImageIndex = 10
        Me.tlbStopUpdating.Pushed = True
        Me.tlbStopUpdating.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.tlbStopUpdating.ToolTipText = "Avvia/Ferma l'aggiornamento"
        '
        'picXYGraph
        '
        Me.picXYGraph.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picXYGraph.BackColor = System.Drawing.Color.Black
        Me.picXYGraph.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picXYGraph.Location = New System.Drawing.Point(0, 0)
        Me.picXYGraph.Name = "picXYGraph"
        Me.picXYGraph.Size = New System.Drawing.Size(432, 384)
        Me.picXYGraph.TabIndex = 3
        Me.picXYGraph.TabStop = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.txtMax)
        Me.GroupBox1.Controls.Add(Me.lblMax)
        Me.GroupBox1.Controls.Add(Me.txtMin)
        Me.GroupBox1.Controls.Add(Me.lblMin)
        Me.GroupBox1.Controls.Add(Me.txtStandardDeviation)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.txtAverage)
        Me.GroupBox1.Controls.Add(Me.lblAverage)
        Me.GroupBox1.Controls.Add(Me.txtSamples)
        Me.GroupBox1.Controls.Add(Me.txtMinXSpan)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.txtMaxXSpan)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox1.Location = New System.Drawing.Point(436, 92)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(92, 304)
        Me.GroupBox1.TabIndex = 4
        Me.GroupBox1.TabStop = False
        '
        'txtMax
        '
        Me.txtMax.BackColor = System.Drawing.Color.Black
        Me.txtMax.ForeColor = System.Drawing.Color.Lime
        Me.txtMax.Location = New System.Drawing.Point(8, 264)
        Me.txtMax.Multiline = True
        Me.txtMax.Name = "txtMax"
        Me.txtMax.ReadOnly = True
        Me.txtMax.Size = New System.Drawing.Size(80, 24)
        Me.txtMax.TabIndex = 7
        Me.txtMax.TabStop = False
        Me.txtMax.Text = ""
        Me.txtMax.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblMax
        '
        Me.lblMax.Location = New System.Drawing.Point(4, 252)
        Me.lblMax.Name = "lblMax"
        Me.lblMax.Size = New System.Drawing.Size(64, 24)
        Me.lblMax.TabIndex = 8
        Me.lblMax.Text = "Massimo"
        '
        'txtMin
        '
        Me.txtMin.BackColor = System.Drawing.Color.Black
        Me.txtMin.ForeColor = System.Drawing.Color.Lime
        Me.txtMin.Location = New System.Drawing.Point(8, 224)
        Me.txtMin.Multiline = True
        Me.txtMin.Name = "txtMin"
        Me.txtMin.ReadOnly = True
        Me.txtMin.Size = New System.Drawing.Size(80, 24)
        Me.txtMin.TabIndex = 5
        Me.txtMin.TabStop = False
        Me.txtMin.Text = ""
        Me.txtMin.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblMin
        '
        Me.lblMin.Location = New System.Drawing.Point(4, 212)
        Me.lblMin.Name = "lblMin"
        Me.lblMin.Size = New System.Drawing.Size(64, 24)
        Me.lblMin.TabIndex = 6
        Me.lblMin.Text = "Minimo"
        '
        'txtStandardDeviation
        '
        Me.txtStandardDeviation.BackColor = System.Drawing.Color.Black
        Me.txtStandardDeviation.ForeColor = System.Drawing.Color.Lime
        Me.txtStandardDeviation.Location = New System.Drawing.Point(6, 188)
        Me.txtStandardDeviation.Multiline = True
        Me.txtStandardDeviation.Name = "txtStandardDeviation"
        Me.txtStandardDeviation.ReadOnly = True
        Me.txtStandardDeviation.Size = New System.Drawing.Size(80, 24)
        Me.txtStandardDeviation.TabIndex = 3
        Me.txtStandardDeviation.TabStop = False
        Me.txtStandardDeviation.Text = ""
        Me.txtStandardDeviation.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(4, 176)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(64, 14)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "Deviazione"
        '
        'txtAverage
        '
        Me.txtAverage.BackColor = System.Drawing.Color.Black
        Me.txtAverage.ForeColor = System.Drawing.Color.Lime
        Me.txtAverage.Location = New System.Drawing.Point(6, 152)
        Me.txtAverage.Multiline = True
        Me.txtAverage.Name = "txtAverage"
        Me.txtAverage.ReadOnly = True
        Me.txtAverage.Size = New System.Drawing.Size(80, 24)
        Me.txtAverage.TabIndex = 3
        Me.txtAverage.TabStop = False
        Me.txtAverage.Text = ""
        Me.txtAverage.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblAverage
        '
        Me.lblAverage.Location = New System.Drawing.Point(4, 140)
        Me.lblAverage.Name = "lblAverage"
        Me.lblAverage.Size = New System.Drawing.Size(64, 24)
        Me.lblAverage.TabIndex = 4
        Me.lblAverage.Text = "Media"
        '
        'txtSamples
        '
        Me.txtSamples.BackColor = System.Drawing.Color.Black
        Me.txtSamples.ForeColor = System.Drawing.Color.Lime
        Me.txtSamples.Location = New System.Drawing.Point(6, 116)
        Me.txtSamples.Multiline = True
        Me.txtSamples.Name = "txtSamples"
        Me.txtSamples.ReadOnly = True
        Me.txtSamples.Size = New System.Drawing.Size(80, 24)
        Me.txtSamples.TabIndex = 3
        Me.txtSamples.TabStop = False
        Me.txtSamples.Text = ""
        Me.txtSamples.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtMinXSpan
        '
        Me.txtMinXSpan.BackColor = System.Drawing.Color.Black
        Me.txtMinXSpan.ForeColor = System.Drawing.Color.Lime
        Me.txtMinXSpan.Location = New System.Drawing.Point(6, 20)
        Me.txtMinXSpan.Multiline = True
        Me.txtMinXSpan.Name = "txtMinXSpan"
        Me.txtMinXSpan.ReadOnly = True
        Me.txtMinXSpan.Size = New System.Drawing.Size(80, 32)
        Me.txtMinXSpan.TabIndex = 3
        Me.txtMinXSpan.TabStop = False
        Me.txtMinXSpan.Text = ""
        Me.txtMinXSpan.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(4, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(64, 14)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Da:"
        '
        'txtMaxXSpan
        '
        Me.txtMaxXSpan.BackColor = System.Drawing.Color.Black
        Me.txtMaxXSpan.ForeColor = System.Drawing.Color.Lime
        Me.txtMaxXSpan.Location = New System.Drawing.Point(6, 64)
        Me.txtMaxXSpan.Multiline = True
        Me.txtMaxXSpan.Name = "txtMaxXSpan"
        Me.txtMaxXSpan.ReadOnly = True
        Me.txtMaxXSpan.Size = New System.Drawing.Size(80, 32)
        Me.txtMaxXSpan.TabIndex = 3
        Me.txtMaxXSpan.TabStop = False
        Me.txtMaxXSpan.Text = ""
        Me.txtMaxXSpan.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(4, 100)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(84, 16)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Campioni Totali"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(6, 52)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(72, 14)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "A:"
        '
        'fraSample
        '
        Me.fraSample.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraSample.Controls.Add(Me.txtY)
        Me.fraSample.Controls.Add(Me.txtX)
        Me.fraSample.Controls.Add(Me.lblX)
        Me.fraSample.Controls.Add(Me.lblY)
        Me.fraSample.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.fraSample.Location = New System.Drawing.Point(436, -4)
        Me.fraSample.Name = "fraSample"
        Me.fraSample.Size = New System.Drawing.Size(92, 96)
        Me.fraSample.TabIndex = 5
        Me.fraSample.TabStop = False
        '
        'txtY
        '
        Me.txtY.BackColor = System.Drawing.Color.Black
        Me.txtY.ForeColor = System.Drawing.Color.Lime
        Me.txtY.Location = New System.Drawing.Point(4, 64)
        Me.txtY.Multiline = True
        Me.txtY.Name = "txtY"
        Me.txtY.ReadOnly = True
        Me.txtY.Size = New System.Drawing.Size(80, 24)
        Me.txtY.TabIndex = 3
        Me.txtY.TabStop = False
        Me.txtY.Text = ""
        Me.txtY.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtX
        '
        Me.txtX.BackColor = System.Drawing.Color.Black
        Me.txtX.ForeColor = System.Drawing.Color.Lime
        Me.txtX.Location = New System.Drawing.Point(4, 20)
        Me.txtX.Multiline = True
        Me.txtX.Name = "txtX"
        Me.txtX.ReadOnly = True
        Me.txtX.Size = New System.Drawing.Size(80, 32)
        Me.txtX.TabIndex = 3
        Me.txtX.TabStop = False
        Me.txtX.Text = ""
        Me.txtX.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblX
        '
        Me.lblX.Location = New System.Drawing.Point(4, 8)
        Me.lblX.Name = "lblX"
        Me.lblX.Size = New System.Drawing.Size(64, 12)
        Me.lblX.TabIndex = 4
        Me.lblX.Text = "x"
        '
        'lblY
        '
        Me.lblY.Location = New System.Drawing.Point(4, 48)
        Me.lblY.Name = "lblY"
        Me.lblY.Size = New System.Drawing.Size(64, 16)
        Me.lblY.TabIndex = 4
        Me.lblY.Text = "y"
        '
        'scrSample
        '
        Me.scrSample.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.scrSample.Enabled = False
        Me.scrSample.LargeChange = 1
        Me.scrSample.Location = New System.Drawing.Point(0, 380)
        Me.scrSample.Maximum = 1
        Me.scrSample.Name = "scrSample"
        Me.scrSample.Size = New System.Drawing.Size(432, 16)
        Me.scrSample.TabIndex = 6
        '
        'Chart
        '
        Me.Controls.Add(Me.tlb)
        Me.Controls.Add(Me.scrSample)
        Me.Controls.Add(Me.fraSample)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.picXYGraph)
        Me.Name = "Chart"
        Me.Size = New System.Drawing.Size(528, 404)
        Me.GroupBox1.ResumeLayout(False)
        Me.fraSample.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents imlToolBar As System.Windows.Forms.ImageList
    Friend WithEvents tlb As System.Windows.Forms.ToolBar
    Friend WithEvents tlbBtnZoomX As System.Windows.Forms.ToolBarButton
    Friend WithEvents tlbBtnZoomY As System.Windows.Forms.ToolBarButton
    Friend WithEvents tlbSeparator2 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tlbBtnCursor As System.Windows.Forms.ToolBarButton
    Friend WithEvents tlbBtnStatistic As System.Windows.Forms.ToolBarButton
    Friend WithEvents tlbBtnGraphs As System.Windows.Forms.ToolBarButton
    Friend WithEvents picXYGraph As System.Windows.Forms.PictureBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents txtStandardDeviation As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtAverage As System.Windows.Forms.TextBox
    Friend WithEvents txtSamples As System.Windows.Forms.TextBox
    Friend WithEvents txtMinXSpan As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtMaxXSpan As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents fraSample As System.Windows.Forms.GroupBox
    Friend WithEvents txtY As System.Windows.Forms.TextBox
    Friend WithEvents txtX As System.Windows.Forms.TextBox
    Friend WithEvents lblX As System.Windows.Forms.Label
    Friend WithEvents lblY As System.Windows.Forms.Label
    Friend WithEvents scrSample As System.Windows.Forms.HScrollBar
    Friend WithEvents mnuGraphs As System.Windows.Forms.ContextMenu
    Friend WithEvents tlbAutoscaleX As System.Windows.Forms.ToolBarButton
    Friend WithEvents tlbAutoscaleY As System.Windows.Forms.ToolBarButton
    Friend WithEvents tlbSeparator4 As ToolBarButton
    Friend WithEvents tlbSeparator5 As ToolBarButton
    Friend WithEvents tlbOptions As ToolBarButton
    Friend WithEvents tlbSave As ToolBarButton
    Friend WithEvents tlbSeparator6 As ToolBarButton
    Friend WithEvents tlbPrint As ToolBarButton
    Public WithEvents tlbOpen As ToolBarButton
    Public WithEvents tlbCancel As ToolBarButton
    Public WithEvents tlbStopUpdating As ToolBarButton
    Friend WithEvents lblAverage As Label
    Friend WithEvents txtMin As TextBox
    Friend WithEvents lblMin As Label
    Friend WithEvents txtMax As TextBox
    Friend WithEvents lblMax As Label
End Class
