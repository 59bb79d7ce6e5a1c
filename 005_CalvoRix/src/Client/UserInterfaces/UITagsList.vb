' Shows a system's tags in two panes, a tree of dotted group names and a detailed list of the tags
' in the chosen group, and lets the user add, edit, delete, copy, paste and re-address those tags.
' On load, FillTagsGroupNode builds the group tree from each tag's GroupName, and selecting a tree
' node makes trwNodes_AfterSelect rebuild SelectedPath from the node texts and call FillTags to
' list exactly that group. SelectedPath is the shared state behind everything else: each lookup
' rebuilds a tag key as SelectedPath, a dot and the list item's text, and new or pasted tags take
' it as their group. Edits go through UITagProperties or UINumberEntry dialogs, after which
' FillTags is run again, and renaming a group rewrites the full names of the tags under it
' together with their icon links. The Tags property must be set before the form loads, and OpenAs
' decides whether a double-click edits or associates.
Imports System.Collections.Specialized
Imports CalvoRix.Lib.SystemStructure
Imports CalvoRix.Client.SystemStructure
Imports CalvoRix.Lib
Imports CalvoRix.Client.Access


Namespace Client.UserInterfaces

  Public Class UITagsList

    ''' <summary>
    ''' Indices into the image list shared by the tree and the list view; the PID and EXP PID kinds
    ''' both map to index 4, so they show the same picture.
    ''' </summary>
    Private Enum TreeImages As Integer
      NumericTagImage = 0
      DigitalTagImage = 1
      ClockTagImage = 2
      OnOffProgramTagImage = 3
      PIDTagImage = 4
      EXPTagImage = 4
      FormulaTag = 5
      CompensatorTagImage = 6
      TagsImage = 7
      OPCServersImage = 8
      NodeImage = 9
      RegOnOffTagImage = 10
      DataLogger = 11
    End Enum

    ''' <summary>
    ''' Common base for the tree's node kinds, so that the handlers can tell the root, the OPC node
    ''' and group nodes apart with TypeOf.
    ''' </summary>
    Private Class ExtendedNode
      Inherits System.Windows.Forms.TreeNode

      Public Sub New()
      End Sub

    End Class

    ''' <summary>
    ''' Root of the group tree; trwNodes_AfterSelect stops climbing when it reaches a node without a
    ''' parent and fills the list only when that node is of this type.
    ''' </summary>
    Private Class TagsNode
      Inherits ExtendedNode

      Public Sub New()
        Me.Text = "Tags"
        Me.ImageIndex = UITagsList.TreeImages.TagsImage
        Me.SelectedImageIndex = Me.ImageIndex
      End Sub

    End Class

    Private Class OPCsNode
      Inherits ExtendedNode

      Public Sub New()
        Me.Text = "OPC Servers"
        Me.ImageIndex = UITagsList.TreeImages.OPCServersImage
        Me.SelectedImageIndex = Me.ImageIndex
      End Sub

    End Class

    ''' <summary>
    ''' A group level in the tree; its Text is one segment of a dotted GroupName, and "Node" is only
    ''' the caption a freshly created group carries before the user renames it.
    ''' </summary>
    Private Class TagsGroupNode
      Inherits ExtendedNode

      Public Sub New()
        Me.Text = "Node"
        Me.ImageIndex = UITagsList.TreeImages.NodeImage
        Me.SelectedImageIndex = Me.ImageIndex
      End Sub

    End Class

    ''' <summary>
    ''' AssociateToIcon makes the apply button read "Associate" and double-click apply; Normal makes
    ''' it read "OK" and double-click edit.
    ''' </summary>
    Public Enum OpenType
      AssociateToIcon
      Normal
    End Enum

    ''' <summary>
    ''' Index of the list column last used for sorting; -1 means no column has been clicked yet, so
    ''' the first click on any column sorts ascending.
    ''' </summary>
    Private sortColumn As Integer = -1
    Private mOpenAs As OpenType
    ''' <summary>
    ''' Root of the group tree, filled by FillTagsGroupNode and added to trwNodes in Load.
    ''' </summary>
    Private newTagsNode As New TagsNode
    Private newOPCsNode As New OPCsNode

    'Parte Publica
    Private SelectedPath As String
    ''' <summary>
    ''' Runtime class names of the tags to show, compared against TypeName(tg) in FillTags; when it
    ''' is empty every tag of the group is listed.
    ''' </summary>
    Public Filter As New StringCollection

    ''' <summary>
    ''' Tag collection this form reads and edits, keyed by full dotted name; it is set only through
    ''' the Tags property.
    ''' </summary>
    Private mTags As Tags

    Public Sub New()
      MyBase.New()

      'Chiamata richiesta da Windows Form Designer.
      InitializeComponent()

      'Aggiungere il codice di inizzializzazione dopo la chiamata a InitializeComponent

    End Sub

    ''' <summary>
    ''' Besides storing the mode, sets the apply button's caption at once, so the caption always
    ''' matches the last mode assigned.
    ''' </summary>
    Public WriteOnly Property OpenAs() As OpenType
      Set(ByVal Value As OpenType)
        Me.mOpenAs = Value
        If Value = OpenType.Normal Then
          Me.btnApply.Text = CalvoRix.Common.Resources.StringResources.StringName(Common.Resources.StringResources.StringNames.OK)
        Else
          Me.btnApply.Text = CalvoRix.Common.Resources.StringResources.StringName(Common.Resources.StringResources.StringNames.Associate)
        End If
      End Set
    End Property


    ''' <summary>
    ''' Must be assigned before the form loads, because Load walks this collection to build the
    ''' group tree.
    ''' </summary>
    Public WriteOnly Property Tags() As CalvoRix.Client.SystemStructure.Tags
      Set(ByVal Value As CalvoRix.Client.SystemStructure.Tags)
        mTags = Value
      End Set
    End Property


    ''' <summary>
    ''' Turns every non-empty GroupName into a chain of tree nodes under the root, reusing nodes
    ''' already present, so tags sharing a prefix share branches; for example "Plant.Boiler" and
    ''' "Plant.Pump" give one "Plant" node with two children.
    ''' </summary>
    Private Sub FillTagsGroupNode()
      Dim newstr As New StringCollection
      Dim NewNameRead As String
      Dim tg As CalvoRix.Client.SystemStructure.Tag

      For Each tg In mTags
        If tg.GroupName <> "" Then
          NewNameRead = tg.GroupName
          Dim index As Integer
          Dim str As String = ""
          ' Splits the group name on dots by hand: "A.B" gives "A","B"; a doubled dot as in "A..B"
          ' adds an empty segment, while a trailing dot adds nothing.
          For index = 0 To NewNameRead.Length - 1
            If NewNameRead.Substring(index, 1) = "." Then
              newstr.Add(str)
              str = ""
            Else
              str &= NewNameRead.Substring(index, 1)
            End If
          Next
          If str <> "" Then
            newstr.Add(str)
          End If


          'ADD NODES
          Dim tmpNode As ExtendedNode
          ' LookForNode returns either an existing child with that text or a new detached node, so
          ' the Contains check decides whether it still has to be attached.
          tmpNode = LookForNode(newTagsNode, newstr(0))
          If Not NewTagsNode.Nodes.Contains(tmpNode) Then
            Me.NewTagsNode.Nodes.Add(tmpNode)
          End If
          ' Walks down one level per remaining segment, making each found or created node the
          ' parent of the next.
          For index = 1 To newstr.Count - 1
            Dim tmpnode2 As ExtendedNode
            tmpnode2 = LookForNode(tmpNode, newstr(index))
            If Not tmpNode.Nodes.Contains(tmpnode2) Then
              tmpNode.Nodes.Add(tmpnode2)
            End If
            tmpNode = tmpnode2
          Next
          ' The segment list is reused across tags, so it is cleared here or the next tag's
          ' segments would be appended to this one's.
          newstr.Clear()
        End If
      Next
    End Sub

    ''' <summary>
    ''' Returns the child of Parent whose Text equals Name or, when none matches, a new group node
    ''' with that text that is not yet added to any parent.
    ''' </summary>
    Private Function LookForNode(ByVal Parent As ExtendedNode, ByVal Name As String) As TagsGroupNode
      Dim CheckNode As ExtendedNode
      For Each CheckNode In Parent.Nodes
        If CheckNode.Text = Name Then
          Return CheckNode
        End If
      Next
      CheckNode = New TagsGroupNode
      CheckNode.Text = Name
      Return CheckNode
    End Function

    ''' <summary>
    ''' Rebuilds the list with the tags whose GroupName equals filtergroup exactly, so subgroups are
    ''' not included; an empty filtergroup lists only tags that have no group.
    ''' </summary>
    Private Sub FillTags(ByVal filtergroup As String)
      Dim insertit As Boolean = False
      Dim NewItem As ListViewItem
      Dim NewSubItem As ListViewItem.ListViewSubItem
      Dim tg As CalvoRix.Client.SystemStructure.Tag
      Dim filt As String
      Dim DefaultForeColor As Color = Color.Black
      Dim DefaultBackColor As Color = Me.lswTags.BackColor

      ' Old rows are removed before the update block, so the list starts empty even if no tag
      ' matches.
      Me.lswTags.Items.Clear()

      Me.lswTags.BeginUpdate()
      For Each tg In mTags
        ' Uses the non-short-circuit And, so every part of the condition is evaluated for each
        ' tag; with filtergroup "" only ungrouped tags pass.
        If (filtergroup <> "" And tg.Name.Length >= filtergroup.Length AndAlso tg.GroupName = filtergroup) Or (filtergroup = "" And tg.GroupName = "") Then
          ' Row colour: tags in alarm are red, writable tags green and read-only tags blue; the
          ' background is always the list's own.
          If tg.Allarm Then 'New 08/05/2007 Added changed border and font color 
            DefaultForeColor = Color.Red
            DefaultBackColor = Me.lswTags.BackColor
          Else
            DefaultBackColor = Me.lswTags.BackColor
            If tg.WriteTag Then
              DefaultForeColor = Color.Green
            Else
              DefaultForeColor = Color.Blue
            End If
          End If
          insertit = False

          ' Membership test against Filter by class name, so a subclass does not match its base
          ' class's name.
          If Filter.Count = 0 Then
            insertit = True
          Else
            For Each filt In Filter
              If filt = TypeName(tg) Then
                insertit = True
                Exit For
              End If
            Next
          End If
          If insertit Then
            NewItem = New ListViewItem
            NewItem.ForeColor = DefaultForeColor
            NewItem.BackColor = DefaultBackColor
            NewItem.Text = tg.ShortName

            NewSubItem = New ListViewItem.ListViewSubItem
            NewSubItem.Text = tg.Description
            NewItem.SubItems.Add(NewSubItem)

            NewSubItem = New ListViewItem.ListViewSubItem
            If tg.WriteTag Then
              NewSubItem.Text = CalvoRix.Common.Resources.StringResources.StringName(Common.Resources.StringResources.StringNames.ReadAndWrite)
            Else
              NewSubItem.Text = CalvoRix.Common.Resources.StringResources.StringName(Common.Resources.StringResources.StringNames.ReadOnly)
            End If
            NewItem.SubItems.Add(NewSubItem)

            NewSubItem = New ListViewItem.ListViewSubItem
            ' The source column shows, in this order of priority, the OPC item name, the channel
            ' and header of special tags, or the source text with the bit number for digital tags;
            ' formula tags without a source show their expression, and everything else "-".
            If tg.HasSource Then
              If TypeOf tg Is DigitalTag Then
                NewSubItem.Text = tg.Source.ToString & " (Bit:" & CType(tg, DigitalTag).NumberOfBit.ToString & ")"
              ElseIf TypeOf tg Is SpecialTag Then
                NewSubItem.Text = tg.Source.ChannelAndHeaderToString
              Else
                NewSubItem.Text = tg.Source.ToString
              End If
              If tg.IsOPCItem Then
                NewSubItem.Text = tg.OPCItem
              End If
            ElseIf TypeOf tg Is FormulaTag Then
              If CType(tg, FormulaTag).Formula IsNot Nothing Then
                NewSubItem.Text = CType(tg, FormulaTag).Formula.Expression
              Else
                NewSubItem.Text = "-"
              End If
            Else
              NewSubItem.Text = "-"
            End If
            NewItem.SubItems.Add(NewSubItem)

            ' Type column: one sub-item is added per matching type check, so a tag that passes
            ' more than one check gets more than one type cell and the image of the last matching
            ' check.
            If TypeOf tg Is NumericTag Then
              NewSubItem = New ListViewItem.ListViewSubItem
              NewSubItem.Text = CalvoRix.Common.Resources.StringResources.StringName(Common.Resources.StringResources.StringNames.NumericTag)
              NewItem.ImageIndex = UITagsList.TreeImages.NumericTagImage
              ' A formula tag also passes the numeric check, so within that branch its text and
              ' image are replaced instead of adding a second cell.
              If TypeOf tg Is FormulaTag Then
                NewSubItem.Text = CalvoRix.Common.Resources.StringResources.StringName(Common.Resources.StringResources.StringNames.FormulaTag)
                NewItem.ImageIndex = UITagsList.TreeImages.FormulaTag
              End If
              NewItem.SubItems.Add(NewSubItem)
            End If

            If TypeOf tg Is PICPIDTag Then
              NewSubItem = New ListViewItem.ListViewSubItem
              NewSubItem.Text = CalvoRix.Common.Resources.StringResources.StringName(Common.Resources.StringResources.StringNames.PICPIDTag)
              NewItem.ImageIndex = UITagsList.TreeImages.PIDTagImage
              NewItem.SubItems.Add(NewSubItem)
            End If

            If TypeOf tg Is EXPPIDTag Then
              NewSubItem = New ListViewItem.ListViewSubItem
              NewSubItem.Text = CalvoRix.Common.Resources.StringResources.StringName(Common.Resources.StringResources.StringNames.EXPPIDTag)
              NewItem.ImageIndex = UITagsList.TreeImages.PIDTagImage
              NewItem.SubItems.Add(NewSubItem)
            End If

            If TypeOf tg Is PICCompensatorTag Then
              NewSubItem = New ListViewItem.ListViewSubItem
              NewSubItem.Text = CalvoRix.Common.Resources.StringResources.StringName(Common.Resources.StringResources.StringNames.PICCompensatorTag)
              NewItem.ImageIndex = UITagsList.TreeImages.CompensatorTagImage
              NewItem.SubItems.Add(NewSubItem)
            End If

            If TypeOf tg Is DataLoggerTag Then
              NewSubItem = New ListViewItem.ListViewSubItem
              NewSubItem.Text = "Data Logger"
              NewItem.ImageIndex = UITagsList.TreeImages.DataLogger
              NewItem.SubItems.Add(NewSubItem)
            End If


            If TypeOf tg Is DigitalTag Then
              NewSubItem = New ListViewItem.ListViewSubItem
              NewSubItem.Text = CalvoRix.Common.Resources.StringResources.StringName(Common.Resources.StringResources.StringNames.DigitalTag)
              NewItem.ImageIndex = UITagsList.TreeImages.DigitalTagImage
              NewItem.SubItems.Add(NewSubItem)
            End If

            If TypeOf tg Is ClockTag Then
              NewSubItem = New ListViewItem.ListViewSubItem
              NewSubItem.Text = CalvoRix.Common.Resources.StringResources.StringName(Common.Resources.StringResources.StringNames.ClockTag)
              NewItem.ImageIndex = UITagsList.TreeImages.ClockTagImage
              NewItem.SubItems.Add(NewSubItem)
            End If

            If TypeOf tg Is OnOffProgramTag Then
              NewSubItem = New ListViewItem.ListViewSubItem
              NewSubItem.Text = CalvoRix.Common.Resources.StringResources.StringName(Common.Resources.StringResources.StringNames.OnOffProgramTag)
              NewItem.ImageIndex = UITagsList.TreeImages.OnOffProgramTagImage
              NewItem.SubItems.Add(NewSubItem)
            End If

            If TypeOf tg Is PICRegOnOffTag Then
              NewSubItem = New ListViewItem.ListViewSubItem
              NewSubItem.Text = CalvoRix.Common.Resources.StringResources.StringName(Common.Resources.StringResources.StringNames.PICRegOnOffTag)
              NewItem.ImageIndex = UITagsList.TreeImages.RegOnOffTagImage
              NewItem.SubItems.Add(NewSubItem)
            End If


            ' Refresh interval column, shown as the plain number held by UpdateEvery.
            NewSubItem = New ListViewItem.ListViewSubItem
            NewSubItem.Text = tg.UpdateEvery.ToString
            NewItem.SubItems.Add(NewSubItem)

            ' Password and login-level columns only mean something for writable tags; read-only
            ' rows get "-" in both so every row keeps the same column count.
            If tg.WriteTag Then
              NewSubItem = New ListViewItem.ListViewSubItem
              NewSubItem.Text = CStr(IIf(tg.PasswordRequired, CalvoRix.Common.Resources.StringResources.StringName(Common.Resources.StringResources.StringNames.Yes), CalvoRix.Common.Resources.StringResources.StringName(Common.Resources.StringResources.StringNames.No)))
              NewItem.SubItems.Add(NewSubItem)

              NewSubItem = New ListViewItem.ListViewSubItem
              NewSubItem.Text = CalvoRix.Common.Resources.StringResources.LoginLevel(CInt(tg.LoginModifyLevel))
              NewItem.SubItems.Add(NewSubItem)

            Else

              NewSubItem = New ListViewItem.ListViewSubItem
              NewSubItem.Text = "-"
              NewItem.SubItems.Add(NewSubItem)

              NewSubItem = New ListViewItem.ListViewSubItem
              NewSubItem.Text = "-"
              NewItem.SubItems.Add(NewSubItem)

            End If
            Me.lswTags.Items.Add(NewItem)
          End If
        End If
      Next
      ' EndUpdate pairs with BeginUpdate above, so the list repaints once after all rows are
      ' added; focus then returns to the list.
      Me.lswTags.EndUpdate()
      Me.lswTags.Select()

    End Sub


    ''' <summary>
    ''' Resolves the first selected row to its tag by rebuilding the full key, e.g. path
    ''' "Plant.Boiler" and row "Temp" give "Plant.Boiler.Temp"; returns Nothing when nothing is
    ''' selected or the key is missing.
    ''' </summary>
    Public ReadOnly Property TagSelected() As Tag
      Get
        'Ritorna il tag selezionato
        If Me.lswTags.SelectedItems.Count = 0 Then Return Nothing
        If mTags.Contains(SelectedPath & CStr(IIf(SelectedPath <> "", ".", "")) & Me.lswTags.SelectedItems(0).Text) Then
          Return mTags(SelectedPath & CStr(IIf(SelectedPath <> "", ".", "")) & Me.lswTags.SelectedItems(0).Text)
        Else
          Return Nothing
        End If

      End Get
    End Property

    Private Sub btnAdd_Click(ByVal sender As System.Object, _
                             ByVal e As System.EventArgs) Handles btnAdd.Click
      ' Opens the add-tag context menu just inside the button's corner; each menu item creates a
      ' different kind of tag.
      mnuAddTags.Show(btnAdd, New Point(2, 2))
    End Sub

    Private Sub lstAddTag_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub


    ''' <summary>
    ''' Edits a copy of the selected tag so that cancelling the dialog leaves the stored tag
    ''' untouched.
    ''' </summary>
    Private Sub btnModify_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnModify.Click
      'Edita i valori della variabile selezionata
      Dim Name As String
      If Me.lswTags.SelectedItems.Count > 0 Then
        Name = SelectedPath & CStr(IIf(SelectedPath <> "", ".", "")) & Me.lswTags.SelectedItems(0).Text
      Else
        Common.Resources.Messages.ShowMessageDialog(Me, Common.Resources.Messages.MessageNames.NoTagSelected)
        Exit Sub
      End If
      Dim TagF As New UITagProperties
      TagF.Tags = mTags
      TagF.TagToModify = mTags(Name).Clone
      If TagF.ShowDialog(Me) = DialogResult.OK Then
        ' The old entry is removed by its old key before adding the edited copy, since the dialog
        ' may have changed the name; icons are then relinked so they point to the new object.
        mTags.Remove(Name)
        mTags.Add(TagF.TagToModify)
        ClientEngine.LinkTagToIcons()
        FillTags(SelectedPath)
      End If
      Me.lswTags.Select()

    End Sub

    ''' <summary>
    ''' Each add handler follows the same steps: create a tag with default security, show
    ''' UITagProperties on it with the open system's tag collection, and add it and refresh only
    ''' when the dialog returns OK.
    ''' </summary>
    Private Sub mnuAddDigitalTag_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAddDigitalTag.Click
      Dim TagF As New UITagProperties
      Dim dtg As New CalvoRix.Client.SystemStructure.DigitalTag()
      dtg.LoginModifyLevel = Security.LevelOfSecurity.Level1
      dtg.PasswordRequired = True
      dtg.WriteTag = False
      dtg.GroupName = SelectedPath
      TagF.Tags = ClientEngine.OpenSystem.Tags
      TagF.TagToModify = dtg
      If TagF.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
        ClientEngine.OpenSystem.Tags.Add(dtg)
        FillTags(SelectedPath)
      End If
    End Sub

    ''' <summary>
    ''' Clock and time tags start writable at security Level2, and this handler does not assign
    ''' SelectedPath as their group.
    ''' </summary>
    Private Sub mnuAddPICClock_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAddPICClock.Click
      Dim TagF As New UITagProperties
      Dim tg As New CalvoRix.Client.SystemStructure.PICClockTag()
      tg.LoginModifyLevel = Security.LevelOfSecurity.Level2
      tg.PasswordRequired = True
      tg.WriteTag = True
      TagF.Tags = ClientEngine.OpenSystem.Tags
      TagF.TagToModify = tg
      If TagF.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
        ClientEngine.OpenSystem.Tags.Add(tg)
        FillTags(SelectedPath)
      End If
    End Sub

    Private Sub mnuAddEXPClock_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAddExpClock.Click
      Dim TagF As New UITagProperties
      Dim tg As New CalvoRix.Client.SystemStructure.EXPClockTag()
      tg.LoginModifyLevel = Security.LevelOfSecurity.Level2
      tg.PasswordRequired = True
      tg.WriteTag = True
      TagF.Tags = ClientEngine.OpenSystem.Tags
      TagF.TagToModify = tg
      If TagF.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
        ClientEngine.OpenSystem.Tags.Add(tg)
        FillTags(SelectedPath)
      End If
    End Sub

    Private Sub mnuAddPICTimeTag_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAddPICTimeTag.Click
      Dim TagF As New UITagProperties
      Dim tg As New CalvoRix.Client.SystemStructure.PICTimeTag()
      tg.LoginModifyLevel = Security.LevelOfSecurity.Level2
      tg.PasswordRequired = True
      tg.WriteTag = True
      TagF.Tags = ClientEngine.OpenSystem.Tags
      TagF.TagToModify = tg
      If TagF.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
        ClientEngine.OpenSystem.Tags.Add(tg)
        FillTags(SelectedPath)
      End If
    End Sub

    ''' <summary>
    ''' Numeric and digital tags start read-only at Level1, placed in the currently selected group.
    ''' </summary>
    Private Sub mnuAddNumericTag_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAddNumericTag.Click
      Dim TagF As New UITagProperties
      Dim tg As New CalvoRix.Client.SystemStructure.NumericTag()
      tg.LoginModifyLevel = Security.LevelOfSecurity.Level1
      tg.PasswordRequired = True
      tg.WriteTag = False
      tg.GroupName = SelectedPath
      TagF.Tags = ClientEngine.OpenSystem.Tags
      TagF.TagToModify = tg
      If TagF.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
        ClientEngine.OpenSystem.Tags.Add(tg)
        FillTags(SelectedPath)
      End If
    End Sub

    Private Sub mnuAddTagFormula_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAddTagFormula.Click
      Dim TagF As New UITagProperties
      Dim tg As New CalvoRix.Client.SystemStructure.FormulaTag()
      tg.LoginModifyLevel = Security.LevelOfSecurity.Level1
      tg.PasswordRequired = True
      tg.WriteTag = False
      ' A formula tag starts with no source, so the list shows its expression, or "-", instead of
      ' a source address.
      tg.Source = Nothing
      tg.GroupName = SelectedPath
      TagF.Tags = ClientEngine.OpenSystem.Tags
      TagF.TagToModify = tg
      If TagF.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
        ClientEngine.OpenSystem.Tags.Add(tg)
        FillTags(SelectedPath)
      End If
    End Sub

    Private Sub mnuAddPICPID_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAddPICPID.Click
      Dim TagF As New UITagProperties
      Dim tg As New CalvoRix.Client.SystemStructure.PICPIDTag()
      tg.LoginModifyLevel = Security.LevelOfSecurity.Level1
      tg.PasswordRequired = True
      tg.WriteTag = True
      tg.GroupName = SelectedPath
      TagF.Tags = ClientEngine.OpenSystem.Tags
      TagF.TagToModify = tg
      If TagF.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
        ClientEngine.OpenSystem.Tags.Add(tg)
        FillTags(SelectedPath)
      End If
    End Sub

    Private Sub mnuAddPICRegOnOff_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAddPICRegOnOff.Click
      Dim TagF As New UITagProperties
      Dim tg As New CalvoRix.Client.SystemStructure.PICRegOnOffTag()
      tg.LoginModifyLevel = Security.LevelOfSecurity.Level1
      tg.PasswordRequired = True
      tg.WriteTag = True
      tg.GroupName = SelectedPath
      TagF.Tags = ClientEngine.OpenSystem.Tags
      TagF.TagToModify = tg
      If TagF.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
        ClientEngine.OpenSystem.Tags.Add(tg)
        FillTags(SelectedPath)
      End If
    End Sub

    Private Sub mnuAddPICCompensator_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAddPICCompensator.Click
      Dim TagF As New UITagProperties
      Dim tg As New CalvoRix.Client.SystemStructure.PICCompensatorTag()
      tg.LoginModifyLevel = Security.LevelOfSecurity.Level1
      tg.PasswordRequired = True
      tg.WriteTag = True
      tg.GroupName = SelectedPath
      TagF.Tags = ClientEngine.OpenSystem.Tags
      TagF.TagToModify = tg
      If TagF.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
        ClientEngine.OpenSystem.Tags.Add(tg)
        FillTags(SelectedPath)
      End If
    End Sub

    Private Sub mnuAddPICOnOffProgram_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAddPICOnOffProgram.Click
      Dim TagF As New UITagProperties
      Dim tg As New CalvoRix.Client.SystemStructure.PICOnOffProgramTag()
      tg.LoginModifyLevel = Security.LevelOfSecurity.Level1
      tg.PasswordRequired = True
      tg.WriteTag = True
      tg.GroupName = SelectedPath
      TagF.Tags = ClientEngine.OpenSystem.Tags
      TagF.TagToModify = tg
      If TagF.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
        ClientEngine.OpenSystem.Tags.Add(tg)
        FillTags(SelectedPath)
      End If
    End Sub

    Private Sub mnuAddEXPOnOffProgram_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAddExpOnOffProgram.Click
      Dim TagF As New UITagProperties
      Dim tg As New CalvoRix.Client.SystemStructure.EXPOnOffProgramTag()
      tg.LoginModifyLevel = Security.LevelOfSecurity.Level1
      tg.PasswordRequired = True
      tg.WriteTag = True
      tg.GroupName = SelectedPath
      TagF.Tags = ClientEngine.OpenSystem.Tags
      TagF.TagToModify = tg
      If TagF.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
        ClientEngine.OpenSystem.Tags.Add(tg)
        FillTags(SelectedPath)
      End If
    End Sub

    Private Sub mnuAddExpPID_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAddExpPID.Click
      Dim TagF As New UITagProperties
      Dim tg As New CalvoRix.Client.SystemStructure.EXPPIDTag()
      tg.LoginModifyLevel = Security.LevelOfSecurity.Level1
      tg.PasswordRequired = True
      tg.WriteTag = True
      tg.GroupName = SelectedPath
      TagF.Tags = ClientEngine.OpenSystem.Tags
      TagF.TagToModify = tg
      If TagF.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
        ClientEngine.OpenSystem.Tags.Add(tg)
        FillTags(SelectedPath)
      End If
    End Sub

    Private Sub mnuAddDataLogger_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuAddDataLogger.Click
      Dim TagF As New UITagProperties
      Dim tg As New CalvoRix.Client.SystemStructure.DataLoggerTag()
      tg.LoginModifyLevel = Security.LevelOfSecurity.Level1
      tg.PasswordRequired = True
      tg.WriteTag = True
      tg.GroupName = SelectedPath
      TagF.Tags = ClientEngine.OpenSystem.Tags
      TagF.TagToModify = tg
      If TagF.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
        ClientEngine.OpenSystem.Tags.Add(tg)
        FillTags(SelectedPath)
      End If
    End Sub

    Private Sub mnuAddExpRegOnOff_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAddExpRegOnOff.Click
      Dim TagF As New UITagProperties
      Dim tg As New CalvoRix.Client.SystemStructure.EXPRegOnOffTag()
      tg.LoginModifyLevel = Security.LevelOfSecurity.Level1
      tg.PasswordRequired = True
      tg.WriteTag = True
      tg.GroupName = SelectedPath
      TagF.Tags = ClientEngine.OpenSystem.Tags
      TagF.TagToModify = tg
      If TagF.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
        ClientEngine.OpenSystem.Tags.Add(tg)
        FillTags(SelectedPath)
      End If
    End Sub


    ''' <summary>
    ''' Deletes every selected row after one confirmation, removing each tag from the open system by
    ''' its full key and its row from the list directly, without calling FillTags.
    ''' </summary>
    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
      'Elimina la variabile selezionata 
      Dim Name As String
      Dim Item As ListViewItem

      If Me.lswTags.SelectedItems.Count > 0 Then
        If CalvoRix.Common.Resources.Questions.ShowQuestionDialog(Me, Common.Resources.Questions.QuestionNames.DeleteTag) = DialogResult.Yes Then
          For Each Item In Me.lswTags.SelectedItems
            Name = SelectedPath & CStr(IIf(SelectedPath <> "", ".", "")) & Item.Text
            ClientEngine.OpenSystem.Tags.Remove(Name)
            Me.lswTags.Items.Remove(Item)
          Next
        End If
      Else
        CalvoRix.Common.Resources.Messages.ShowMessageDialog(Me, Common.Resources.Messages.MessageNames.NoTagSelected)
      End If
      Me.lswTags.Select()

    End Sub

    ''' <summary>
    ''' With no tag selected the dialog result is forced to Cancel, so a caller never receives OK
    ''' without a tag to associate.
    ''' </summary>
    Private Sub btnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApply.Click
      'Associa il tag all'icona selezionata
      If Me.TagSelected Is Nothing Then
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
      End If

    End Sub

    ''' <summary>
    ''' Asks for one channel number in the range 1 to 255 and writes it to the source of every
    ''' selected tag; tags without a source are skipped silently.
    ''' </summary>
    Private Sub mnuModifyChannel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuModifyChannel.Click
      If Me.lswTags.SelectedItems.Count > 0 Then
        Dim Item As ListViewItem
        Dim NewValue As New UINumberEntry()
        NewValue.Number.Filter = CalvoRixNumericLinkBox.AcceptFilter.Base10
        NewValue.Number.MinValue = 1
        NewValue.Number.MaxValue = 255
        NewValue.Number.Digits = 2
        NewValue.Number.Value = 1
        NewValue.Label = CalvoRix.Common.Resources.StringResources.StringName(Common.Resources.StringResources.StringNames.NewChannel)
        If NewValue.ShowDialog = Windows.Forms.DialogResult.OK Then
          Dim tg As Tag
          For Each Item In Me.lswTags.SelectedItems
            ' The row text is trimmed before building the key, unlike TagSelected and
            ' btnModify_Click, which use it as it stands.
            tg = mTags(SelectedPath & CStr(IIf(SelectedPath <> "", ".", "")) & Item.Text.Trim)
            If tg.HasSource Then
              tg.Source.Channel = CInt(NewValue.Number.Value)
            End If
          Next
          Me.FillTags(SelectedPath)
        End If
      Else
        CalvoRix.Common.Resources.Messages.ShowMessageDialog(Me, Common.Resources.Messages.MessageNames.NoTagSelected)
      End If

    End Sub

    ''' <summary>
    ''' Same flow as the channel change, but the header accepts 0 to 255 and starts at 0.
    ''' </summary>
    Private Sub mnuModifyHeader_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuModifyHeader.Click
      If Me.lswTags.SelectedItems.Count > 0 Then
        Dim Item As ListViewItem
        Dim NewValue As New UINumberEntry()
        NewValue.Number.Filter = CalvoRixNumericLinkBox.AcceptFilter.Base10
        NewValue.Number.MinValue = 0
        NewValue.Number.MaxValue = 255
        NewValue.Number.Digits = 2
        NewValue.Number.Value = 0
        NewValue.Label = CalvoRix.Common.Resources.StringResources.StringName(Common.Resources.StringResources.StringNames.NewHeader)
        If NewValue.ShowDialog = Windows.Forms.DialogResult.OK Then
          Dim tg As Tag
          For Each Item In Me.lswTags.SelectedItems
            tg = mTags(SelectedPath & CStr(IIf(SelectedPath <> "", ".", "")) & Item.Text.Trim)
            If tg.HasSource Then
              tg.Source.Header = NewValue.Number.Value
            End If
          Next
          Me.FillTags(SelectedPath)
        End If
      Else
        CalvoRix.Common.Resources.Messages.ShowMessageDialog(Me, Common.Resources.Messages.MessageNames.NoTagSelected)
      End If
    End Sub


    '*******************************************
    'Listview
    '*******************************************

    Private Sub lswTags_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lswTags.DoubleClick
      If mOpenAs = OpenType.Normal Then
        Me.btnModify.PerformClick()
      End If
      If mOpenAs = OpenType.AssociateToIcon Then
        Me.btnApply.PerformClick()
      End If
    End Sub


    ''' <summary>
    ''' Clicking a new column sorts it ascending; clicking the same column again flips the order,
    ''' and assigning a new comparer makes the list sort by that column.
    ''' </summary>
    Private Sub lswTags_ColumnClick(ByVal sender As Object, _
                                    ByVal e As System.Windows.Forms.ColumnClickEventArgs) _
                                            Handles lswTags.ColumnClick
      ' Determine whether the column is the same as the last column clicked.
      If e.Column <> sortColumn Then
        ' Set the sort column to the new column.
        Me.sortColumn = e.Column
        ' Set the sort order to ascending by default.
        Me.lswTags.Sorting = SortOrder.Ascending
      Else
        ' Determine what the last sort order was and change it.
        If Me.lswTags.Sorting = SortOrder.Ascending Then
          Me.lswTags.Sorting = SortOrder.Descending
        Else
          Me.lswTags.Sorting = SortOrder.Ascending
        End If
      End If

      ' Call the sort method to manually sort.
      Me.lswTags.Sort()
      ' Set the ListViewItemSorter property to a new ListViewItemComparer
      ' object.
      Me.lswTags.ListViewItemSorter = New CalvoRix.Lib.ListViewItemComparer(e.Column, _
                                                         Me.lswTags.Sorting)
    End Sub

    ''' <summary>
    ''' Fills the shared ClientEngine.CopyTags list with the selected tags, replacing anything
    ''' copied before; the form's own Tag property is used to hold each tag on the way in.
    ''' </summary>
    Private Sub mnuCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCopy.Click

      'Copia la variabile selezionata 
      Dim it As System.Windows.Forms.ListViewItem

      If Me.lswTags.SelectedItems.Count > 0 Then


        ClientEngine.CopyTags.Clear()
        For Each it In Me.lswTags.SelectedItems
          Me.Tag = mTags(SelectedPath & CStr(IIf(SelectedPath <> "", ".", "")) & it.Text.Trim)
          ClientEngine.CopyTags.Add(Me.Tag)
        Next

        ' Paste is enabled only when something was copied; Load runs the same check, so other
        ' instances of the form see the shared clipboard.
        If ClientEngine.CopyTags.Count > 0 Then
          mnuPaste.Enabled = True
        Else
          mnuPaste.Enabled = False
        End If
      End If
    End Sub

    ''' <summary>
    ''' Adds a clone of each copied tag to the selected group, appending the lowest free suffix when
    ''' the name is taken: with "Temp" and "Temp_1" present, the copy becomes "Temp_2".
    ''' </summary>
    Private Sub mnuPaste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPaste.Click
      Dim tpx As CalvoRix.Client.SystemStructure.Tag
      Dim numcopy As Integer

      If ClientEngine.CopyTags.Count > 0 Then
        numcopy = 1
        For Each tp As CalvoRix.Client.SystemStructure.Tag In ClientEngine.CopyTags
          tpx = tp.Clone()
          If tp.GroupName = SelectedPath Then

            If ClientEngine.OpenSystem.Tags.Contains(tpx.Name) Then
              numcopy = 1
              While ClientEngine.OpenSystem.Tags.Contains(tpx.Name & "_" & CStr(numcopy))
                numcopy = numcopy + 1
              End While
              tpx.Name = tpx.Name & "_" & CStr(numcopy)
            End If
          Else
            ' A tag copied from another group is moved into the selected one before the name
            ' check.
            tpx.GroupName = SelectedPath
            If ClientEngine.OpenSystem.Tags.Contains(tpx.Name) Then
              numcopy = 1
              While ClientEngine.OpenSystem.Tags.Contains(tpx.Name & "_" & CStr(numcopy))
                numcopy = numcopy + 1
              End While
              tpx.Name = tpx.Name & "_" & CStr(numcopy)
            End If
          End If
          ClientEngine.OpenSystem.Tags.Add(tpx)
        Next

        FillTags(SelectedPath)
      End If
    End Sub

    ''' <summary>
    ''' Builds the group tree, adds the root and selects it; selecting fires AfterSelect, which
    ''' fills the list with ungrouped tags before the root is expanded.
    ''' </summary>
    Private Sub UITagsList_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

      If ClientEngine.CopyTags.Count > 0 Then
        mnuPaste.Enabled = True
      Else
        mnuPaste.Enabled = False
      End If
      FillTagsGroupNode()

      Me.trwNodes.Nodes.Add(Me.newTagsNode)
      Me.trwNodes.SelectedNode = Me.newTagsNode
      Me.trwNodes.Select()
      Me.newTagsNode.Expand()

    End Sub


    ''' <summary>
    ''' On a right click the menu shown depends on the node that is currently selected, not on the
    ''' node under the pointer.
    ''' </summary>
    Private Sub trwNodes_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles trwNodes.MouseDown
      If e.Button = Windows.Forms.MouseButtons.Right Then
        If TypeOf Me.trwNodes.SelectedNode Is TagsNode Then
          Me.mnuTagsNode.Show(Me.trwNodes, New Point(e.X, e.Y))
        End If
        If TypeOf Me.trwNodes.SelectedNode Is TagsGroupNode Then
          Me.mnuTagsGroupNode.Show(Me.trwNodes, New Point(e.X, e.Y))
        End If
      End If
    End Sub

    ''' <summary>
    ''' Adds a new group under the selected node, selects it and calls AfterSelect directly so
    ''' SelectedPath includes the new node before its label is edited.
    ''' </summary>
    Private Sub mnuTagsNodeNewGroup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuTagsNodeNewGroup.Click, mnuTagsGroupNodeNewGroup.Click

      Dim Etw As New TagsGroupNode
      Dim tvea As TreeViewEventArgs

      Me.trwNodes.SelectedNode.Nodes.Add(Etw)
      Me.trwNodes.SelectedNode.Expand()
      Me.trwNodes.SelectedNode = Etw
      tvea = New TreeViewEventArgs(Etw)
      trwNodes_AfterSelect(Me.trwNodes, tvea)
      ' LabelEdit is switched on only after AfterSelect, because AfterSelect turns it off and
      ' BeginEdit needs it on.
      Me.trwNodes.LabelEdit = True
      Etw.BeginEdit()
    End Sub

    ''' <summary>
    ''' Label editing is enabled just for this edit; AfterLabelEdit turns it off again.
    ''' </summary>
    Private Sub mnuTagsNodeRename_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuTagsGroupNodeRename.Click
      Me.trwNodes.LabelEdit = True
      Me.trwNodes.SelectedNode.BeginEdit()
    End Sub

    ''' <summary>
    ''' Returns True when a sibling other than the node itself has the given name. The node must
    ''' have a parent, so the Tags root cannot be passed.
    ''' </summary>
    Private Function CheckGroup(ByVal node As ExtendedNode, ByVal name As String) As Boolean
      Dim ctr As Integer = 0
      Dim searchnode As ExtendedNode
      Dim actualnode As ExtendedNode = node.Parent
      For Each searchnode In actualnode.Nodes
        If searchnode IsNot node AndAlso searchnode.Text = name Then ctr += 1
      Next
      If ctr > 0 Then Return True
      Return False
    End Function

    Private Sub trwNodes_AfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles trwNodes.AfterLabelEdit

      Dim oldname As String
      Dim oldpath As String
      Dim ntname As String
      Dim tv As System.Windows.Forms.TreeViewEventArgs
      Dim tg As CalvoRix.Client.SystemStructure.Tag

      ' Validates a new group name: duplicates among siblings and names with a dot or space are
      ' refused and editing restarts, since dots separate levels in tag names.
      Me.trwNodes.LabelEdit = False
      If e.Label <> "" AndAlso CheckGroup(e.Node, e.Label) Then
        CalvoRix.Common.Resources.Messages.ShowMessageDialog(Me, Common.Resources.Messages.MessageNames.TagsGroupAlreadyExists)
        Me.trwNodes.LabelEdit = True
        e.Node.BeginEdit()
      ElseIf e.Label = "" Then
        ' An edit left unchanged or cancelled gives a Nothing label, which Visual Basic compares
        ' equal to "", so it ends here without renaming anything.
        e.CancelEdit = True
      ElseIf e.Label.IndexOf(".") <> -1 Or e.Label.IndexOf(" ") <> -1 Then
        CalvoRix.Common.Resources.Messages.ShowMessageDialog(Me, Common.Resources.Messages.MessageNames.TagsGroupNameWrong)
        Me.trwNodes.LabelEdit = True
        e.Node.BeginEdit()
      Else
        ' The path before renaming is taken from SelectedPath, so it must be the path of the node
        ' being renamed; the new and rename handlers guarantee that by selecting it first.
        oldname = e.Node.Text
        oldpath = Me.SelectedPath
        e.Node.Text = e.Label
        Me.trwNodes.SelectedNode = e.Node
        tv = New TreeViewEventArgs(e.Node)
        ' Recomputes SelectedPath so it now ends with the new name.
        trwNodes_AfterSelect(Me.trwNodes, tv)

        ' Rewrites the prefix of every tag below the old path: renaming "Boiler" under "Plant"
        ' turns "Plant.Boiler.Temp" into "Plant.Heater.Temp" and also renames deeper tags such as
        ' "Plant.Boiler.Sub.X".
        If oldname <> "" AndAlso oldname <> e.Label Then
          For Each tg In Me.mTags
            ntname = tg.Name
            ' oldname is reused here to hold each tag's full old name, which the icon rename
            ' needs; the group's old name is no longer needed.
            oldname = ntname
            If ntname.Length > oldpath.Length Then
              ' The length check before this test keeps Substring within range; matching oldpath
              ' plus a dot avoids catching a sibling such as "Plant.Boiler2".
              If (ntname.Substring(0, oldpath.Length + 1) = oldpath & ".") Then
                ntname = Me.SelectedPath & "." & ntname.Substring(oldpath.Length + 1)
                'Synchro with icon
                ClientEngine.OpenSystem.ChangeTagNameInIcons(oldname, ntname)
                tg.Name = ntname
              End If
            End If
          Next
        End If
        ' Runs the selection again so the list shows the tags under their new names.
        trwNodes_AfterSelect(Me.trwNodes, tv)
      End If
    End Sub


    ''' <summary>
    ''' Builds the dotted path of the selected node from the texts of its ancestors below the root,
    ''' e.g. Tags, Plant, Boiler gives "Plant.Boiler", and the root alone gives "".
    ''' </summary>
    Private Sub trwNodes_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles trwNodes.AfterSelect
      Dim Etw1 As ExtendedNode
      Dim strpath As String = ""

      Me.trwNodes.LabelEdit = False
      Etw1 = e.Node

      ' Each step prepends a segment followed by a dot, so the loop leaves one trailing dot that
      ' is removed below.
      While Etw1.Parent IsNot Nothing
        strpath = Etw1.Text + "." + strpath
        Etw1 = Etw1.Parent
      End While

      If strpath <> "" Then
        If strpath.Substring(strpath.Length - 1, 1) = "." Then
          strpath = strpath.Substring(0, strpath.Length - 1)
        End If
      End If
      ' After the loop Etw1 is the topmost node; only nodes under the Tags root update
      ' SelectedPath and the list.
      If TypeOf Etw1 Is TagsNode Then
        Me.SelectedPath = strpath
        FillTags(SelectedPath)
      End If
      ' The OPC servers node has no tags to show, so the list is just emptied.
      If TypeOf e.Node Is OPCsNode Then
        Me.lswTags.Items.Clear()
      End If
    End Sub

  End Class
End Namespace
