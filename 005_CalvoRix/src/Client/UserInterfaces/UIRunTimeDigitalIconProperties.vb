' Runtime properties form for a digital icon. It shows the on/off text for the icon's value and
' holds a pending value that the user can toggle and write as a single bit. It also offers an
' alarm reset button. LoadForm picks the two texts, then refreshes through IconUpdated.
' IconUpdated copies the icon value into mModifyStatus, and the toggle button and SetToModifyMode
' display that value. Both btnWrite and btnReset go through BeginWrite. BeginWrite inverts the bit
' under zero logic and sends a write-bit mission, with WriteOk and WriteTimeout as callbacks.
Imports CalvoRix.Client.SystemStructure
Imports CalvoRix.Common.Network
Imports CalvoRix.Common.Resources
Imports CalvoRix.Common

Namespace Client.UserInterfaces
    Public Class UIRunTimeDigitalIconProperties
        Inherits UIRunTimeIconProperties

        ''' <summary>
        ''' Labels for the true and false states. LoadForm sets them, taking either both from the
        ''' icon or both from the resource defaults.
        ''' </summary>
        Private mTrueText As String
        Private mFalseText As String
        ''' <summary>
        ''' The pending value to write. It is reset from the icon value on every view update and
        ''' flipped by btnModifyStatus.
        ''' </summary>
        Private mModifyStatus As Boolean
        ''' <summary>
        ''' Background colours of the toggle button for the on and off pending value.
        ''' </summary>
        Private OnColor As Color = Color.FromArgb(0, 200, 0)
        Private OffColor As Color = Color.FromArgb(0, 50, 0)

        Public Sub New()
            MyBase.New()
            InitializeComponent()
        End Sub

        Public Overrides Sub IconUpdated(ByVal Tag As Tag)
            ' Updates are handled only in View status. After SetToModifyMode switches to Modify,
            ' the user's pending choice is no longer overwritten.
            If mStatus = TypeOfStatus.View Then
                If Tag.InvalidSource = False Then
                    panData.Visible = True
                    panData.Refresh()
                    ' The displayed state comes from the icon's Value, not directly from the tag.
                    If CType(IconLinked, DigitalIcon).Value Then
                        lblStatus.Text = mTrueText
                        mModifyStatus = True
                        'aggiorna bottoni e pannelli
                        If (Tag.Allarm) AndAlso (TypeOf Tag Is DigitalTag) AndAlso (CType(IconLinked, DigitalIcon).ZeroLogic = False) Then
                            If CType(Tag, DigitalTag).ThrowAllarm = 1 Then
                                btnReset.Visible = True
                            Else
                                btnReset.Visible = False
                            End If
                        Else
                            btnReset.Visible = False
                        End If

                    Else
                        'aggiorna bottoni e pannelli

                        If ((Tag).Allarm) AndAlso (TypeOf Tag Is DigitalTag) AndAlso (CType(IconLinked, DigitalIcon).ZeroLogic = False) Then
                            ' This mirrors the true branch: a false value shows Reset only when
                            ' ThrowAllarm is 0.
                            If CType(Tag, DigitalTag).ThrowAllarm = 0 Then
                                btnReset.Visible = True
                            Else
                                btnReset.Visible = False
                            End If
                        Else
                            btnReset.Visible = False
                        End If

                        lblStatus.Text = mFalseText
                        mModifyStatus = False
                    End If
                    If mDetailsMode Then
                        mUIDetails.txtDetails.Text = IconLinked.Details
                    End If
                Else
                    ' When the source is invalid the data panel is hidden, and the label and
                    ' buttons are left as they were.
                    panData.Visible = False
                    panData.Refresh()
                End If
                MyBase.IconUpdated(Tag)
            End If
        End Sub

        Protected Overrides Sub LoadForm(ByVal sender As System.Object, ByVal e As System.EventArgs)
            MyBase.LoadForm(Nothing, Nothing)

            'acquisisci testo vero o falso
            Dim DI As DigitalIcon
            DI = IconLinked
            ' Both texts must be non-empty. If only one is set, both fall back to the resource
            ' defaults.
            If DI.TrueText <> "" And DI.FalseText <> "" Then
                mTrueText = DI.TrueText
                mFalseText = DI.FalseText
            Else
                mFalseText = StringResources. _
                StringName(StringResources.StringNames.TextForOFF)
                mTrueText = StringResources. _
                    StringName(StringResources.StringNames.TextForON)
            End If

            'effettua un refresh delle informazioni
            Dim T As SystemStructure.Tag = IconLinked.GetMainTag
            ' The first refresh seeds lblStatus and mModifyStatus. It is skipped when the icon has
            ' no main tag.
            If T Is Nothing = False Then IconUpdated(T)


            btnGraph.Visible = True
        End Sub

        Private Sub btnModifyStatus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnModifyStatus.Click
            ' Only the pending value changes here. Nothing is sent until btnWrite is clicked.
            mModifyStatus = Not mModifyStatus
            If mModifyStatus Then
                btnModifyStatus.BackColor = OnColor
                lblModifyStatus.Text = mTrueText
            Else
                btnModifyStatus.BackColor = OffColor
                lblModifyStatus.Text = mFalseText
            End If
        End Sub

        Protected Overrides Sub SetToModifyMode()
            MyBase.SetToModifyMode()
            lblStatus.Visible = False
            btnModifyStatus.Visible = True
            btnGraph.Visible = False
            panData.Enabled = True
            lblModifyStatus.Visible = True
            mStatus = TypeOfStatus.Modify
            ' The button shows the pending value, which the last view update set to the icon's
            ' value.
            If mModifyStatus Then
                btnModifyStatus.BackColor = OnColor
                lblModifyStatus.Text = mTrueText
            Else
                btnModifyStatus.BackColor = OffColor
                lblModifyStatus.Text = mFalseText
            End If
        End Sub

        ''' <summary>
        ''' Swaps the read-only status label for the toggle controls. DisableDataEntry reverses
        ''' this.
        ''' </summary>
        Protected Overrides Sub EnableDataEntry()
            MyBase.EnableDataEntry()
            lblStatus.Visible = False
            btnModifyStatus.Visible = True
            btnGraph.Visible = True
            lblModifyStatus.Visible = True
        End Sub

        Protected Overrides Sub DisableDataEntry()
            MyBase.DisableDataEntry()
            lblStatus.Visible = True
            btnModifyStatus.Visible = False
            lblModifyStatus.Visible = False
        End Sub

        ''' <summary>
        ''' Reset writes the opposite of the alarm state: ThrowAllarm 1 writes False, and any other
        ''' value writes True. The value then passes through BeginWrite's zero-logic inversion.
        ''' </summary>
        Protected Sub btnReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReset.Click
            If TypeOf IconLinked.GetMainTag Is DigitalTag Then
                Dim tt As DigitalTag = IconLinked.GetMainTag
                If tt.Allarm Then
                    ' A login must be confirmed before the reset is written.
                    If LoginRequestOK() Then
                        tt.ModifyString = StringResources. _
                                StringEvent(StringResources.StringEvents.ResetAlarm)
                        ' IIf evaluates both branches and returns Object, so CBool converts the
                        ' result.
                        BeginWrite(CBool(IIf(tt.ThrowAllarm = 1, False, True)))
                        panData.Enabled = False
                    End If
                End If
            End If
        End Sub

        Protected Sub btnWrite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWrite.Click
            If LoginRequestOK() = True Then
                Dim di As DigitalIcon = IconLinked
                Dim On1, Off As String
                On1 = di.TrueText
                Off = di.FalseText
                ' Each text falls back to its default on its own here. LoadForm falls back only
                ' when both are set.
                If On1 = "" Then On1 = StringResources. _
                    StringName(StringResources.StringNames.TextForON)
                If Off = "" Then Off = StringResources. _
                    StringName(StringResources.StringNames.TextForOFF)

                ' If the main tag is not a DigitalTag, no ModifyString is set, but BeginWrite is
                ' still called.
                Dim Status As DigitalTag = TryCast(IconLinked.GetMainTag, DigitalTag)

                ' Under zero logic the old label is swapped relative to the tag value.
                ' For example, Value True with mModifyStatus True gives "Off(0)" as old and
                ' "On(1)" as new.
                If Status IsNot Nothing Then
                ' The old label follows the tag value, and the new label follows mModifyStatus in
                ' every branch.
                If Status.Value Then
                    If CType(IconLinked, DigitalIcon).ZeroLogic = False Then
                        Status.ModifyString = StringResources. _
                            StringName(StringResources.StringNames.OldValue) + " " + On1 + "(1) " _
                           + StringResources.StringName(StringResources.StringNames.NewValue) + _
                            " " + CStr(IIf(mModifyStatus, On1 + "(1)", Off + "(0)"))
                    Else
                        Status.ModifyString = StringResources. _
                            StringName(StringResources.StringNames.OldValue) + " " + Off + "(0) " _
                           + StringResources.StringName(StringResources.StringNames.NewValue) + _
                            " " + CStr(IIf(mModifyStatus, On1 + "(1)", Off + "(0)"))
                    End If
                Else
                    ' Without zero logic a False value reads "Off(0)" as old. Under zero logic the
                    ' old label is "On(1)".
                    If CType(IconLinked, DigitalIcon).ZeroLogic = False Then
                        Status.ModifyString = StringResources. _
                            StringName(StringResources.StringNames.OldValue) + " " + Off + "(0) " _
                           + StringResources.StringName(StringResources.StringNames.NewValue) + _
                            " " + CStr(IIf(mModifyStatus, On1 + "(1)", Off + "(0)"))
                    Else
                        Status.ModifyString = StringResources. _
                            StringName(StringResources.StringNames.OldValue) + " " + On1 + "(1) " _
                           + StringResources.StringName(StringResources.StringNames.NewValue) + _
                            " " + CStr(IIf(mModifyStatus, On1 + "(1)", Off + "(0)"))
                    End If
                End If
                End If
                ' The logical pending value is passed on. The inversion for zero logic is done
                ' inside BeginWrite.
                BeginWrite(mModifyStatus)
                panData.Enabled = False
            End If

        End Sub

        ''' <summary>
        ''' BitStatus is the logical value. Under zero logic a logical True is written as bit False.
        ''' </summary>
        Protected Sub BeginWrite(ByVal BitStatus As Boolean)
            Dim T As Tag = IconLinked.GetMainTag
            If CType(IconLinked, DigitalIcon).ZeroLogic Then BitStatus = Not BitStatus

            ' Dispatch uses the runtime type name. A NumericTag, or any other type, sends nothing
            ' and shows no message.
            Select Case TypeName(T)
                Case "NumericTag"
                Case "DigitalTag"
                    Dim DT As DigitalTag
                    DT = T
                    ' Writes the single bit at DT.NumberOfBit. WriteOk or WriteTimeout is called
                    ' back when the mission ends.
                    ClientEngine.SendWriteBitMission(DT, DT.NumberOfBit, BitStatus, _
                    New Common.Network.ClientMission.OkCallBack(AddressOf WriteOk), _
                    New Common.Network.ClientMission.TimeOutCallBack(AddressOf WriteTimeout))

                    ' The "writing" message is shown right after the mission is queued.
                    ShowMessage(StringResources.StringName _
                        (StringResources.StringNames.DataModify), StringResources.StringName _
                        (StringResources.StringNames.Writing))
            End Select
        End Sub
    End Class
End Namespace
