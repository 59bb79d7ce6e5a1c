Namespace Client.UserInterfaces
Partial Public Class UILoginProperties
    Inherits UIProperties

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lblBackgroundImage As System.Windows.Forms.Label
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents txtName As CalvoRix.Lib.CalvoRixTextBox
    Friend WithEvents cmbAccessType As System.Windows.Forms.ComboBox
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents lblAutoLogout As System.Windows.Forms.Label
    Friend WithEvents cmbAutoLogout As System.Windows.Forms.ComboBox
    Protected WithEvents btnKeyboard As System.Windows.Forms.Button
    Friend WithEvents Hlp As System.Windows.Forms.HelpProvider

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.cmbAccessType = New System.Windows.Forms.ComboBox()
        Me.lblBackgroundImage = New System.Windows.Forms.Label()
        Me.lblName = New System.Windows.Forms.Label()
        Me.lblPassword = New System.Windows.Forms.Label()
        Me.txtName = New CalvoRix.Lib.CalvoRixTextBox()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.lblAutoLogout = New System.Windows.Forms.Label()
        Me.cmbAutoLogout = New System.Windows.Forms.ComboBox()
        Me.Hlp = New System.Windows.Forms.HelpProvider()
        Me.btnKeyboard = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(103, 144)
        Me.btnCancel.Size = New System.Drawing.Size(80, 32)
        '
        'btnOk
        '
        Me.btnOk.Location = New System.Drawing.Point(11, 144)
        Me.btnOk.Size = New System.Drawing.Size(80, 32)
        '
        'cmbAccessType
        '
        Me.cmbAccessType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAccessType.Location = New System.Drawing.Point(120, 108)
        Me.cmbAccessType.Name = "cmbAccessType"
        Me.cmbAccessType.Size = New System.Drawing.Size(276, 21)
        Me.cmbAccessType.TabIndex = 14
        '
        'lblBackgroundImage
        '
        Me.lblBackgroundImage.Location = New System.Drawing.Point(8, 112)
        Me.lblBackgroundImage.Name = "lblBackgroundImage"
        Me.lblBackgroundImage.Size = New System.Drawing.Size(112, 16)
        Me.lblBackgroundImage.TabIndex = 17
        Me.lblBackgroundImage.Text = "Tipo di Accesso"
        '
        'lblName
        '
        Me.lblName.Location = New System.Drawing.Point(8, 16)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(112, 16)
        Me.lblName.TabIndex = 15
        Me.lblName.Text = "Nome Utente"
        '
        'lblPassword
        '
        Me.lblPassword.Location = New System.Drawing.Point(9, 48)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(112, 16)
        Me.lblPassword.TabIndex = 19
        Me.lblPassword.Text = "Password"
        '
        'txtName
        '
        Me.txtName.Filter = CalvoRix.Lib.CalvoRixTextBox.AcceptFilter.DigitAndNumber
        Me.txtName.Format = ""
        Me.txtName.Location = New System.Drawing.Point(120, 12)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(276, 20)
        Me.txtName.TabIndex = 12
        Me.txtName.UM = ""
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(120, 44)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.Size = New System.Drawing.Size(120, 20)
        Me.txtPassword.TabIndex = 20
        '
        'lblAutoLogout
        '
        Me.lblAutoLogout.Location = New System.Drawing.Point(8, 80)
        Me.lblAutoLogout.Name = "lblAutoLogout"
        Me.lblAutoLogout.Size = New System.Drawing.Size(112, 16)
        Me.lblAutoLogout.TabIndex = 21
        Me.lblAutoLogout.Text = "Auto Logout"
        '
        'cmbAutoLogout
        '
        Me.cmbAutoLogout.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAutoLogout.Location = New System.Drawing.Point(120, 76)
        Me.cmbAutoLogout.Name = "cmbAutoLogout"
        Me.cmbAutoLogout.Size = New System.Drawing.Size(276, 21)
        Me.cmbAutoLogout.TabIndex = 22
        '
        'Hlp
        '
        Me.Hlp.HelpNamespace = "..\Guida.chm"
        '
        'btnKeyboard
        '
        Me.btnKeyboard.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnKeyboard.Image = Global.CalvoRix.My.Resources.Resources.tastiera2
        Me.btnKeyboard.Location = New System.Drawing.Point(358, 144)
        Me.btnKeyboard.Name = "btnKeyboard"
        Me.btnKeyboard.Size = New System.Drawing.Size(38, 32)
        Me.btnKeyboard.TabIndex = 33
        Me.btnKeyboard.UseVisualStyleBackColor = True
        '
        'UILoginProperties
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(406, 179)
        Me.Controls.Add(Me.btnKeyboard)
        Me.Controls.Add(Me.cmbAutoLogout)
        Me.Controls.Add(Me.lblAutoLogout)
        Me.Controls.Add(Me.txtPassword)
        Me.Controls.Add(Me.lblPassword)
        Me.Controls.Add(Me.cmbAccessType)
        Me.Controls.Add(Me.lblBackgroundImage)
        Me.Controls.Add(Me.txtName)
        Me.Controls.Add(Me.lblName)
        Me.Hlp.SetHelpKeyword(Me, "Tipi di Accesso")
        Me.Hlp.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Name = "UILoginProperties"
        Me.Hlp.SetShowHelp(Me, True)
        Me.Text = "Proprietà Login"
        Me.Controls.SetChildIndex(Me.btnOk, 0)
        Me.Controls.SetChildIndex(Me.btnCancel, 0)
        Me.Controls.SetChildIndex(Me.lblName, 0)
        Me.Controls.SetChildIndex(Me.txtName, 0)
        Me.Controls.SetChildIndex(Me.lblBackgroundImage, 0)
        Me.Controls.SetChildIndex(Me.cmbAccessType, 0)
        Me.Controls.SetChildIndex(Me.lblPassword, 0)
        Me.Controls.SetChildIndex(Me.txtPassword, 0)
        Me.Controls.SetChildIndex(Me.lblAutoLogout, 0)
        Me.Controls.SetChildIndex(Me.cmbAutoLogout, 0)
        Me.Controls.SetChildIndex(Me.btnKeyboard, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class

Partial Public Class UILogin
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lblUserName As System.Windows.Forms.Label
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents txtPassword As CalvoRix.Lib.CalvoRixTextBox
    Friend WithEvents txtUserName As CalvoRix.Lib.CalvoRixTextBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents btnKeyboard As System.Windows.Forms.Button
    Friend WithEvents Hlp As System.Windows.Forms.HelpProvider

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UILogin))
        Me.lblUserName = New System.Windows.Forms.Label()
        Me.lblPassword = New System.Windows.Forms.Label()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.Hlp = New System.Windows.Forms.HelpProvider()
        Me.txtPassword = New CalvoRix.Lib.CalvoRixTextBox()
        Me.txtUserName = New CalvoRix.Lib.CalvoRixTextBox()
        Me.btnKeyboard = New System.Windows.Forms.Button()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblUserName
        '
        Me.lblUserName.Location = New System.Drawing.Point(4, 16)
        Me.lblUserName.Name = "lblUserName"
        Me.lblUserName.Size = New System.Drawing.Size(96, 16)
        Me.lblUserName.TabIndex = 4
        Me.lblUserName.Text = "Nome Utente"
        '
        'lblPassword
        '
        Me.lblPassword.Location = New System.Drawing.Point(4, 59)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(96, 16)
        Me.lblPassword.TabIndex = 5
        Me.lblPassword.Text = "Password"
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOk.Location = New System.Drawing.Point(8, 108)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(76, 32)
        Me.btnOk.TabIndex = 2
        Me.btnOk.Text = "Ok"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(104, 108)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(76, 32)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "Annulla"
        '
        'Hlp
        '
        Me.Hlp.HelpNamespace = "..\Guida.chm"
        '
        'txtPassword
        '
        Me.txtPassword.Filter = CalvoRix.Lib.CalvoRixTextBox.AcceptFilter.DigitAndNumber
        Me.txtPassword.Format = ""
        Me.Hlp.SetHelpKeyword(Me.txtPassword, "Login")
        Me.Hlp.SetHelpNavigator(Me.txtPassword, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.txtPassword.Location = New System.Drawing.Point(104, 55)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(35)
        Me.Hlp.SetShowHelp(Me.txtPassword, True)
        Me.txtPassword.Size = New System.Drawing.Size(178, 20)
        Me.txtPassword.TabIndex = 1
        Me.txtPassword.UM = ""
        '
        'txtUserName
        '
        Me.txtUserName.Filter = CalvoRix.Lib.CalvoRixTextBox.AcceptFilter.DigitAndNumber
        Me.txtUserName.Format = ""
        Me.Hlp.SetHelpKeyword(Me.txtUserName, "Login")
        Me.Hlp.SetHelpNavigator(Me.txtUserName, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.txtUserName.Location = New System.Drawing.Point(104, 12)
        Me.txtUserName.Name = "txtUserName"
        Me.Hlp.SetShowHelp(Me.txtUserName, True)
        Me.txtUserName.Size = New System.Drawing.Size(178, 20)
        Me.txtUserName.TabIndex = 0
        Me.txtUserName.UM = ""
        '
        'btnKeyboard
        '
        Me.btnKeyboard.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnKeyboard.Image = Global.CalvoRix.My.Resources.Resources.tastiera2
        Me.btnKeyboard.Location = New System.Drawing.Point(297, 108)
        Me.btnKeyboard.Name = "btnKeyboard"
        Me.btnKeyboard.Size = New System.Drawing.Size(41, 32)
        Me.btnKeyboard.TabIndex = 7
        Me.btnKeyboard.UseVisualStyleBackColor = True
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(296, 12)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(36, 36)
        Me.PictureBox1.TabIndex = 6
        Me.PictureBox1.TabStop = False
        '
        'UILogin
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(344, 144)
        Me.Controls.Add(Me.btnKeyboard)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.txtPassword)
        Me.Controls.Add(Me.txtUserName)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.lblPassword)
        Me.Controls.Add(Me.lblUserName)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "UILogin"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Login"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
