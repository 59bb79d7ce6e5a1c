Namespace Client.UserInterfaces
Partial Class UIClientConfiguration
    Inherits System.Windows.Forms.Form

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents btnApply As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents txtDataServerPath As CalvoRix.Lib.CalvoRixTextBox
    Friend WithEvents txtIOServerPath As CalvoRix.Lib.CalvoRixTextBox
    Friend WithEvents txtIOServerIP As CalvoRix.Lib.CalvoRixTextBox
    Friend WithEvents txtIOServerListenPort As CalvoRix.Lib.CalvoRixDigitalNumber
    Friend WithEvents txtAlarmServerPath As CalvoRix.Lib.CalvoRixTextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Hlp As System.Windows.Forms.HelpProvider
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents tabIOServer As System.Windows.Forms.TabPage
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents lblLoad As System.Windows.Forms.Label
    Friend WithEvents txtStartup As System.Windows.Forms.TextBox
    Friend WithEvents btnBrowseIOServerPath As System.Windows.Forms.Button
    Friend WithEvents btnBrowseDataServerPath As System.Windows.Forms.Button
    Protected WithEvents btnKeyboard As System.Windows.Forms.Button
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents chkLoginRequest As System.Windows.Forms.CheckBox
    Friend WithEvents txtNetPassword As CalvoRix.Lib.CalvoRixTextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents btnBrowseAlarmServerPath As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.btnApply = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Hlp = New System.Windows.Forms.HelpProvider()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.tabIOServer = New System.Windows.Forms.TabPage()
        Me.btnBrowseIOServerPath = New System.Windows.Forms.Button()
        Me.txtIOServerListenPort = New CalvoRix.Lib.CalvoRixDigitalNumber()
        Me.txtIOServerIP = New CalvoRix.Lib.CalvoRixTextBox()
        Me.txtIOServerPath = New CalvoRix.Lib.CalvoRixTextBox()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.btnBrowseDataServerPath = New System.Windows.Forms.Button()
        Me.txtDataServerPath = New CalvoRix.Lib.CalvoRixTextBox()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.txtAlarmServerPath = New CalvoRix.Lib.CalvoRixTextBox()
        Me.btnBrowseAlarmServerPath = New System.Windows.Forms.Button()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.chkLoginRequest = New System.Windows.Forms.CheckBox()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.txtStartup = New System.Windows.Forms.TextBox()
        Me.lblLoad = New System.Windows.Forms.Label()
        Me.btnKeyboard = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtNetPassword = New CalvoRix.Lib.CalvoRixTextBox()
        Me.TabControl1.SuspendLayout()
        Me.tabIOServer.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(168, 16)
        Me.Label1.TabIndex = 13
        Me.Label1.Text = "Percorso del Server I/O"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(4, 16)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(140, 16)
        Me.Label3.TabIndex = 12
        Me.Label3.Text = "Percorso del Server Dati"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(8, 80)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(168, 16)
        Me.Label4.TabIndex = 15
        Me.Label4.Text = "Porta di Ascolto del Server di I/O"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(8, 48)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(164, 16)
        Me.Label5.TabIndex = 14
        Me.Label5.Text = "IP/DNS del Server di I/O"
        '
        'btnApply
        '
        Me.btnApply.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnApply.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnApply.Location = New System.Drawing.Point(8, 182)
        Me.btnApply.Name = "btnApply"
        Me.btnApply.Size = New System.Drawing.Size(88, 32)
        Me.btnApply.TabIndex = 17
        Me.btnApply.Text = "Applica"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(108, 182)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(88, 32)
        Me.btnCancel.TabIndex = 18
        Me.btnCancel.Text = "Annulla"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(4, 12)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(144, 20)
        Me.Label2.TabIndex = 24
        Me.Label2.Text = "Percorso del Server Allarmi"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Hlp
        '
        Me.Hlp.HelpNamespace = "Guida.chm"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.tabIOServer)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Location = New System.Drawing.Point(4, 4)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(480, 172)
        Me.TabControl1.TabIndex = 26
        '
        'tabIOServer
        '
        Me.tabIOServer.Controls.Add(Me.txtNetPassword)
        Me.tabIOServer.Controls.Add(Me.Label6)
        Me.tabIOServer.Controls.Add(Me.btnBrowseIOServerPath)
        Me.tabIOServer.Controls.Add(Me.Label5)
        Me.tabIOServer.Controls.Add(Me.txtIOServerListenPort)
        Me.tabIOServer.Controls.Add(Me.Label4)
        Me.tabIOServer.Controls.Add(Me.txtIOServerIP)
        Me.tabIOServer.Controls.Add(Me.Label1)
        Me.tabIOServer.Controls.Add(Me.txtIOServerPath)
        Me.tabIOServer.Location = New System.Drawing.Point(4, 22)
        Me.tabIOServer.Name = "tabIOServer"
        Me.tabIOServer.Size = New System.Drawing.Size(472, 146)
        Me.tabIOServer.TabIndex = 0
        Me.tabIOServer.Text = "IO Server"
        Me.tabIOServer.UseVisualStyleBackColor = True
        '
        'btnBrowseIOServerPath
        '
        Me.btnBrowseIOServerPath.Location = New System.Drawing.Point(432, 12)
        Me.btnBrowseIOServerPath.Name = "btnBrowseIOServerPath"
        Me.btnBrowseIOServerPath.Size = New System.Drawing.Size(32, 20)
        Me.btnBrowseIOServerPath.TabIndex = 24
        Me.btnBrowseIOServerPath.Text = "..."
        '
        'txtIOServerListenPort
        '
        Me.txtIOServerListenPort.Digits = 0
        Me.txtIOServerListenPort.Location = New System.Drawing.Point(180, 76)
        Me.txtIOServerListenPort.Name = "txtIOServerListenPort"
        Me.txtIOServerListenPort.Signed = False
        Me.txtIOServerListenPort.Size = New System.Drawing.Size(128, 20)
        Me.txtIOServerListenPort.TabIndex = 23
        Me.txtIOServerListenPort.Text = "0"
        Me.txtIOServerListenPort.Value = 0
        '
        'txtIOServerIP
        '
        Me.txtIOServerIP.Filter = CalvoRix.Lib.CalvoRixTextBox.AcceptFilter.Formula
        Me.txtIOServerIP.Format = ""
        Me.txtIOServerIP.Location = New System.Drawing.Point(180, 44)
        Me.txtIOServerIP.Name = "txtIOServerIP"
        Me.txtIOServerIP.Size = New System.Drawing.Size(284, 20)
        Me.txtIOServerIP.TabIndex = 21
        Me.txtIOServerIP.UM = ""
        '
        'txtIOServerPath
        '
        Me.txtIOServerPath.Filter = CalvoRix.Lib.CalvoRixTextBox.AcceptFilter.Formula
        Me.txtIOServerPath.Format = ""
        Me.txtIOServerPath.Location = New System.Drawing.Point(180, 12)
        Me.txtIOServerPath.Name = "txtIOServerPath"
        Me.txtIOServerPath.Size = New System.Drawing.Size(252, 20)
        Me.txtIOServerPath.TabIndex = 20
        Me.txtIOServerPath.UM = ""
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.btnBrowseDataServerPath)
        Me.TabPage1.Controls.Add(Me.Label3)
        Me.TabPage1.Controls.Add(Me.txtDataServerPath)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(472, 146)
        Me.TabPage1.TabIndex = 1
        Me.TabPage1.Text = "Data Server"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'btnBrowseDataServerPath
        '
        Me.btnBrowseDataServerPath.Location = New System.Drawing.Point(432, 12)
        Me.btnBrowseDataServerPath.Name = "btnBrowseDataServerPath"
        Me.btnBrowseDataServerPath.Size = New System.Drawing.Size(32, 20)
        Me.btnBrowseDataServerPath.TabIndex = 25
        Me.btnBrowseDataServerPath.Text = "..."
        '
        'txtDataServerPath
        '
        Me.txtDataServerPath.Filter = CalvoRix.Lib.CalvoRixTextBox.AcceptFilter.Formula
        Me.txtDataServerPath.Format = ""
        Me.txtDataServerPath.Location = New System.Drawing.Point(144, 12)
        Me.txtDataServerPath.Name = "txtDataServerPath"
        Me.txtDataServerPath.Size = New System.Drawing.Size(284, 20)
        Me.txtDataServerPath.TabIndex = 19
        Me.txtDataServerPath.UM = ""
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.txtAlarmServerPath)
        Me.TabPage2.Controls.Add(Me.btnBrowseAlarmServerPath)
        Me.TabPage2.Controls.Add(Me.Label2)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(472, 146)
        Me.TabPage2.TabIndex = 2
        Me.TabPage2.Text = "Alarm Server"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'txtAlarmServerPath
        '
        Me.txtAlarmServerPath.Filter = CalvoRix.Lib.CalvoRixTextBox.AcceptFilter.Formula
        Me.txtAlarmServerPath.Format = ""
        Me.txtAlarmServerPath.Location = New System.Drawing.Point(152, 12)
        Me.txtAlarmServerPath.Name = "txtAlarmServerPath"
        Me.txtAlarmServerPath.Size = New System.Drawing.Size(280, 20)
        Me.txtAlarmServerPath.TabIndex = 25
        Me.txtAlarmServerPath.UM = ""
        '
        'btnBrowseAlarmServerPath
        '
        Me.btnBrowseAlarmServerPath.Location = New System.Drawing.Point(432, 12)
        Me.btnBrowseAlarmServerPath.Name = "btnBrowseAlarmServerPath"
        Me.btnBrowseAlarmServerPath.Size = New System.Drawing.Size(32, 20)
        Me.btnBrowseAlarmServerPath.TabIndex = 26
        Me.btnBrowseAlarmServerPath.Text = "..."
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.chkLoginRequest)
        Me.TabPage4.Location = New System.Drawing.Point(4, 22)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage4.Size = New System.Drawing.Size(472, 146)
        Me.TabPage4.TabIndex = 4
        Me.TabPage4.Text = "Varie"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'chkLoginRequest
        '
        Me.chkLoginRequest.Checked = True
        Me.chkLoginRequest.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkLoginRequest.Location = New System.Drawing.Point(19, 15)
        Me.chkLoginRequest.Name = "chkLoginRequest"
        Me.chkLoginRequest.Size = New System.Drawing.Size(312, 20)
        Me.chkLoginRequest.TabIndex = 3
        Me.chkLoginRequest.Text = "Richiedi Login all'apertura di un sistema"
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.txtStartup)
        Me.TabPage3.Controls.Add(Me.lblLoad)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(472, 146)
        Me.TabPage3.TabIndex = 3
        Me.TabPage3.Text = "SysCode"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'txtStartup
        '
        Me.txtStartup.Location = New System.Drawing.Point(164, 12)
        Me.txtStartup.Multiline = True
        Me.txtStartup.Name = "txtStartup"
        Me.txtStartup.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtStartup.Size = New System.Drawing.Size(300, 64)
        Me.txtStartup.TabIndex = 4
        '
        'lblLoad
        '
        Me.lblLoad.Location = New System.Drawing.Point(8, 16)
        Me.lblLoad.Name = "lblLoad"
        Me.lblLoad.Size = New System.Drawing.Size(152, 16)
        Me.lblLoad.TabIndex = 3
        Me.lblLoad.Text = "Avvio dell'applicazione"
        '
        'btnKeyboard
        '
        Me.btnKeyboard.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnKeyboard.Image = My.Resources.Resources.tastiera2
        Me.btnKeyboard.Location = New System.Drawing.Point(446, 182)
        Me.btnKeyboard.Name = "btnKeyboard"
        Me.btnKeyboard.Size = New System.Drawing.Size(38, 32)
        Me.btnKeyboard.TabIndex = 30
        Me.btnKeyboard.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(8, 115)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(168, 16)
        Me.Label6.TabIndex = 25
        Me.Label6.Text = "Password di connessione"
        '
        'txtNetPassword
        '
        Me.txtNetPassword.Filter = CalvoRix.Lib.CalvoRixTextBox.AcceptFilter.Formula
        Me.txtNetPassword.Format = ""
        Me.txtNetPassword.Location = New System.Drawing.Point(180, 112)
        Me.txtNetPassword.Name = "txtNetPassword"
        Me.txtNetPassword.Size = New System.Drawing.Size(284, 20)
        Me.txtNetPassword.TabIndex = 26
        Me.txtNetPassword.UM = ""
        '
        'UIClientConfiguration
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(490, 219)
        Me.Controls.Add(Me.btnKeyboard)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnApply)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Hlp.SetHelpKeyword(Me, "Configurazione Client")
        Me.Hlp.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "UIClientConfiguration"
        Me.Hlp.SetShowHelp(Me, True)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Configurazione Client HMI"
        Me.TabControl1.ResumeLayout(False)
        Me.tabIOServer.ResumeLayout(False)
        Me.tabIOServer.PerformLayout()
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
