Namespace Client.UserInterfaces
Partial Class UIRunTimeRegOnOffIconProperties
    Inherits CalvoRix.Client.UserInterfaces.UIRunTimeIconProperties

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lblBp As System.Windows.Forms.Label
    Friend WithEvents TxtInput As CalvoRix.Lib.CalvoRixDigitalNumber
    Friend WithEvents txtSetpoint As CalvoRix.Lib.CalvoRixDigitalNumber
    Friend WithEvents txtWorkSetpoint As CalvoRix.Lib.CalvoRixDigitalNumber
    Friend WithEvents tmrPolling As System.Windows.Forms.Timer
    Friend WithEvents lblUMWorkSetpoint As System.Windows.Forms.Label
    Friend WithEvents lblUMSetPoint As System.Windows.Forms.Label
    Friend WithEvents lblUMInput As System.Windows.Forms.Label
    Friend WithEvents txtStatus As System.Windows.Forms.Label
    Friend WithEvents txtAuto As System.Windows.Forms.Label
    Friend WithEvents btnAuto As System.Windows.Forms.Button
    Friend WithEvents btnManual As System.Windows.Forms.Button
    Friend WithEvents fraAutoman As System.Windows.Forms.GroupBox
    Friend WithEvents txtCompensation As System.Windows.Forms.Label
    Friend WithEvents lblSetPoint As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtXdz4 As CalvoRix.Lib.CalvoRixDigitalNumber
    Friend WithEvents txtXdz3 As CalvoRix.Lib.CalvoRixDigitalNumber
    Friend WithEvents txtXdz2 As CalvoRix.Lib.CalvoRixDigitalNumber
    Friend WithEvents txtXdz1 As CalvoRix.Lib.CalvoRixDigitalNumber
    Friend WithEvents lblOut1 As System.Windows.Forms.Label
    Friend WithEvents lblOut2 As System.Windows.Forms.Label
    Friend WithEvents lblOut4 As System.Windows.Forms.Label
    Friend WithEvents lblOut3 As System.Windows.Forms.Label
    Friend WithEvents lblUMXdz4 As System.Windows.Forms.Label
    Friend WithEvents lblUMXdz3 As System.Windows.Forms.Label
    Friend WithEvents lblUMXdz2 As System.Windows.Forms.Label
    Friend WithEvents lblUMXdz1 As System.Windows.Forms.Label
    Friend WithEvents lblUMDx4 As System.Windows.Forms.Label
    Friend WithEvents lblUMDx3 As System.Windows.Forms.Label
    Friend WithEvents lblUMDx2 As System.Windows.Forms.Label
    Friend WithEvents lblUMDx1 As System.Windows.Forms.Label
    Friend WithEvents txtDx4 As CalvoRix.Lib.CalvoRixDigitalNumber
    Friend WithEvents txtDx3 As CalvoRix.Lib.CalvoRixDigitalNumber
    Friend WithEvents txtDx2 As CalvoRix.Lib.CalvoRixDigitalNumber
    Friend WithEvents txtDx1 As CalvoRix.Lib.CalvoRixDigitalNumber
    Friend WithEvents picFdt As System.Windows.Forms.PictureBox
    Friend WithEvents btnManStatus1 As System.Windows.Forms.Button
    Friend WithEvents btnManStatus2 As System.Windows.Forms.Button
    Friend WithEvents btnManStatus3 As System.Windows.Forms.Button
    Friend WithEvents btnManStatus4 As System.Windows.Forms.Button
    Friend WithEvents lblStep1 As System.Windows.Forms.Label
    Friend WithEvents lblStep2 As System.Windows.Forms.Label
    Friend WithEvents lblStep3 As System.Windows.Forms.Label
    Friend WithEvents lblStep4 As System.Windows.Forms.Label
    Friend WithEvents lblOutStep1 As System.Windows.Forms.Label
    Friend WithEvents lblOutStep2 As System.Windows.Forms.Label
    Friend WithEvents lblOutStep3 As System.Windows.Forms.Label
    Friend WithEvents lblOutStep4 As System.Windows.Forms.Label
    Friend WithEvents lblManStep4 As System.Windows.Forms.Label
    Friend WithEvents lblManStep3 As System.Windows.Forms.Label
    Friend WithEvents lblManStep2 As System.Windows.Forms.Label
    Friend WithEvents lblManStep1 As System.Windows.Forms.Label
    Friend WithEvents lblNeutra As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UIRunTimeRegOnOffIconProperties))
        Me.picFdt = New System.Windows.Forms.PictureBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.lblBp = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.lblStep4 = New System.Windows.Forms.Label
        Me.lblStep3 = New System.Windows.Forms.Label
        Me.lblStep2 = New System.Windows.Forms.Label
        Me.lblStep1 = New System.Windows.Forms.Label
        Me.lblUMXdz4 = New System.Windows.Forms.Label
        Me.txtXdz4 = New CalvoRix.Lib.CalvoRixDigitalNumber
        Me.lblUMXdz3 = New System.Windows.Forms.Label
        Me.txtXdz3 = New CalvoRix.Lib.CalvoRixDigitalNumber
        Me.lblUMXdz2 = New System.Windows.Forms.Label
        Me.txtXdz2 = New CalvoRix.Lib.CalvoRixDigitalNumber
        Me.lblUMXdz1 = New System.Windows.Forms.Label
        Me.txtXdz1 = New CalvoRix.Lib.CalvoRixDigitalNumber
        Me.lblUMDx4 = New System.Windows.Forms.Label
        Me.txtDx4 = New CalvoRix.Lib.CalvoRixDigitalNumber
        Me.lblUMDx3 = New System.Windows.Forms.Label
        Me.txtDx3 = New CalvoRix.Lib.CalvoRixDigitalNumber
        Me.lblUMDx2 = New System.Windows.Forms.Label
        Me.txtDx2 = New CalvoRix.Lib.CalvoRixDigitalNumber
        Me.lblNeutra = New System.Windows.Forms.Label
        Me.lblUMDx1 = New System.Windows.Forms.Label
        Me.txtDx1 = New CalvoRix.Lib.CalvoRixDigitalNumber
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtSetpoint = New CalvoRix.Lib.CalvoRixDigitalNumber
        Me.lblUMSetPoint = New System.Windows.Forms.Label
        Me.fraAutoman = New System.Windows.Forms.GroupBox
        Me.lblManStep4 = New System.Windows.Forms.Label
        Me.lblManStep3 = New System.Windows.Forms.Label
        Me.lblManStep2 = New System.Windows.Forms.Label
        Me.lblManStep1 = New System.Windows.Forms.Label
        Me.btnManStatus4 = New System.Windows.Forms.Button
        Me.btnManStatus3 = New System.Windows.Forms.Button
        Me.btnManStatus2 = New System.Windows.Forms.Button
        Me.btnManStatus1 = New System.Windows.Forms.Button
        Me.btnAuto = New System.Windows.Forms.Button
        Me.btnManual = New System.Windows.Forms.Button
        Me.TxtInput = New CalvoRix.Lib.CalvoRixDigitalNumber
        Me.txtWorkSetpoint = New CalvoRix.Lib.CalvoRixDigitalNumber
        Me.tmrPolling = New System.Windows.Forms.Timer(Me.components)
        Me.lblUMInput = New System.Windows.Forms.Label
        Me.lblUMWorkSetpoint = New System.Windows.Forms.Label
        Me.txtStatus = New System.Windows.Forms.Label
        Me.txtAuto = New System.Windows.Forms.Label
        Me.txtCompensation = New System.Windows.Forms.Label
        Me.lblOut1 = New System.Windows.Forms.Label
        Me.lblOut2 = New System.Windows.Forms.Label
        Me.lblOut4 = New System.Windows.Forms.Label
        Me.lblOut3 = New System.Windows.Forms.Label
        Me.lblOutStep1 = New System.Windows.Forms.Label
        Me.lblOutStep2 = New System.Windows.Forms.Label
        Me.lblOutStep3 = New System.Windows.Forms.Label
        Me.lblOutStep4 = New System.Windows.Forms.Label
        Me.panButtons.SuspendLayout()
        CType(Me.picFdt, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.fraAutoman.SuspendLayout()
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
        Me.btnGraph.TabIndex = 3
        '
        'btnReset
        '
        Me.btnReset.Image = CType(resources.GetObject("btnReset.Image"), System.Drawing.Image)
        Me.btnReset.TabIndex = 2
        '
        'btnDetails
        '
        Me.btnDetails.Location = New System.Drawing.Point(374, 5)
        Me.btnDetails.TabIndex = 4
        '
        'panButtons
        '
        Me.panButtons.Location = New System.Drawing.Point(0, 517)
        Me.panButtons.Size = New System.Drawing.Size(462, 44)
        '
        'picFdt
        '
        Me.picFdt.BackColor = System.Drawing.Color.Black
        Me.picFdt.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picFdt.Location = New System.Drawing.Point(8, 84)
        Me.picFdt.Name = "picFdt"
        Me.picFdt.Size = New System.Drawing.Size(448, 204)
        Me.picFdt.TabIndex = 3
        Me.picFdt.TabStop = False
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 292)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(62, 20)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "Ingresso"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(278, 298)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(56, 16)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "Work SP"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblBp
        '
        Me.lblBp.Location = New System.Drawing.Point(68, 40)
        Me.lblBp.Name = "lblBp"
        Me.lblBp.Size = New System.Drawing.Size(72, 20)
        Me.lblBp.TabIndex = 10
        Me.lblBp.Text = "Differenziale"
        Me.lblBp.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.lblStep4)
        Me.GroupBox1.Controls.Add(Me.lblStep3)
        Me.GroupBox1.Controls.Add(Me.lblStep2)
        Me.GroupBox1.Controls.Add(Me.lblStep1)
        Me.GroupBox1.Controls.Add(Me.lblUMXdz4)
        Me.GroupBox1.Controls.Add(Me.txtXdz4)
        Me.GroupBox1.Controls.Add(Me.lblUMXdz3)
        Me.GroupBox1.Controls.Add(Me.txtXdz3)
        Me.GroupBox1.Controls.Add(Me.lblUMXdz2)
        Me.GroupBox1.Controls.Add(Me.txtXdz2)
        Me.GroupBox1.Controls.Add(Me.lblUMXdz1)
        Me.GroupBox1.Controls.Add(Me.txtXdz1)
        Me.GroupBox1.Controls.Add(Me.lblUMDx4)
        Me.GroupBox1.Controls.Add(Me.txtDx4)
        Me.GroupBox1.Controls.Add(Me.lblUMDx3)
        Me.GroupBox1.Controls.Add(Me.txtDx3)
        Me.GroupBox1.Controls.Add(Me.lblUMDx2)
        Me.GroupBox1.Controls.Add(Me.txtDx2)
        Me.GroupBox1.Controls.Add(Me.lblNeutra)
        Me.GroupBox1.Controls.Add(Me.lblUMDx1)
        Me.GroupBox1.Controls.Add(Me.txtDx1)
        Me.GroupBox1.Controls.Add(Me.lblBp)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.txtSetpoint)
        Me.GroupBox1.Controls.Add(Me.lblUMSetPoint)
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox1.Location = New System.Drawing.Point(4, 352)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(233, 159)
        Me.GroupBox1.TabIndex = 15
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Parametri"
        '
        'lblStep4
        '
        Me.lblStep4.Location = New System.Drawing.Point(4, 125)
        Me.lblStep4.Name = "lblStep4"
        Me.lblStep4.Size = New System.Drawing.Size(62, 16)
        Me.lblStep4.TabIndex = 24
        Me.lblStep4.Text = "Gradino 4"
        Me.lblStep4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblStep4.Visible = False
        '
        'lblStep3
        '
        Me.lblStep3.Location = New System.Drawing.Point(4, 104)
        Me.lblStep3.Name = "lblStep3"
        Me.lblStep3.Size = New System.Drawing.Size(60, 16)
        Me.lblStep3.TabIndex = 23
        Me.lblStep3.Text = "Gradino 3"
        Me.lblStep3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblStep3.Visible = False
        '
        'lblStep2
        '
        Me.lblStep2.Location = New System.Drawing.Point(4, 84)
        Me.lblStep2.Name = "lblStep2"
        Me.lblStep2.Size = New System.Drawing.Size(56, 16)
        Me.lblStep2.TabIndex = 22
        Me.lblStep2.Text = "Gradino 2"
        Me.lblStep2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblStep2.Visible = False
        '
        'lblStep1
        '
        Me.lblStep1.Location = New System.Drawing.Point(4, 63)
        Me.lblStep1.Name = "lblStep1"
        Me.lblStep1.Size = New System.Drawing.Size(64, 16)
        Me.lblStep1.TabIndex = 21
        Me.lblStep1.Text = "Gradino 1"
        Me.lblStep1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblStep1.Visible = False
        '
        'lblUMXdz4
        '
        Me.lblUMXdz4.Location = New System.Drawing.Point(192, 118)
        Me.lblUMXdz4.Name = "lblUMXdz4"
        Me.lblUMXdz4.Size = New System.Drawing.Size(32, 24)
        Me.lblUMXdz4.TabIndex = 20
        Me.lblUMXdz4.Text = "°C"
        Me.lblUMXdz4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblUMXdz4.Visible = False
        '
        'txtXdz4
        '
        Me.txtXdz4.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtXdz4.Digits = 0
        Me.txtXdz4.Location = New System.Drawing.Point(160, 122)
        Me.txtXdz4.Name = "txtXdz4"
        Me.txtXdz4.ReadOnly = True
        Me.txtXdz4.Signed = False
        Me.txtXdz4.Size = New System.Drawing.Size(32, 20)
        Me.txtXdz4.TabIndex = 8
        Me.txtXdz4.Text = "0"
        Me.txtXdz4.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtXdz4.Value = 0.0R
        Me.txtXdz4.Visible = False
        '
        'lblUMXdz3
        '
        Me.lblUMXdz3.Location = New System.Drawing.Point(192, 98)
        Me.lblUMXdz3.Name = "lblUMXdz3"
        Me.lblUMXdz3.Size = New System.Drawing.Size(32, 24)
        Me.lblUMXdz3.TabIndex = 18
        Me.lblUMXdz3.Text = "°C"
        Me.lblUMXdz3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblUMXdz3.Visible = False
        '
        'txtXdz3
        '
        Me.txtXdz3.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtXdz3.Digits = 0
        Me.txtXdz3.Location = New System.Drawing.Point(160, 102)
        Me.txtXdz3.Name = "txtXdz3"
        Me.txtXdz3.ReadOnly = True
        Me.txtXdz3.Signed = False
        Me.txtXdz3.Size = New System.Drawing.Size(32, 20)
        Me.txtXdz3.TabIndex = 6
        Me.txtXdz3.Text = "0"
        Me.txtXdz3.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtXdz3.Value = 0.0R
        Me.txtXdz3.Visible = False
        '
        'lblUMXdz2
        '
        Me.lblUMXdz2.Location = New System.Drawing.Point(192, 78)
        Me.lblUMXdz2.Name = "lblUMXdz2"
        Me.lblUMXdz2.Size = New System.Drawing.Size(32, 24)
        Me.lblUMXdz2.TabIndex = 16
        Me.lblUMXdz2.Text = "°C"
        Me.lblUMXdz2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblUMXdz2.Visible = False
        '
        'txtXdz2
        '
        Me.txtXdz2.BackColor = System.Drawing.Color.Blue
        Me.txtXdz2.Digits = 0
        Me.txtXdz2.ForeColor = System.Drawing.Color.White
        Me.txtXdz2.Location = New System.Drawing.Point(160, 82)
        Me.txtXdz2.Name = "txtXdz2"
        Me.txtXdz2.ReadOnly = True
        Me.txtXdz2.Signed = False
        Me.txtXdz2.Size = New System.Drawing.Size(32, 20)
        Me.txtXdz2.TabIndex = 4
        Me.txtXdz2.Text = "0"
        Me.txtXdz2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtXdz2.Value = 0.0R
        Me.txtXdz2.Visible = False
        '
        'lblUMXdz1
        '
        Me.lblUMXdz1.Location = New System.Drawing.Point(192, 58)
        Me.lblUMXdz1.Name = "lblUMXdz1"
        Me.lblUMXdz1.Size = New System.Drawing.Size(32, 24)
        Me.lblUMXdz1.TabIndex = 14
        Me.lblUMXdz1.Text = "°C"
        Me.lblUMXdz1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblUMXdz1.Visible = False
        '
        'txtXdz1
        '
        Me.txtXdz1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtXdz1.Digits = 0
        Me.txtXdz1.Location = New System.Drawing.Point(160, 62)
        Me.txtXdz1.Name = "txtXdz1"
        Me.txtXdz1.ReadOnly = True
        Me.txtXdz1.Signed = False
        Me.txtXdz1.Size = New System.Drawing.Size(32, 20)
        Me.txtXdz1.TabIndex = 2
        Me.txtXdz1.Text = "0"
        Me.txtXdz1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtXdz1.Value = 0.0R
        Me.txtXdz1.Visible = False
        '
        'lblUMDx4
        '
        Me.lblUMDx4.Location = New System.Drawing.Point(108, 118)
        Me.lblUMDx4.Name = "lblUMDx4"
        Me.lblUMDx4.Size = New System.Drawing.Size(32, 24)
        Me.lblUMDx4.TabIndex = 19
        Me.lblUMDx4.Text = "°C"
        Me.lblUMDx4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblUMDx4.Visible = False
        '
        'txtDx4
        '
        Me.txtDx4.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtDx4.Digits = 0
        Me.txtDx4.Location = New System.Drawing.Point(76, 122)
        Me.txtDx4.Name = "txtDx4"
        Me.txtDx4.ReadOnly = True
        Me.txtDx4.Signed = False
        Me.txtDx4.Size = New System.Drawing.Size(32, 20)
        Me.txtDx4.TabIndex = 7
        Me.txtDx4.Text = "0"
        Me.txtDx4.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtDx4.Value = 0.0R
        Me.txtDx4.Visible = False
        '
        'lblUMDx3
        '
        Me.lblUMDx3.Location = New System.Drawing.Point(108, 98)
        Me.lblUMDx3.Name = "lblUMDx3"
        Me.lblUMDx3.Size = New System.Drawing.Size(32, 24)
        Me.lblUMDx3.TabIndex = 17
        Me.lblUMDx3.Text = "°C"
        Me.lblUMDx3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblUMDx3.Visible = False
        '
        'txtDx3
        '
        Me.txtDx3.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtDx3.Digits = 0
        Me.txtDx3.Location = New System.Drawing.Point(76, 102)
        Me.txtDx3.Name = "txtDx3"
        Me.txtDx3.ReadOnly = True
        Me.txtDx3.Signed = False
        Me.txtDx3.Size = New System.Drawing.Size(32, 20)
        Me.txtDx3.TabIndex = 5
        Me.txtDx3.Text = "0"
        Me.txtDx3.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtDx3.Value = 0.0R
        Me.txtDx3.Visible = False
        '
        'lblUMDx2
        '
        Me.lblUMDx2.Location = New System.Drawing.Point(108, 78)
        Me.lblUMDx2.Name = "lblUMDx2"
        Me.lblUMDx2.Size = New System.Drawing.Size(32, 24)
        Me.lblUMDx2.TabIndex = 15
        Me.lblUMDx2.Text = "°C"
        Me.lblUMDx2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblUMDx2.Visible = False
        '
        'txtDx2
        '
        Me.txtDx2.BackColor = System.Drawing.Color.Blue
        Me.txtDx2.Digits = 0
        Me.txtDx2.ForeColor = System.Drawing.Color.White
        Me.txtDx2.Location = New System.Drawing.Point(76, 82)
        Me.txtDx2.Name = "txtDx2"
        Me.txtDx2.ReadOnly = True
        Me.txtDx2.Signed = False
        Me.txtDx2.Size = New System.Drawing.Size(32, 20)
        Me.txtDx2.TabIndex = 3
        Me.txtDx2.Text = "0"
        Me.txtDx2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtDx2.Value = 0.0R
        Me.txtDx2.Visible = False
        '
        'lblNeutra
        '
        Me.lblNeutra.Location = New System.Drawing.Point(150, 40)
        Me.lblNeutra.Name = "lblNeutra"
        Me.lblNeutra.Size = New System.Drawing.Size(74, 20)
        Me.lblNeutra.TabIndex = 11
        Me.lblNeutra.Text = "Zona neutra"
        Me.lblNeutra.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblUMDx1
        '
        Me.lblUMDx1.Location = New System.Drawing.Point(108, 58)
        Me.lblUMDx1.Name = "lblUMDx1"
        Me.lblUMDx1.Size = New System.Drawing.Size(32, 24)
        Me.lblUMDx1.TabIndex = 13
        Me.lblUMDx1.Text = "°C"
        Me.lblUMDx1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblUMDx1.Visible = False
        '
        'txtDx1
        '
        Me.txtDx1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtDx1.Digits = 0
        Me.txtDx1.Location = New System.Drawing.Point(76, 62)
        Me.txtDx1.Name = "txtDx1"
        Me.txtDx1.ReadOnly = True
        Me.txtDx1.Signed = False
        Me.txtDx1.Size = New System.Drawing.Size(32, 20)
        Me.txtDx1.TabIndex = 1
        Me.txtDx1.Text = "0"
        Me.txtDx1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtDx1.Value = 0.0R
        Me.txtDx1.Visible = False
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(2, 20)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(48, 16)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "Setpoint"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtSetpoint
        '
        Me.txtSetpoint.Digits = 0
        Me.txtSetpoint.Location = New System.Drawing.Point(76, 16)
        Me.txtSetpoint.Name = "txtSetpoint"
        Me.txtSetpoint.ReadOnly = True
        Me.txtSetpoint.Signed = True
        Me.txtSetpoint.Size = New System.Drawing.Size(56, 20)
        Me.txtSetpoint.TabIndex = 0
        Me.txtSetpoint.Text = "0"
        Me.txtSetpoint.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtSetpoint.Value = 0.0R
        '
        'lblUMSetPoint
        '
        Me.lblUMSetPoint.Location = New System.Drawing.Point(132, 16)
        Me.lblUMSetPoint.Name = "lblUMSetPoint"
        Me.lblUMSetPoint.Size = New System.Drawing.Size(40, 20)
        Me.lblUMSetPoint.TabIndex = 12
        Me.lblUMSetPoint.Text = "°C"
        Me.lblUMSetPoint.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'fraAutoman
        '
        Me.fraAutoman.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraAutoman.Controls.Add(Me.lblManStep4)
        Me.fraAutoman.Controls.Add(Me.lblManStep3)
        Me.fraAutoman.Controls.Add(Me.lblManStep2)
        Me.fraAutoman.Controls.Add(Me.lblManStep1)
        Me.fraAutoman.Controls.Add(Me.btnManStatus4)
        Me.fraAutoman.Controls.Add(Me.btnManStatus3)
        Me.fraAutoman.Controls.Add(Me.btnManStatus2)
        Me.fraAutoman.Controls.Add(Me.btnManStatus1)
        Me.fraAutoman.Controls.Add(Me.btnAuto)
        Me.fraAutoman.Controls.Add(Me.btnManual)
        Me.fraAutoman.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.fraAutoman.Location = New System.Drawing.Point(242, 352)
        Me.fraAutoman.Name = "fraAutoman"
        Me.fraAutoman.Size = New System.Drawing.Size(214, 159)
        Me.fraAutoman.TabIndex = 16
        Me.fraAutoman.TabStop = False
        Me.fraAutoman.Text = "Automatico/Manuale"
        '
        'lblManStep4
        '
        Me.lblManStep4.Location = New System.Drawing.Point(32, 88)
        Me.lblManStep4.Name = "lblManStep4"
        Me.lblManStep4.Size = New System.Drawing.Size(136, 16)
        Me.lblManStep4.TabIndex = 9
        Me.lblManStep4.Text = "Stato Manuale Gradino 4"
        Me.lblManStep4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblManStep4.Visible = False
        '
        'lblManStep3
        '
        Me.lblManStep3.Location = New System.Drawing.Point(33, 64)
        Me.lblManStep3.Name = "lblManStep3"
        Me.lblManStep3.Size = New System.Drawing.Size(136, 16)
        Me.lblManStep3.TabIndex = 8
        Me.lblManStep3.Text = "Stato Manuale Gradino 3"
        Me.lblManStep3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblManStep3.Visible = False
        '
        'lblManStep2
        '
        Me.lblManStep2.Location = New System.Drawing.Point(32, 40)
        Me.lblManStep2.Name = "lblManStep2"
        Me.lblManStep2.Size = New System.Drawing.Size(136, 16)
        Me.lblManStep2.TabIndex = 7
        Me.lblManStep2.Text = "Stato Manuale Gradino 2"
        Me.lblManStep2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblManStep2.Visible = False
        '
        'lblManStep1
        '
        Me.lblManStep1.Location = New System.Drawing.Point(32, 16)
        Me.lblManStep1.Name = "lblManStep1"
        Me.lblManStep1.Size = New System.Drawing.Size(136, 16)
        Me.lblManStep1.TabIndex = 6
        Me.lblManStep1.Text = "Stato Manuale Gradino 1"
        Me.lblManStep1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblManStep1.Visible = False
        '
        'btnManStatus4
        '
        Me.btnManStatus4.BackColor = System.Drawing.Color.Silver
        Me.btnManStatus4.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnManStatus4.Location = New System.Drawing.Point(8, 88)
        Me.btnManStatus4.Name = "btnManStatus4"
        Me.btnManStatus4.Size = New System.Drawing.Size(20, 20)
        Me.btnManStatus4.TabIndex = 3
        Me.btnManStatus4.UseVisualStyleBackColor = False
        Me.btnManStatus4.Visible = False
        '
        'btnManStatus3
        '
        Me.btnManStatus3.BackColor = System.Drawing.Color.Silver
        Me.btnManStatus3.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnManStatus3.Location = New System.Drawing.Point(8, 64)
        Me.btnManStatus3.Name = "btnManStatus3"
        Me.btnManStatus3.Size = New System.Drawing.Size(20, 20)
        Me.btnManStatus3.TabIndex = 2
        Me.btnManStatus3.UseVisualStyleBackColor = False
        Me.btnManStatus3.Visible = False
        '
        'btnManStatus2
        '
        Me.btnManStatus2.BackColor = System.Drawing.Color.Silver
        Me.btnManStatus2.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnManStatus2.Location = New System.Drawing.Point(8, 40)
        Me.btnManStatus2.Name = "btnManStatus2"
        Me.btnManStatus2.Size = New System.Drawing.Size(20, 20)
        Me.btnManStatus2.TabIndex = 1
        Me.btnManStatus2.UseVisualStyleBackColor = False
        Me.btnManStatus2.Visible = False
        '
        'btnManStatus1
        '
        Me.btnManStatus1.BackColor = System.Drawing.Color.Silver
        Me.btnManStatus1.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnManStatus1.Location = New System.Drawing.Point(8, 16)
        Me.btnManStatus1.Name = "btnManStatus1"
        Me.btnManStatus1.Size = New System.Drawing.Size(20, 20)
        Me.btnManStatus1.TabIndex = 0
        Me.btnManStatus1.UseVisualStyleBackColor = False
        Me.btnManStatus1.Visible = False
        '
        'btnAuto
        '
        Me.btnAuto.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnAuto.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnAuto.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAuto.ImageIndex = 0
        Me.btnAuto.Location = New System.Drawing.Point(8, 120)
        Me.btnAuto.Name = "btnAuto"
        Me.btnAuto.Size = New System.Drawing.Size(92, 32)
        Me.btnAuto.TabIndex = 5
        Me.btnAuto.Text = "AUTOMATICO"
        Me.btnAuto.Visible = False
        '
        'btnManual
        '
        Me.btnManual.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnManual.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnManual.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnManual.ImageIndex = 1
        Me.btnManual.Location = New System.Drawing.Point(8, 120)
        Me.btnManual.Name = "btnManual"
        Me.btnManual.Size = New System.Drawing.Size(92, 32)
        Me.btnManual.TabIndex = 0
        Me.btnManual.Text = "MANUALE"
        Me.btnManual.Visible = False
        '
        'TxtInput
        '
        Me.TxtInput.BackColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.TxtInput.Digits = 0
        Me.TxtInput.Location = New System.Drawing.Point(78, 294)
        Me.TxtInput.Name = "TxtInput"
        Me.TxtInput.ReadOnly = True
        Me.TxtInput.Signed = False
        Me.TxtInput.Size = New System.Drawing.Size(64, 20)
        Me.TxtInput.TabIndex = 0
        Me.TxtInput.TabStop = False
        Me.TxtInput.Text = "0"
        Me.TxtInput.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.TxtInput.Value = 0.0R
        '
        'txtWorkSetpoint
        '
        Me.txtWorkSetpoint.BackColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.txtWorkSetpoint.Digits = 0
        Me.txtWorkSetpoint.Location = New System.Drawing.Point(348, 296)
        Me.txtWorkSetpoint.Name = "txtWorkSetpoint"
        Me.txtWorkSetpoint.ReadOnly = True
        Me.txtWorkSetpoint.Signed = False
        Me.txtWorkSetpoint.Size = New System.Drawing.Size(64, 20)
        Me.txtWorkSetpoint.TabIndex = 1
        Me.txtWorkSetpoint.TabStop = False
        Me.txtWorkSetpoint.Text = "0"
        Me.txtWorkSetpoint.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtWorkSetpoint.Value = 0.0R
        '
        'tmrPolling
        '
        Me.tmrPolling.Interval = 1000
        '
        'lblUMInput
        '
        Me.lblUMInput.Location = New System.Drawing.Point(144, 294)
        Me.lblUMInput.Name = "lblUMInput"
        Me.lblUMInput.Size = New System.Drawing.Size(32, 20)
        Me.lblUMInput.TabIndex = 17
        Me.lblUMInput.Text = "°C"
        Me.lblUMInput.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblUMWorkSetpoint
        '
        Me.lblUMWorkSetpoint.Location = New System.Drawing.Point(414, 296)
        Me.lblUMWorkSetpoint.Name = "lblUMWorkSetpoint"
        Me.lblUMWorkSetpoint.Size = New System.Drawing.Size(32, 20)
        Me.lblUMWorkSetpoint.TabIndex = 18
        Me.lblUMWorkSetpoint.Text = "°C"
        Me.lblUMWorkSetpoint.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtStatus
        '
        Me.txtStatus.BackColor = System.Drawing.Color.Silver
        Me.txtStatus.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.txtStatus.Location = New System.Drawing.Point(346, 8)
        Me.txtStatus.Name = "txtStatus"
        Me.txtStatus.Size = New System.Drawing.Size(110, 20)
        Me.txtStatus.TabIndex = 6
        Me.txtStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtAuto
        '
        Me.txtAuto.BackColor = System.Drawing.Color.Silver
        Me.txtAuto.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.txtAuto.Location = New System.Drawing.Point(346, 34)
        Me.txtAuto.Name = "txtAuto"
        Me.txtAuto.Size = New System.Drawing.Size(110, 20)
        Me.txtAuto.TabIndex = 7
        Me.txtAuto.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtCompensation
        '
        Me.txtCompensation.BackColor = System.Drawing.Color.Silver
        Me.txtCompensation.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.txtCompensation.Location = New System.Drawing.Point(346, 60)
        Me.txtCompensation.Name = "txtCompensation"
        Me.txtCompensation.Size = New System.Drawing.Size(110, 20)
        Me.txtCompensation.TabIndex = 8
        Me.txtCompensation.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblOut1
        '
        Me.lblOut1.BackColor = System.Drawing.Color.Silver
        Me.lblOut1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblOut1.ForeColor = System.Drawing.Color.White
        Me.lblOut1.Location = New System.Drawing.Point(78, 326)
        Me.lblOut1.Name = "lblOut1"
        Me.lblOut1.Size = New System.Drawing.Size(38, 19)
        Me.lblOut1.TabIndex = 2
        Me.lblOut1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblOut1.Visible = False
        '
        'lblOut2
        '
        Me.lblOut2.BackColor = System.Drawing.Color.Silver
        Me.lblOut2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblOut2.ForeColor = System.Drawing.Color.White
        Me.lblOut2.Location = New System.Drawing.Point(192, 326)
        Me.lblOut2.Name = "lblOut2"
        Me.lblOut2.Size = New System.Drawing.Size(36, 19)
        Me.lblOut2.TabIndex = 3
        Me.lblOut2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblOut2.Visible = False
        '
        'lblOut4
        '
        Me.lblOut4.BackColor = System.Drawing.Color.Silver
        Me.lblOut4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblOut4.ForeColor = System.Drawing.Color.White
        Me.lblOut4.Location = New System.Drawing.Point(416, 326)
        Me.lblOut4.Name = "lblOut4"
        Me.lblOut4.Size = New System.Drawing.Size(40, 19)
        Me.lblOut4.TabIndex = 5
        Me.lblOut4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblOut4.Visible = False
        '
        'lblOut3
        '
        Me.lblOut3.BackColor = System.Drawing.Color.Silver
        Me.lblOut3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblOut3.ForeColor = System.Drawing.Color.White
        Me.lblOut3.Location = New System.Drawing.Point(302, 326)
        Me.lblOut3.Name = "lblOut3"
        Me.lblOut3.Size = New System.Drawing.Size(40, 19)
        Me.lblOut3.TabIndex = 4
        Me.lblOut3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblOut3.Visible = False
        '
        'lblOutStep1
        '
        Me.lblOutStep1.BackColor = System.Drawing.Color.Black
        Me.lblOutStep1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblOutStep1.ForeColor = System.Drawing.Color.Yellow
        Me.lblOutStep1.Location = New System.Drawing.Point(10, 326)
        Me.lblOutStep1.Name = "lblOutStep1"
        Me.lblOutStep1.Size = New System.Drawing.Size(66, 18)
        Me.lblOutStep1.TabIndex = 26
        Me.lblOutStep1.Text = "Out Grad. 1"
        Me.lblOutStep1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblOutStep1.Visible = False
        '
        'lblOutStep2
        '
        Me.lblOutStep2.BackColor = System.Drawing.Color.Black
        Me.lblOutStep2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblOutStep2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblOutStep2.Location = New System.Drawing.Point(124, 326)
        Me.lblOutStep2.Name = "lblOutStep2"
        Me.lblOutStep2.Size = New System.Drawing.Size(66, 18)
        Me.lblOutStep2.TabIndex = 27
        Me.lblOutStep2.Text = "Out Grad. 2"
        Me.lblOutStep2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblOutStep2.Visible = False
        '
        'lblOutStep3
        '
        Me.lblOutStep3.BackColor = System.Drawing.Color.Black
        Me.lblOutStep3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblOutStep3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.lblOutStep3.Location = New System.Drawing.Point(234, 326)
        Me.lblOutStep3.Name = "lblOutStep3"
        Me.lblOutStep3.Size = New System.Drawing.Size(66, 18)
        Me.lblOutStep3.TabIndex = 28
        Me.lblOutStep3.Text = "Out Grad. 3"
        Me.lblOutStep3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblOutStep3.Visible = False
        '
        'lblOutStep4
        '
        Me.lblOutStep4.BackColor = System.Drawing.Color.Black
        Me.lblOutStep4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblOutStep4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.lblOutStep4.Location = New System.Drawing.Point(348, 326)
        Me.lblOutStep4.Name = "lblOutStep4"
        Me.lblOutStep4.Size = New System.Drawing.Size(66, 18)
        Me.lblOutStep4.TabIndex = 29
        Me.lblOutStep4.Text = "Out Grad. 4"
        Me.lblOutStep4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblOutStep4.Visible = False
        '
        'UIRunTimeRegOnOffIconProperties
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(462, 561)
        Me.Controls.Add(Me.lblOutStep4)
        Me.Controls.Add(Me.lblOutStep3)
        Me.Controls.Add(Me.lblOutStep2)
        Me.Controls.Add(Me.lblOutStep1)
        Me.Controls.Add(Me.txtCompensation)
        Me.Controls.Add(Me.txtAuto)
        Me.Controls.Add(Me.txtStatus)
        Me.Controls.Add(Me.lblUMWorkSetpoint)
        Me.Controls.Add(Me.lblUMInput)
        Me.Controls.Add(Me.txtWorkSetpoint)
        Me.Controls.Add(Me.TxtInput)
        Me.Controls.Add(Me.fraAutoman)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.picFdt)
        Me.Controls.Add(Me.lblOut1)
        Me.Controls.Add(Me.lblOut2)
        Me.Controls.Add(Me.lblOut4)
        Me.Controls.Add(Me.lblOut3)
        Me.Name = "UIRunTimeRegOnOffIconProperties"
        Me.Controls.SetChildIndex(Me.panButtons, 0)
        Me.Controls.SetChildIndex(Me.lblOut3, 0)
        Me.Controls.SetChildIndex(Me.lblOut4, 0)
        Me.Controls.SetChildIndex(Me.lblOut2, 0)
        Me.Controls.SetChildIndex(Me.lblOut1, 0)
        Me.Controls.SetChildIndex(Me.picFdt, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.Label4, 0)
        Me.Controls.SetChildIndex(Me.GroupBox1, 0)
        Me.Controls.SetChildIndex(Me.fraAutoman, 0)
        Me.Controls.SetChildIndex(Me.TxtInput, 0)
        Me.Controls.SetChildIndex(Me.txtWorkSetpoint, 0)
        Me.Controls.SetChildIndex(Me.lblUMInput, 0)
        Me.Controls.SetChildIndex(Me.lblUMWorkSetpoint, 0)
        Me.Controls.SetChildIndex(Me.txtStatus, 0)
        Me.Controls.SetChildIndex(Me.txtAuto, 0)
        Me.Controls.SetChildIndex(Me.txtCompensation, 0)
        Me.Controls.SetChildIndex(Me.lblOutStep1, 0)
        Me.Controls.SetChildIndex(Me.lblOutStep2, 0)
        Me.Controls.SetChildIndex(Me.lblOutStep3, 0)
        Me.Controls.SetChildIndex(Me.lblOutStep4, 0)
        Me.panButtons.ResumeLayout(False)
        CType(Me.picFdt, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.fraAutoman.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
