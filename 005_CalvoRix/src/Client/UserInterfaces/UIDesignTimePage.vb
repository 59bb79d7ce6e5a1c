' Provides a design-time editor for a page's icons, where one icon at a time is selected and can
' be moved, resized, rotated, copied, pasted, deleted or have its text placed. Selection runs
' through SelectIcon, which writes the previous icon's state back and detaches its Delete, Copy
' and TextLocationChanged handlers, then attaches them to the new icon's editable control. Edits
' made on a control stay on screen only until UpdateIcon copies them into the icon model. That
' happens on deselection, on closing, before the properties dialog opens, or when
' UpdateSelectedIcon is called. Copy and paste keep their clipboard in ClientEngine rather than on
' the page.
Imports CalvoRix.Client.SystemStructure
Imports CalvoRix.Lib

Namespace Client.UserInterfaces
Public Class UIDesignTimePage
    Inherits UIPage

#Region "Variables"

    ''' <summary>
    ''' Reports the pointer position in page content coordinates, with the scroll offset already
    ''' added, so listeners can show where an icon would land.
    ''' </summary>
    Public Event CordinatesChange(ByVal x As Integer, ByVal y As Integer)

    Dim mSnap As Boolean = False
    ''' <summary>
    ''' The only icon whose control has Modify on and whose Delete, Copy and TextLocationChanged
    ''' events are handled here; Nothing when nothing is selected.
    ''' </summary>
    Private mSelectedIcon As Icon
    ''' <summary>
    ''' While true, entering text positioning shows no preview text.
    ''' </summary>
    Private mSimulating As Boolean = False

#End Region

#Region "Members"

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Public WriteOnly Property Simulating() As Boolean
        Set(ByVal value As Boolean)
            ' Starting a simulation clears the selected icon's preview text and deselects it,
            ' which also writes its edits back to the model.
            If value = True Then
                If Me.mSelectedIcon IsNot Nothing Then
                    CType(Me.mSelectedIcon.UI, CalvoRix.Lib.GraphicModifyIcon).TryText = ""
                End If
                SelectIcon(Nothing)
            End If
            mSimulating = value
        End Set
    End Property

    Public Property ShowGrid() As Boolean
        Set(ByVal value As Boolean)
            mPicture.Grid = value
        End Set
        Get
            Return mPicture.Grid
        End Get
    End Property

    ''' <summary>
    ''' Snap and SnapGrid are set through the GraphicModifyIcon type, so they apply to every icon
    ''' rather than to this page alone.
    ''' </summary>
    Public Property Snap() As Boolean
        Set(ByVal value As Boolean)
            mSnap = value
            ' The grid size is copied only when Snap is set, so a later grid size change reaches
            ' the icons only after Snap is set again.
            CalvoRix.Lib.GraphicModifyIcon.SnapGrid = mPicture.GridSize
            GraphicModifyIcon.Snap = mSnap
        End Set
        Get
            Return Me.mSnap
        End Get
    End Property

    Private Sub MouseMoveOnPage(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles mPicture.MouseMove
        ' AutoScrollPosition is negative when scrolled, so subtracting it adds the offset:
        ' scrolled 200 right with the mouse at x=50 reports x=250.
        RaiseEvent CordinatesChange(e.X - Me.mPicture.AutoScrollPosition.X, e.Y - Me.mPicture.AutoScrollPosition.Y)
    End Sub

#End Region

#Region "Icon Management"

    ''' <summary>
    ''' Selects first so the context menu's items are set up for this icon before the menu opens at
    ''' 8,8 inside the icon's control.
    ''' </summary>
    Protected Overrides Sub MouseRigthOnIcon(ByRef Icon As Icon)
        SelectIcon(Icon)
        mnuIcon.Show(Icon.UI, New Point(8, 8))
    End Sub

    Protected Overrides Sub MouseLeftOnIcon(ByRef Icon As Icon)
        SelectIcon(Icon)
    End Sub

    Private Sub SelectIcon(ByVal Icon As Icon)
        ' Reselecting the current icon does nothing, so its handlers are not attached twice.
        If Me.mSelectedIcon IsNot Nothing AndAlso Me.mSelectedIcon Is Icon Then Exit Sub
        If Me.mSelectedIcon IsNot Nothing AndAlso Me.mSelectedIcon IsNot Icon Then
            If TypeOf Me.mSelectedIcon Is TextIcon Then
                ' Leaving a text icon locks its text, so the movable text does not stay active on
                ' an icon that is no longer selected.
                CType(Me.mSelectedIcon.UI, CalvoRix.Lib.GraphicModifyIcon).TextPositioning = False
            End If
            ' Detaching here keeps events from a deselected icon from acting on whichever icon is
            ' selected now.
            RemoveHandler CType(Me.mSelectedIcon.UI, CalvoRix.Lib.GraphicModifyIcon).Delete, AddressOf DeleteIcon
            RemoveHandler CType(Me.mSelectedIcon.UI, CalvoRix.Lib.GraphicModifyIcon).Copy, AddressOf CopyIcon
            RemoveHandler CType(Me.mSelectedIcon.UI, CalvoRix.Lib.GraphicModifyIcon).TextLocationChanged, AddressOf TextPositionChanged
            CType(Me.mSelectedIcon.UI, CalvoRix.Lib.GraphicModifyIcon).Modify = False
            ' The deselected icon's on-screen moves and resizes are saved before the reference to
            ' it is dropped.
            UpdateIcon(mSelectedIcon)
        End If


        Me.mSelectedIcon = Icon

        ' With Nothing, this only deselects and the text-position menu items end up hidden.
        If Icon IsNot Nothing Then
            CType(Icon.UI, CalvoRix.Lib.GraphicModifyIcon).Modify = True
            UpdateGraphicIcon(Icon)
            AddHandler CType(Icon.UI, CalvoRix.Lib.GraphicModifyIcon).Delete, AddressOf DeleteIcon
            AddHandler CType(Icon.UI, CalvoRix.Lib.GraphicModifyIcon).Copy, AddressOf CopyIcon
            AddHandler CType(Icon.UI, CalvoRix.Lib.GraphicModifyIcon).TextLocationChanged, AddressOf TextPositionChanged
            Icon.UI.Select()
        End If
        ' Both text-position items stay hidden unless a text icon is selected, and then exactly
        ' one shows: Block while positioning is on, Set while it is off.
        mnuBlockTextPosition.Visible = False
        mnuSetTextPosition.Visible = False
        If TypeOf mSelectedIcon Is TextIcon Then
            If CType(mSelectedIcon.UI, GraphicModifyIcon).TextPositioning = True Then
                mnuBlockTextPosition.Visible = True
                mnuSetTextPosition.Visible = False
            Else
                mnuBlockTextPosition.Visible = False
                mnuSetTextPosition.Visible = True
            End If
        End If
    End Sub

    Private Sub UpdateGraphicIcon(ByVal Icon As Icon)
        ' The Adapt check mirrors the model, ticked only for StretchImage.
        mnuAdapt.Checked = IIf(Icon.SizeMode = PictureBoxSizeMode.StretchImage, True, False)
    End Sub

    ''' <summary>The selected icon's on-screen edits are written back to its model, as closing the page does.</summary>
    Public Sub UpdateSelectedIcon()
        UpdateIcon(Me.mSelectedIcon)
    End Sub

    ''' <summary>
    ''' Copies the control's current location, size, size mode and border colour into the model; a
    ''' Nothing icon is ignored.
    ''' </summary>
    Private Sub UpdateIcon(ByVal Icon As Icon)
        If Icon Is Nothing Then Exit Sub
        Icon.Location = Icon.UI.RealLocation
        Icon.Size = Icon.UI.Size
        Icon.SizeMode = Icon.UI.SizeMode

        Icon.BordColor = Icon.UI.BordColor
    End Sub

    Private Sub mnuAdapt_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuAdapt.Click
        If Me.mSelectedIcon Is Nothing Then Exit Sub
        ' Only the control's SizeMode changes here; the model picks it up at the next UpdateIcon.
        mnuAdapt.Checked = Not (mnuAdapt.Checked)
        If mnuAdapt.Checked Then
            CType(Me.mSelectedIcon.UI, PictureBox).SizeMode = PictureBoxSizeMode.StretchImage
        Else
            CType(Me.mSelectedIcon.UI, PictureBox).SizeMode = PictureBoxSizeMode.Normal
        End If

    End Sub

    Private Sub mnuOriginalSize_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuOriginalSize.Click
        If Me.mSelectedIcon Is Nothing Then Exit Sub
        ' Setting AutoSize resizes the PictureBox to its image, and switching back to Normal keeps
        ' that size, so the icon returns to the image's own size without staying auto-sized.
        CType(Me.mSelectedIcon.UI, PictureBox).SizeMode = PictureBoxSizeMode.Normal
        CType(Me.mSelectedIcon.UI, PictureBox).SizeMode = PictureBoxSizeMode.AutoSize

        CType(Me.mSelectedIcon.UI, PictureBox).SizeMode = PictureBoxSizeMode.Normal
    End Sub

    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        ' The selected icon's unsaved edits are written to the model before the page closes.
        UpdateIcon(Me.mSelectedIcon)
        MyBase.OnClosing(e)
    End Sub

    ''' <summary>
    ''' A click on empty page area deselects, saving the current icon first.
    ''' </summary>
    Private Sub UIDesignTimePage_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles mPicture.MouseDown
        UpdateIcon(Me.mSelectedIcon)
        SelectIcon(Nothing)
    End Sub

    Private Sub mnuBringToFront_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuBringToFront.Click
        Me.mSelectedIcon.UI.BringToFront()
        ' The page's icon list is reordered along with the control, so the saved order matches
        ' what is drawn.
        Me.mPage.Icons.BringToFront(Me.mSelectedIcon)
        Me.Refresh()
    End Sub

    Private Sub mnuSendToBack_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSendToBack.Click
        Me.mSelectedIcon.UI.SendToBack()
        Me.mPage.Icons.SendToBack(Me.mSelectedIcon)
        Me.Refresh()
    End Sub

    Private Sub mnuCopy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCopy.Click
        CopyIcon()
    End Sub

    Private Sub CopyIcon()
        If Me.mSelectedIcon Is Nothing Then Exit Sub

        ' Only the reference is stored; PasteIcon clones it when pasting.
        ClientEngine.CopyIcon = Me.mSelectedIcon

        mnuSimplePaste.Enabled = True
        mnuPasteAndTag.Enabled = True
        ' Without a main tag the previously copied tags are left in CopyTags, not cleared.
        If Me.mSelectedIcon.GetMainTag() IsNot Nothing Then
            ClientEngine.CopyTags.Clear()
            ClientEngine.CopyTags.Add(Me.mSelectedIcon.GetMainTag())
        End If
    End Sub

    Private Sub mnuDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuDelete.Click
        DeleteIcon()
    End Sub

    Private Sub DeleteIcon()
        ' Nothing happens unless the user answers Yes.
        If Common.Resources.Questions.ShowQuestionDialog(Me, Common.Resources.Questions.QuestionNames.DeleteIcon) = System.Windows.Forms.DialogResult.Yes Then
            ' Handlers are detached and the control is taken off the page before it is disposed,
            ' and the selection is cleared last, because the earlier steps still read
            ' mSelectedIcon.
            RemoveHandler CType(Me.mSelectedIcon.UI, CalvoRix.Lib.GraphicModifyIcon).Delete, AddressOf DeleteIcon
            RemoveHandler CType(Me.mSelectedIcon.UI, CalvoRix.Lib.GraphicModifyIcon).Copy, AddressOf CopyIcon
            RemoveHandler CType(Me.mSelectedIcon.UI, CalvoRix.Lib.GraphicModifyIcon).TextLocationChanged, AddressOf TextPositionChanged
            Me.RemoveIcon(Me.mSelectedIcon)
            CType(Me.mSelectedIcon.UI, System.Windows.Forms.Control).Dispose()
            Me.mSelectedIcon = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Removes the icon from both the picture's controls and the page's icon list, so the screen
    ''' and the model stay in step.
    ''' </summary>
    Private Sub RemoveIcon(ByVal Icon As Icon)
        Me.mPicture.Controls.Remove(Icon.UI)
        Me.Page.Icons.Remove(Icon)
    End Sub

    Private Sub mnuProperty_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuProperty.Click
        If (Me.mSelectedIcon Is Nothing) Then Exit Sub
        ShowIconProperties(Me.mSelectedIcon)
    End Sub

    Protected Overrides Sub DoubleClickOnIcon(ByRef Icon As Icon)
        SelectIcon(Icon)
        ShowIconProperties(Icon)
    End Sub

    Private Sub ShowIconProperties(ByVal Icon As Icon)
        ' Moves and resizes made on screen reach the model first, or UpdateToGraphic below undoes them.
        UpdateIcon(Icon)
        Dim dlg As New UIDesignTimeIconProperties
        dlg.IconToModify = Icon
        If dlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            ' The text-positioning state is captured before UpdateToGraphic and Initialize rebuild
            ' the icon, and is reapplied after them together with the font and text colour from
            ' the dialog.
            Dim GraphicModifyIcon As Boolean = CType(Icon.UI, CalvoRix.Lib.GraphicModifyIcon).TextPositioning
            Icon.UpdateToGraphic()
            Icon.Initialize()
            UpdateIcon(Icon)
            SelectIcon(Icon)
            If TypeOf (Icon) Is TextIcon Then
                CType(Icon.UI, CalvoRix.Lib.GraphicModifyIcon).TextPositioning = GraphicModifyIcon
                CType(Icon.UI, System.Windows.Forms.PictureBox).Font = Icon.Font
                CType(Icon.UI, CalvoRix.Lib.GraphicModifyIcon).Fontbrush = New SolidBrush(Icon.ForegroundColor)
                CType(Icon.UI, CalvoRix.Lib.GraphicModifyIcon).Fontbrush = New SolidBrush(CType(Icon, TextIcon).ColorOfText)
            End If
            ' Tag links are rebuilt because the dialog may have changed which tags the icon uses.
            ClientEngine.LinkTagToIcons()

        End If

    End Sub

    Private Sub mPicture_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles mPicture.DragEnter
        ' Any drag is accepted on entry; DragDrop checks the data type.
        e.Effect = System.Windows.Forms.DragDropEffects.All
    End Sub

    Private Sub mPicture_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles mPicture.DragDrop
        ' The data is looked up by the IconDragAndDrop type's full name, and anything else is
        ' ignored.
        Dim Ddata As Object = e.Data.GetData("CalvoRix.Client.SystemStructure.IconDragAndDrop")
        If TypeOf Ddata Is IconDragAndDrop Then
            ' Drop coordinates are screen-based, so they are converted to the picture's client
            ' area and then offset by the scroll position, as in MouseMoveOnPage.
            Dim MousePos As Point = Me.mPicture.PointToClient(New Point(e.X, e.Y))
            RaiseEvent CordinatesChange(MousePos.X, MousePos.Y)
            Dim t As IconDragAndDrop = CType(e.Data.GetData("CalvoRix.Client.SystemStructure.IconDragAndDrop"), IconDragAndDrop)
            ClientEngine.AddIconDropped(t, Me, MousePos.X - Me.mPicture.AutoScrollPosition.X, MousePos.Y - Me.mPicture.AutoScrollPosition.Y)
            ' Order: ClientEngine places the dropped icon, then it joins the page's model list and
            ' the page's controls, and is finally selected for editing.
            Me.mPage.Icons.Add(t.Icon)
            AddIcon(t.Icon)
            t.Icon.OriginalSize = True
            SelectIcon(t.Icon)
        End If
    End Sub

    Private Sub mnuSimplePaste_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSimplePaste.Click
        PasteIcon(False)
    End Sub

    Private Sub mnuPasteAndTag_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuPasteAndTag.Click
        PasteIcon(True)
    End Sub

    ''' <summary>
    ''' Pastes a clone of ClientEngine.CopyIcon under the current mouse pointer; with AlsoTag the
    ''' icon gets its own fresh copy of its main tag.
    ''' </summary>
    Private Sub PasteIcon(ByVal AlsoTag As Boolean)
        If ClientEngine.CopyIcon Is Nothing Then Exit Sub

        Dim t As New IconDragAndDrop
        Dim Icon As Icon = ClientEngine.CopyIcon.Clone
        Icon.Tags = ClientEngine.OpenSystem.Tags
        t.Icon = Icon
        ' Runs when the clone lists source tags but GetMainTag finds none against the open
        ' system's tags. The copied tags are then cloned into the system.
        If Icon.SourceTags.Count > 0 AndAlso Icon.GetMainTag Is Nothing Then
            If Not ClientEngine.CopyTags.Count <= 0 Then
                Dim Suffisso As Integer = 1

                For Each t1 As Tag In ClientEngine.CopyTags
                    Dim T2 As Tag = t1.Clone
                    If ClientEngine.OpenSystem.Tags.Contains(T2.Name) Then
                        Suffisso = 1
                        ' Finds the first free numeric suffix: if "Pump" and "Pump_1" exist, the
                        ' new tag becomes "Pump_2".
                        While ClientEngine.OpenSystem.Tags.Contains(T2.Name & "_" & Suffisso)
                            Suffisso = Suffisso + 1
                        End While
                        T2.Name = T2.Name & "_" & Suffisso
                    End If
                    ClientEngine.OpenSystem.Tags.Add(T2)
                Next
            End If
        End If
        ' Uses the cursor's current screen position, so a menu or Ctrl+V paste lands where the
        ' pointer is.
        Dim MousePos As Point = Me.mPicture.PointToClient(New Point(System.Windows.Forms.Control.MousePosition.X, System.Windows.Forms.Control.MousePosition.Y))
        RaiseEvent CordinatesChange(MousePos.X, MousePos.Y)

        If AlsoTag AndAlso Icon.GetMainTag IsNot Nothing Then
            Dim i As Integer = 0
            Dim TMain As Tag = Icon.GetMainTag
            Dim T4 As Tag = TMain.Clone

            ' Here there is no underscore and the number goes on the original name: with "Level"
            ' and "Level1" taken, the copy becomes "Level2".
            While ClientEngine.OpenSystem.Tags.Contains(T4.Name)
                i += 1
                T4.Name = TMain.Name & i.ToString
            End While
            ' The icon is pointed only at the new tag, so the pasted icon no longer shares its
            ' main tag with the original.
            Icon.SourceTags.Clear()
            Icon.SourceTags = New Specialized.StringCollection
            Icon.SourceTags.Add(T4.Name)
            ClientEngine.OpenSystem.Tags.Add(T4)
        End If
        t.Tags = ClientEngine.OpenSystem.Tags

        ClientEngine.AddIconDropped(t, Me, MousePos.X - Me.mPicture.AutoScrollPosition.X, MousePos.Y - Me.mPicture.AutoScrollPosition.Y)
        Me.mPage.Icons.Add(Icon)
        AddIcon(Icon)
        Icon.OriginalSize = True
        SelectIcon(Icon)
    End Sub

    Private Sub mnuRotate90_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRotate90.Click
        RotateImage(mSelectedIcon, RotateFlipType.Rotate90FlipNone)
    End Sub

    Private Sub mnuNoRotateNoFlip_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuNoRotateNoFlip.Click
        RotateImage(mSelectedIcon, RotateFlipType.RotateNoneFlipNone)
    End Sub

    ''' <summary>
    ''' Setting Rotation and rebuilding redraws the image turned; callers pass the selected icon,
    ''' which the resize step below relies on.
    ''' </summary>
    Private Sub RotateImage(ByRef Icon As Icon, ByVal Rotation As RotateFlipType)
        If Icon Is Nothing OrElse Icon.UI.Image Is Nothing Then Exit Sub
        Icon.UI.Refresh()
        Icon.Rotation = Rotation
        Icon.UpdateToGraphic()
        Icon.Initialize()
        ' A Normal-mode icon is refitted to the turned image by the AutoSize round trip: a 40×20
        ' image rotated 90° leaves the control at 20×40.
        If Icon.SizeMode = PictureBoxSizeMode.Normal Then
            CType(Me.mSelectedIcon.UI, PictureBox).SizeMode = PictureBoxSizeMode.Normal
            CType(Me.mSelectedIcon.UI, PictureBox).SizeMode = PictureBoxSizeMode.AutoSize
            CType(Me.mSelectedIcon.UI, PictureBox).SizeMode = PictureBoxSizeMode.Normal
        End If
    End Sub

    Private Sub mnuRotate180_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRotate180.Click
        RotateImage(mSelectedIcon, RotateFlipType.Rotate180FlipNone)
    End Sub

    Private Sub mnuRotate270_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRotate270.Click
        RotateImage(mSelectedIcon, RotateFlipType.Rotate270FlipNone)
    End Sub

    Private Sub mnuSetTextPosition_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSetTextPosition.Click
        If (Me.mSelectedIcon Is Nothing) Then Exit Sub
        If TypeOf Me.mSelectedIcon Is TextIcon Then
            Dim Tag As Tag = Me.mSelectedIcon.GetMainTag()
            ' For a numeric tag the preview is the icon's Format applied to 100; any other text
            ' icon previews "ABCDE".
            If Tag IsNot Nothing AndAlso TypeOf Me.mSelectedIcon Is TextIcon AndAlso TypeOf Tag Is NumericTag Then
                Dim Icon As AnalogIcon
                Icon = Me.mSelectedIcon
                CType(Me.mSelectedIcon.UI, CalvoRix.Lib.GraphicModifyIcon).TryText = String.Format(Icon.Format, 100)
            Else
                CType(Me.mSelectedIcon.UI, CalvoRix.Lib.GraphicModifyIcon).TryText = "ABCDE"
            End If
            ' During simulation the preview is cleared, so only the real value shows.
            If mSimulating = True Then
                CType(Me.mSelectedIcon.UI, CalvoRix.Lib.GraphicModifyIcon).TryText = ""
            End If
            CType(Me.mSelectedIcon.UI, CalvoRix.Lib.GraphicModifyIcon).Fontbrush = New SolidBrush(CType(Me.mSelectedIcon, TextIcon).ColorOfText)
            ' Turns on draggable text; its moves come back through TextPositionChanged.
            CType(Me.mSelectedIcon.UI, CalvoRix.Lib.GraphicModifyIcon).TextPositioning = True
            mnuBlockTextPosition.Visible = True
            mnuSetTextPosition.Visible = False
            CType(Me.mSelectedIcon.UI, PictureBox).Font = Me.mSelectedIcon.Font
        End If
    End Sub

    Private Sub TextPositionChanged(ByVal Location As Point)
        ' The text dragged on the selected icon keeps its new place in the model.
        If TypeOf Me.mSelectedIcon Is TextIcon Then CType(Me.mSelectedIcon, TextIcon).TextLocation = Location
    End Sub

    Private Sub mnuBlockTextPosition_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuBlockTextPosition.Click
        If (Me.mSelectedIcon Is Nothing) Then Exit Sub

        mnuBlockTextPosition.Visible = False
        mnuSetTextPosition.Visible = True
        ' Locks the text where it is; the location already saved through TextPositionChanged stays
        ' in the model.
        CType(Me.mSelectedIcon.UI, GraphicModifyIcon).TextPositioning = False
    End Sub

#End Region

    Private Sub UIDesignTimePage_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Enter
        ' The clipboard lives in ClientEngine and may have been filled since this page last had
        ' focus, so the paste items are enabled again when it holds an icon.
        If ClientEngine.CopyIcon IsNot Nothing Then
            mnuPasteAndTag.Enabled = True
            mnuSimplePaste.Enabled = True
        End If
    End Sub

    Private Sub UIDesignTimePage_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Ctrl+V always does a simple paste, never a paste with a new tag.
        If e.Control And e.KeyCode = Keys.V Then
            '"Incolla"
            PasteIcon(False)
        End If
    End Sub
End Class
End Namespace
