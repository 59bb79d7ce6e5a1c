Namespace Client.UserInterfaces
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UIRunTimeCompensatorIconProperties
    Inherits CalvoRix.Client.UserInterfaces.UIRunTimeIconProperties

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents pic As System.Windows.Forms.PictureBox
    Friend WithEvents TxtInput As CalvoRix.Lib.CalvoRixDigitalNumber
    Friend WithEvents lblUMOutput As System.Windows.Forms.Label
    Friend WithEvents lblUMInput As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lblUMDeltaSX As System.Windows.Forms.Label
    Friend WithEvents txtDeltaSX As CalvoRix.Lib.CalvoRixDigitalNumber
    Friend WithEvents lblDeltaSX As System.Windows.Forms.Label
    Friend WithEvents txtA As CalvoRix.Lib.CalvoRixDigitalNumber
    Friend WithEvents lblUMDeltaDX As System.Windows.Forms.Label
    Friend WithEvents lblUMBiasPoint As System.Windows.Forms.Label
    Friend WithEvents txtDeltaDX As CalvoRix.Lib.CalvoRixDigitalNumber
    Friend WithEvents lblDeltaDX As System.Windows.Forms.Label
    Friend WithEvents lblA As System.Windows.Forms.Label
    Friend WithEvents lblBasePoint As System.Windows.Forms.Label
    Friend WithEvents txtBasePoint As CalvoRix.Lib.CalvoRixDigitalNumber
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tmrPolling As System.Windows.Forms.Timer
    Friend WithEvents lblUMA As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtOutput As CalvoRix.Lib.CalvoRixDigitalNumber

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UIRunTimeCompensatorIconProperties))
        Me.pic = New System.Windows.Forms.PictureBox
        Me.TxtInput = New CalvoRix.Lib.CalvoRixDigitalNumber
        Me.lblUMOutput = New System.Windows.Forms.Label
        Me.lblUMInput = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.lblUMDeltaSX = New System.Windows.Forms.Label
        Me.txtDeltaSX = New CalvoRix.Lib.CalvoRixDigitalNumber
        Me.lblDeltaSX = New System.Windows.Forms.Label
        Me.txtA = New CalvoRix.Lib.CalvoRixDigitalNumber
        Me.lblUMDeltaDX = New System.Windows.Forms.Label
        Me.lblUMBiasPoint = New System.Windows.Forms.Label
        Me.txtDeltaDX = New CalvoRix.Lib.CalvoRixDigitalNumber
        Me.lblDeltaDX = New System.Windows.Forms.Label
        Me.lblA = New System.Windows.Forms.Label
        Me.lblBasePoint = New System.Windows.Forms.Label
        Me.txtBasePoint = New CalvoRix.Lib.CalvoRixDigitalNumber
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.tmrPolling = New System.Windows.Forms.Timer(Me.components)
        Me.txtOutput = New CalvoRix.Lib.CalvoRixDigitalNumber
        Me.panButtons.SuspendLayout()
        CType(Me.pic, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnKeyboard
        '
        Me.btnKeyboard.Location = New System.Drawing.Point(395, 7)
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
        Me.btnGraph.Location = New System.Drawing.Point(306, 7)
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(4, 7)
        '
        'btnWrite
        '
        Me.btnWrite.Location = New System.Drawing.Point(75, 6)
        '
        'btnExit
        '
        Me.btnExit.Location = New System.Drawing.Point(4, 6)
        '
        'btnModify
        '
        Me.btnModify.Location = New System.Drawing.Point(75, 7)
        '
        'btnReset
        '
        Me.btnReset.Location = New System.Drawing.Point(147, 6)
        '
        'btnDetails
        '
        Me.btnDetails.Location = New System.Drawing.Point(350, 7)
        '
        'panButtons
        '
        Me.panButtons.Location = New System.Drawing.Point(0, 386)
        Me.panButtons.Size = New System.Drawing.Size(441, 45)
        '
        'pic
        '
        Me.pic.BackColor = System.Drawing.Color.Lavender
        Me.pic.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pic.Location = New System.Drawing.Point(8, 84)
        Me.pic.Name = "pic"
        Me.pic.Size = New System.Drawing.Size(424, 212)
        Me.pic.TabIndex = 5
        Me.pic.TabStop = False
        '
        'TxtInput
        '
        Me.TxtInput.BackColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.TxtInput.Digits = 0
        Me.TxtInput.Location = New System.Drawing.Point(56, 308)
        Me.TxtInput.Name = "TxtInput"
        Me.TxtInput.ReadOnly = True
        Me.TxtInput.Signed = True
        Me.TxtInput.Size = New System.Drawing.Size(56, 20)
        Me.TxtInput.TabIndex = 15
        Me.TxtInput.TabStop = False
        Me.TxtInput.Text = "0"
        Me.TxtInput.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.TxtInput.Value = 0
        '
        'lblUMOutput
        '
        Me.lblUMOutput.Location = New System.Drawing.Point(112, 332)
        Me.lblUMOutput.Name = "lblUMOutput"
        Me.lblUMOutput.Size = New System.Drawing.Size(32, 20)
        Me.lblUMOutput.TabIndex = 20
        Me.lblUMOutput.Text = "%"
        Me.lblUMOutput.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblUMInput
        '
        Me.lblUMInput.Location = New System.Drawing.Point(112, 308)
        Me.lblUMInput.Name = "lblUMInput"
        Me.lblUMInput.Size = New System.Drawing.Size(32, 20)
        Me.lblUMInput.TabIndex = 19
        Me.lblUMInput.Text = "°C"
        Me.lblUMInput.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.lblUMDeltaSX)
        Me.GroupBox1.Controls.Add(Me.txtDeltaSX)
        Me.GroupBox1.Controls.Add(Me.lblDeltaSX)
        Me.GroupBox1.Controls.Add(Me.txtA)
        Me.GroupBox1.Controls.Add(Me.lblUMDeltaDX)
        Me.GroupBox1.Controls.Add(Me.lblUMBiasPoint)
        Me.GroupBox1.Controls.Add(Me.txtDeltaDX)
        Me.GroupBox1.Controls.Add(Me.lblDeltaDX)
        Me.GroupBox1.Controls.Add(Me.lblA)
        Me.GroupBox1.Controls.Add(Me.lblBasePoint)
        Me.GroupBox1.Controls.Add(Me.txtBasePoint)
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox1.Location = New System.Drawing.Point(152, 304)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(280, 72)
        Me.GroupBox1.TabIndex = 14
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Parametri"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(128, 45)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(24, 20)
        Me.Label3.TabIndex = 27
        Me.Label3.Text = "%"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblUMDeltaSX
        '
        Me.lblUMDeltaSX.Location = New System.Drawing.Point(240, 44)
        Me.lblUMDeltaSX.Name = "lblUMDeltaSX"
        Me.lblUMDeltaSX.Size = New System.Drawing.Size(32, 20)
        Me.lblUMDeltaSX.TabIndex = 26
        Me.lblUMDeltaSX.Text = "°C"
        Me.lblUMDeltaSX.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtDeltaSX
        '
        Me.txtDeltaSX.Digits = 0
        Me.txtDeltaSX.Location = New System.Drawing.Point(188, 44)
        Me.txtDeltaSX.Name = "txtDeltaSX"
        Me.txtDeltaSX.ReadOnly = True
        Me.txtDeltaSX.Signed = False
        Me.txtDeltaSX.Size = New System.Drawing.Size(52, 20)
        Me.txtDeltaSX.TabIndex = 24
        Me.txtDeltaSX.Text = "0"
        Me.txtDeltaSX.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtDeltaSX.Value = 0
        '
        'lblDeltaSX
        '
        Me.lblDeltaSX.Font = New System.Drawing.Font("Symbol", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.lblDeltaSX.Location = New System.Drawing.Point(164, 44)
        Me.lblDeltaSX.Name = "lblDeltaSX"
        Me.lblDeltaSX.Size = New System.Drawing.Size(20, 16)
        Me.lblDeltaSX.TabIndex = 25
        Me.lblDeltaSX.Text = "D-"
        Me.lblDeltaSX.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtA
        '
        Me.txtA.Digits = 1
        Me.txtA.Location = New System.Drawing.Point(72, 44)
        Me.txtA.Name = "txtA"
        Me.txtA.ReadOnly = True
        Me.txtA.Signed = True
        Me.txtA.Size = New System.Drawing.Size(52, 20)
        Me.txtA.TabIndex = 2
        Me.txtA.Text = "0.0"
        Me.txtA.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtA.Value = 0
        '
        'lblUMDeltaDX
        '
        Me.lblUMDeltaDX.Location = New System.Drawing.Point(240, 20)
        Me.lblUMDeltaDX.Name = "lblUMDeltaDX"
        Me.lblUMDeltaDX.Size = New System.Drawing.Size(32, 20)
        Me.lblUMDeltaDX.TabIndex = 19
        Me.lblUMDeltaDX.Text = "°C"
        Me.lblUMDeltaDX.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblUMBiasPoint
        '
        Me.lblUMBiasPoint.Location = New System.Drawing.Point(128, 20)
        Me.lblUMBiasPoint.Name = "lblUMBiasPoint"
        Me.lblUMBiasPoint.Size = New System.Drawing.Size(32, 20)
        Me.lblUMBiasPoint.TabIndex = 12
        Me.lblUMBiasPoint.Text = "°C"
        Me.lblUMBiasPoint.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtDeltaDX
        '
        Me.txtDeltaDX.Digits = 0
        Me.txtDeltaDX.Location = New System.Drawing.Point(188, 20)
        Me.txtDeltaDX.Name = "txtDeltaDX"
        Me.txtDeltaDX.ReadOnly = True
        Me.txtDeltaDX.Signed = False
        Me.txtDeltaDX.Size = New System.Drawing.Size(52, 20)
        Me.txtDeltaDX.TabIndex = 1
        Me.txtDeltaDX.Text = "0"
        Me.txtDeltaDX.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtDeltaDX.Value = 0
        '
        'lblDeltaDX
        '
        Me.lblDeltaDX.Font = New System.Drawing.Font("Symbol", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.lblDeltaDX.Location = New System.Drawing.Point(164, 20)
        Me.lblDeltaDX.Name = "lblDeltaDX"
        Me.lblDeltaDX.Size = New System.Drawing.Size(20, 16)
        Me.lblDeltaDX.TabIndex = 15
        Me.lblDeltaDX.Text = "D+"
        Me.lblDeltaDX.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblA
        '
        Me.lblA.Location = New System.Drawing.Point(4, 44)
        Me.lblA.Name = "lblA"
        Me.lblA.Size = New System.Drawing.Size(84, 16)
        Me.lblA.TabIndex = 9
        Me.lblA.Text = "Autorità"
        Me.lblA.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblBasePoint
        '
        Me.lblBasePoint.Location = New System.Drawing.Point(4, 20)
        Me.lblBasePoint.Name = "lblBasePoint"
        Me.lblBasePoint.Size = New System.Drawing.Size(64, 16)
        Me.lblBasePoint.TabIndex = 8
        Me.lblBasePoint.Text = "Punto Base"
        Me.lblBasePoint.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtBasePoint
        '
        Me.txtBasePoint.Digits = 0
        Me.txtBasePoint.Location = New System.Drawing.Point(72, 20)
        Me.txtBasePoint.Name = "txtBasePoint"
        Me.txtBasePoint.ReadOnly = True
        Me.txtBasePoint.Signed = True
        Me.txtBasePoint.Size = New System.Drawing.Size(52, 20)
        Me.txtBasePoint.TabIndex = 0
        Me.txtBasePoint.Text = "0"
        Me.txtBasePoint.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtBasePoint.Value = 0
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 336)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(44, 16)
        Me.Label2.TabIndex = 18
        Me.Label2.Text = "Uscita"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 308)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(64, 20)
        Me.Label1.TabIndex = 17
        Me.Label1.Text = "Ingresso"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tmrPolling
        '
        Me.tmrPolling.Interval = 300
        '
        'txtOutput
        '
        Me.txtOutput.BackColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.txtOutput.Digits = 0
        Me.txtOutput.Location = New System.Drawing.Point(56, 332)
        Me.txtOutput.Name = "txtOutput"
        Me.txtOutput.ReadOnly = True
        Me.txtOutput.Signed = True
        Me.txtOutput.Size = New System.Drawing.Size(56, 20)
        Me.txtOutput.TabIndex = 21
        Me.txtOutput.TabStop = False
        Me.txtOutput.Text = "0"
        Me.txtOutput.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtOutput.Value = 0
        '
        'UIRunTimeCompensatorIconProperties
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(441, 431)
        Me.Controls.Add(Me.txtOutput)
        Me.Controls.Add(Me.TxtInput)
        Me.Controls.Add(Me.lblUMOutput)
        Me.Controls.Add(Me.lblUMInput)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.pic)
        Me.Name = "UIRunTimeCompensatorIconProperties"
        Me.Controls.SetChildIndex(Me.panButtons, 0)
        Me.Controls.SetChildIndex(Me.pic, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.GroupBox1, 0)
        Me.Controls.SetChildIndex(Me.lblUMInput, 0)
        Me.Controls.SetChildIndex(Me.lblUMOutput, 0)
        Me.Controls.SetChildIndex(Me.TxtInput, 0)
        Me.Controls.SetChildIndex(Me.txtOutput, 0)
        Me.panButtons.ResumeLayout(False)
        CType(Me.pic, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
