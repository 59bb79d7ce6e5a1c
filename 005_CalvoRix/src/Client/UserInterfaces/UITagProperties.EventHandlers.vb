' Event handlers for the tag properties dialog, which copy the form's controls into the tag being
' edited (mTag) and keep dependent controls enabled or visible as options change. Apply checks the
' name, builds the full name from the group, carries a rename into icons that use the tag, then
' sets common fields and fields for each tag type, chosen by runtime type checks. Data-logger
' tracks are edited through parallel arrays (TrackName, TrackRemark, TrackPointer and the rest)
' indexed by SelectTrack. UpdateTrack saves the track controls into the slot at SelectTrack, and
' FillTrack loads that slot back into them, so UpdateTrack must run before SelectTrack changes.
#Region " Imports "

Imports System
Imports System.Windows.Forms

Imports CalvoRix.Common.Resources
Imports CalvoRix.Client.Access
Imports CalvoRix.Client.SystemStructure
Imports CalvoRix.Lib

#End Region

Namespace Client.UserInterfaces

    Partial Public Class UITagProperties
        Inherits Form

#Region " Events "

        Private Sub btnApply_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnApply.Click
            ' Saves any unsaved edits in the track editor into the track arrays first, because the
            ' DataLoggerTag branch below reads those arrays. This runs even when a later check
            ' rejects the input.
            UpdateTrack()

            ' Compares the raw text, so only a completely empty box stops here; the name is
            ' trimmed everywhere else.
            If txtName.Text = "" Then
                Messages.ShowMessageDialog(Me, Messages.MessageNames.TagNameMissing)
                Exit Sub
            End If

            ' The full name is GroupName, a dot, then the trimmed short name, or just the short
            ' name when there is no group; for example, group "Boiler" and name "Temp" give
            ' "Boiler.Temp". The edit is accepted if that name is not in Tags yet, or if the short
            ' name is unchanged, so that saving a tag under its own name does not count as a
            ' duplicate.
            If Not Tags.Contains(mTag.GroupName & IIf(mTag.GroupName <> "", ".", "") & txtName.Text.Trim()) Or (txtName.Text.Trim = mTag.ShortName) Then

                ' Renaming in icons happens only when the tag already had a short name that
                ' differs from the new one. mTag.Name still holds the old full name here, so this
                ' call must stay before mTag.Name is reassigned below.
                If mTag.ShortName <> "" Then
                    If txtName.Text.Trim <> mTag.ShortName Then
                        'Change tag name in all symbols that use this tag
                        ClientEngine.OpenSystem.ChangeTagNameInIcons(mTag.Name, mTag.GroupName & IIf(mTag.GroupName <> "", ".", "") & txtName.Text.Trim)
                    End If
                End If

                ' Channel and Header are written only for tags that have a source. The data-logger
                ' branch sets these again later from its own boxes.
                If mTag.HasSource Then
                    mTag.Source.Channel = CType(txtChannel.Value, Integer)
                    mTag.Source.Header = txtHeader.Value
                Else
                    'tag not setable
                End If
                mTag.Name = mTag.GroupName & IIf(mTag.GroupName <> "", ".", "") & txtName.Text.Trim
                mTag.Description = txtDescription.Text
                mTag.WriteTag = Not chkReadOnly.Checked
                mTag.PasswordRequired = chkPasswordRequired.Checked
                mTag.Allarm = chkAllarm.Checked
                mTag.SMSAllarm = chkSMSNotify.Checked
                mTag.EmailAllarm = chkEmailNotify.Checked
                mTag.Trend = chkTrend.Checked
                mTag.Report = chkReport.Checked
                ' Enforces a floor of 100 on UpdateEvery: 50 becomes 100, and 250 stays 250.
                mTag.UpdateEvery = IIf(txtUpdateEvery.Value > 100, txtUpdateEvery.Value, 100)
                ' The access level is the combo's position, so the order of the combo's items
                ' defines the levels, and with no selection this is -1.
                mTag.LoginModifyLevel = cmbAccessType.SelectedIndex
                ' A non-blank OPC item text turns the tag into an OPC item. A blank box only
                ' clears the flag and leaves the stored OPCItem string as it was.
                If txtOPCItem.Text <> "" Then
                    'aggiungi alle opc
                    mTag.IsOPCItem = True
                    mTag.OPCItem = txtOPCItem.Text
                Else
                    'rimuovi dalle opc
                    mTag.IsOPCItem = False
                End If

                ' The type checks below are separate Ifs, not ElseIf, so a tag that passes more
                ' than one TypeOf test gets every matching block applied, in this order.
                If TypeOf mTag Is NumericTag Then
                    Dim _tag As NumericTag = mTag
                    ' A formula is replaced only when its box is not blank. Clearing the box keeps
                    ' the tag's existing formula.
                    If txtFormula.Text.Trim <> "" Then
                        _tag.Formula = New Formula(txtFormula.Text.Trim)
                    End If
                    If txtInvFormula.Text.Trim <> "" Then
                        _tag.InvFormula = New Formula(txtInvFormula.Text.Trim)
                    End If
                    _tag.Signed = chkSigned.Checked
                    _tag.LH = chkLH.Checked
                    If mTag.HasSource Then
                        mTag.Source.FromAddress = txtFromAddress.Value
                        ' The byte range ends at FromAddress plus the byte count minus one; for
                        ' example, from 10 with 2 bytes gives ToAddress 11. cmbBytesNumber must
                        ' show an integer, because Integer.Parse throws otherwise.
                        mTag.Source.ToAddress = mTag.Source.FromAddress + Integer.Parse(cmbBytesNumber.Text) - 1
                    End If

                    ' If any limit assignment throws, the limits message is shown and the handler
                    ' exits without setting DialogResult, so the dialog stays open. Name, flags,
                    ' formulas and addresses set above are already on mTag by then.
                    Try
                        _tag.MinValue = txtMinValue.Value
                        _tag.MaxValue = txtMaxValue.Value
                        _tag.AllarmThresholdMinValue = txtAllarmThresholdMinValue.Value
                        _tag.AllarmThresholdMaxValue = txtAllarmThresholdMaxValue.Value
                        _tag.WarningThresholdMinValue = txtWarningThresholdMinValue.Value
                        _tag.WarningThresholdMaxValue = txtWarningThresholdMaxValue.Value
                    Catch ex As Exception
                        Messages.ShowMessageDialog(Me, Messages.MessageNames.InvalidTagLimits)
                        Exit Sub
                    End Try

                End If

                If TypeOf mTag Is DigitalTag Then
                    Dim _tag As DigitalTag = mTag
                    ' Digital tags take a single address, so the range starts and ends at the same
                    ' location.
                    mTag.Source.FromAddress = txtFromAddress.Value
                    mTag.Source.ToAddress = mTag.Source.FromAddress
                    ' Byte.Parse of the combo text gives the bit number.
                    _tag.NumberOfBit = Byte.Parse(cmbNumberOfBit.Text)
                    ' A checked box stores 0 and an unchecked box stores 1.
                    _tag.ThrowAllarm = IIf(chkThrowAllarm.Checked = True, 0, 1)
                End If

                If TypeOf mTag Is PICClockTag Then
                    Dim _tag As PICClockTag = mTag
                End If

                If TypeOf mTag Is PICTimeTag Then
                    Dim _tag As PICTimeTag = mTag
                    ' Time tags use the same address-plus-bytes range as numeric tags: FromAddress
                    ' + byte count - 1.
                    _tag.Source.FromAddress = txtFromAddress.Value
                    _tag.Source.ToAddress = mTag.Source.FromAddress + Integer.Parse(cmbBytesNumber.Text) - 1
                End If

                ' The PIC and EXP on/off program branches are identical. OutputBit and Mode take
                ' the combos' SelectedIndex, so each item's position is the value stored.
                If TypeOf mTag Is PICOnOffProgramTag Then
                    Dim _tag As PICOnOffProgramTag = mTag
                    _tag.ProgramBufferAddress = txtProgramBuffer.Value
                    _tag.Buffer1Address = txtOutputAddress.Value
                    _tag.OutputBit = cmbOutputBit.SelectedIndex
                    _tag.Mode = cmbMode.SelectedIndex
                End If

                If TypeOf mTag Is EXPOnOffProgramTag Then
                    Dim _tag As EXPOnOffProgramTag = mTag
                    _tag.ProgramBufferAddress = txtProgramBuffer.Value
                    _tag.Buffer1Address = txtOutputAddress.Value
                    _tag.OutputBit = cmbOutputBit.SelectedIndex
                    _tag.Mode = cmbMode.SelectedIndex
                End If

                ' Every bit number here is the SelectedIndex of its combo, so each combo's item
                ' order must match the bit positions. The set point address goes into
                ' ProgramBufferAddress.
                If TypeOf mTag Is PICPIDTag Then
                    Dim _tag As PICPIDTag = mTag
                    _tag.BitNumber1 = cmbPIDAMBit.SelectedIndex
                    _tag.BitNumber2 = cmbPIDEBit.SelectedIndex
                    _tag.BitNumber3 = cmbPIDDIBit.SelectedIndex
                    _tag.BitNumber4 = cmbPIDCorrectBit.SelectedIndex
                    _tag.BitNumber5 = cmbPIDAMWriteBit.SelectedIndex
                    _tag.Buffer1Address = txtPIDInputAddress.Value
                    _tag.Buffer2Address = txtPIDOutputAddress.Value
                    _tag.Buffer3Address = txtPIDAMECorrectAddress.Value
                    _tag.Buffer4Address = txtPIDDIAddress.Value
                    _tag.Buffer5Address = txtPIDAMAddress.Value
                    _tag.WorkBufferAddress = txtPIDWorkBufferAddress.Value
                    _tag.ProgramBufferAddress = txtPIDSetPointAddress.Value
                    If txtFormula.Text.Trim <> "" Then
                        _tag.Formula = New Formula(txtFormula.Text.Trim)
                    End If
                    If txtInvFormula.Text.Trim <> "" Then
                        _tag.InvFormula = New Formula(txtInvFormula.Text.Trim)
                    End If
                    _tag.Type = cmbPIDType.SelectedIndex
                    _tag.Compensation = chkPIDCorrect.Checked
                    ' Maps the loop combo's position to a TLoop value: index 2 gives 500, while no
                    ' selection (-1) or any index past 4 falls back to 1000.
                    Select Case cmbPIDLoop.SelectedIndex
                        Case 0 : _tag.TLoop = 100
                        Case 1 : _tag.TLoop = 250
                        Case 2 : _tag.TLoop = 500
                        Case 3 : _tag.TLoop = 1000
                        Case 4 : _tag.TLoop = 2000
                        Case Else : _tag.TLoop = 1000
                    End Select
                End If

                ' The EXP PID tag takes the same controls as the PIC one, except that BitNumber1
                ' and BitNumber5 are fixed at 0 instead of coming from the AM bit combos.
                If TypeOf mTag Is EXPPIDTag Then
                    Dim _tag As EXPPIDTag = mTag
                    _tag.BitNumber1 = 0
                    _tag.BitNumber2 = cmbPIDEBit.SelectedIndex
                    _tag.BitNumber3 = cmbPIDDIBit.SelectedIndex
                    _tag.BitNumber4 = cmbPIDCorrectBit.SelectedIndex
                    _tag.BitNumber5 = 0
                    _tag.Buffer1Address = txtPIDInputAddress.Value
                    _tag.Buffer2Address = txtPIDOutputAddress.Value
                    _tag.Buffer3Address = txtPIDAMECorrectAddress.Value
                    _tag.Buffer4Address = txtPIDDIAddress.Value
                    _tag.Buffer5Address = txtPIDAMAddress.Value
                    _tag.WorkBufferAddress = txtPIDWorkBufferAddress.Value
                    _tag.ProgramBufferAddress = txtPIDSetPointAddress.Value
                    If txtFormula.Text.Trim <> "" Then
                        _tag.Formula = New Formula(txtFormula.Text.Trim)
                    End If
                    If txtInvFormula.Text.Trim <> "" Then
                        _tag.InvFormula = New Formula(txtInvFormula.Text.Trim)
                    End If
                    _tag.Type = cmbPIDType.SelectedIndex
                    _tag.Compensation = chkPIDCorrect.Checked
                    ' Same mapping as the PIC PID branch: indexes 0 to 4 give 100, 250, 500, 1000
                    ' and 2000, and any other index gives 1000.
                    Select Case cmbPIDLoop.SelectedIndex
                        Case 0 : _tag.TLoop = 100
                        Case 1 : _tag.TLoop = 250
                        Case 2 : _tag.TLoop = 500
                        Case 3 : _tag.TLoop = 1000
                        Case 4 : _tag.TLoop = 2000
                        Case Else : _tag.TLoop = 1000
                    End Select
                End If

                ' All five track slots, indexes 0 to 4, are copied no matter how many entries
                ' lstTracks shows, so every track array needs at least five elements.
                If TypeOf mTag Is DataLoggerTag Then
                    Dim _tag As DataLoggerTag = mTag
                    _tag.ProgramBufferAddress = txtDLData.Value
                    _tag.WorkBufferAddress = txtDLWKBBuffer.Value
                    _tag.Buffer10Address = txtDLReset.Value
                    _tag.BitNumber10 = cmbDLResetBit.SelectedIndex
                    _tag.Buffer1Address = TrackPointer(0)
                    _tag.Buffer2Address = TrackPointer(1)
                    _tag.Buffer3Address = TrackPointer(2)
                    _tag.Buffer4Address = TrackPointer(3)
                    _tag.Buffer5Address = TrackPointer(4)
                    _tag.Name1 = TrackName(0)
                    _tag.Name2 = TrackName(1)
                    _tag.Name3 = TrackName(2)
                    _tag.Name4 = TrackName(3)
                    _tag.Name5 = TrackName(4)
                    _tag.Remark1 = TrackRemark(0)
                    _tag.Remark2 = TrackRemark(1)
                    _tag.Remark3 = TrackRemark(2)
                    _tag.Remark4 = TrackRemark(3)
                    _tag.Remark5 = TrackRemark(4)
                    _tag.Formula1 = TrackFormula(0)
                    _tag.Formula2 = TrackFormula(1)
                    _tag.Formula3 = TrackFormula(2)
                    _tag.Formula4 = TrackFormula(3)
                    _tag.Formula5 = TrackFormula(4)
                    _tag.Format1 = TrackFormat(0)
                    _tag.Format2 = TrackFormat(1)
                    _tag.Format3 = TrackFormat(2)
                    _tag.Format4 = TrackFormat(3)
                    _tag.Format5 = TrackFormat(4)
                    _tag.EU1 = TrackEU(0)
                    _tag.EU2 = TrackEU(1)
                    _tag.EU3 = TrackEU(2)
                    _tag.EU4 = TrackEU(3)
                    _tag.EU5 = TrackEU(4)
                    _tag.Type1 = TrackType(0)
                    _tag.Type2 = TrackType(1)
                    _tag.Type3 = TrackType(2)
                    _tag.Type4 = TrackType(3)
                    _tag.Type5 = TrackType(4)
                    _tag.IsPointer1 = TrackIsPointer(0)
                    _tag.IsPointer2 = TrackIsPointer(1)
                    _tag.IsPointer3 = TrackIsPointer(2)
                    _tag.IsPointer4 = TrackIsPointer(3)
                    _tag.IsPointer5 = TrackIsPointer(4)
                    ' Size is held to at least 1 and SamplingTime to at least 100 before
                    ' conversion to Int32; a sampling time of 20 becomes 100.
                    _tag.Size = Convert.ToInt32(Math.Max(1, txtDLSize.Value))
                    _tag.SamplingTime = Convert.ToInt32(Math.Max(100, txtDLSamplingTime.Value))
                    _tag.IsDateTime = chkIsDateTime.Checked
                    ' For data loggers, channel and header come from the DL boxes and overwrite
                    ' anything written from txtChannel and txtHeader earlier in this handler.
                    mTag.Source.Channel = CType(txtDLChannel.Value, Integer)
                    mTag.Source.Header = txtDLHeader.Value
                End If

                ' Compensator tags take three optional formulas, including OutFormula. Each one is
                ' replaced only when its box is not blank.
                If TypeOf mTag Is PICCompensatorTag Then
                    Dim _tag As PICCompensatorTag = mTag
                    _tag.Buffer1Address = txtCompensatorInputAddress.Value
                    _tag.Buffer2Address = txtCompensatorOutputAddress.Value
                    _tag.ProgramBufferAddress = txtCompensatorSetPointAddress.Value
                    If txtFormula.Text.Trim <> "" Then
                        _tag.Formula = New Formula(txtFormula.Text.Trim)
                    End If
                    If txtInvFormula.Text.Trim <> "" Then
                        _tag.InvFormula = New Formula(txtInvFormula.Text.Trim)
                    End If
                    If txtOutFormula.Text.Trim <> "" Then
                        _tag.OutFormula = New Formula(txtOutFormula.Text.Trim)
                    End If
                End If

                ' Output bits 1 to 4 map to BitNumber1, 5, 6 and 7 from cmbBitOut1 to cmbBitOut4.
                ' BitNumber2 to 4 reuse the PID bit combos, and Type comes from the on/off type
                ' combo.
                If TypeOf mTag Is PICRegOnOffTag Then
                    Dim _tag As PICRegOnOffTag = mTag
                    _tag.BitNumber1 = cmbBitOut1.SelectedIndex
                    _tag.BitNumber2 = cmbPIDEBit.SelectedIndex
                    _tag.BitNumber3 = cmbPIDDIBit.SelectedIndex
                    _tag.BitNumber4 = cmbPIDCorrectBit.SelectedIndex
                    _tag.BitNumber5 = cmbBitOut2.SelectedIndex
                    _tag.BitNumber6 = cmbBitOut3.SelectedIndex
                    _tag.BitNumber7 = cmbBitOut4.SelectedIndex
                    _tag.Buffer1Address = txtPIDInputAddress.Value
                    _tag.Buffer2Address = txtPIDOutputAddress.Value
                    _tag.Buffer3Address = txtPIDAMECorrectAddress.Value
                    _tag.Buffer4Address = txtPIDDIAddress.Value
                    _tag.Buffer5Address = txtPIDAMAddress.Value
                    _tag.WorkBufferAddress = txtPIDWorkBufferAddress.Value
                    _tag.ProgramBufferAddress = txtPIDSetPointAddress.Value
                    If txtFormula.Text.Trim <> "" Then
                        _tag.Formula = New Formula(txtFormula.Text.Trim)
                    End If
                    If txtInvFormula.Text.Trim <> "" Then
                        _tag.InvFormula = New Formula(txtInvFormula.Text.Trim)
                    End If
                    _tag.Type = cmbRegOnOffType.SelectedIndex
                    _tag.Compensation = chkPIDCorrect.Checked
                End If

                ' Same as the PIC on/off regulator, plus Buffer7Address to Buffer9Address taken
                ' from the output 2 to 4 address boxes.
                If TypeOf mTag Is EXPRegOnOffTag Then
                    Dim _tag As EXPRegOnOffTag = mTag
                    _tag.BitNumber1 = cmbBitOut1.SelectedIndex
                    _tag.BitNumber2 = cmbPIDEBit.SelectedIndex
                    _tag.BitNumber3 = cmbPIDDIBit.SelectedIndex
                    _tag.BitNumber4 = cmbPIDCorrectBit.SelectedIndex
                    _tag.BitNumber5 = cmbBitOut2.SelectedIndex
                    _tag.BitNumber6 = cmbBitOut3.SelectedIndex
                    _tag.BitNumber7 = cmbBitOut4.SelectedIndex
                    _tag.Buffer1Address = txtPIDInputAddress.Value
                    _tag.Buffer2Address = txtPIDOutputAddress.Value
                    _tag.Buffer3Address = txtPIDAMECorrectAddress.Value
                    _tag.Buffer4Address = txtPIDDIAddress.Value
                    _tag.Buffer5Address = txtPIDAMAddress.Value
                    _tag.Buffer7Address = txtOutput2.Value
                    _tag.Buffer8Address = txtOutput3.Value
                    _tag.Buffer9Address = txtOutput4.Value
                    _tag.WorkBufferAddress = txtPIDWorkBufferAddress.Value
                    _tag.ProgramBufferAddress = txtPIDSetPointAddress.Value
                    If txtFormula.Text.Trim <> "" Then
                        _tag.Formula = New Formula(txtFormula.Text.Trim)
                    End If
                    If txtInvFormula.Text.Trim <> "" Then
                        _tag.InvFormula = New Formula(txtInvFormula.Text.Trim)
                    End If
                    _tag.Type = cmbRegOnOffType.SelectedIndex
                    _tag.Compensation = chkPIDCorrect.Checked
                End If

                ' This is reached only when the name and limits checks pass. It closes the modal
                ' dialog and reports OK to its caller.
                Me.DialogResult = Windows.Forms.DialogResult.OK
            Else
                ' A name clash leaves the tag's fields untouched, though the track arrays were
                ' already updated by UpdateTrack.
                Messages.ShowMessageDialog(Me, Messages.MessageNames.TagAlreadyExists)
            End If
        End Sub

        Private Sub txtMinValue_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

        End Sub

        ''' <summary>
        ''' Read-only disables the password and access controls. Unchecking it forces a password,
        ''' and changing the check raises chkPasswordRequired_CheckedChanged, which enables
        ''' cmbAccessType again.
        ''' </summary>
        Private Sub chkReadOnly_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkReadOnly.CheckedChanged
            If chkReadOnly.Checked Then
                chkPasswordRequired.Enabled = False
                cmbAccessType.Enabled = False
            Else
                chkPasswordRequired.Enabled = True
                chkPasswordRequired.Checked = True
                cmbAccessType.Enabled = True
            End If
        End Sub

        ''' <summary>
        ''' The access level combo is enabled only while a password is required.
        ''' </summary>
        Private Sub chkPasswordRequired_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkPasswordRequired.CheckedChanged
            If chkPasswordRequired.Checked Then
                cmbAccessType.Enabled = True
            Else
                cmbAccessType.Enabled = False
            End If
        End Sub

        ''' <summary>
        ''' Throw and SMS options follow the alarm box. Unchecking the alarm also clears SMS, so
        ''' SMSAllarm cannot be saved as true without Allarm, but email notification is not tied to
        ''' the alarm box.
        ''' </summary>
        Private Sub chkAllarm_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkAllarm.CheckedChanged
            chkThrowAllarm.Enabled = chkAllarm.Checked
            chkSMSNotify.Enabled = chkAllarm.Checked
            If Not chkAllarm.Checked Then chkSMSNotify.Checked = False
        End Sub

        Private Sub chkPIDCorrect_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkPIDCorrect.CheckedChanged
            cmbPIDCorrectBit.Enabled = chkPIDCorrect.Checked
        End Sub

        ''' <summary>
        ''' Shows one output bit combo per level: index 0 shows one, index 2 shows three, and any
        ''' index from 3 up shows all four. With no selection (-1) all four are hidden.
        ''' </summary>
        Private Sub cmbRegOnOffType_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbRegOnOffType.SelectedIndexChanged
            cmbBitOut1.Visible = False
            cmbBitOut2.Visible = False
            cmbBitOut3.Visible = False
            cmbBitOut4.Visible = False
            If cmbRegOnOffType.SelectedIndex >= 0 Then cmbBitOut1.Visible = True
            If cmbRegOnOffType.SelectedIndex >= 1 Then cmbBitOut2.Visible = True
            If cmbRegOnOffType.SelectedIndex >= 2 Then cmbBitOut3.Visible = True
            If cmbRegOnOffType.SelectedIndex >= 3 Then cmbBitOut4.Visible = True
        End Sub

        ''' <summary>
        ''' Starts the on-screen keyboard only when no process named "osk" is running; UBound of the
        ''' empty array from GetProcessesByName is -1. The executable is found by the normal system
        ''' search, not in the startup folder.
        ''' </summary>
        Private Sub btnKeyboard_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnKeyboard.Click
            Dim pList() As Process
            pList = Process.GetProcessesByName("osk")
            If UBound(pList) = -1 Then
                Dim p As New Process
                With p
                    .StartInfo.FileName = "osk.exe"
                    .StartInfo.WorkingDirectory = Application.StartupPath
                    .StartInfo.WindowStyle = ProcessWindowStyle.Minimized
                    .Start()
                End With
            End If
        End Sub

        Private Sub tab_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tab.SelectedIndexChanged

        End Sub

        ''' <summary>
        ''' Order matters: the controls are saved into the old slot before SelectTrack moves, and
        ''' only then is the new slot loaded. Swapping the steps would write the previous track's
        ''' text into the newly selected slot.
        ''' </summary>
        Private Sub lstTracks_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstTracks.SelectedIndexChanged
            UpdateTrack()
            SelectTrack = lstTracks.SelectedIndex
            FillTrack()
        End Sub

        ''' <summary>
        ''' Loads one track slot into the editor. -1 means no track is selected, and then the
        ''' controls are left as they are. The group box caption shows the track's name.
        ''' </summary>
        Private Sub FillTrack()
            If SelectTrack = -1 Then Exit Sub
            grpTrack.Text = TrackName(SelectTrack)
            txtTrackName.Text = TrackName(SelectTrack)
            txtTrackRemark.Text = TrackRemark(SelectTrack)
            txtTrackFormula.Text = TrackFormula(SelectTrack)
            txtTrackEU.Text = TrackEU(SelectTrack)
            txtTrackFormat.Text = TrackFormat(SelectTrack)
            txtTrackPointer.Value = TrackPointer(SelectTrack)
            chkIsPointer.Checked = TrackIsPointer(SelectTrack)
            cmbTrackType.SelectedItem = TrackType(SelectTrack)
            txtTrackPointer.Enabled = chkIsPointer.Checked
        End Sub

        ''' <summary>
        ''' Does the reverse of FillTrack, writing the editor controls back into the slot at
        ''' SelectTrack, and does nothing while no track is selected.
        ''' </summary>
        Private Sub UpdateTrack()
            If SelectTrack = -1 Then Exit Sub
            TrackName(SelectTrack) = txtTrackName.Text
            TrackRemark(SelectTrack) = txtTrackRemark.Text
            TrackFormula(SelectTrack) = txtTrackFormula.Text
            TrackEU(SelectTrack) = txtTrackEU.Text
            TrackFormat(SelectTrack) = txtTrackFormat.Text
            TrackPointer(SelectTrack) = txtTrackPointer.Value
            ' With no type selected, SelectedItem is Nothing and ToString throws, so the slot
            ' falls back to "BYTE".
            Try
                TrackType(SelectTrack) = cmbTrackType.SelectedItem.ToString
            Catch ex As Exception
                TrackType(SelectTrack) = "BYTE"
            End Try
            TrackIsPointer(SelectTrack) = chkIsPointer.Checked
        End Sub

        ''' <summary>
        ''' The pointer address box is editable only while the track is marked as a pointer.
        ''' </summary>
        Private Sub chkIsPointer_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkIsPointer.CheckedChanged
            txtTrackPointer.Enabled = chkIsPointer.Checked
        End Sub

        ''' <summary>
        ''' Always removes the last entry and keeps at least one. Setting SelectedIndex can raise
        ''' lstTracks_SelectedIndexChanged, which saves the editor into the slot that was selected
        ''' before moving to track 0. The removed slot's array values stay as they are, and Apply
        ''' still copies all five slots.
        ''' </summary>
        Private Sub btnRemoveTrack_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRemoveTrack.Click
            If lstTracks.Items.Count > 1 Then
                lstTracks.Items.RemoveAt(lstTracks.Items.Count - 1)
                lstTracks.SelectedIndex = 0
                SelectTrack = 0
            End If
        End Sub

        ''' <summary>
        ''' Allows up to five entries, matching the five track slots. The label number is the new
        ''' count; for example, with two entries this adds "Traccia 3" and selects index 2.
        ''' </summary>
        Private Sub btnAddTrack_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAddTrack.Click
            If lstTracks.Items.Count < 5 Then
                lstTracks.Items.Add("Traccia " & (lstTracks.Items.Count + 1).ToString)
                lstTracks.SelectedIndex = lstTracks.Items.Count - 1
                SelectTrack = lstTracks.Items.Count - 1
            End If
        End Sub

#End Region

    End Class

End Namespace
