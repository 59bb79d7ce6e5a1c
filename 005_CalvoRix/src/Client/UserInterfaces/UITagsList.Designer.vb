Namespace Client.UserInterfaces

  Partial Class UITagsList
    Inherits System.Windows.Forms.Form

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
      If disposing Then
        If Not (components Is Nothing) Then
          components.Dispose()
        End If
      End If
      MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents mnuAddDataLogger As System.Windows.Forms.MenuItem
    Friend WithEvents imlTags As System.Windows.Forms.ImageList
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents btnModify As System.Windows.Forms.Button
    Friend WithEvents btnApply As System.Windows.Forms.Button
    Friend WithEvents mnuAddTags As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuAddDigitalTag As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAddNumericTag As System.Windows.Forms.MenuItem

    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents mnuAddPICClock As System.Windows.Forms.MenuItem
    Friend WithEvents mnuIPICPLC As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAddPICOnOffProgram As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTag As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuModifyChannel As System.Windows.Forms.MenuItem
    Friend WithEvents mnuModifyHeader As System.Windows.Forms.MenuItem
    Friend WithEvents Hlp As System.Windows.Forms.HelpProvider
    Friend WithEvents mnuAddPICPID As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCopy As System.Windows.Forms.MenuItem
    Friend WithEvents mnuPaste As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAddTagFormula As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAddPICCompensator As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTagsNode As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuTagsNodeNewGroup As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTagsGroupNode As System.Windows.Forms.ContextMenu
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTagsGroupNodeNewGroup As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTagsGroupNodeRename As System.Windows.Forms.MenuItem
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lswTags As System.Windows.Forms.ListView
    Friend WithEvents colName As System.Windows.Forms.ColumnHeader
    Friend WithEvents colDescription As System.Windows.Forms.ColumnHeader
    Friend WithEvents colReadWrite As System.Windows.Forms.ColumnHeader
    Friend WithEvents colSource As System.Windows.Forms.ColumnHeader
    Friend WithEvents colType As System.Windows.Forms.ColumnHeader
    Friend WithEvents colUpdateTime As System.Windows.Forms.ColumnHeader
    Friend WithEvents colPasswordrequired As System.Windows.Forms.ColumnHeader
    Friend WithEvents colLevel As System.Windows.Forms.ColumnHeader
    Friend WithEvents trwNodes As System.Windows.Forms.TreeView
    Friend WithEvents mnuAddPICRegOnOff As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAddPICTimeTag As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAddExpPID As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAddExpRegOnOff As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAddExpOnOffProgram As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAddExpClock As System.Windows.Forms.MenuItem

    'NOTA: la procedura che segue è richiesta da Windows Form Designer
    'Può essere modificata in Windows Form Designer.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
      Me.components = New System.ComponentModel.Container()
      Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UITagsList))
      Me.mnuTag = New System.Windows.Forms.ContextMenu()
      Me.mnuModifyChannel = New System.Windows.Forms.MenuItem()
      Me.mnuModifyHeader = New System.Windows.Forms.MenuItem()
      Me.MenuItem1 = New System.Windows.Forms.MenuItem()
      Me.mnuCopy = New System.Windows.Forms.MenuItem()
      Me.mnuPaste = New System.Windows.Forms.MenuItem()
      Me.imlTags = New System.Windows.Forms.ImageList(Me.components)
      Me.btnApply = New System.Windows.Forms.Button()
      Me.btnCancel = New System.Windows.Forms.Button()
      Me.btnAdd = New System.Windows.Forms.Button()
      Me.mnuAddTags = New System.Windows.Forms.ContextMenu()
      Me.mnuAddDigitalTag = New System.Windows.Forms.MenuItem()
      Me.mnuAddNumericTag = New System.Windows.Forms.MenuItem()
      Me.mnuAddTagFormula = New System.Windows.Forms.MenuItem()
      Me.mnuIPICPLC = New System.Windows.Forms.MenuItem()
      Me.mnuAddPICClock = New System.Windows.Forms.MenuItem()
      Me.mnuAddPICTimeTag = New System.Windows.Forms.MenuItem()
      Me.mnuAddPICOnOffProgram = New System.Windows.Forms.MenuItem()
      Me.mnuAddPICPID = New System.Windows.Forms.MenuItem()
      Me.mnuAddPICRegOnOff = New System.Windows.Forms.MenuItem()
      Me.mnuAddPICCompensator = New System.Windows.Forms.MenuItem()
      Me.MenuItem2 = New System.Windows.Forms.MenuItem()
      Me.mnuAddExpClock = New System.Windows.Forms.MenuItem()
      Me.mnuAddExpOnOffProgram = New System.Windows.Forms.MenuItem()
      Me.mnuAddExpPID = New System.Windows.Forms.MenuItem()
      Me.mnuAddExpRegOnOff = New System.Windows.Forms.MenuItem()
      Me.mnuAddDataLogger = New System.Windows.Forms.MenuItem()
      Me.btnModify = New System.Windows.Forms.Button()
      Me.btnDelete = New System.Windows.Forms.Button()
      Me.Hlp = New System.Windows.Forms.HelpProvider()
      Me.lswTags = New System.Windows.Forms.ListView()
      Me.colName = New System.Windows.Forms.ColumnHeader()
      Me.colDescription = New System.Windows.Forms.ColumnHeader()
      Me.colReadWrite = New System.Windows.Forms.ColumnHeader()
      Me.colSource = New System.Windows.Forms.ColumnHeader()
      Me.colType = New System.Windows.Forms.ColumnHeader()
      Me.colUpdateTime = New System.Windows.Forms.ColumnHeader()
      Me.colPasswordrequired = New System.Windows.Forms.ColumnHeader()
      Me.colLevel = New System.Windows.Forms.ColumnHeader()
      Me.mnuTagsNode = New System.Windows.Forms.ContextMenu()
      Me.mnuTagsNodeNewGroup = New System.Windows.Forms.MenuItem()
      Me.mnuTagsGroupNode = New System.Windows.Forms.ContextMenu()
      Me.mnuTagsGroupNodeNewGroup = New System.Windows.Forms.MenuItem()
      Me.MenuItem3 = New System.Windows.Forms.MenuItem()
      Me.mnuTagsGroupNodeRename = New System.Windows.Forms.MenuItem()
      Me.Splitter1 = New System.Windows.Forms.Splitter()
      Me.Panel1 = New System.Windows.Forms.Panel()
      Me.trwNodes = New System.Windows.Forms.TreeView()
      Me.Panel1.SuspendLayout()
      Me.SuspendLayout()
      '
      'mnuTag
      '
      Me.mnuTag.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuModifyChannel, Me.mnuModifyHeader, Me.MenuItem1, Me.mnuCopy, Me.mnuPaste})
      '
      'mnuModifyChannel
      '
      Me.mnuModifyChannel.Index = 0
      Me.mnuModifyChannel.Text = "Modifica il numero del canale..."
      '
      'mnuModifyHeader
      '
      Me.mnuModifyHeader.Index = 1
      Me.mnuModifyHeader.Text = "Modifica header..."
      '
      'MenuItem1
      '
      Me.MenuItem1.Index = 2
      Me.MenuItem1.Text = "-"
      '
      'mnuCopy
      '
      Me.mnuCopy.Index = 3
      Me.mnuCopy.Shortcut = System.Windows.Forms.Shortcut.CtrlC
      Me.mnuCopy.Text = "Copia"
      '
      'mnuPaste
      '
      Me.mnuPaste.Enabled = False
      Me.mnuPaste.Index = 4
      Me.mnuPaste.Shortcut = System.Windows.Forms.Shortcut.CtrlV
      Me.mnuPaste.Text = "Incolla"
      '
      'imlTags
      '
      Global.CalvoRix.Utility.BlankImages.Fill(Me.imlTags)
      Me.imlTags.TransparentColor = System.Drawing.Color.Purple
      Me.imlTags.Images.SetKeyName(0, "")
      Me.imlTags.Images.SetKeyName(1, "")
      Me.imlTags.Images.SetKeyName(2, "")
      Me.imlTags.Images.SetKeyName(3, "")
      Me.imlTags.Images.SetKeyName(4, "")
      Me.imlTags.Images.SetKeyName(5, "")
      Me.imlTags.Images.SetKeyName(6, "")
      Me.imlTags.Images.SetKeyName(7, "")
      Me.imlTags.Images.SetKeyName(8, "")
      Me.imlTags.Images.SetKeyName(9, "")
      Me.imlTags.Images.SetKeyName(10, "")
      Me.imlTags.Images.SetKeyName(11, "Graph4.bmp")
      '
      'btnApply
      '
      Me.btnApply.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
      Me.btnApply.DialogResult = System.Windows.Forms.DialogResult.OK
      Me.btnApply.FlatStyle = System.Windows.Forms.FlatStyle.System
      Me.btnApply.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
      Me.btnApply.Location = New System.Drawing.Point(12, 308)
      Me.btnApply.Name = "btnApply"
      Me.btnApply.Size = New System.Drawing.Size(67, 25)
      Me.btnApply.TabIndex = 5
      Me.btnApply.Text = "Ok"
      '
      'btnCancel
      '
      Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
      Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
      Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
      Me.btnCancel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
      Me.btnCancel.Location = New System.Drawing.Point(420, 308)
      Me.btnCancel.Name = "btnCancel"
      Me.btnCancel.Size = New System.Drawing.Size(67, 25)
      Me.btnCancel.TabIndex = 6
      Me.btnCancel.Text = "Annulla"
      '
      'btnAdd
      '
      Me.btnAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
      Me.btnAdd.ContextMenu = Me.mnuAddTags
      Me.btnAdd.FlatStyle = System.Windows.Forms.FlatStyle.System
      Me.btnAdd.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
      Me.btnAdd.Location = New System.Drawing.Point(92, 308)
      Me.btnAdd.Name = "btnAdd"
      Me.btnAdd.Size = New System.Drawing.Size(67, 25)
      Me.btnAdd.TabIndex = 7
      Me.btnAdd.Text = "Aggiungi..."
      '
      'mnuAddTags
      '
      Me.mnuAddTags.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuAddDigitalTag, Me.mnuAddNumericTag, Me.mnuAddTagFormula, Me.mnuIPICPLC, Me.MenuItem2})
      '
      'mnuAddDigitalTag
      '
      Me.mnuAddDigitalTag.Index = 0
      Me.mnuAddDigitalTag.Text = "Tag Digitale"
      '
      'mnuAddNumericTag
      '
      Me.mnuAddNumericTag.Index = 1
      Me.mnuAddNumericTag.Text = "Tag Numerico"
      '
      'mnuAddTagFormula
      '
      Me.mnuAddTagFormula.Index = 2
      Me.mnuAddTagFormula.Text = "Tag Formula"
      '
      'mnuIPICPLC
      '
      Me.mnuIPICPLC.Index = 3
      Me.mnuIPICPLC.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuAddPICClock, Me.mnuAddPICTimeTag, Me.mnuAddPICOnOffProgram, Me.mnuAddPICPID, Me.mnuAddPICRegOnOff, Me.mnuAddPICCompensator})
      Me.mnuIPICPLC.Text = "PLC Serie IPIC"
      '
      'mnuAddPICClock
      '
      Me.mnuAddPICClock.Index = 0
      Me.mnuAddPICClock.Text = "Tag Orologio"
      '
      'mnuAddPICTimeTag
      '
      Me.mnuAddPICTimeTag.Index = 1
      Me.mnuAddPICTimeTag.Text = "Tag data e ora generica"
      '
      'mnuAddPICOnOffProgram
      '
      Me.mnuAddPICOnOffProgram.Index = 2
      Me.mnuAddPICOnOffProgram.Text = "Tag Programma On Off"
      '
      'mnuAddPICPID
      '
      Me.mnuAddPICPID.Index = 3
      Me.mnuAddPICPID.Text = "Tag PID"
      '
      'mnuAddPICRegOnOff
      '
      Me.mnuAddPICRegOnOff.Index = 4
      Me.mnuAddPICRegOnOff.Text = "Tag Regolatore On Off"
      '
      'mnuAddPICCompensator
      '
      Me.mnuAddPICCompensator.Index = 5
      Me.mnuAddPICCompensator.Text = "Tag Compensatore"
      '
      'MenuItem2
      '
      Me.MenuItem2.Index = 4
      Me.MenuItem2.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuAddExpClock, Me.mnuAddExpOnOffProgram, Me.mnuAddExpPID, Me.mnuAddExpRegOnOff, Me.mnuAddDataLogger})
      Me.MenuItem2.Text = "PLC Serie Modulo"
      '
      'mnuAddExpClock
      '
      Me.mnuAddExpClock.Index = 0
      Me.mnuAddExpClock.Text = "Tag Orologio"
      '
      'mnuAddExpOnOffProgram
      '
      Me.mnuAddExpOnOffProgram.Index = 1
      Me.mnuAddExpOnOffProgram.Text = "Tag Programma On Off"
      '
      'mnuAddExpPID
      '
      Me.mnuAddExpPID.Index = 2
      Me.mnuAddExpPID.Text = "Tag PID"
      '
      'mnuAddExpRegOnOff
      '
      Me.mnuAddExpRegOnOff.Index = 3
      Me.mnuAddExpRegOnOff.Text = "Tag Regolatore On Off"
      '
      'mnuAddDataLogger
      '
      Me.mnuAddDataLogger.Index = 4
      Me.mnuAddDataLogger.Text = "Tag Data Logger"
      '
      'btnModify
      '
      Me.btnModify.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
      Me.btnModify.ContextMenu = Me.mnuAddTags
      Me.btnModify.FlatStyle = System.Windows.Forms.FlatStyle.System
      Me.btnModify.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
      Me.btnModify.Location = New System.Drawing.Point(176, 308)
      Me.btnModify.Name = "btnModify"
      Me.btnModify.Size = New System.Drawing.Size(67, 25)
      Me.btnModify.TabIndex = 9
      Me.btnModify.Text = "Modifica..."
      '
      'btnDelete
      '
      Me.btnDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
      Me.btnDelete.ContextMenu = Me.mnuAddTags
      Me.btnDelete.FlatStyle = System.Windows.Forms.FlatStyle.System
      Me.btnDelete.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
      Me.btnDelete.Location = New System.Drawing.Point(256, 308)
      Me.btnDelete.Name = "btnDelete"
      Me.btnDelete.Size = New System.Drawing.Size(67, 25)
      Me.btnDelete.TabIndex = 10
      Me.btnDelete.Text = "Elimina"
      '
      'Hlp
      '
      Me.Hlp.HelpNamespace = "Guida.chm"
      '
      'lswTags
      '
      Me.lswTags.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.lswTags.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colName, Me.colDescription, Me.colReadWrite, Me.colSource, Me.colType, Me.colUpdateTime, Me.colPasswordrequired, Me.colLevel})
      Me.lswTags.ContextMenu = Me.mnuTag
      Me.lswTags.FullRowSelect = True
      Me.Hlp.SetHelpKeyword(Me.lswTags, "Tags")
      Me.Hlp.SetHelpNavigator(Me.lswTags, System.Windows.Forms.HelpNavigator.KeywordIndex)
      Me.lswTags.HideSelection = False
      Me.lswTags.Location = New System.Drawing.Point(2, 0)
      Me.lswTags.Name = "lswTags"
      Me.Hlp.SetShowHelp(Me.lswTags, True)
      Me.lswTags.Size = New System.Drawing.Size(493, 300)
      Me.lswTags.SmallImageList = Me.imlTags
      Me.lswTags.Sorting = System.Windows.Forms.SortOrder.Ascending
      Me.lswTags.TabIndex = 14
      Me.lswTags.UseCompatibleStateImageBehavior = False
      Me.lswTags.View = System.Windows.Forms.View.Details
      '
      'colName
      '
      Me.colName.Text = "Nome"
      Me.colName.Width = 180
      '
      'colDescription
      '
      Me.colDescription.Text = "Descrizione"
      Me.colDescription.Width = 250
      '
      'colReadWrite
      '
      Me.colReadWrite.Text = "Accesso"
      '
      'colSource
      '
      Me.colSource.Text = "Source"
      Me.colSource.Width = 140
      '
      'colType
      '
      Me.colType.Text = "Tipo"
      Me.colType.Width = 90
      '
      'colUpdateTime
      '
      Me.colUpdateTime.Text = "Polling (ms)"
      Me.colUpdateTime.Width = 75
      '
      'colPasswordrequired
      '
      Me.colPasswordrequired.Text = "Password"
      '
      'colLevel
      '
      Me.colLevel.Text = "Accesso consentito a..."
      Me.colLevel.Width = 130
      '
      'mnuTagsNode
      '
      Me.mnuTagsNode.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuTagsNodeNewGroup})
      '
      'mnuTagsNodeNewGroup
      '
      Me.mnuTagsNodeNewGroup.Index = 0
      Me.mnuTagsNodeNewGroup.Text = "Nuovo Gruppo...."
      '
      'mnuTagsGroupNode
      '
      Me.mnuTagsGroupNode.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuTagsGroupNodeNewGroup, Me.MenuItem3, Me.mnuTagsGroupNodeRename})
      '
      'mnuTagsGroupNodeNewGroup
      '
      Me.mnuTagsGroupNodeNewGroup.Index = 0
      Me.mnuTagsGroupNodeNewGroup.Text = "Nuovo Gruppo...."
      '
      'MenuItem3
      '
      Me.MenuItem3.Index = 1
      Me.MenuItem3.Text = "-"
      '
      'mnuTagsGroupNodeRename
      '
      Me.mnuTagsGroupNodeRename.Index = 2
      Me.mnuTagsGroupNodeRename.Text = "Rinomina"
      '
      'Splitter1
      '
      Me.Splitter1.Location = New System.Drawing.Point(156, 0)
      Me.Splitter1.Name = "Splitter1"
      Me.Splitter1.Size = New System.Drawing.Size(3, 338)
      Me.Splitter1.TabIndex = 12
      Me.Splitter1.TabStop = False
      '
      'Panel1
      '
      Me.Panel1.Controls.Add(Me.btnApply)
      Me.Panel1.Controls.Add(Me.btnAdd)
      Me.Panel1.Controls.Add(Me.btnCancel)
      Me.Panel1.Controls.Add(Me.btnModify)
      Me.Panel1.Controls.Add(Me.btnDelete)
      Me.Panel1.Controls.Add(Me.lswTags)
      Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
      Me.Panel1.Location = New System.Drawing.Point(159, 0)
      Me.Panel1.Name = "Panel1"
      Me.Panel1.Size = New System.Drawing.Size(497, 338)
      Me.Panel1.TabIndex = 13
      '
      'trwNodes
      '
      Me.trwNodes.Dock = System.Windows.Forms.DockStyle.Left
      Me.trwNodes.HideSelection = False
      Me.trwNodes.ImageIndex = 0
      Me.trwNodes.ImageList = Me.imlTags
      Me.trwNodes.Location = New System.Drawing.Point(0, 0)
      Me.trwNodes.Name = "trwNodes"
      Me.trwNodes.SelectedImageIndex = 0
      Me.trwNodes.Size = New System.Drawing.Size(156, 338)
      Me.trwNodes.TabIndex = 17
      '
      'UITagsList
      '
      Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
      Me.ClientSize = New System.Drawing.Size(656, 338)
      Me.Controls.Add(Me.Panel1)
      Me.Controls.Add(Me.Splitter1)
      Me.Controls.Add(Me.trwNodes)
      Me.Hlp.SetHelpKeyword(Me, "Tags")
      Me.Hlp.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
      Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
      Me.MinimizeBox = False
      Me.Name = "UITagsList"
      Me.Hlp.SetShowHelp(Me, True)
      Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
      Me.Text = "Elenco Variabili /Tags"
      Me.Panel1.ResumeLayout(False)
      Me.ResumeLayout(False)

    End Sub

  End Class
End Namespace
