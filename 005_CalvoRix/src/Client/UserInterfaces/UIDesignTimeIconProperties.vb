' Edits the properties of a single icon in a modal dialog. The write-only IconToModify property
' copies the icon's common fields into the controls, then runs one independent type test per icon
' kind to fill extra fields and rebuild the tab strip. btnApply_Click copies the controls back
' into the same icon object with matching type tests. The tag buttons pick, create or edit an
' entry in ClientEngine.OpenSystem.Tags and record its name in lblTagName, which Apply later
' writes into the icon's first source tag. CalcFormat and CalcFormat2 turn a digit count and unit
' into a format string whenever those inputs change.
Imports CalvoRix.Common.Resources
Imports System.Collections.Specialized

Namespace Client.UserInterfaces
Public Class UIDesignTimeIconProperties

    ''' <summary>
    ''' The icon being edited. It is set only by IconToModify, and every handler below reads and
    ''' writes this same object directly.
    ''' </summary>
    Private mIcon As SystemStructure.Icon

    ''' <summary>
    ''' Per-kind value set by IconToModify. It is 0 for generic, modulo and data-logger icons, and 1
    ''' for clock, analog, digital, PID, compensator and on/off regulator icons.
    ''' </summary>
    Private mMaxTagNumber As Integer = 0

    Public Sub New()
        InitializeComponent()
        ' Apply is wired here with AddHandler, not with a Handles clause, so the event is hooked
        ' once when the dialog is built.
        AddHandler btnApply.Click, AddressOf btnApply_Click
    End Sub

    ''' <summary>
    ''' Entry point of the dialog. It must be assigned before the dialog is shown, because Apply and
    ''' the tag buttons all dereference mIcon.
    ''' </summary>
    Public WriteOnly Property IconToModify() As SystemStructure.Icon
        Set(ByVal value As SystemStructure.Icon)

            ' The three image pickers get the icons folder as their path before any of their File
            ' values are assigned further down.
            lstimgBackGround.Path = ClientEngine.IconsPath()
            lstimgTrue.Path = ClientEngine.IconsPath()
            lstimgFalse.Path = ClientEngine.IconsPath()

            mIcon = value

            ' Takes the icon's on-screen position from its UI object, so the X/Y boxes show where
            ' it is actually drawn.
            mIcon.Location = mIcon.UI.RealLocation

            txtPosX.Value = mIcon.Location.X
            txtPosY.Value = mIcon.Location.Y
            txtName.Text = mIcon.Name
            ' Puts keyboard focus on the name box.
            txtName.Select()
            txtDescription.Text = mIcon.Description
            txtLeftClick.Text = mIcon.EventLeftClick
            txtRigthClick.Text = mIcon.EventRigthClick
            fntForeground.SelectedFont = mIcon.Font
            lstimgBackGround.File = mIcon.BackgroundImageURL
            colForeground.SelectedColor = mIcon.ForegroundColor
            colBackground.SelectedColor = mIcon.BackGroundColor
            colBord.SelectedColor = mIcon.BordColor
            chkTrasparentBackground.Checked = mIcon.TrasparentBackground
            chkBord.Checked = mIcon.Bord
            chkSelectable.Checked = mIcon.Selectable
            ' Only the first source tag is shown. With an empty list the label keeps whatever text
            ' it already had.
            If mIcon.SourceTags.Count > 0 Then
                lblTagName.Text = mIcon.SourceTags(0)
            End If

            ' Empties the tab strip. Each matching type branch below then appends its own pages.
            ' The branches are separate Ifs, not ElseIf, so an icon that passes several TypeOf
            ' tests runs every one of them in order.
            tab.TabPages.Clear()

            If TypeOf value Is SystemStructure.GenericIcon Then
                Dim mCastIcon As SystemStructure.GenericIcon
                mCastIcon = mIcon

                tab.TabPages.Add(TabGeneral)
                'Aspetto
                tab.TabPages.Add(TabAspect)

                'Massimo Test
                mMaxTagNumber = 0
                tab.TabPages.Add(tabSysCode)

            End If

            If TypeOf value Is SystemStructure.ModuloIcon Then
                Dim mCastIcon As SystemStructure.ModuloIcon
                mCastIcon = mIcon

                tab.TabPages.Add(TabGeneral)
                'Aspetto
                tab.TabPages.Add(TabAspect)

                'Massimo Test
                mMaxTagNumber = 0

                'PLC
                tab.TabPages.Add(tabModuloIcon)
                tab.TabPages.Add(tabSysCode)


                ' Only modulo icons carry a PLC code and channel. Apply writes these two boxes
                ' back under the same type test.
                Me.txtPLCCode.Value = mCastIcon.PLCCode
                Me.txtChannel.Value = mCastIcon.Channel

            End If

            If TypeOf value Is SystemStructure.DataLoggerIcon Then
                Dim mCastIcon As SystemStructure.DataLoggerIcon
                mCastIcon = mIcon

                tab.TabPages.Add(TabGeneral)
                'Aspetto
                tab.TabPages.Add(TabAspect)
                'Tags
                tab.TabPages.Add(TabTags)
                'Massimo Test
                mMaxTagNumber = 0
                tab.TabPages.Add(tabSysCode)

            End If

            If TypeOf value Is SystemStructure.ClockIcon Then
                Dim mCastIcon As SystemStructure.ClockIcon
                mCastIcon = mIcon

                tab.TabPages.Add(TabGeneral)
                tab.TabPages.Add(tabText)
                tab.TabPages.Add(TabAspect)
                tab.TabPages.Add(TabTags)
                tab.TabPages.Add(tabSysCode)

                'Massimo Test
                mMaxTagNumber = 1

            End If


            ' Text icons add no tabs of their own. This branch only reveals the text-position
            ' fields and loads the text colour, so the pages come from whichever other branch the
            ' icon also matches.
            If TypeOf value Is SystemStructure.TextIcon Then
                Dim mCastIcon As SystemStructure.TextIcon
                mCastIcon = mIcon
                colText.SelectedColor = mCastIcon.ColorOfText
                Me.lblXText.Visible = True
                Me.lblYText.Visible = True
                Me.txtXText.Visible = True
                Me.txtYText.Visible = True
                Me.txtXText.Value = mCastIcon.TextLocation.X
                Me.txtYText.Value = mCastIcon.TextLocation.Y
            End If

            If TypeOf value Is SystemStructure.AnalogIcon Then
                Dim mcastIcon As SystemStructure.AnalogIcon
                mcastIcon = mIcon
                ' Setting SelectedIndex raises SelectedIndexChanged if the index changes, which
                ' runs CalcFormat and overwrites cmbFormat.Text. Assigning the stored Format
                ' afterwards, on the last line of the branch, lets the saved format win.
                cmbDigits.SelectedIndex = mcastIcon.Digits
                txtUM.Text = mcastIcon.UM
                txtMinValue.Value = mcastIcon.MinValue
                txtMaxValue.Value = mcastIcon.MaxValue

                tab.TabPages.Add(TabGeneral)
                tab.TabPages.Add(tabText)
                tab.TabPages.Add(TabAspect)
                tab.TabPages.Add(tabOutputAnalog)
                tab.TabPages.Add(TabTags)
                tab.TabPages.Add(tabSysCode)

                'Massimo Test
                mMaxTagNumber = 1
                cmbFormat.Text = mcastIcon.Format

            End If

            ' Slide icons show the text-visibility checkbox and hide the background-image picker
            ' and its label.
            If TypeOf value Is SystemStructure.SlideIcon Then
                Dim mCastIcon As SystemStructure.SlideIcon
                mCastIcon = mIcon
                chkTextVisible.Visible = True
                chkTextVisible.Checked = mCastIcon.TextVisible

                ' Clearing again discards any pages added by earlier matching branches, so a slide
                ' icon always ends up with exactly this list of six pages.
                tab.TabPages.Clear()
                tab.TabPages.Add(TabGeneral)
                tab.TabPages.Add(tabText)
                tab.TabPages.Add(TabAspect)
                tab.TabPages.Add(tabOutputAnalog)
                tab.TabPages.Add(TabTags)
                tab.TabPages.Add(tabSysCode)

                Me.lstimgBackGround.Visible = False
                Me.lblBackgroundImage.Visible = False
            End If

            If TypeOf value Is SystemStructure.DigitalIcon Then
                Dim mIconCast As SystemStructure.DigitalIcon
                mIconCast = mIcon

                txtTrueText.Text = mIconCast.TrueText
                txtFalseText.Text = mIconCast.FalseText
                lstimgTrue.File = mIconCast.TrueImage
                lstimgFalse.File = mIconCast.FalseImage

                ' The inverse-logic checkbox is stored in the icon as ZeroLogic.
                chkInverseLogic.Checked = mIconCast.ZeroLogic

                tab.TabPages.Add(TabGeneral)
                tab.TabPages.Add(TabAspect)
                tab.TabPages.Add(TabOutputDigital)
                tab.TabPages.Add(TabTags)
                tab.TabPages.Add(tabSysCode)

                'Massimo Test
                mMaxTagNumber = 1

            End If

            If TypeOf value Is SystemStructure.PIDIcon Then
                Dim mcastIcon As SystemStructure.PIDIcon
                mcastIcon = mIcon
                cmbDigits.SelectedIndex = mcastIcon.Digits
                chkModifyAutoMan.Visible = True
                chkPIDParametersSimplified.Visible = True
                chkModifyAutoMan.Checked = mcastIcon.ModifyAutoMan
                chkPIDParametersSimplified.Checked = mcastIcon.ParametersSimplified
                txtUM.Text = mcastIcon.UM
                txtMinValue.Value = mcastIcon.MinValue
                txtMaxValue.Value = mcastIcon.MaxValue

                ' For PID icons the analog output page is relabelled with the localised
                ' "FeedbackInput" string; the page itself is reused.
                tabOutputAnalog.Text = StringResources.StringName(StringResources.StringNames.FeedbackInput)

                tab.TabPages.Add(TabGeneral)
                tab.TabPages.Add(tabText)
                tab.TabPages.Add(TabAspect)
                tab.TabPages.Add(tabOutputAnalog)
                tab.TabPages.Add(TabTags)
                tab.TabPages.Add(tabSysCode)

                'Massimo Test
                mMaxTagNumber = 1
                ' The format is assigned last for the same reason as the analog branch: the
                ' earlier Digits assignment may already have run CalcFormat.
                cmbFormat.Text = mcastIcon.Format

            End If

            If TypeOf value Is SystemStructure.CompensatorIcon Then
                Dim mcastIcon As SystemStructure.CompensatorIcon
                mcastIcon = mIcon
                cmbDigits.SelectedIndex = mcastIcon.Digits
                ' Compensator icons have a second, output-side set of digits, unit, range and
                ' format. These live on tabFormat2 and are recalculated by CalcFormat2.
                cmbDigits2.SelectedIndex = mcastIcon.OutDigits

                txtUM.Text = mcastIcon.UM
                txtMinValue.Value = mcastIcon.MinValue
                txtMaxValue.Value = mcastIcon.MaxValue
                cmbFormat.Text = mcastIcon.Format

                txtUM2.Text = mcastIcon.OutUM
                txtMinValue2.Value = mcastIcon.OutMinValue
                txtMaxValue2.Value = mcastIcon.OutMaxValue
                cmbFormat2.Text = mcastIcon.OutFormat

                tab.TabPages.Add(TabGeneral)
                tab.TabPages.Add(tabText)
                tab.TabPages.Add(TabAspect)
                tab.TabPages.Add(tabOutputAnalog)
                tab.TabPages.Add(tabFormat2)
                tab.TabPages.Add(TabTags)
                tab.TabPages.Add(tabSysCode)

                'Massimo Test
                mMaxTagNumber = 1

            End If

            If TypeOf value Is SystemStructure.RegOnOffIcon Then
                Dim mcastIcon As SystemStructure.RegOnOffIcon
                mcastIcon = mIcon

                ' Drops any pages added by earlier matching branches, so an on/off regulator gets
                ' only the list below.
                tab.TabPages.Clear()

                cmbDigits.SelectedIndex = mcastIcon.Digits
                chkModifyAutoMan.Visible = True
                chkModifyAutoMan.Checked = mcastIcon.ModifyAutoMan
                chkInverseLogic.Checked = mcastIcon.ZeroLogic
                ' Moves the inverse-logic checkbox to a fixed spot and adds it to tabOutputAnalog.
                ' In Windows Forms a control has a single parent, so this takes it off the page it
                ' was on before.
                chkInverseLogic.Location = New System.Drawing.Point(276, 128)
                chkInverseLogic.Size = New Size(188, 16)
                tabOutputAnalog.Controls.Add(chkInverseLogic)

                txtUM.Text = mcastIcon.UM
                txtMinValue.Value = mcastIcon.MinValue
                txtMaxValue.Value = mcastIcon.MaxValue
                tabOutputAnalog.Text = StringResources.StringName(StringResources.StringNames.FeedbackInput)

                tab.TabPages.Add(TabGeneral)
                tab.TabPages.Add(tabText)
                tab.TabPages.Add(TabAspect)
                tab.TabPages.Add(tabOutputAnalog)
                tab.TabPages.Add(TabTags)
                tab.TabPages.Add(tabSysCode)


                'Massimo Test
                mMaxTagNumber = 1
                cmbFormat.Text = mcastIcon.Format

            End If


        End Set
    End Property

    ''' <summary>
    ''' Writes the dialog back into the icon: the reverse of IconToModify, kind by kind.
    ''' </summary>
    Private Sub btnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Position, name, colours, font and flags are copied back for every kind of icon. The
        ' kind-specific fields follow under the same TypeOf tests used when loading.
        mIcon.Location = New Point(txtPosX.Value, txtPosY.Value)
        mIcon.Name = txtName.Text
        mIcon.Description = txtDescription.Text
        mIcon.EventLeftClick = txtLeftClick.Text
        mIcon.EventRigthClick = txtRigthClick.Text
        mIcon.Font = fntForeground.SelectedFont
        mIcon.BackgroundImageURL = lstimgBackGround.File
        mIcon.ForegroundColor = colForeground.SelectedColor
        mIcon.BackGroundColor = colBackground.SelectedColor
        mIcon.BordColor = colBord.SelectedColor
        mIcon.TrasparentBackground = chkTrasparentBackground.Checked
        mIcon.Bord = chkBord.Checked
        mIcon.Selectable = chkSelectable.Checked
        ' The tag picked with btnAddTag or btnCreateTag becomes the icon's main (first) source tag.
        If lblTagName.Text <> "" Then
            If mIcon.SourceTags.Count = 0 Then mIcon.SourceTags.Add(lblTagName.Text) Else mIcon.SourceTags(0) = lblTagName.Text
        End If
        If TypeOf mIcon Is SystemStructure.ModuloIcon Then
            Dim i As SystemStructure.ModuloIcon = mIcon
            i.PLCCode = txtPLCCode.Value
            i.Channel = txtChannel.Value
        End If
        ' A slide or other icon that also passes this test gets its text colour and text position
        ' written too, even where the text fields were never loaded for it.
        If TypeOf mIcon Is SystemStructure.TextIcon Then
            Dim i As SystemStructure.TextIcon = mIcon
            i.ColorOfText = colText.SelectedColor
            i.TextLocation = New Point(txtXText.Value, txtYText.Value)
        End If
        If TypeOf mIcon Is SystemStructure.AnalogIcon Then
            Dim i As SystemStructure.AnalogIcon = mIcon
            i.Digits = cmbDigits.SelectedIndex
            i.UM = txtUM.Text
            i.MinValue = txtMinValue.Value
            i.MaxValue = txtMaxValue.Value
            i.Format = cmbFormat.Text
        End If
        ' Only the visibility flag is slide-specific. Digits, unit and range, if the type also
        ' passes the analog test, are handled in that branch.
        If TypeOf mIcon Is SystemStructure.SlideIcon Then CType(mIcon, SystemStructure.SlideIcon).TextVisible = chkTextVisible.Checked
        If TypeOf mIcon Is SystemStructure.DigitalIcon Then
            Dim i As SystemStructure.DigitalIcon = mIcon
            i.TrueText = txtTrueText.Text
            i.FalseText = txtFalseText.Text
            i.TrueImage = lstimgTrue.File
            i.FalseImage = lstimgFalse.File
            i.ZeroLogic = chkInverseLogic.Checked
        End If
        If TypeOf mIcon Is SystemStructure.PIDIcon Then
            Dim i As SystemStructure.PIDIcon = mIcon
            i.Digits = cmbDigits.SelectedIndex
            i.ModifyAutoMan = chkModifyAutoMan.Checked
            i.ParametersSimplified = chkPIDParametersSimplified.Checked
            i.UM = txtUM.Text
            i.MinValue = txtMinValue.Value
            i.MaxValue = txtMaxValue.Value
            i.Format = cmbFormat.Text
        End If
        If TypeOf mIcon Is SystemStructure.CompensatorIcon Then
            Dim i As SystemStructure.CompensatorIcon = mIcon
            i.Digits = cmbDigits.SelectedIndex
            i.OutDigits = cmbDigits2.SelectedIndex
            i.UM = txtUM.Text
            i.MinValue = txtMinValue.Value
            i.MaxValue = txtMaxValue.Value
            i.Format = cmbFormat.Text
            i.OutUM = txtUM2.Text
            i.OutMinValue = txtMinValue2.Value
            i.OutMaxValue = txtMaxValue2.Value
            i.OutFormat = cmbFormat2.Text
        End If
        ' Mirrors the regulator branch of IconToModify. ZeroLogic is read from the checkbox that
        ' was moved onto the analog page.
        If TypeOf mIcon Is SystemStructure.RegOnOffIcon Then
            Dim i As SystemStructure.RegOnOffIcon = mIcon
            i.Digits = cmbDigits.SelectedIndex
            i.ModifyAutoMan = chkModifyAutoMan.Checked
            i.ZeroLogic = chkInverseLogic.Checked
            i.UM = txtUM.Text
            i.MinValue = txtMinValue.Value
            i.MaxValue = txtMaxValue.Value
            i.Format = cmbFormat.Text
        End If
    End Sub


    ''' <summary>
    ''' Builds a composite format string from the digit count. For example, 2 digits with unit "°C"
    ''' gives "{0:#0" then "{0:#0.", padded with two zeros to "{0:#0.00", closed to "{0:#0.00}", and
    ''' shown as "{0:#0.00} °C". With 0 digits no point is added and the result is "{0:#0} °C".
    ''' </summary>
    Private Sub CalcFormat()
        Dim mstrFormat As String
        mstrFormat = "{0:#0"
        If cmbDigits.SelectedIndex > 0 Then mstrFormat += "."
        ' PadRight to the current length plus the digit count appends exactly that many zeros. A
        ' count of 0 leaves the string unchanged.
        mstrFormat = mstrFormat.PadRight(cmbDigits.SelectedIndex + mstrFormat.Length, "0")
        mstrFormat += "}"

        cmbFormat.Text = mstrFormat + " " + txtUM.Text
        ' The min and max boxes take the same number of decimals as the format.
        txtMinValue.Digits = cmbDigits.SelectedIndex
        txtMaxValue.Digits = cmbDigits.SelectedIndex
    End Sub


    ''' <summary>
    ''' The format is recomputed when the digit count changes, when the combo loses focus and when
    ''' the unit box loses focus. Typing a unit therefore only updates the format on leaving the
    ''' field.
    ''' </summary>
    Private Sub cmbDigits_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDigits.SelectedIndexChanged
        CalcFormat()
    End Sub

    Private Sub cmbDigits_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDigits.Leave
        CalcFormat()
    End Sub

    Private Sub txtUM_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUM.Leave
        CalcFormat()
    End Sub


    ''' <summary>
    ''' Same algorithm as CalcFormat, applied to the compensator's output-side controls (cmbDigits2,
    ''' txtUM2, cmbFormat2 and the second min/max boxes).
    ''' </summary>
    Private Sub CalcFormat2()
        Dim mstrFormat As String
        mstrFormat = "{0:#0"
        If cmbDigits2.SelectedIndex > 0 Then mstrFormat += "."
        mstrFormat = mstrFormat.PadRight(cmbDigits2.SelectedIndex + mstrFormat.Length, "0")
        mstrFormat += "}"

        cmbFormat2.Text = mstrFormat + " " + txtUM2.Text
        txtMinValue2.Digits = cmbDigits2.SelectedIndex
        txtMaxValue2.Digits = cmbDigits2.SelectedIndex
    End Sub

    Private Sub cmbDigits2_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDigits2.SelectedIndexChanged
        CalcFormat2()
    End Sub

    Private Sub cmbDigits2_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDigits2.Leave
        CalcFormat2()
    End Sub

    Private Sub txtUM2_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUM2.Leave
        CalcFormat2()
    End Sub

    Private Sub UIDesignTimeIconProperties_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Lets the user pick an existing tag, limited to the types the icon reports as valid. mTag
    ''' starts as Nothing and is read only when ShowTags returns OK.
    ''' </summary>
    Private Sub btnAddTag_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddTag.Click
        Dim mTag As SystemStructure.Tag = Nothing

        Dim mValidTags As StringCollection

        mValidTags = mIcon.GetValidTagsType
        If ClientEngine.ShowTags(Me, mTag, mValidTags) = DialogResult.OK Then
            lblTagName.Text = mTag.Name
            ' The tag's description fills both the icon name and the icon description, replacing
            ' what the user had typed.
            txtName.Text = mTag.Description
            txtDescription.Text = mTag.Description

            ' Only numeric tags carry a range. For them the icon's min and max are reset to the
            ' tag's limits.
            If TypeOf mTag Is SystemStructure.NumericTag Then
                txtMinValue.Value = CType(mTag, SystemStructure.NumericTag).MinValue
                txtMaxValue.Value = CType(mTag, SystemStructure.NumericTag).MaxValue
            End If
        End If

    End Sub

    Private Sub btnCreateTag_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCreateTag.Click
        ' Only the first valid tag type decides which new tag is created. With an empty collection
        ' the button does nothing. A type name not listed in the Select Case leaves TagToModify
        ' unassigned.
        Dim mValidTags As Collections.Specialized.StringCollection = mIcon.GetValidTagsType

        If mValidTags.Count > 0 Then

            Dim mFrmTagProp As New UITagProperties
            mFrmTagProp.Tags = ClientEngine.OpenSystem.Tags

            Select Case mValidTags(0)
                Case "NumericTag"
                    mFrmTagProp.TagToModify = New SystemStructure.NumericTag
                Case "DigitalTag"
                    mFrmTagProp.TagToModify = New SystemStructure.DigitalTag
                Case "PICClockTag"
                    mFrmTagProp.TagToModify = New SystemStructure.PICClockTag
                Case "EXPClockTag"
                    mFrmTagProp.TagToModify = New SystemStructure.EXPClockTag
                Case "PICOnOffProgramTag"
                    mFrmTagProp.TagToModify = New SystemStructure.PICOnOffProgramTag
                Case "EXPOnOffProgramTag"
                    mFrmTagProp.TagToModify = New SystemStructure.EXPOnOffProgramTag
                Case "PICPIDTag"
                    mFrmTagProp.TagToModify = New SystemStructure.PICPIDTag
                Case "EXPPIDTag"
                    mFrmTagProp.TagToModify = New SystemStructure.EXPPIDTag
                Case "PICRegOnOffTag"
                    mFrmTagProp.TagToModify = New SystemStructure.PICRegOnOffTag
                Case "EXPRegOnOffTag"
                    mFrmTagProp.TagToModify = New SystemStructure.EXPRegOnOffTag
                Case "PICCompensatorTag"
                    mFrmTagProp.TagToModify = New SystemStructure.PICCompensatorTag
            End Select

            If mFrmTagProp.ShowDialog = DialogResult.OK Then
                ' On OK the new tag is added to the open system's tag list before its name is
                ' recorded. Cancelling adds nothing.
                ClientEngine.OpenSystem.Tags.Add(mFrmTagProp.TagToModify)
                lblTagName.Text = mFrmTagProp.TagToModify.Name
                txtName.Text = mFrmTagProp.TagToModify.Description
                txtDescription.Text = mFrmTagProp.TagToModify.Description

                If TypeOf mFrmTagProp.TagToModify Is SystemStructure.NumericTag Then
                    txtMinValue.Value = CType(mFrmTagProp.TagToModify, SystemStructure.NumericTag).MinValue
                    txtMaxValue.Value = CType(mFrmTagProp.TagToModify, SystemStructure.NumericTag).MaxValue
                End If
            End If

        End If

    End Sub

    Private Sub btnDeleteTag_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub btnModify_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnModify.Click

        Dim mTags As SystemStructure.Tags
        Dim mstrName As String

        mTags = ClientEngine.OpenSystem.Tags

        ' Editing needs a tag already chosen through the label. Without one, a message is shown
        ' and nothing else happens.
        If lblTagName.Text <> "" Then
            mstrName = lblTagName.Text
        Else
            Messages.ShowMessageDialog(Me, Messages.MessageNames.NoTagSelected)
            Exit Sub
        End If

        Dim mFrmTagProp As New UITagProperties
        mFrmTagProp.Tags = mTags
        ' The dialog works on a clone, so cancelling leaves the stored tag unchanged.
        mFrmTagProp.TagToModify = mTags(mstrName).Clone

        If mFrmTagProp.ShowDialog(Me) = DialogResult.OK Then
            ' The old entry is removed by its previous name before the edited copy is added. A tag
            ' renamed in the dialog is therefore not left under both names, and the label is
            ' updated to the new name.
            mTags.Remove(mstrName)
            mTags.Add(mFrmTagProp.TagToModify)
            lblTagName.Text = mFrmTagProp.TagToModify.Name

        End If

    End Sub


    ''' <summary>
    ''' The background colour picker is disabled while the background is transparent. Because
    ''' setting Checked in IconToModify raises this event when the value changes, loading an icon
    ''' sets the same state.
    ''' </summary>
    Private Sub chkTrasparentBackground_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkTrasparentBackground.CheckedChanged
        If chkTrasparentBackground.Checked = True Then
            colBackground.Enabled = False
        Else
            colBackground.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' The border colour can only be chosen when a border is enabled.
    ''' </summary>
    Private Sub chkBord_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkBord.CheckedChanged
        If chkBord.Checked = False Then
            colBord.Enabled = False
        Else
            colBord.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Starts the on-screen keyboard only when no process named "osk" is running. UBound of an
    ''' empty array is -1, so a keyboard that is already open is not started a second time.
    ''' </summary>
    Private Sub btnKeyboard_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnKeyboard.Click
        Dim procs As System.Diagnostics.Process()
        Dim objProc As System.Diagnostics.Process

        procs = System.Diagnostics.Process.GetProcessesByName("osk")
        If UBound(procs) = -1 Then
            objProc = New Process
            With objProc
                .StartInfo.FileName = "osk.exe"
                .StartInfo.WorkingDirectory = Application.StartupPath
                .StartInfo.WindowStyle = ProcessWindowStyle.Minimized
                .Start()
            End With
        End If
    End Sub

End Class
End Namespace
