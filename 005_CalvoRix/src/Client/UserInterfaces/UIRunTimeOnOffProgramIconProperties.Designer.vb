Namespace Client.UserInterfaces
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class UIRunTimeOnOffProgramIconProperties
    Inherits CalvoRix.Client.UserInterfaces.UIRunTimeIconProperties

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents WeekProgram As CalvoRix.Lib.WeekProgram
    Friend WithEvents rdbAuto As System.Windows.Forms.RadioButton
    Friend WithEvents rdbMan As System.Windows.Forms.RadioButton
    Friend WithEvents chkOutput As System.Windows.Forms.CheckBox
    Friend WithEvents SpecialDays As CalvoRix.Lib.YearDays
    Friend WithEvents imlExtended As System.Windows.Forms.ImageList
    Friend WithEvents btnRead As System.Windows.Forms.Button
    Friend WithEvents panOutput As System.Windows.Forms.Panel
    Friend WithEvents lblOutput As System.Windows.Forms.Label
    Friend WithEvents panData As System.Windows.Forms.Panel
    Friend WithEvents tmr As System.Windows.Forms.Timer
    Friend WithEvents lblAutoMan As System.Windows.Forms.Label
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents tltExtended As System.Windows.Forms.ToolTip

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UIRunTimeOnOffProgramIconProperties))
        Me.WeekProgram = New CalvoRix.Lib.WeekProgram
        Me.SpecialDays = New CalvoRix.Lib.YearDays
        Me.rdbMan = New System.Windows.Forms.RadioButton
        Me.rdbAuto = New System.Windows.Forms.RadioButton
        Me.panOutput = New System.Windows.Forms.Panel
        Me.lblOutput = New System.Windows.Forms.Label
        Me.chkOutput = New System.Windows.Forms.CheckBox
        Me.tltExtended = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnRead = New System.Windows.Forms.Button
        Me.imlExtended = New System.Windows.Forms.ImageList(Me.components)
        Me.panData = New System.Windows.Forms.Panel
        Me.tmr = New System.Windows.Forms.Timer(Me.components)
        Me.lblAutoMan = New System.Windows.Forms.Label
        Me.lblStatus = New System.Windows.Forms.Label
        Me.panButtons.SuspendLayout()
        Me.panOutput.SuspendLayout()
        Me.panData.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnKeyboard
        '
        Me.btnKeyboard.Location = New System.Drawing.Point(496, 8)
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
        Me.btnGraph.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnGraph.Location = New System.Drawing.Point(1058, 15)
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(4, 8)
        '
        'btnWrite
        '
        Me.btnWrite.Location = New System.Drawing.Point(77, 8)
        '
        'btnExit
        '
        Me.btnExit.Location = New System.Drawing.Point(4, 8)
        '
        'btnModify
        '
        Me.btnModify.Location = New System.Drawing.Point(78, 8)
        '
        'btnReset
        '
        Me.btnReset.Image = CType(resources.GetObject("btnReset.Image"), System.Drawing.Image)
        Me.btnReset.Location = New System.Drawing.Point(150, 8)
        '
        'btnDetails
        '
        Me.btnDetails.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDetails.Location = New System.Drawing.Point(1093, 15)
        '
        'panButtons
        '
        Me.panButtons.Location = New System.Drawing.Point(0, 277)
        Me.panButtons.Size = New System.Drawing.Size(539, 46)
        '
        'WeekProgram
        '
        Me.WeekProgram.Bands = CType(resources.GetObject("WeekProgram.Bands"), System.Collections.ArrayList)
        Me.WeekProgram.Days = 0
        Me.WeekProgram.Enabled = False
        Me.WeekProgram.Location = New System.Drawing.Point(0, 2)
        Me.WeekProgram.Name = "WeekProgram"
        Me.WeekProgram.Readonly = False
        Me.WeekProgram.Size = New System.Drawing.Size(395, 186)
        Me.WeekProgram.TabIndex = 0
        Me.WeekProgram.TabStop = False
        Me.WeekProgram.VisibleBands = 3
        '
        'SpecialDays
        '
        Me.SpecialDays.Days = Nothing
        Me.SpecialDays.Days1 = Nothing
        Me.SpecialDays.Location = New System.Drawing.Point(399, 4)
        Me.SpecialDays.Name = "SpecialDays"
        Me.SpecialDays.Readonly = False
        Me.SpecialDays.Size = New System.Drawing.Size(145, 186)
        Me.SpecialDays.TabIndex = 5
        Me.SpecialDays.TabStop = False
        '
        'rdbMan
        '
        Me.rdbMan.Appearance = System.Windows.Forms.Appearance.Button
        Me.rdbMan.Location = New System.Drawing.Point(96, 0)
        Me.rdbMan.Name = "rdbMan"
        Me.rdbMan.Size = New System.Drawing.Size(22, 17)
        Me.rdbMan.TabIndex = 1
        Me.rdbMan.Text = "M"
        Me.rdbMan.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.tltExtended.SetToolTip(Me.rdbMan, "Manuale")
        '
        'rdbAuto
        '
        Me.rdbAuto.Appearance = System.Windows.Forms.Appearance.Button
        Me.rdbAuto.Checked = True
        Me.rdbAuto.Location = New System.Drawing.Point(74, 0)
        Me.rdbAuto.Name = "rdbAuto"
        Me.rdbAuto.Size = New System.Drawing.Size(22, 17)
        Me.rdbAuto.TabIndex = 0
        Me.rdbAuto.TabStop = True
        Me.rdbAuto.Text = "A"
        Me.rdbAuto.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.tltExtended.SetToolTip(Me.rdbAuto, "Automatico")
        '
        'panOutput
        '
        Me.panOutput.BackColor = System.Drawing.SystemColors.Control
        Me.panOutput.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panOutput.Controls.Add(Me.lblOutput)
        Me.panOutput.Controls.Add(Me.rdbAuto)
        Me.panOutput.Controls.Add(Me.rdbMan)
        Me.panOutput.Enabled = False
        Me.panOutput.Location = New System.Drawing.Point(2, 166)
        Me.panOutput.Name = "panOutput"
        Me.panOutput.Size = New System.Drawing.Size(120, 18)
        Me.panOutput.TabIndex = 10
        '
        'lblOutput
        '
        Me.lblOutput.Location = New System.Drawing.Point(0, 2)
        Me.lblOutput.Name = "lblOutput"
        Me.lblOutput.Size = New System.Drawing.Size(32, 16)
        Me.lblOutput.TabIndex = 9
        Me.lblOutput.Text = "OUT"
        '
        'chkOutput
        '
        Me.chkOutput.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkOutput.BackColor = System.Drawing.Color.Gray
        Me.chkOutput.Checked = True
        Me.chkOutput.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkOutput.Location = New System.Drawing.Point(36, 246)
        Me.chkOutput.Name = "chkOutput"
        Me.chkOutput.Size = New System.Drawing.Size(42, 18)
        Me.chkOutput.TabIndex = 8
        Me.chkOutput.Text = "OFF"
        Me.chkOutput.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.tltExtended.SetToolTip(Me.chkOutput, "Stato del Programma")
        Me.chkOutput.UseVisualStyleBackColor = False
        Me.chkOutput.Visible = False
        '
        'btnRead
        '
        Me.btnRead.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnRead.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnRead.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnRead.Location = New System.Drawing.Point(365, 39)
        Me.btnRead.Name = "btnRead"
        Me.btnRead.Size = New System.Drawing.Size(66, 32)
        Me.btnRead.TabIndex = 11
        Me.btnRead.Text = "Aggiorna"
        Me.tltExtended.SetToolTip(Me.btnRead, "Aggiorna i dati del programma on off dal dispositivo sul campo")
        '
        'imlExtended
        '
        Global.CalvoRix.Utility.BlankImages.Fill(Me.imlExtended)
        Me.imlExtended.TransparentColor = System.Drawing.Color.Purple
        Me.imlExtended.Images.SetKeyName(0, "")
        '
        'panData
        '
        Me.panData.Controls.Add(Me.panOutput)
        Me.panData.Controls.Add(Me.SpecialDays)
        Me.panData.Controls.Add(Me.WeekProgram)
        Me.panData.Location = New System.Drawing.Point(1, 80)
        Me.panData.Name = "panData"
        Me.panData.Size = New System.Drawing.Size(533, 191)
        Me.panData.TabIndex = 12
        '
        'tmr
        '
        Me.tmr.Interval = 300
        '
        'lblAutoMan
        '
        Me.lblAutoMan.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblAutoMan.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblAutoMan.Location = New System.Drawing.Point(77, 246)
        Me.lblAutoMan.Name = "lblAutoMan"
        Me.lblAutoMan.Size = New System.Drawing.Size(46, 18)
        Me.lblAutoMan.TabIndex = 10
        Me.lblAutoMan.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblStatus
        '
        Me.lblStatus.BackColor = System.Drawing.Color.Gray
        Me.lblStatus.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblStatus.Location = New System.Drawing.Point(36, 246)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(42, 18)
        Me.lblStatus.TabIndex = 13
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'UIRunTimeOnOffProgramIconProperties
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(539, 323)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.chkOutput)
        Me.Controls.Add(Me.lblAutoMan)
        Me.Controls.Add(Me.btnRead)
        Me.Controls.Add(Me.panData)
        Me.Name = "UIRunTimeOnOffProgramIconProperties"
        Me.Text = "Programma Annuale"
        Me.Controls.SetChildIndex(Me.panData, 0)
        Me.Controls.SetChildIndex(Me.btnRead, 0)
        Me.Controls.SetChildIndex(Me.lblAutoMan, 0)
        Me.Controls.SetChildIndex(Me.chkOutput, 0)
        Me.Controls.SetChildIndex(Me.lblStatus, 0)
        Me.Controls.SetChildIndex(Me.panButtons, 0)
        Me.panButtons.ResumeLayout(False)
        Me.panOutput.ResumeLayout(False)
        Me.panData.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
