Namespace Client.UserInterfaces
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UIDeveloperLoginProperties
    Inherits UserInterfaces.UIProperties

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents txtName As [Lib].CalvoRixTextBox
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Protected WithEvents btnKeyboard As System.Windows.Forms.Button
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere creata o modificata con l'utilizzo di Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblName = New System.Windows.Forms.Label
        Me.lblPassword = New System.Windows.Forms.Label
        Me.txtName = New [Lib].CalvoRixTextBox
        Me.txtPassword = New System.Windows.Forms.TextBox
        Me.btnKeyboard = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(103, 81)
        Me.btnCancel.Size = New System.Drawing.Size(80, 32)
        '
        'btnOk
        '
        Me.btnOk.Location = New System.Drawing.Point(11, 81)
        Me.btnOk.Size = New System.Drawing.Size(80, 32)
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
        Me.txtName.Filter = CalvoRix.Lib.CalvoRixTextBox.AcceptFilter.Formula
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
        'btnKeyboard
        '
        Me.btnKeyboard.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnKeyboard.Image = My.Resources.Resources.tastiera2
        Me.btnKeyboard.Location = New System.Drawing.Point(358, 81)
        Me.btnKeyboard.Name = "btnKeyboard"
        Me.btnKeyboard.Size = New System.Drawing.Size(38, 32)
        Me.btnKeyboard.TabIndex = 32
        Me.btnKeyboard.UseVisualStyleBackColor = True
        '
        'UIDeveloperLoginProperties
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(406, 120)
        Me.Controls.Add(Me.btnKeyboard)
        Me.Controls.Add(Me.txtPassword)
        Me.Controls.Add(Me.lblPassword)
        Me.Controls.Add(Me.txtName)
        Me.Controls.Add(Me.lblName)
        Me.Name = "UIDeveloperLoginProperties"
        Me.Text = "Proprietà Login"
        Me.Controls.SetChildIndex(Me.lblName, 0)
        Me.Controls.SetChildIndex(Me.txtName, 0)
        Me.Controls.SetChildIndex(Me.lblPassword, 0)
        Me.Controls.SetChildIndex(Me.txtPassword, 0)
        Me.Controls.SetChildIndex(Me.btnOk, 0)
        Me.Controls.SetChildIndex(Me.btnCancel, 0)
        Me.Controls.SetChildIndex(Me.btnKeyboard, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
