Namespace Client.UserInterfaces
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UIRunTimePIDIconProperties
    Inherits CalvoRix.Client.UserInterfaces.UIRunTimeIconProperties

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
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
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lblBp As System.Windows.Forms.Label
    Friend WithEvents lblTi As System.Windows.Forms.Label
    Friend WithEvents lblTd As System.Windows.Forms.Label
    Friend WithEvents lblWindUp As System.Windows.Forms.Label
    Friend WithEvents TxtInput As CalvoRix.Lib.CalvoRixDigitalNumber
    Friend WithEvents txtSetpoint As CalvoRix.Lib.CalvoRixDigitalNumber
    Friend WithEvents txtOutput As CalvoRix.Lib.CalvoRixDigitalNumber
    Friend WithEvents txtWorkSetpoint As CalvoRix.Lib.CalvoRixDigitalNumber
    Friend WithEvents txtBp As CalvoRix.Lib.CalvoRixDigitalNumber
    Friend WithEvents txtTi As CalvoRix.Lib.CalvoRixDigitalNumber
    Friend WithEvents txtTd As CalvoRix.Lib.CalvoRixDigitalNumber
    Friend WithEvents tmrPolling As System.Windows.Forms.Timer
    Friend WithEvents lblUMWorkSetpoint As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents lblUMSetPoint As System.Windows.Forms.Label
    Friend WithEvents lblUMBP As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents lblUMInput As System.Windows.Forms.Label
    Friend WithEvents txtMinOutput As CalvoRix.Lib.CalvoRixDigitalNumber
    Friend WithEvents txtMaxOutput As CalvoRix.Lib.CalvoRixDigitalNumber
    Friend WithEvents txtWindUp As CalvoRix.Lib.CalvoRixDigitalNumber
    Friend WithEvents txtStatus As System.Windows.Forms.Label
    Friend WithEvents txtAuto As System.Windows.Forms.Label
    Friend WithEvents btnAuto As System.Windows.Forms.Button
    Friend WithEvents btnManual As System.Windows.Forms.Button
    Friend WithEvents pic As System.Windows.Forms.PictureBox
    Friend WithEvents fraAutoman As System.Windows.Forms.GroupBox
    Friend WithEvents lblUMWindUp As System.Windows.Forms.Label
    Friend WithEvents lblUMTd As System.Windows.Forms.Label
    Friend WithEvents lblUMTi As System.Windows.Forms.Label
    Friend WithEvents lblTn As System.Windows.Forms.Label
    Friend WithEvents txtTn As System.Windows.Forms.ComboBox
    Friend WithEvents txtCompensation As System.Windows.Forms.Label
    Friend WithEvents lblSetPoint As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblManualValue As System.Windows.Forms.Label
    Friend WithEvents trkManualValue As System.Windows.Forms.TrackBar
    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata mediante Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UIRunTimePIDIconProperties))
        Me.pic = New System.Windows.Forms.PictureBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.lblBp = New System.Windows.Forms.Label
        Me.lblTi = New System.Windows.Forms.Label
        Me.lblTd = New System.Windows.Forms.Label
        Me.lblWindUp = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtTn = New System.Windows.Forms.ComboBox
        Me.txtWindUp = New CalvoRix.Lib.CalvoRixDigitalNumber
        Me.txtMaxOutput = New CalvoRix.Lib.CalvoRixDigitalNumber
        Me.txtMinOutput = New CalvoRix.Lib.CalvoRixDigitalNumber
        Me.txtTd = New CalvoRix.Lib.CalvoRixDigitalNumber
        Me.txtTi = New CalvoRix.Lib.CalvoRixDigitalNumber
        Me.txtBp = New CalvoRix.Lib.CalvoRixDigitalNumber
        Me.txtSetpoint = New CalvoRix.Lib.CalvoRixDigitalNumber
        Me.lblUMWindUp = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.lblUMTd = New System.Windows.Forms.Label
        Me.lblUMTi = New System.Windows.Forms.Label
        Me.lblUMBP = New System.Windows.Forms.Label
        Me.lblUMSetPoint = New System.Windows.Forms.Label
        Me.lblTn = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.fraAutoman = New System.Windows.Forms.GroupBox
        Me.trkManualValue = New System.Windows.Forms.TrackBar
        Me.lblManualValue = New System.Windows.Forms.Label
        Me.btnManual = New System.Windows.Forms.Button
        Me.btnAuto = New System.Windows.Forms.Button
        Me.tmrPolling = New System.Windows.Forms.Timer(Me.components)
        Me.lblUMInput = New System.Windows.Forms.Label
        Me.lblUMWorkSetpoint = New System.Windows.Forms.Label
        Me.TxtInput = New CalvoRix.Lib.CalvoRixDigitalNumber
        Me.txtOutput = New CalvoRix.Lib.CalvoRixDigitalNumber
        Me.txtWorkSetpoint = New CalvoRix.Lib.CalvoRixDigitalNumber
        Me.Label6 = New System.Windows.Forms.Label
        Me.txtStatus = New System.Windows.Forms.Label
        Me.txtAuto = New System.Windows.Forms.Label
        Me.txtCompensation = New System.Windows.Forms.Label
        Me.panButtons.SuspendLayout()
        CType(Me.pic, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.fraAutoman.SuspendLayout()
        CType(Me.trkManualValue, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnKeyboard
        '
        Me.btnKeyboard.Location = New System.Drawing.Point(418, 5)
        '
        'iml
        '
        Global.CalvoRix.Utility.BlankImages.Fill(Me.iml)
        Me.iml.Images.SetKeyName(0, "")
        Me.iml.Images.SetKeyName(1, "")
        Me.iml.Images.SetKeyName(2, "")
        Me.iml.Images.SetKeyName(3, "")
        Me.iml.Images.SetKeyName(4, "")
        Me.iml.Images.SetKeyName(5, "")
        Me.iml.Images.SetKeyName(6, "")
        Me.iml.Images.SetKeyName(7, "")
        Me.iml.Images.SetKeyName(8, "")
        '
        'btnGraph
        '
        Me.btnGraph.Location = New System.Drawing.Point(330, 5)
        '
        'btnReset
        '
        Me.btnReset.Image = CType(resources.GetObject("btnReset.Image"), System.Drawing.Image)
        Me.btnReset.Location = New System.Drawing.Point(150, 5)
        Me.btnReset.TabIndex = 2
        '
        'btnDetails
        '
        Me.btnDetails.Location = New System.Drawing.Point(374, 5)
        '
        'panButtons
        '
        Me.panButtons.Location = New System.Drawing.Point(0, 454)
        Me.panButtons.Size = New System.Drawing.Size(466, 43)
        '
        'pic
        '
        Me.pic.BackColor = System.Drawing.Color.Black
        Me.pic.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pic.Location = New System.Drawing.Point(8, 84)
        Me.pic.Name = "pic"
        Me.pic.Size = New System.Drawing.Size(450, 208)
        Me.pic.TabIndex = 3
        Me.pic.TabStop = False
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 300)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(56, 20)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "Ingresso"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(172, 304)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(44, 16)
        Me.Label2.TabIndex = 10
        Me.Label2.Text = "Uscita"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(324, 304)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(52, 16)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "Work SP"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblBp
        '
        Me.lblBp.Location = New System.Drawing.Point(168, 20)
        Me.lblBp.Name = "lblBp"
        Me.lblBp.Size = New System.Drawing.Size(24, 16)
        Me.lblBp.TabIndex = 15
        Me.lblBp.Text = "BP"
        Me.lblBp.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblTi
        '
        Me.lblTi.Location = New System.Drawing.Point(168, 44)
        Me.lblTi.Name = "lblTi"
        Me.lblTi.Size = New System.Drawing.Size(36, 16)
        Me.lblTi.TabIndex = 16
        Me.lblTi.Text = "Ti"
        Me.lblTi.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblTd
        '
        Me.lblTd.Location = New System.Drawing.Point(4, 94)
        Me.lblTd.Name = "lblTd"
        Me.lblTd.Size = New System.Drawing.Size(68, 16)
        Me.lblTd.TabIndex = 18
        Me.lblTd.Text = "Td"
        Me.lblTd.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblWindUp
        '
        Me.lblWindUp.Location = New System.Drawing.Point(168, 68)
        Me.lblWindUp.Name = "lblWindUp"
        Me.lblWindUp.Size = New System.Drawing.Size(36, 16)
        Me.lblWindUp.TabIndex = 17
        Me.lblWindUp.Text = "WUp"
        Me.lblWindUp.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(4, 46)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(84, 16)
        Me.Label9.TabIndex = 9
        Me.Label9.Text = "Min Output"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(4, 70)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(84, 16)
        Me.Label10.TabIndex = 10
        Me.Label10.Text = "Max Output"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.txtTn)
        Me.GroupBox1.Controls.Add(Me.txtWindUp)
        Me.GroupBox1.Controls.Add(Me.txtMaxOutput)
        Me.GroupBox1.Controls.Add(Me.txtMinOutput)
        Me.GroupBox1.Controls.Add(Me.txtTd)
        Me.GroupBox1.Controls.Add(Me.txtTi)
        Me.GroupBox1.Controls.Add(Me.txtBp)
        Me.GroupBox1.Controls.Add(Me.txtSetpoint)
        Me.GroupBox1.Controls.Add(Me.lblUMWindUp)
        Me.GroupBox1.Controls.Add(Me.Label13)
        Me.GroupBox1.Controls.Add(Me.lblUMTd)
        Me.GroupBox1.Controls.Add(Me.lblUMTi)
        Me.GroupBox1.Controls.Add(Me.lblUMBP)
        Me.GroupBox1.Controls.Add(Me.lblUMSetPoint)
        Me.GroupBox1.Controls.Add(Me.lblTn)
        Me.GroupBox1.Controls.Add(Me.lblBp)
        Me.GroupBox1.Controls.Add(Me.lblTi)
        Me.GroupBox1.Controls.Add(Me.lblTd)
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Controls.Add(Me.Label10)
        Me.GroupBox1.Controls.Add(Me.lblWindUp)
        Me.GroupBox1.Controls.Add(Me.Label12)
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox1.Location = New System.Drawing.Point(3, 328)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(300, 120)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Parametri"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(5, 22)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(56, 16)
        Me.Label3.TabIndex = 24
        Me.Label3.Text = "Setpoint"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtTn
        '
        Me.txtTn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.txtTn.Enabled = False
        Me.txtTn.Items.AddRange(New Object() {"1 Loop", "2 Loop", "4 Loop", "8 Loop"})
        Me.txtTn.Location = New System.Drawing.Point(208, 92)
        Me.txtTn.MaxDropDownItems = 4
        Me.txtTn.Name = "txtTn"
        Me.txtTn.Size = New System.Drawing.Size(88, 21)
        Me.txtTn.TabIndex = 23
        '
        'txtWindUp
        '
        Me.txtWindUp.Digits = 1
        Me.txtWindUp.Location = New System.Drawing.Point(208, 67)
        Me.txtWindUp.Name = "txtWindUp"
        Me.txtWindUp.ReadOnly = True
        Me.txtWindUp.Signed = False
        Me.txtWindUp.Size = New System.Drawing.Size(52, 20)
        Me.txtWindUp.TabIndex = 5
        Me.txtWindUp.Text = "0.0"
        Me.txtWindUp.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtWindUp.Value = 0
        '
        'txtMaxOutput
        '
        Me.txtMaxOutput.Digits = 1
        Me.txtMaxOutput.Location = New System.Drawing.Point(72, 69)
        Me.txtMaxOutput.Name = "txtMaxOutput"
        Me.txtMaxOutput.ReadOnly = True
        Me.txtMaxOutput.Signed = False
        Me.txtMaxOutput.Size = New System.Drawing.Size(52, 20)
        Me.txtMaxOutput.TabIndex = 4
        Me.txtMaxOutput.Text = "0.0"
        Me.txtMaxOutput.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtMaxOutput.Value = 0
        '
        'txtMinOutput
        '
        Me.txtMinOutput.Digits = 1
        Me.txtMinOutput.Location = New System.Drawing.Point(72, 44)
        Me.txtMinOutput.Name = "txtMinOutput"
        Me.txtMinOutput.ReadOnly = True
        Me.txtMinOutput.Signed = False
        Me.txtMinOutput.Size = New System.Drawing.Size(52, 20)
        Me.txtMinOutput.TabIndex = 2
        Me.txtMinOutput.Text = "0.0"
        Me.txtMinOutput.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtMinOutput.Value = 0
        '
        'txtTd
        '
        Me.txtTd.Digits = 1
        Me.txtTd.Location = New System.Drawing.Point(72, 93)
        Me.txtTd.Name = "txtTd"
        Me.txtTd.ReadOnly = True
        Me.txtTd.Signed = False
        Me.txtTd.Size = New System.Drawing.Size(52, 20)
        Me.txtTd.TabIndex = 7
        Me.txtTd.Text = "0.0"
        Me.txtTd.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtTd.Value = 0
        '
        'txtTi
        '
        Me.txtTi.Digits = 1
        Me.txtTi.Location = New System.Drawing.Point(208, 44)
        Me.txtTi.Name = "txtTi"
        Me.txtTi.ReadOnly = True
        Me.txtTi.Signed = False
        Me.txtTi.Size = New System.Drawing.Size(52, 20)
        Me.txtTi.TabIndex = 3
        Me.txtTi.Text = "0.0"
        Me.txtTi.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtTi.Value = 0
        '
        'txtBp
        '
        Me.txtBp.Digits = 0
        Me.txtBp.Location = New System.Drawing.Point(208, 21)
        Me.txtBp.Name = "txtBp"
        Me.txtBp.ReadOnly = True
        Me.txtBp.Signed = False
        Me.txtBp.Size = New System.Drawing.Size(52, 20)
        Me.txtBp.TabIndex = 1
        Me.txtBp.Text = "0"
        Me.txtBp.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtBp.Value = 0
        '
        'txtSetpoint
        '
        Me.txtSetpoint.Digits = 0
        Me.txtSetpoint.Location = New System.Drawing.Point(72, 20)
        Me.txtSetpoint.Name = "txtSetpoint"
        Me.txtSetpoint.ReadOnly = True
        Me.txtSetpoint.Signed = True
        Me.txtSetpoint.Size = New System.Drawing.Size(52, 20)
        Me.txtSetpoint.TabIndex = 0
        Me.txtSetpoint.Text = "0"
        Me.txtSetpoint.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtSetpoint.Value = 0
        '
        'lblUMWindUp
        '
        Me.lblUMWindUp.Location = New System.Drawing.Point(264, 67)
        Me.lblUMWindUp.Name = "lblUMWindUp"
        Me.lblUMWindUp.Size = New System.Drawing.Size(32, 20)
        Me.lblUMWindUp.TabIndex = 21
        Me.lblUMWindUp.Text = "%"
        Me.lblUMWindUp.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(132, 70)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(32, 20)
        Me.Label13.TabIndex = 14
        Me.Label13.Text = "%"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblUMTd
        '
        Me.lblUMTd.Location = New System.Drawing.Point(128, 92)
        Me.lblUMTd.Name = "lblUMTd"
        Me.lblUMTd.Size = New System.Drawing.Size(28, 20)
        Me.lblUMTd.TabIndex = 22
        Me.lblUMTd.Text = "sec"
        Me.lblUMTd.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblUMTi
        '
        Me.lblUMTi.Location = New System.Drawing.Point(264, 44)
        Me.lblUMTi.Name = "lblUMTi"
        Me.lblUMTi.Size = New System.Drawing.Size(32, 20)
        Me.lblUMTi.TabIndex = 20
        Me.lblUMTi.Text = "sec"
        Me.lblUMTi.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblUMBP
        '
        Me.lblUMBP.Location = New System.Drawing.Point(264, 20)
        Me.lblUMBP.Name = "lblUMBP"
        Me.lblUMBP.Size = New System.Drawing.Size(32, 20)
        Me.lblUMBP.TabIndex = 19
        Me.lblUMBP.Text = "°C"
        Me.lblUMBP.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblUMSetPoint
        '
        Me.lblUMSetPoint.Location = New System.Drawing.Point(128, 20)
        Me.lblUMSetPoint.Name = "lblUMSetPoint"
        Me.lblUMSetPoint.Size = New System.Drawing.Size(32, 20)
        Me.lblUMSetPoint.TabIndex = 12
        Me.lblUMSetPoint.Text = "°C"
        Me.lblUMSetPoint.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblTn
        '
        Me.lblTn.Location = New System.Drawing.Point(168, 92)
        Me.lblTn.Name = "lblTn"
        Me.lblTn.Size = New System.Drawing.Size(36, 20)
        Me.lblTn.TabIndex = 11
        Me.lblTn.Text = "Tn"
        Me.lblTn.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(132, 44)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(32, 20)
        Me.Label12.TabIndex = 13
        Me.Label12.Text = "%"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'fraAutoman
        '
        Me.fraAutoman.Controls.Add(Me.trkManualValue)
        Me.fraAutoman.Controls.Add(Me.lblManualValue)
        Me.fraAutoman.Controls.Add(Me.btnManual)
        Me.fraAutoman.Controls.Add(Me.btnAuto)
        Me.fraAutoman.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.fraAutoman.Location = New System.Drawing.Point(308, 328)
        Me.fraAutoman.Name = "fraAutoman"
        Me.fraAutoman.Size = New System.Drawing.Size(148, 120)
        Me.fraAutoman.TabIndex = 1
        Me.fraAutoman.TabStop = False
        Me.fraAutoman.Text = "Auto/Man"
        '
        'trkManualValue
        '
        Me.trkManualValue.AutoSize = False
        Me.trkManualValue.BackColor = System.Drawing.SystemColors.Control
        Me.trkManualValue.Cursor = System.Windows.Forms.Cursors.Default
        Me.trkManualValue.Location = New System.Drawing.Point(6, 38)
        Me.trkManualValue.Maximum = 100
        Me.trkManualValue.Name = "trkManualValue"
        Me.trkManualValue.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.trkManualValue.Size = New System.Drawing.Size(48, 74)
        Me.trkManualValue.TabIndex = 18
        Me.trkManualValue.TickFrequency = 5
        '
        'lblManualValue
        '
        Me.lblManualValue.BackColor = System.Drawing.Color.White
        Me.lblManualValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblManualValue.Location = New System.Drawing.Point(6, 18)
        Me.lblManualValue.Name = "lblManualValue"
        Me.lblManualValue.Size = New System.Drawing.Size(48, 18)
        Me.lblManualValue.TabIndex = 19
        Me.lblManualValue.Text = "100%"
        Me.lblManualValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnManual
        '
        Me.btnManual.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnManual.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnManual.ImageIndex = 1
        Me.btnManual.Location = New System.Drawing.Point(55, 68)
        Me.btnManual.Name = "btnManual"
        Me.btnManual.Size = New System.Drawing.Size(85, 36)
        Me.btnManual.TabIndex = 18
        Me.btnManual.Text = "MANUALE"
        Me.btnManual.Visible = False
        '
        'btnAuto
        '
        Me.btnAuto.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnAuto.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAuto.ImageIndex = 0
        Me.btnAuto.Location = New System.Drawing.Point(55, 68)
        Me.btnAuto.Name = "btnAuto"
        Me.btnAuto.Size = New System.Drawing.Size(85, 36)
        Me.btnAuto.TabIndex = 17
        Me.btnAuto.Text = "AUTOMATICO"
        Me.btnAuto.Visible = False
        '
        'tmrPolling
        '
        Me.tmrPolling.Interval = 300
        '
        'lblUMInput
        '
        Me.lblUMInput.Location = New System.Drawing.Point(132, 300)
        Me.lblUMInput.Name = "lblUMInput"
        Me.lblUMInput.Size = New System.Drawing.Size(32, 20)
        Me.lblUMInput.TabIndex = 11
        Me.lblUMInput.Text = "°C"
        Me.lblUMInput.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblUMWorkSetpoint
        '
        Me.lblUMWorkSetpoint.Location = New System.Drawing.Point(444, 300)
        Me.lblUMWorkSetpoint.Name = "lblUMWorkSetpoint"
        Me.lblUMWorkSetpoint.Size = New System.Drawing.Size(32, 20)
        Me.lblUMWorkSetpoint.TabIndex = 12
        Me.lblUMWorkSetpoint.Text = "°C"
        Me.lblUMWorkSetpoint.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtInput
        '
        Me.TxtInput.BackColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.TxtInput.Digits = 0
        Me.TxtInput.Location = New System.Drawing.Point(66, 301)
        Me.TxtInput.Name = "TxtInput"
        Me.TxtInput.ReadOnly = True
        Me.TxtInput.Signed = False
        Me.TxtInput.Size = New System.Drawing.Size(64, 20)
        Me.TxtInput.TabIndex = 2
        Me.TxtInput.TabStop = False
        Me.TxtInput.Text = "0"
        Me.TxtInput.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.TxtInput.Value = 0
        '
        'txtOutput
        '
        Me.txtOutput.BackColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.txtOutput.Digits = 0
        Me.txtOutput.Location = New System.Drawing.Point(222, 301)
        Me.txtOutput.Name = "txtOutput"
        Me.txtOutput.ReadOnly = True
        Me.txtOutput.Signed = False
        Me.txtOutput.Size = New System.Drawing.Size(64, 20)
        Me.txtOutput.TabIndex = 4
        Me.txtOutput.TabStop = False
        Me.txtOutput.Text = "0"
        Me.txtOutput.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtOutput.Value = 0
        '
        'txtWorkSetpoint
        '
        Me.txtWorkSetpoint.BackColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.txtWorkSetpoint.Digits = 0
        Me.txtWorkSetpoint.Location = New System.Drawing.Point(379, 301)
        Me.txtWorkSetpoint.Name = "txtWorkSetpoint"
        Me.txtWorkSetpoint.ReadOnly = True
        Me.txtWorkSetpoint.Signed = False
        Me.txtWorkSetpoint.Size = New System.Drawing.Size(64, 20)
        Me.txtWorkSetpoint.TabIndex = 3
        Me.txtWorkSetpoint.TabStop = False
        Me.txtWorkSetpoint.Text = "0"
        Me.txtWorkSetpoint.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtWorkSetpoint.Value = 0
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(292, 300)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(28, 20)
        Me.Label6.TabIndex = 13
        Me.Label6.Text = "%"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtStatus
        '
        Me.txtStatus.BackColor = System.Drawing.Color.Silver
        Me.txtStatus.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.txtStatus.Location = New System.Drawing.Point(346, 8)
        Me.txtStatus.Name = "txtStatus"
        Me.txtStatus.Size = New System.Drawing.Size(112, 20)
        Me.txtStatus.TabIndex = 5
        Me.txtStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtAuto
        '
        Me.txtAuto.BackColor = System.Drawing.Color.Silver
        Me.txtAuto.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.txtAuto.Location = New System.Drawing.Point(346, 34)
        Me.txtAuto.Name = "txtAuto"
        Me.txtAuto.Size = New System.Drawing.Size(112, 20)
        Me.txtAuto.TabIndex = 7
        Me.txtAuto.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtCompensation
        '
        Me.txtCompensation.BackColor = System.Drawing.Color.Silver
        Me.txtCompensation.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.txtCompensation.Location = New System.Drawing.Point(346, 60)
        Me.txtCompensation.Name = "txtCompensation"
        Me.txtCompensation.Size = New System.Drawing.Size(112, 20)
        Me.txtCompensation.TabIndex = 17
        Me.txtCompensation.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'UIRunTimePIDIconProperties
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(466, 497)
        Me.Controls.Add(Me.txtCompensation)
        Me.Controls.Add(Me.txtAuto)
        Me.Controls.Add(Me.txtStatus)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.lblUMWorkSetpoint)
        Me.Controls.Add(Me.lblUMInput)
        Me.Controls.Add(Me.fraAutoman)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.pic)
        Me.Controls.Add(Me.txtWorkSetpoint)
        Me.Controls.Add(Me.txtOutput)
        Me.Controls.Add(Me.TxtInput)
        Me.Name = "UIRunTimePIDIconProperties"
        Me.Controls.SetChildIndex(Me.TxtInput, 0)
        Me.Controls.SetChildIndex(Me.txtOutput, 0)
        Me.Controls.SetChildIndex(Me.txtWorkSetpoint, 0)
        Me.Controls.SetChildIndex(Me.panButtons, 0)
        Me.Controls.SetChildIndex(Me.pic, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.Label4, 0)
        Me.Controls.SetChildIndex(Me.GroupBox1, 0)
        Me.Controls.SetChildIndex(Me.fraAutoman, 0)
        Me.Controls.SetChildIndex(Me.lblUMInput, 0)
        Me.Controls.SetChildIndex(Me.lblUMWorkSetpoint, 0)
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.txtStatus, 0)
        Me.Controls.SetChildIndex(Me.txtAuto, 0)
        Me.Controls.SetChildIndex(Me.txtCompensation, 0)
        Me.panButtons.ResumeLayout(False)
        CType(Me.pic, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.fraAutoman.ResumeLayout(False)
        CType(Me.trkManualValue, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
