Namespace Common.UserInterfaces
Partial Class UIEvents
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents lswEvents As System.Windows.Forms.ListView
    Friend WithEvents colEvent As System.Windows.Forms.ColumnHeader
    Friend WithEvents colDate As System.Windows.Forms.ColumnHeader
    Friend WithEvents colNode As System.Windows.Forms.ColumnHeader
    Friend WithEvents colUserName As System.Windows.Forms.ColumnHeader
    Friend WithEvents imlEvents As System.Windows.Forms.ImageList

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(UIEvents))
        Me.lswEvents = New System.Windows.Forms.ListView
        Me.colEvent = New System.Windows.Forms.ColumnHeader
        Me.colDate = New System.Windows.Forms.ColumnHeader
        Me.colNode = New System.Windows.Forms.ColumnHeader
        Me.colUserName = New System.Windows.Forms.ColumnHeader
        Me.imlEvents = New System.Windows.Forms.ImageList(Me.components)
        Me.tlb = New System.Windows.Forms.ToolBar
        Me.tlbbUpdate = New System.Windows.Forms.ToolBarButton
        Me.tlbbseparator1 = New System.Windows.Forms.ToolBarButton
        Me.tlbbFilters = New System.Windows.Forms.ToolBarButton
        Me.mnuFilters = New System.Windows.Forms.ContextMenu
        Me.mnuAllGroups = New System.Windows.Forms.MenuItem
        Me.mnuAlarm = New System.Windows.Forms.MenuItem
        Me.mnuModify = New System.Windows.Forms.MenuItem
        Me.mnuLogin = New System.Windows.Forms.MenuItem
        Me.mnuCommunication = New System.Windows.Forms.MenuItem
        Me.mnuOthers = New System.Windows.Forms.MenuItem
        Me.tlbbseparator2 = New System.Windows.Forms.ToolBarButton
        Me.tlbbPrint = New System.Windows.Forms.ToolBarButton
        Me.imlToolbar = New System.Windows.Forms.ImageList(Me.components)
        Me.cmbFiles = New System.Windows.Forms.ComboBox
        Me.lblFile = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lswEvents
        '
        Me.lswEvents.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lswEvents.BackColor = System.Drawing.Color.Black
        Me.lswEvents.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colEvent, Me.colDate, Me.colNode, Me.colUserName})
        Me.lswEvents.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lswEvents.ForeColor = System.Drawing.Color.White
        Me.lswEvents.FullRowSelect = True
        Me.lswEvents.Location = New System.Drawing.Point(0, 28)
        Me.lswEvents.MultiSelect = False
        Me.lswEvents.Name = "lswEvents"
        Me.lswEvents.Size = New System.Drawing.Size(672, 315)
        Me.lswEvents.SmallImageList = Me.imlEvents
        Me.lswEvents.TabIndex = 1
        Me.lswEvents.View = System.Windows.Forms.View.Details
        '
        'colEvent
        '
        Me.colEvent.Text = "Descrizione"
        Me.colEvent.Width = 350
        '
        'colDate
        '
        Me.colDate.Text = "Data e Ora"
        Me.colDate.Width = 150
        '
        'colNode
        '
        Me.colNode.Text = "Nodo di Rete"
        Me.colNode.Width = 100
        '
        'colUserName
        '
        Me.colUserName.Text = "Utente/Applicazione"
        Me.colUserName.Width = 250
        '
        'imlEvents
        '
        Me.imlEvents.ColorDepth = System.Windows.Forms.ColorDepth.Depth24Bit
        Me.imlEvents.ImageSize = New System.Drawing.Size(14, 14)
        Global.CalvoRix.Utility.BlankImages.Fill(Me.imlEvents)
        Me.imlEvents.TransparentColor = System.Drawing.Color.Purple
        '
        'tlb
        '
        Me.tlb.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.tlb.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.tlbbUpdate, Me.tlbbseparator1, Me.tlbbFilters, Me.tlbbseparator2, Me.tlbbPrint})
        Me.tlb.ButtonSize = New System.Drawing.Size(20, 20)
        Me.tlb.DropDownArrows = True
        Me.tlb.ImageList = Me.imlToolbar
        Me.tlb.Name = "tlb"
        Me.tlb.ShowToolTips = True
        Me.tlb.Size = New System.Drawing.Size(672, 29)
        Me.tlb.TabIndex = 2
        '
        'tlbbUpdate
        '
        Me.tlbbUpdate.ImageIndex = 1
        Me.tlbbUpdate.ToolTipText = "Aggiorna"
        '
        'tlbbseparator1
        '
        Me.tlbbseparator1.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tlbbFilters
        '
        Me.tlbbFilters.DropDownMenu = Me.mnuFilters
        Me.tlbbFilters.ImageIndex = 0
        Me.tlbbFilters.Style = System.Windows.Forms.ToolBarButtonStyle.DropDownButton
        Me.tlbbFilters.ToolTipText = "Filtro di ricerca"
        '
        'mnuFilters
        '
        Me.mnuFilters.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuAllGroups, Me.mnuAlarm, Me.mnuModify, Me.mnuLogin, Me.mnuCommunication, Me.mnuOthers})
        '
        'mnuAllGroups
        '
        Me.mnuAllGroups.Checked = True
        Me.mnuAllGroups.Index = 0
        Me.mnuAllGroups.Text = "Tutti gli Eventi"
        '
        'mnuAlarm
        '
        Me.mnuAlarm.Index = 1
        Me.mnuAlarm.Text = "Allarmi"
        '
        'mnuModify
        '
        Me.mnuModify.Index = 2
        Me.mnuModify.Text = "Modifiche dei Parametri"
        '
        'mnuLogin
        '
        Me.mnuLogin.Index = 3
        Me.mnuLogin.Text = "Accessi degli utenti"
        '
        'mnuCommunication
        '
        Me.mnuCommunication.Index = 4
        Me.mnuCommunication.Text = "Errori di comunicazione"
        '
        'mnuOthers
        '
        Me.mnuOthers.Index = 5
        Me.mnuOthers.Text = "Altri eventi Client e Server"
        '
        'tlbbseparator2
        '
        Me.tlbbseparator2.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tlbbPrint
        '
        Me.tlbbPrint.ImageIndex = 2
        Me.tlbbPrint.ToolTipText = "Stampa"
        '
        'imlToolbar
        '
        Me.imlToolbar.ColorDepth = System.Windows.Forms.ColorDepth.Depth24Bit
        Me.imlToolbar.ImageSize = New System.Drawing.Size(20, 20)
        Global.CalvoRix.Utility.BlankImages.Fill(Me.imlToolbar)
        Me.imlToolbar.TransparentColor = System.Drawing.Color.Purple
        '
        'cmbFiles
        '
        Me.cmbFiles.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbFiles.BackColor = System.Drawing.Color.Black
        Me.cmbFiles.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFiles.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cmbFiles.Location = New System.Drawing.Point(360, 4)
        Me.cmbFiles.Name = "cmbFiles"
        Me.cmbFiles.Size = New System.Drawing.Size(308, 21)
        Me.cmbFiles.TabIndex = 3
        '
        'lblFile
        '
        Me.lblFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblFile.Location = New System.Drawing.Point(308, 8)
        Me.lblFile.Name = "lblFile"
        Me.lblFile.Size = New System.Drawing.Size(52, 16)
        Me.lblFile.TabIndex = 4
        Me.lblFile.Text = "Archivio"
        '
        'UIEvents
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(672, 345)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblFile, Me.cmbFiles, Me.lswEvents, Me.tlb})
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(504, 284)
        Me.Name = "UIEvents"
        Me.Text = "Eventi"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tlbbFilters As System.Windows.Forms.ToolBarButton
    Friend WithEvents tlbbUpdate As System.Windows.Forms.ToolBarButton
    Friend WithEvents imlToolbar As System.Windows.Forms.ImageList
    Friend WithEvents tlb As System.Windows.Forms.ToolBar
    Friend WithEvents mnuFilters As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuAllGroups As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAlarm As System.Windows.Forms.MenuItem
    Friend WithEvents mnuModify As System.Windows.Forms.MenuItem
    Friend WithEvents mnuLogin As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOthers As System.Windows.Forms.MenuItem
    Friend WithEvents tlbbseparator1 As System.Windows.Forms.ToolBarButton
    Friend WithEvents cmbFiles As System.Windows.Forms.ComboBox
    Friend WithEvents lblFile As System.Windows.Forms.Label
    Friend WithEvents tlbbPrint As System.Windows.Forms.ToolBarButton
    Friend WithEvents tlbbseparator2 As System.Windows.Forms.ToolBarButton
    Friend WithEvents mnuCommunication As System.Windows.Forms.MenuItem
End Class
End Namespace
