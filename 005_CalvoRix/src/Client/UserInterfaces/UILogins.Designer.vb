Namespace Client.UserInterfaces

Partial Class UILogins
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents btnModify As System.Windows.Forms.Button
    Friend WithEvents btnApply As System.Windows.Forms.Button
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents iml As System.Windows.Forms.ImageList
    Friend WithEvents colUserName As System.Windows.Forms.ColumnHeader
    Friend WithEvents colAccess As System.Windows.Forms.ColumnHeader
    Friend WithEvents colLastLogin As System.Windows.Forms.ColumnHeader
    Friend WithEvents colLastLogout As System.Windows.Forms.ColumnHeader
    Friend WithEvents colAutologout As System.Windows.Forms.ColumnHeader
    Friend WithEvents lswLogins As System.Windows.Forms.ListView
    Friend WithEvents Hlp As System.Windows.Forms.HelpProvider
    Friend WithEvents btnAddDeveloper As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> 
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(UILogins))
        Me.iml = New System.Windows.Forms.ImageList(Me.components)
        Me.btnApply = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnAdd = New System.Windows.Forms.Button
        Me.btnModify = New System.Windows.Forms.Button
        Me.btnDelete = New System.Windows.Forms.Button
        Me.colUserName = New System.Windows.Forms.ColumnHeader
        Me.colAccess = New System.Windows.Forms.ColumnHeader
        Me.colLastLogin = New System.Windows.Forms.ColumnHeader
        Me.colLastLogout = New System.Windows.Forms.ColumnHeader
        Me.colAutologout = New System.Windows.Forms.ColumnHeader
        Me.lswLogins = New System.Windows.Forms.ListView
        Me.Hlp = New System.Windows.Forms.HelpProvider
        Me.btnAddDeveloper = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'iml
        '
        Me.iml.ColorDepth = System.Windows.Forms.ColorDepth.Depth24Bit
        Me.iml.ImageSize = New System.Drawing.Size(20, 20)
        Global.CalvoRix.Utility.BlankImages.Fill(Me.iml)
        Me.iml.TransparentColor = System.Drawing.Color.Purple
        '
        'btnApply
        '
        Me.btnApply.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnApply.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnApply.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnApply.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnApply.Location = New System.Drawing.Point(8, 272)
        Me.btnApply.Name = "btnApply"
        Me.btnApply.Size = New System.Drawing.Size(90, 32)
        Me.btnApply.TabIndex = 5
        Me.btnApply.Text = "Ok"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancel.Location = New System.Drawing.Point(104, 272)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(90, 32)
        Me.btnCancel.TabIndex = 6
        Me.btnCancel.Text = "Annulla"
        '
        'btnAdd
        '
        Me.btnAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnAdd.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnAdd.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAdd.Location = New System.Drawing.Point(200, 272)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(90, 32)
        Me.btnAdd.TabIndex = 7
        Me.btnAdd.Text = "Aggiungi..."
        '
        'btnModify
        '
        Me.btnModify.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnModify.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnModify.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnModify.Location = New System.Drawing.Point(392, 272)
        Me.btnModify.Name = "btnModify"
        Me.btnModify.Size = New System.Drawing.Size(90, 32)
        Me.btnModify.TabIndex = 9
        Me.btnModify.Text = "Modifica..."
        '
        'btnDelete
        '
        Me.btnDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnDelete.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnDelete.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnDelete.Location = New System.Drawing.Point(488, 272)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(90, 32)
        Me.btnDelete.TabIndex = 10
        Me.btnDelete.Text = "Elimina"
        '
        'colUserName
        '
        Me.colUserName.Text = "Nome Utente"
        Me.colUserName.Width = 120
        '
        'colAccess
        '
        Me.colAccess.Text = "Tipo di Accesso..."
        Me.colAccess.Width = 180
        '
        'colLastLogin
        '
        Me.colLastLogin.Text = "Ultima Login"
        Me.colLastLogin.Width = 80
        '
        'colLastLogout
        '
        Me.colLastLogout.Text = "Ultima Logout"
        Me.colLastLogout.Width = 80
        '
        'colAutologout
        '
        Me.colAutologout.Text = "Logout Automatico"
        Me.colAutologout.Width = 100
        '
        'lswLogins
        '
        Me.lswLogins.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lswLogins.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colUserName, Me.colAccess, Me.colLastLogin, Me.colLastLogout, Me.colAutologout})
        Me.lswLogins.FullRowSelect = True
        Me.lswLogins.HideSelection = False
        Me.lswLogins.Location = New System.Drawing.Point(0, 0)
        Me.lswLogins.MultiSelect = False
        Me.lswLogins.Name = "lswLogins"
        Me.lswLogins.Size = New System.Drawing.Size(596, 264)
        Me.lswLogins.SmallImageList = Me.iml
        Me.lswLogins.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.lswLogins.TabIndex = 0
        Me.lswLogins.View = System.Windows.Forms.View.Details
        '
        'Hlp
        '
        Me.Hlp.HelpNamespace = "..\Guida.chm"
        '
        'btnAddDeveloper
        '
        Me.btnAddDeveloper.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnAddDeveloper.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnAddDeveloper.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAddDeveloper.Location = New System.Drawing.Point(296, 272)
        Me.btnAddDeveloper.Name = "btnAddDeveloper"
        Me.btnAddDeveloper.Size = New System.Drawing.Size(90, 32)
        Me.btnAddDeveloper.TabIndex = 11
        Me.btnAddDeveloper.Text = "Login Sviluppo"
        Me.btnAddDeveloper.Visible = False
        '
        'UILogins
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(600, 310)
        Me.Controls.Add(Me.btnAddDeveloper)
        Me.Controls.Add(Me.btnDelete)
        Me.Controls.Add(Me.btnModify)
        Me.Controls.Add(Me.btnAdd)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnApply)
        Me.Controls.Add(Me.lswLogins)
        Me.Hlp.SetHelpKeyword(Me, "Logins")
        Me.Hlp.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(608, 344)
        Me.Name = "UILogins"
        Me.Hlp.SetShowHelp(Me, True)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Logins"
        Me.ResumeLayout(False)

    End Sub

End Class

End Namespace
