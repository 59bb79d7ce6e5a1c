Namespace IO.UserInterfaces
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UIDevicesProperties
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnApply As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Protected WithEvents chkModem As System.Windows.Forms.CheckBox
    Protected WithEvents txtModemString As System.Windows.Forms.TextBox
    Protected WithEvents txtName As CalvoRix.Lib.CalvoRixTextBox
    Protected WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents txtReceiveTimeout As CalvoRix.Lib.CalvoRixDigitalNumber
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Public WithEvents txtReceiveDelayTimeout As CalvoRix.Lib.CalvoRixDigitalNumber
    Public WithEvents txtSendDelayTimeout As CalvoRix.Lib.CalvoRixDigitalNumber
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnApply = New System.Windows.Forms.Button
        Me.chkModem = New System.Windows.Forms.CheckBox
        Me.txtModemString = New System.Windows.Forms.TextBox
        Me.txtName = New CalvoRix.Lib.CalvoRixTextBox
        Me.lblName = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtReceiveTimeout = New CalvoRix.Lib.CalvoRixDigitalNumber
        Me.txtReceiveDelayTimeout = New CalvoRix.Lib.CalvoRixDigitalNumber
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtSendDelayTimeout = New CalvoRix.Lib.CalvoRixDigitalNumber
        Me.Label3 = New System.Windows.Forms.Label
        Me.btnKeyboard = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancel.Location = New System.Drawing.Point(94, 339)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(76, 32)
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "Annulla"
        '
        'btnApply
        '
        Me.btnApply.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnApply.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnApply.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnApply.Location = New System.Drawing.Point(10, 339)
        Me.btnApply.Name = "btnApply"
        Me.btnApply.Size = New System.Drawing.Size(76, 32)
        Me.btnApply.TabIndex = 3
        Me.btnApply.Text = "Applica"
        '
        'chkModem
        '
        Me.chkModem.Location = New System.Drawing.Point(8, 40)
        Me.chkModem.Name = "chkModem"
        Me.chkModem.Size = New System.Drawing.Size(100, 16)
        Me.chkModem.TabIndex = 18
        Me.chkModem.Text = "Modem"
        '
        'txtModemString
        '
        Me.txtModemString.Enabled = False
        Me.txtModemString.Location = New System.Drawing.Point(80, 36)
        Me.txtModemString.MaxLength = 100
        Me.txtModemString.Name = "txtModemString"
        Me.txtModemString.Size = New System.Drawing.Size(312, 20)
        Me.txtModemString.TabIndex = 19
        Me.txtModemString.Text = "AT+MS=V32,1,9600,9600,9600,9600"
        '
        'txtName
        '
        Me.txtName.Filter = CalvoRix.Lib.CalvoRixTextBox.AcceptFilter.DigitAndNumber
        Me.txtName.Format = ""
        Me.txtName.Location = New System.Drawing.Point(80, 8)
        Me.txtName.MaxLength = 20
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(312, 20)
        Me.txtName.TabIndex = 20
        Me.txtName.UM = ""
        '
        'lblName
        '
        Me.lblName.Location = New System.Drawing.Point(8, 12)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(116, 16)
        Me.lblName.TabIndex = 21
        Me.lblName.Text = "Nome"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(4, 68)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(320, 16)
        Me.Label1.TabIndex = 30
        Me.Label1.Text = "Ritardo dall'ultimo carattere ricevuto sulla porta  (ms)"
        '
        'txtReceiveTimeout
        '
        Me.txtReceiveTimeout.Digits = 0
        Me.txtReceiveTimeout.Location = New System.Drawing.Point(332, 64)
        Me.txtReceiveTimeout.Name = "txtReceiveTimeout"
        Me.txtReceiveTimeout.Signed = False
        Me.txtReceiveTimeout.Size = New System.Drawing.Size(60, 20)
        Me.txtReceiveTimeout.TabIndex = 31
        Me.txtReceiveTimeout.Text = "500"
        Me.txtReceiveTimeout.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtReceiveTimeout.Value = 500
        '
        'txtReceiveDelayTimeout
        '
        Me.txtReceiveDelayTimeout.Digits = 0
        Me.txtReceiveDelayTimeout.Location = New System.Drawing.Point(332, 88)
        Me.txtReceiveDelayTimeout.Name = "txtReceiveDelayTimeout"
        Me.txtReceiveDelayTimeout.Signed = False
        Me.txtReceiveDelayTimeout.Size = New System.Drawing.Size(60, 20)
        Me.txtReceiveDelayTimeout.TabIndex = 33
        Me.txtReceiveDelayTimeout.Text = "500"
        Me.txtReceiveDelayTimeout.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtReceiveDelayTimeout.Value = 500
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(4, 92)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(344, 16)
        Me.Label2.TabIndex = 32
        Me.Label2.Text = "Ritardo prima di iniziare la lettura sulla porta (ms)"
        '
        'txtSendDelayTimeout
        '
        Me.txtSendDelayTimeout.Digits = 0
        Me.txtSendDelayTimeout.Location = New System.Drawing.Point(332, 112)
        Me.txtSendDelayTimeout.Name = "txtSendDelayTimeout"
        Me.txtSendDelayTimeout.Signed = False
        Me.txtSendDelayTimeout.Size = New System.Drawing.Size(60, 20)
        Me.txtSendDelayTimeout.TabIndex = 35
        Me.txtSendDelayTimeout.Text = "500"
        Me.txtSendDelayTimeout.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtSendDelayTimeout.Value = 500
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(4, 116)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(344, 16)
        Me.Label3.TabIndex = 34
        Me.Label3.Text = "Ritardo dopo la scrittura di un dato sulla porta (ms)"
        '
        'btnKeyboard
        '
        Me.btnKeyboard.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnKeyboard.Image = My.Resources.Resources.tastiera2
        Me.btnKeyboard.Location = New System.Drawing.Point(348, 339)
        Me.btnKeyboard.Name = "btnKeyboard"
        Me.btnKeyboard.Size = New System.Drawing.Size(38, 32)
        Me.btnKeyboard.TabIndex = 36
        Me.btnKeyboard.UseVisualStyleBackColor = True
        '
        'UIDevicesProperties
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(398, 375)
        Me.Controls.Add(Me.btnKeyboard)
        Me.Controls.Add(Me.txtSendDelayTimeout)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtReceiveDelayTimeout)
        Me.Controls.Add(Me.txtReceiveTimeout)
        Me.Controls.Add(Me.txtName)
        Me.Controls.Add(Me.txtModemString)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblName)
        Me.Controls.Add(Me.chkModem)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnApply)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "UIDevicesProperties"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Proprietà Dispositivo di Comunicazione"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected WithEvents btnKeyboard As System.Windows.Forms.Button

End Class
End Namespace
