' Loads a tag into the tag properties form. The setter stores the tag, gives any non-formula tag
' without a source an empty Source, fills the fields every tag shares, and then runs a series of
' TypeOf checks that fill the controls for each tag kind. Each branch picks which tab pages are
' shown after all pages are cleared, moves shared controls such as the channel, header and formula
' boxes onto the page that kind uses, and links address fields into a left/right chain through
' RigthControl and LeftControl. Because the checks are separate If blocks, a tag passing more than
' one test is handled by each matching block in turn, and later assignments win. Only the
' OnOffProgramTag branch leaves early. Many stored numbers are used directly as ComboBox indexes,
' so they must fit the items the setter adds.
Imports CalvoRix.Common.Network
Imports CalvoRix.Client.SystemStructure
Imports CalvoRix.Common.Resources

Namespace Client.UserInterfaces
    Partial Public Class UITagProperties
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' Tag da modificare.
        ''' </summary>
        ''' <value>Il Tag da modificare o da cui copiare le proprietà.</value>
        Public Property TagToModify() As Tag
            Get
                ' The getter only hands back the stored tag; all loading work happens in the
                ' setter, so reading the property never touches the form controls.
                Return (mTag)
            End Get
            Set(ByVal value As Tag)
                ' SelectTrack is reset to -1 before anything else, so no track counts as selected
                ' while the form is being filled; only the data logger branch later moves it to 0.
                SelectTrack = -1
                mTag = value
                ' Every tag except a FormulaTag is given an empty Source when it has none. This
                ' changes the assigned tag object itself, and later branches that read Source
                ' without checking (the data logger header, the PIC time byte count) depend on it.
                If TypeOf mTag Is FormulaTag = False Then
                    If mTag.HasSource() = False Then
                        mTag.Source = New Source
                    End If
                End If
                ' A FormulaTag without a source skips this block, leaving the channel, header and
                ' start address fields as the designer set them.
                If mTag.HasSource Then
                    Me.txtChannel.Value = mTag.Source.Channel
                    ' The header number is turned into decimal text, Hex converts that back into a
                    ' hexadecimal string, and the result is left-padded to five digits; for
                    ' example a header of 255 becomes "255", then "FF", then "000FF". The start
                    ' address on the next line uses the same format.
                    txtHeader.Text = Hex(mTag.Source.Header.ToString).PadLeft(5, "0").ToUpper
                    txtFromAddress.Text = Hex(mTag.Source.FromAddress.ToString).PadLeft(5, "0").ToUpper
                End If
                ' Il nome del tag
                Me.txtName.Text = mTag.ShortName
                ' Select gives the name box the focus, so the user starts on the tag name.
                txtName.Select()
                ' La descrizione
                Me.txtDescription.Text = mTag.Description
                ' Modalità sola lettura
                chkReadOnly.Checked = (mTag.WriteTag = False)
                ' Stato abilitazione pwd
                chkPasswordRequired.Checked = mTag.PasswordRequired
                ' Controllo se è abilitata la gestione degli allarmi
                chkAllarm.Checked = mTag.Allarm
                ' invio SMS allarme
                chkSMSNotify.Checked = mTag.SMSAllarm
                ' Invio email allarme
                chkEmailNotify.Checked = mTag.EmailAllarm
                ' Traccia su trend il tag
                chkTrend.Checked = mTag.Trend
                chkReport.Checked = mTag.Report
                'tempo di aggiornamento DB
                txtUpdateEvery.Value = mTag.UpdateEvery
                'tipo accesso
                For i = 0 To 2
                    ' Items are appended without clearing, so the three login levels appear
                    ' exactly once only when the setter runs once on a freshly built form.
                    cmbAccessType.Items.Add(StringResources.LoginLevel(i))
                Next
                ' LoginModifyLevel is used directly as the list index, so it must be 0, 1 or 2; -1
                ' leaves nothing selected and any other value makes the ComboBox throw
                ' ArgumentOutOfRangeException.
                cmbAccessType.SelectedIndex = mTag.LoginModifyLevel
                ' All tab pages are removed here, and each type branch below adds back only the
                ' pages that fit its tag, always starting with tabGeneral; a tag that matches no
                ' branch is left with no pages at all.
                Me.tab.TabPages.Clear()
                ' Default neighbour link between the channel and header fields; several branches
                ' below extend this chain further to the right from the header.
                Me.txtChannel.RigthControl = Me.txtHeader
                Me.txtHeader.LeftControl = Me.txtChannel
                ' For a data logger, the five numbered properties of each kind (name, remark,
                ' formula, EU, format, type, pointer flag, buffer address) are copied into the
                ' form's track arrays, with property number n stored at index n-1; for example
                ' Formula3 goes to TrackFormula(2).
                If TypeOf mTag Is DataLoggerTag Then
                    Dim tagdl As DataLoggerTag = CType(mTag, DataLoggerTag)
                    Me.TrackName(0) = tagdl.Name1
                    Me.TrackName(1) = tagdl.Name2
                    Me.TrackName(2) = tagdl.Name3
                    Me.TrackName(3) = tagdl.Name4
                    Me.TrackName(4) = tagdl.Name5
                    Me.TrackRemark(0) = tagdl.Remark1
                    Me.TrackRemark(1) = tagdl.Remark2
                    Me.TrackRemark(2) = tagdl.Remark3
                    Me.TrackRemark(3) = tagdl.Remark4
                    Me.TrackRemark(4) = tagdl.Remark5
                    Me.TrackFormula(0) = tagdl.Formula1
                    Me.TrackFormula(1) = tagdl.Formula2
                    Me.TrackFormula(2) = tagdl.Formula3
                    Me.TrackFormula(3) = tagdl.Formula4
                    Me.TrackFormula(4) = tagdl.Formula5
                    Me.TrackEU(0) = tagdl.EU1
                    Me.TrackEU(1) = tagdl.EU2
                    Me.TrackEU(2) = tagdl.EU3
                    Me.TrackEU(3) = tagdl.EU4
                    Me.TrackEU(4) = tagdl.EU5
                    Me.TrackFormat(0) = tagdl.Format1
                    Me.TrackFormat(1) = tagdl.Format2
                    Me.TrackFormat(2) = tagdl.Format3
                    Me.TrackFormat(3) = tagdl.Format4
                    Me.TrackFormat(4) = tagdl.Format5
                    Me.TrackType(0) = tagdl.Type1
                    Me.TrackType(1) = tagdl.Type2
                    Me.TrackType(2) = tagdl.Type3
                    Me.TrackType(3) = tagdl.Type4
                    Me.TrackType(4) = tagdl.Type5
                    Me.TrackIsPointer(0) = tagdl.IsPointer1
                    Me.TrackIsPointer(1) = tagdl.IsPointer2
                    Me.TrackIsPointer(2) = tagdl.IsPointer3
                    Me.TrackIsPointer(3) = tagdl.IsPointer4
                    Me.TrackIsPointer(4) = tagdl.IsPointer5
                    Me.TrackPointer(0) = tagdl.Buffer1Address
                    Me.TrackPointer(1) = tagdl.Buffer2Address
                    Me.TrackPointer(2) = tagdl.Buffer3Address
                    Me.TrackPointer(3) = tagdl.Buffer4Address
                    Me.TrackPointer(4) = tagdl.Buffer5Address

                    ' A data logger shows only the general and data logger pages; its channel and
                    ' header are repeated in the DL-specific fields.
                    tab.TabPages.Add(tabGeneral)
                    tab.TabPages.Add(Me.tabDataLogger)
                    ' Reads Source without a check, relying on the Source created at the top of
                    ' the setter for non-formula tags.
                    txtDLChannel.Value = mTag.Source.Channel
                    txtDLHeader.Text = Hex(mTag.Source.Header.ToString).PadLeft(5, "0").ToUpper
                    txtDLWKBBuffer.Value = tagdl.WorkBufferAddress
                    txtDLData.Value = tagdl.ProgramBufferAddress
                    txtDLSize.Value = tagdl.Size
                    txtDLSamplingTime.Value = tagdl.SamplingTime
                    chkIsDateTime.Checked = tagdl.IsDateTime
                    txtDLReset.Value = tagdl.Buffer10Address
                    ' BitNumber10 is used as the reset bit's list index, so it must fall inside
                    ' the items of cmbDLResetBit.
                    Me.cmbDLResetBit.SelectedIndex = tagdl.BitNumber10
                    ' One list entry per track, numbered from 1: with Tracks = 3 the list shows
                    ' "Traccia 1", "Traccia 2" and "Traccia 3".
                    For i As Integer = 0 To tagdl.Tracks - 1
                        Me.lstTracks.Items.Add("Traccia " & (i + 1).ToString)
                    Next
                    ' Selecting index 0 needs at least one track; with Tracks = 0 the list is
                    ' empty and this assignment throws ArgumentOutOfRangeException.
                    lstTracks.SelectedIndex = 0
                    ' The list selection and SelectTrack both point at the first track before
                    ' FillTrack runs, so the form starts on track 1.
                    SelectTrack = 0
                    FillTrack()
                End If

                ' Numeric tags load both formulas, the signed and byte order options, the byte
                ' count, the value range and the alarm and warning thresholds.
                If TypeOf mTag Is NumericTag Then
                    Dim tagn As NumericTag = CType(mTag, NumericTag)
                    ' A missing formula leaves the text box as it was rather than clearing it;
                    ' every formula load below follows the same pattern.
                    If tagn.Formula IsNot Nothing Then
                        Me.txtFormula.Text = tagn.Formula.Expression
                    End If
                    If tagn.InvFormula IsNot Nothing Then
                        Me.txtInvFormula.Text = tagn.InvFormula.Expression
                    End If
                    ' Extends the neighbour chain so the start address follows the header.
                    Me.txtHeader.RigthControl = Me.txtFromAddress
                    Me.txtFromAddress.LeftControl = Me.txtHeader

                    chkSigned.Visible = True
                    chkLH.Visible = True
                    chkSigned.Checked = tagn.Signed
                    chkLH.Checked = tagn.LH

                    Me.Text = StringResources.StringName(StringResources.StringNames.NumericTag)
                    If (tagn.IsOPCItem) Then
                        Me.txtOPCItem.Text = tagn.OPCItem
                    End If
                    ' The byte-count list holds "1" to "7", so list index = byte length - 1.
                    For i As Integer = 1 To 7
                        Me.cmbBytesNumber.Items.Add(i.ToString)
                    Next
                    ' A source of 1 to 7 bytes selects its own entry, e.g. length 4 selects index
                    ' 3, shown as "4"; no source or a length of 8 or more falls back to index 0
                    ' ("1"). A length of 0 would give -1, which clears the selection.
                    If tagn.HasSource AndAlso tagn.Source.Length() < 8 Then
                        Me.cmbBytesNumber.SelectedIndex = tagn.Source.Length() - 1
                    Else
                        Me.cmbBytesNumber.SelectedIndex = 0
                    End If
                    Me.txtMinValue.Visible = True
                    Me.lblMinValue.Visible = True
                    Me.txtMaxValue.Visible = True
                    Me.lblMaxValue.Visible = True
                    Me.txtMinValue.Value = tagn.MinValue
                    Me.txtMaxValue.Value = tagn.MaxValue
                    Me.txtAllarmThresholdMinValue.Value = tagn.AllarmThresholdMinValue
                    Me.txtAllarmThresholdMaxValue.Value = tagn.AllarmThresholdMaxValue
                    Me.txtWarningThresholdMinValue.Value = tagn.WarningThresholdMinValue
                    Me.txtWarningThresholdMaxValue.Value = tagn.WarningThresholdMaxValue

                    Me.txtAllarmThresholdMinValue.Visible = True
                    Me.txtAllarmThresholdMaxValue.Visible = True
                    Me.txtWarningThresholdMinValue.Visible = True
                    Me.txtWarningThresholdMaxValue.Visible = True

                    Me.lblAllarmThresholdMinValue.Visible = True
                    Me.lblAllarmThresholdMaxValue.Visible = True
                    Me.lblWarningThresholdMinValue.Visible = True
                    Me.lblWarningThresholdMaxValue.Visible = True

                    ' With a source, the numeric tag gets the source, OPC and access pages;
                    ' without one those pages are left out and the formula and range controls are
                    ' moved onto the general page instead.
                    tab.TabPages.Add(tabGeneral)
                    If tagn.HasSource Then
                        tab.TabPages.Add(Me.TabSource)
                        tab.TabPages.Add(Me.tabOPC)
                        tab.TabPages.Add(Me.tabAccess)
                    Else
                        ' The formula label and box are placed 36 pixels below the description,
                        ' aligned with it and as wide as it; a description box at Top 40 puts the
                        ' formula box at Top 76.
                        Me.lblFormula.Left = lblDescription.Left
                        Me.lblFormula.Top = (lblDescription.Top + 36)
                        Me.txtFormula.Left = txtDescription.Left
                        Me.txtFormula.Top = (txtDescription.Top + 36)
                        Me.txtFormula.Width = txtDescription.Width
                        ' Adding a control to another container's Controls collection takes it out
                        ' of its current parent, so these lines move the controls from their
                        ' designer page onto tabGeneral rather than copying them.
                        Me.tabGeneral.Controls.Add(Me.lblFormula)
                        Me.tabGeneral.Controls.Add(Me.txtFormula)
                        Me.tabGeneral.Controls.Add(Me.txtMinValue)
                        Me.tabGeneral.Controls.Add(Me.txtMaxValue)
                        Me.tabGeneral.Controls.Add(Me.lblMinValue)
                        Me.tabGeneral.Controls.Add(Me.lblMaxValue)
                    End If
                    ' The alarms page is added for every numeric tag, with or without a source.
                    tab.TabPages.Add(Me.tabAllarms)
                End If

                ' Both clock tag kinds are handled as a ClockTag: the byte count, start address
                ' and formula fields are hidden, and the read-only box is forced off, overriding
                ' the value loaded from WriteTag.
                If TypeOf mTag Is PICClockTag OrElse TypeOf mTag Is EXPClockTag Then
                    Dim tagc As ClockTag = CType(mTag, ClockTag)
                    Me.Text = StringResources.StringName(StringResources.StringNames.ClockTag)
                    Me.cmbBytesNumber.Visible = False
                    Me.lblBytesNumber.Visible = False
                    Me.txtFromAddress.Visible = False
                    Me.lblFromAddress.Visible = False
                    Me.txtFormula.Visible = False
                    Me.lblFormula.Visible = False
                    Me.txtInvFormula.Visible = False
                    Me.lblInvFormula.Visible = False
                    tab.TabPages.Add(tabGeneral)
                    tab.TabPages.Add(TabSource)
                    tab.TabPages.Add(tabAccess)
                    chkReadOnly.Checked = False
                End If
                ' A PIC time tag refills the byte-count list with "3" to "6", clearing any earlier
                ' entries first, so index = length - 3: a length of 5 selects index 2, shown as
                ' "5". A length of 2 gives -1 and clears the selection; lengths above 6 give an
                ' index the list cannot hold.
                If TypeOf mTag Is PICTimeTag Then
                    Dim tagc As ClockTag = CType(mTag, ClockTag)
                    Me.Text = StringResources.StringName(StringResources.StringNames.ClockTag)
                    Me.cmbBytesNumber.Items.Clear()
                    For i = 3 To 6
                        cmbBytesNumber.Items.Add(i.ToString)
                    Next
                    Me.cmbBytesNumber.SelectedIndex = tagc.Source.Length() - 3
                    Me.cmbBytesNumber.Visible = True
                    Me.lblBytesNumber.Visible = True
                    Me.txtFromAddress.Visible = True
                    Me.lblFromAddress.Visible = True
                    Me.txtFormula.Visible = False
                    Me.lblFormula.Visible = False
                    Me.txtInvFormula.Visible = False
                    Me.lblInvFormula.Visible = False
                    tab.TabPages.Add(tabGeneral)
                    tab.TabPages.Add(TabSource)
                    tab.TabPages.Add(tabAccess)
                    chkReadOnly.Checked = False
                End If
                ' An on/off program tag lists four modes in a fixed order and loads the output
                ' address, program buffer address and output bit.
                If TypeOf mTag Is OnOffProgramTag Then
                    Dim tagc As OnOffProgramTag = CType(mTag, OnOffProgramTag)
                    Me.Text = StringResources.StringName(StringResources.StringNames.OnOffProgramTag)
                    Me.cmbMode.Items.Clear()
                    Me.cmbMode.Items.Add(StringResources.StringName(StringResources.StringNames.OnOffProgramFull))
                    Me.cmbMode.Items.Add(StringResources.StringName(StringResources.StringNames.OnOffProgramDailyWeekly))
                    Me.cmbMode.Items.Add(StringResources.StringName(StringResources.StringNames.OnOffProgramDaily))
                    Me.cmbMode.Items.Add(StringResources.StringName(StringResources.StringNames.OnOffProgramDailyWithoutManual))
                    ' Mode is the index into the four entries just added, so 0 selects the
                    ' OnOffProgramFull entry and 3 the daily entry without manual.
                    Me.cmbMode.SelectedIndex = tagc.Mode
                    txtOutputAddress.Value = tagc.Buffer1Address
                    txtProgramBuffer.Value = tagc.ProgramBufferAddress
                    cmbOutputBit.SelectedIndex = tagc.OutputBit

                    Me.cmbBytesNumber.Visible = False
                    Me.lblBytesNumber.Visible = False
                    Me.txtFormula.Visible = False
                    Me.lblFormula.Visible = False
                    Me.txtInvFormula.Visible = False
                    Me.lblInvFormula.Visible = False
                    Me.lblFromAddress.Visible = False
                    Me.txtFromAddress.Visible = False
                    tab.TabPages.Add(tabGeneral)
                    tab.TabPages.Add(TabSource)
                    tab.TabPages.Add(tabAccess)
                    Me.cmbBytesNumber.Visible = False
                    Me.lblBytesNumber.Visible = False
                    ' Moves the output, mode and program buffer controls from where the designer
                    ' placed them onto the source page.
                    Me.TabSource.Controls.Add(cmbOutputBit)
                    Me.TabSource.Controls.Add(lblOutputBit)
                    Me.TabSource.Controls.Add(lblOutputAddress)
                    Me.TabSource.Controls.Add(txtOutputAddress)
                    Me.TabSource.Controls.Add(cmbMode)
                    Me.TabSource.Controls.Add(lblMode)
                    Me.TabSource.Controls.Add(Me.lblProgramBuffer)
                    Me.TabSource.Controls.Add(Me.txtProgramBuffer)
                    chkReadOnly.Checked = False
                    ' Leaves the setter at once, so none of the digital, PID, compensator or
                    ' on/off regulator branches below run for this tag.
                    Exit Property
                End If

                ' Digital tags load the number of bits, the alarm flag and the OPC item, and show
                ' five pages including alarms.
                If TypeOf mTag Is DigitalTag Then
                    Dim tagn As DigitalTag = CType(mTag, DigitalTag)
                    Me.txtHeader.RigthControl = Me.txtFromAddress
                    Me.txtFromAddress.LeftControl = Me.txtHeader
                    ' NumberOfBit is used directly as the list index.
                    Me.cmbNumberOfBit.SelectedIndex = tagn.NumberOfBit
                    Me.Text = StringResources.StringName(StringResources.StringNames.DigitalTag)
                    chkThrowAllarm.Visible = True
                    ' The box is ticked when ThrowAllarm equals 0 and cleared for any other value:
                    ' 0 gives checked, 1 gives unchecked.
                    chkThrowAllarm.Checked = (tagn.ThrowAllarm = 0)
                    Me.cmbBytesNumber.Visible = False
                    Me.lblBytesNumber.Visible = False
                    Me.txtFormula.Visible = False
                    Me.txtInvFormula.Visible = False
                    Me.lblFormula.Visible = False
                    Me.txtInvFormula.Visible = False
                    Me.lblInvFormula.Visible = False
                    If (tagn.IsOPCItem) Then
                        Me.txtOPCItem.Text = tagn.OPCItem
                    End If
                    tab.TabPages.Add(tabGeneral)
                    tab.TabPages.Add(Me.TabSource)
                    tab.TabPages.Add(Me.tabOPC)
                    tab.TabPages.Add(Me.tabAccess)
                    tab.TabPages.Add(Me.tabAllarms)
                    ' The bit-count controls are moved onto the source page, which was just added.
                    Me.TabSource.Controls.Add(Me.cmbNumberOfBit)
                    Me.TabSource.Controls.Add(Me.lblNumberOfBit)
                End If

                ' The PIC PID branch moves the shared channel, header and formula controls onto
                ' the PID source page, which is shown in place of TabSource.
                If TypeOf mTag Is PICPIDTag Then
                    Dim tagc As PICPIDTag = CType(mTag, PICPIDTag)
                    TabPIDSource.Controls.Add(txtChannel)
                    TabPIDSource.Controls.Add(txtHeader)
                    TabPIDSource.Controls.Add(txtFormula)
                    TabPIDSource.Controls.Add(txtInvFormula)
                    TabPIDSource.Controls.Add(lblChannel)
                    TabPIDSource.Controls.Add(lblHeader)
                    TabPIDSource.Controls.Add(lblFormula)
                    TabPIDSource.Controls.Add(lblInvFormula)
                    ' The loop time is mapped to a list position: 100 to 0, 250 to 1, 500 to 2,
                    ' 1000 to 3, 2000 to 4; any other value, such as 300, falls back to index 3,
                    ' the same as 1000.
                    Select Case tagc.TLoop
                        Case 100
                            Me.cmbPIDLoop.SelectedIndex = 0
                        Case 250
                            Me.cmbPIDLoop.SelectedIndex = 1
                        Case 500
                            Me.cmbPIDLoop.SelectedIndex = 2
                        Case 1000
                            Me.cmbPIDLoop.SelectedIndex = 3
                        Case 2000
                            Me.cmbPIDLoop.SelectedIndex = 4
                        Case Else
                            Me.cmbPIDLoop.SelectedIndex = 3
                    End Select
                    ' Builds a two-way chain of neighbours: header, input, output, AM/E/correct,
                    ' DI, work buffer, set point, with each LeftControl pointing back to the field
                    ' before it.
                    txtHeader.RigthControl = txtPIDInputAddress
                    txtPIDInputAddress.RigthControl = txtPIDOutputAddress
                    txtPIDOutputAddress.RigthControl = txtPIDAMECorrectAddress
                    txtPIDAMECorrectAddress.RigthControl = txtPIDDIAddress
                    txtPIDDIAddress.RigthControl = txtPIDWorkBufferAddress
                    txtPIDWorkBufferAddress.RigthControl = txtPIDSetPointAddress
                    txtPIDInputAddress.LeftControl = txtHeader
                    txtPIDOutputAddress.LeftControl = txtPIDInputAddress
                    txtPIDAMECorrectAddress.LeftControl = txtPIDOutputAddress
                    txtPIDDIAddress.LeftControl = txtPIDAMECorrectAddress
                    txtPIDWorkBufferAddress.LeftControl = txtPIDDIAddress
                    txtPIDSetPointAddress.LeftControl = txtPIDWorkBufferAddress
                    Me.Text = StringResources.StringName(StringResources.StringNames.PICPIDTag)
                    ' The type list gets P, PI, PID and PD in this order, so a Type of 0 selects P
                    ' and 3 selects PD.
                    Me.cmbPIDType.Items.Add(StringResources.StringName(StringResources.StringNames.PIDTypeP))
                    Me.cmbPIDType.Items.Add(StringResources.StringName(StringResources.StringNames.PIDTypePI))
                    Me.cmbPIDType.Items.Add(StringResources.StringName(StringResources.StringNames.PIDTypePID))
                    Me.cmbPIDType.Items.Add(StringResources.StringName(StringResources.StringNames.PIDTypePD))
                    ' Bit fields do not follow their numbering: the AM bit comes from BitNumber1
                    ' and the AM write bit from BitNumber5, while E, DI and correct come from
                    ' BitNumber2, 3 and 4.
                    Me.cmbPIDAMBit.SelectedIndex = tagc.BitNumber1
                    Me.cmbPIDAMWriteBit.SelectedIndex = tagc.BitNumber5
                    Me.cmbPIDEBit.SelectedIndex = tagc.BitNumber2
                    Me.cmbPIDDIBit.SelectedIndex = tagc.BitNumber3
                    Me.cmbPIDCorrectBit.SelectedIndex = tagc.BitNumber4
                    ' Buffer1 to Buffer4 hold the input, output, AM/E/correct and DI addresses,
                    ' WorkBufferAddress the work buffer, ProgramBufferAddress the set point, and
                    ' Buffer5 the AM address.
                    Me.txtPIDInputAddress.Value = tagc.Buffer1Address
                    Me.txtPIDOutputAddress.Value = tagc.Buffer2Address
                    Me.txtPIDAMECorrectAddress.Value = tagc.Buffer3Address
                    Me.txtPIDDIAddress.Value = tagc.Buffer4Address
                    Me.txtPIDWorkBufferAddress.Value = tagc.WorkBufferAddress
                    Me.txtPIDSetPointAddress.Value = tagc.ProgramBufferAddress
                    Me.txtPIDAMAddress.Value = tagc.Buffer5Address
                    If tagc.Formula IsNot Nothing Then
                        Me.txtFormula.Text = tagc.Formula.Expression
                    End If
                    If tagc.InvFormula IsNot Nothing Then
                        Me.txtInvFormula.Text = tagc.InvFormula.Expression
                    End If
                    ' This has to come after the Items.Add calls above; setting a non-negative
                    ' index on the still-empty list would throw.
                    Me.cmbPIDType.SelectedIndex = tagc.Type
                    Me.chkPIDCorrect.Checked = tagc.Compensation
                    tab.TabPages.Add(Me.tabGeneral)
                    tab.TabPages.Add(Me.TabPIDSource)
                    tab.TabPages.Add(Me.tabAccess)
                End If

                ' The compensator branch moves the shared controls onto its own source page and
                ' chains header, input, output and set point.
                If TypeOf mTag Is PICCompensatorTag Then
                    Dim tagc As PICCompensatorTag = CType(mTag, PICCompensatorTag)
                    Me.tabCompensatorSource.Controls.Add(txtChannel)
                    Me.tabCompensatorSource.Controls.Add(txtHeader)
                    Me.tabCompensatorSource.Controls.Add(txtFormula)
                    Me.tabCompensatorSource.Controls.Add(txtInvFormula)
                    Me.tabCompensatorSource.Controls.Add(lblChannel)
                    Me.tabCompensatorSource.Controls.Add(lblHeader)
                    Me.tabCompensatorSource.Controls.Add(lblFormula)
                    Me.tabCompensatorSource.Controls.Add(lblInvFormula)
                    Me.txtHeader.RigthControl = Me.txtCompensatorInputAddress
                    Me.txtCompensatorInputAddress.RigthControl = Me.txtCompensatorOutputAddress
                    Me.txtCompensatorOutputAddress.RigthControl = Me.txtCompensatorSetPointAddress
                    txtCompensatorInputAddress.LeftControl = Me.txtHeader
                    txtCompensatorOutputAddress.LeftControl = Me.txtCompensatorInputAddress
                    txtCompensatorSetPointAddress.LeftControl = Me.txtCompensatorOutputAddress
                    Me.Text = StringResources.StringName(StringResources.StringNames.PICCompensatorTag)
                    ' Input and output come from Buffer1 and Buffer2 and the set point from
                    ' ProgramBufferAddress; the compensator also loads a third, output formula.
                    Me.txtCompensatorInputAddress.Value = tagc.Buffer1Address
                    Me.txtCompensatorOutputAddress.Value = tagc.Buffer2Address
                    Me.txtCompensatorSetPointAddress.Value = tagc.ProgramBufferAddress
                    If tagc.Formula IsNot Nothing Then
                        Me.txtFormula.Text = tagc.Formula.Expression
                    End If
                    If tagc.InvFormula IsNot Nothing Then
                        Me.txtInvFormula.Text = tagc.InvFormula.Expression
                    End If
                    If tagc.OutFormula IsNot Nothing Then
                        Me.txtOutFormula.Text = tagc.OutFormula.Expression
                    End If
                    tab.TabPages.Add(Me.tabGeneral)
                    tab.TabPages.Add(Me.tabCompensatorSource)
                    tab.TabPages.Add(Me.tabAccess)
                End If


                ' Proprieta del PICRegOnOffTag
                If TypeOf mTag Is PICRegOnOffTag Then
                    ' The on/off regulator reuses the PID source page: PID-only controls are
                    ' hidden, the regulator type list is shown, and the AM/E/correct label is
                    ' renamed.
                    Dim tagc As PICRegOnOffTag = CType(mTag, PICRegOnOffTag)
                    Me.lblBitOut.Visible = True
                    ' Output bit lists appear cumulatively in the enum's order: a STEP3 regulator
                    ' shows outputs 1, 2 and 3, a STEP1 only output 1. These lines only show
                    ' controls and never hide them.
                    If tagc.Type >= RegOnOffTag.RegType.STEP1 Then
                        Me.cmbBitOut1.Visible = True
                    End If
                    If tagc.Type >= RegOnOffTag.RegType.STEP2 Then
                        Me.cmbBitOut2.Visible = True
                    End If
                    If tagc.Type >= RegOnOffTag.RegType.STEP3 Then
                        Me.cmbBitOut3.Visible = True
                    End If
                    If tagc.Type >= RegOnOffTag.RegType.STEP4 Then
                        Me.cmbBitOut4.Visible = True
                    End If
                    Me.lblPIDLoop.Visible = False
                    Me.lblBitAM.Visible = False
                    Me.cmbPIDAMBit.Visible = False
                    Me.cmbPIDLoop.Visible = False
                    Me.cmbPIDType.Visible = False
                    Me.cmbRegOnOffType.Visible = True
                    Me.lblPIDAMAddress.Visible = False
                    Me.txtPIDAMAddress.Visible = False
                    Me.cmbPIDAMWriteBit.Visible = False
                    Me.lblPIDAMWriteBit.Visible = False
                    Me.lblBitAM.Visible = False
                    Me.cmbPIDAMWriteBit.Visible = False
                    Me.lblAMECorrect.Text = "Indirizzo E,Correct"

                    TabPIDSource.Controls.Add(txtChannel)
                    TabPIDSource.Controls.Add(txtHeader)
                    TabPIDSource.Controls.Add(txtFormula)
                    TabPIDSource.Controls.Add(txtInvFormula)
                    TabPIDSource.Controls.Add(lblChannel)
                    TabPIDSource.Controls.Add(lblHeader)
                    TabPIDSource.Controls.Add(lblFormula)
                    TabPIDSource.Controls.Add(lblInvFormula)

                    txtHeader.RigthControl = txtPIDInputAddress
                    txtPIDInputAddress.RigthControl = txtPIDOutputAddress
                    txtPIDOutputAddress.RigthControl = txtPIDAMECorrectAddress
                    txtPIDAMECorrectAddress.RigthControl = txtPIDDIAddress
                    txtPIDDIAddress.RigthControl = txtPIDWorkBufferAddress
                    txtPIDWorkBufferAddress.RigthControl = txtPIDSetPointAddress
                    txtPIDInputAddress.LeftControl = txtHeader
                    txtPIDOutputAddress.LeftControl = txtPIDInputAddress
                    txtPIDAMECorrectAddress.LeftControl = txtPIDOutputAddress
                    txtPIDDIAddress.LeftControl = txtPIDAMECorrectAddress
                    txtPIDWorkBufferAddress.LeftControl = txtPIDDIAddress
                    txtPIDSetPointAddress.LeftControl = txtPIDWorkBufferAddress

                    Me.Text = StringResources.StringName(StringResources.StringNames.PICRegOnOffTag)

                    ' The four step types are listed in enum order so that CInt(Type) below
                    ' selects the matching entry.
                    Me.cmbRegOnOffType.Items.Add(StringResources.StringName(StringResources.StringNames.RegOnOffTypeSTEP1))
                    Me.cmbRegOnOffType.Items.Add(StringResources.StringName(StringResources.StringNames.RegOnOffTypeSTEP2))
                    Me.cmbRegOnOffType.Items.Add(StringResources.StringName(StringResources.StringNames.RegOnOffTypeSTEP3))
                    Me.cmbRegOnOffType.Items.Add(StringResources.StringName(StringResources.StringNames.RegOnOffTypeSTEP4))

                    cmbRegOnOffType.SelectedIndex = CInt(tagc.Type)
                    ' Output bits 1 to 4 come from BitNumber1, 5, 6 and 7; E, DI and correct still
                    ' use BitNumber2, 3 and 4, as in the PID branches.
                    Me.cmbBitOut1.SelectedIndex = tagc.BitNumber1
                    Me.cmbBitOut2.SelectedIndex = tagc.BitNumber5
                    Me.cmbBitOut3.SelectedIndex = tagc.BitNumber6
                    Me.cmbBitOut4.SelectedIndex = tagc.BitNumber7
                    Me.cmbPIDEBit.SelectedIndex = tagc.BitNumber2
                    Me.cmbPIDDIBit.SelectedIndex = tagc.BitNumber3
                    Me.cmbPIDCorrectBit.SelectedIndex = tagc.BitNumber4

                    ' Same address mapping as the PIC PID branch, so the same page fields carry
                    ' the regulator's buffers.
                    Me.txtPIDInputAddress.Value = tagc.Buffer1Address
                    Me.txtPIDOutputAddress.Value = tagc.Buffer2Address
                    Me.txtPIDAMECorrectAddress.Value = tagc.Buffer3Address
                    Me.txtPIDDIAddress.Value = tagc.Buffer4Address
                    Me.txtPIDWorkBufferAddress.Value = tagc.WorkBufferAddress
                    Me.txtPIDSetPointAddress.Value = tagc.ProgramBufferAddress
                    Me.txtPIDAMAddress.Value = tagc.Buffer5Address

                    If tagc.Formula IsNot Nothing Then
                        Me.txtFormula.Text = tagc.Formula.Expression
                    End If
                    If tagc.InvFormula IsNot Nothing Then
                        Me.txtInvFormula.Text = tagc.InvFormula.Expression
                    End If
                    Me.chkPIDCorrect.Checked = tagc.Compensation

                    tab.TabPages.Add(Me.tabGeneral)
                    tab.TabPages.Add(Me.TabPIDSource)
                    tab.TabPages.Add(Me.tabAccess)
                End If

                ' The EXP PID branch follows the PIC PID one but hides the AM and AM write bits
                ' and relabels two fields, so Buffer3 appears as the enable address and Buffer5 as
                ' the correction address; the caption uses the PIC PID string.
                If TypeOf mTag Is EXPPIDTag Then
                    Dim tagc As EXPPIDTag = CType(mTag, EXPPIDTag)
                    TabPIDSource.Controls.Add(txtChannel)
                    TabPIDSource.Controls.Add(txtHeader)
                    TabPIDSource.Controls.Add(txtFormula)
                    TabPIDSource.Controls.Add(txtInvFormula)
                    TabPIDSource.Controls.Add(lblChannel)
                    TabPIDSource.Controls.Add(lblHeader)
                    TabPIDSource.Controls.Add(lblFormula)
                    TabPIDSource.Controls.Add(lblInvFormula)
                    Select Case tagc.TLoop
                        Case 100
                            Me.cmbPIDLoop.SelectedIndex = 0
                        Case 250
                            Me.cmbPIDLoop.SelectedIndex = 1
                        Case 500
                            Me.cmbPIDLoop.SelectedIndex = 2
                        Case 1000
                            Me.cmbPIDLoop.SelectedIndex = 3
                        Case 2000
                            Me.cmbPIDLoop.SelectedIndex = 4
                        Case Else
                            Me.cmbPIDLoop.SelectedIndex = 3
                    End Select
                    txtHeader.RigthControl = txtPIDInputAddress
                    txtPIDInputAddress.RigthControl = txtPIDOutputAddress
                    txtPIDOutputAddress.RigthControl = txtPIDAMECorrectAddress
                    txtPIDAMECorrectAddress.RigthControl = txtPIDDIAddress
                    txtPIDDIAddress.RigthControl = txtPIDWorkBufferAddress
                    txtPIDWorkBufferAddress.RigthControl = txtPIDSetPointAddress
                    txtPIDInputAddress.LeftControl = txtHeader
                    txtPIDOutputAddress.LeftControl = txtPIDInputAddress
                    txtPIDAMECorrectAddress.LeftControl = txtPIDOutputAddress
                    txtPIDDIAddress.LeftControl = txtPIDAMECorrectAddress
                    txtPIDWorkBufferAddress.LeftControl = txtPIDDIAddress
                    txtPIDSetPointAddress.LeftControl = txtPIDWorkBufferAddress
                    Me.Text = StringResources.StringName(StringResources.StringNames.PICPIDTag)
                    Me.cmbPIDType.Items.Add(StringResources.StringName(StringResources.StringNames.PIDTypeP))
                    Me.cmbPIDType.Items.Add(StringResources.StringName(StringResources.StringNames.PIDTypePI))
                    Me.cmbPIDType.Items.Add(StringResources.StringName(StringResources.StringNames.PIDTypePID))
                    Me.cmbPIDType.Items.Add(StringResources.StringName(StringResources.StringNames.PIDTypePD))
                    ' Only the E, DI and correct bits are loaded; the AM bit lists are hidden and
                    ' left unset.
                    Me.cmbPIDEBit.SelectedIndex = tagc.BitNumber2
                    Me.cmbPIDDIBit.SelectedIndex = tagc.BitNumber3
                    Me.cmbPIDCorrectBit.SelectedIndex = tagc.BitNumber4

                    Me.cmbPIDAMBit.Visible = False
                    Me.cmbPIDAMWriteBit.Visible = False
                    Me.lblBitAM.Visible = False
                    Me.lblPIDAMWriteBit.Visible = False
                    Me.txtPIDInputAddress.Value = tagc.Buffer1Address
                    Me.txtPIDOutputAddress.Value = tagc.Buffer2Address
                    Me.lblAMECorrect.Text = "Indirizzo Enable"

                    Me.txtPIDAMECorrectAddress.Value = tagc.Buffer3Address
                    Me.txtPIDDIAddress.Value = tagc.Buffer4Address

                    Me.lblPIDAMAddress.Text = "Indirizzo Correzione"

                    Me.txtPIDAMAddress.Value = tagc.Buffer5Address
                    Me.txtPIDWorkBufferAddress.Value = tagc.WorkBufferAddress
                    Me.txtPIDSetPointAddress.Value = tagc.ProgramBufferAddress

                    If tagc.Formula IsNot Nothing Then
                        Me.txtFormula.Text = tagc.Formula.Expression
                    End If
                    If tagc.InvFormula IsNot Nothing Then
                        Me.txtInvFormula.Text = tagc.InvFormula.Expression
                    End If
                    Me.cmbPIDType.SelectedIndex = tagc.Type
                    Me.chkPIDCorrect.Checked = tagc.Compensation
                    tab.TabPages.Add(Me.tabGeneral)
                    tab.TabPages.Add(Me.TabPIDSource)
                    tab.TabPages.Add(Me.tabAccess)
                End If

                ' Proprieta del EXPRegOnOffTag
                If TypeOf mTag Is EXPRegOnOffTag Then
                    Dim tagc As EXPRegOnOffTag = CType(mTag, EXPRegOnOffTag)
                    Me.lblBitOut.Visible = True
                    If tagc.Type >= RegOnOffTag.RegType.STEP1 Then
                        Me.cmbBitOut1.Visible = True
                    End If
                    If tagc.Type >= RegOnOffTag.RegType.STEP2 Then
                        Me.cmbBitOut2.Visible = True
                        Me.txtOutput2.Visible = True
                    End If
                    If tagc.Type >= RegOnOffTag.RegType.STEP3 Then
                        Me.cmbBitOut3.Visible = True
                        Me.txtOutput3.Visible = True
                    End If
                    If tagc.Type >= RegOnOffTag.RegType.STEP4 Then
                        Me.cmbBitOut4.Visible = True
                        Me.txtOutput4.Visible = True
                    End If
                    Me.lblPIDLoop.Visible = False
                    Me.lblBitAM.Visible = False
                    Me.cmbPIDAMBit.Visible = False
                    Me.cmbPIDLoop.Visible = False
                    Me.cmbPIDType.Visible = False
                    Me.cmbRegOnOffType.Visible = True
                    ' These two controls are hidden here but made visible again further down, and
                    ' the later lines decide: the correction address field ends up shown.
                    Me.lblPIDAMAddress.Visible = False
                    Me.txtPIDAMAddress.Visible = False
                    Me.cmbPIDAMWriteBit.Visible = False
                    Me.lblPIDAMWriteBit.Visible = False
                    Me.lblPIDAMAddress.Visible = False
                    Me.lblBitAM.Visible = False
                    Me.cmbPIDAMWriteBit.Visible = False
                    Me.lblAMECorrect.Text = "Indirizzo Enable"

                    TabPIDSource.Controls.Add(txtChannel)
                    TabPIDSource.Controls.Add(txtHeader)
                    TabPIDSource.Controls.Add(txtFormula)
                    TabPIDSource.Controls.Add(txtInvFormula)
                    TabPIDSource.Controls.Add(lblChannel)
                    TabPIDSource.Controls.Add(lblHeader)
                    TabPIDSource.Controls.Add(lblFormula)
                    TabPIDSource.Controls.Add(lblInvFormula)

                    txtHeader.RigthControl = txtPIDInputAddress
                    txtPIDInputAddress.RigthControl = txtPIDOutputAddress
                    txtPIDOutputAddress.RigthControl = txtPIDAMECorrectAddress
                    txtPIDAMECorrectAddress.RigthControl = txtPIDDIAddress
                    txtPIDDIAddress.RigthControl = txtPIDWorkBufferAddress
                    txtPIDWorkBufferAddress.RigthControl = txtPIDSetPointAddress
                    txtPIDInputAddress.LeftControl = txtHeader
                    txtPIDOutputAddress.LeftControl = txtPIDInputAddress
                    txtPIDAMECorrectAddress.LeftControl = txtPIDOutputAddress
                    txtPIDDIAddress.LeftControl = txtPIDAMECorrectAddress
                    txtPIDWorkBufferAddress.LeftControl = txtPIDDIAddress
                    txtPIDSetPointAddress.LeftControl = txtPIDWorkBufferAddress

                    ' Shows the AM address field again, now labelled as the correction address and
                    ' filled from Buffer5.
                    Me.lblPIDAMAddress.Visible = True
                    Me.txtPIDAMAddress.Visible = True
                    Me.lblPIDAMAddress.Text = "Indirizzo Correzione"
                    Me.txtPIDAMAddress.Value = tagc.Buffer5Address
                    Me.txtPIDWorkBufferAddress.Value = tagc.WorkBufferAddress
                    Me.txtPIDSetPointAddress.Value = tagc.ProgramBufferAddress

                    Me.Text = StringResources.StringName(StringResources.StringNames.PICRegOnOffTag)

                    Me.cmbRegOnOffType.Items.Add(StringResources.StringName(StringResources.StringNames.RegOnOffTypeSTEP1))
                    Me.cmbRegOnOffType.Items.Add(StringResources.StringName(StringResources.StringNames.RegOnOffTypeSTEP2))
                    Me.cmbRegOnOffType.Items.Add(StringResources.StringName(StringResources.StringNames.RegOnOffTypeSTEP3))
                    Me.cmbRegOnOffType.Items.Add(StringResources.StringName(StringResources.StringNames.RegOnOffTypeSTEP4))

                    ' Type is used as the list index through implicit conversion, relying on the
                    ' four entries just added in enum order.
                    cmbRegOnOffType.SelectedIndex = tagc.Type
                    Me.cmbBitOut1.SelectedIndex = tagc.BitNumber1
                    Me.cmbBitOut2.SelectedIndex = tagc.BitNumber5
                    Me.cmbBitOut3.SelectedIndex = tagc.BitNumber6
                    Me.cmbBitOut4.SelectedIndex = tagc.BitNumber7
                    Me.cmbPIDEBit.SelectedIndex = tagc.BitNumber2
                    Me.cmbPIDDIBit.SelectedIndex = tagc.BitNumber3
                    Me.cmbPIDCorrectBit.SelectedIndex = tagc.BitNumber4

                    Me.txtPIDInputAddress.Value = tagc.Buffer1Address
                    Me.txtPIDOutputAddress.Value = tagc.Buffer2Address
                    Me.txtPIDAMECorrectAddress.Value = tagc.Buffer3Address
                    Me.txtPIDDIAddress.Value = tagc.Buffer4Address
                    Me.txtPIDWorkBufferAddress.Value = tagc.WorkBufferAddress
                    Me.txtPIDSetPointAddress.Value = tagc.ProgramBufferAddress
                    Me.txtPIDAMAddress.Value = tagc.Buffer5Address

                    ' Output address boxes 2 to 4 are filled even when the step count keeps them
                    ' hidden.
                    Me.txtOutput2.Value = tagc.Buffer7Address
                    Me.txtOutput3.Value = tagc.Buffer8Address
                    Me.txtOutput4.Value = tagc.Buffer9Address


                    If tagc.Formula IsNot Nothing Then
                        Me.txtFormula.Text = tagc.Formula.Expression
                    End If
                    If tagc.InvFormula IsNot Nothing Then
                        Me.txtInvFormula.Text = tagc.InvFormula.Expression
                    End If
                    Me.chkPIDCorrect.Checked = tagc.Compensation

                    tab.TabPages.Add(Me.tabGeneral)
                    tab.TabPages.Add(Me.TabPIDSource)
                    tab.TabPages.Add(Me.tabAccess)
                End If
            End Set

        End Property

    End Class
End Namespace
