' Shows and edits which controller tags feed the pointer tracks of a data-logger icon, and opens a
' trend window for them. Setting IconLinked lays out up to five track rows, fills a combo for each
' pointer track and sends one asynchronous read per pointer track. The read callbacks count
' replies under a lock, and the last reply marshals to the UI thread to select the matching combo
' entries. Write and reset work the same way: missions are sent, the callbacks count replies and
' one result is reported to the base class. The btnGraph handler turns the current selections into
' track descriptors for a modal trend viewer.
Imports CalvoRix.Client.SystemStructure
Imports CalvoRix.Common.Network
Imports System.Threading
Imports CalvoRix.Client.UserInterfaces.UIRunTimeIconProperties
Imports CalvoRix.Common.Resources
Imports CalvoRix.Client.Network

Namespace Client.UserInterfaces
Public Class UIRunTimeDataLoggerIconProperties
    Inherits UIRunTimeIconProperties

    Public Tags As CalvoRix.Client.SystemStructure.Tags
    ''' <summary>
    ''' Data-logger tag taken from the linked icon. Every handler below reads its track settings, so
    ''' IconLinked must have assigned it first.
    ''' </summary>
    Public mtag As DataLoggerTag
    ''' <summary>
    ''' Mission last seen by a write or reset callback. It is the one handed to the base WriteOk or
    ''' WriteTimeout, so a batch of pointer writes reports a single mission.
    ''' </summary>
    Private mwritemission As ClientMission
    ''' <summary>
    ''' Number of pointer reads sent by IconLinked, and so the number of replies mPointerread must
    ''' reach. Zero means no track is editable, so the Modify button is hidden.
    ''' </summary>
    Private mpointers As Integer
    ''' <summary>
    ''' Combo indices saved on entering modify mode, so that btnCancel_Click can put the selections
    ''' back.
    ''' </summary>
    Private mpointer1index, mpointer2index, mpointer3index, mpointer4index, mpointer5index As Integer
    ''' <summary>
    ''' Raw pointer words read from the controller. -1 marks a track whose read did not succeed, and
    ''' such a track falls back to combo index 0.
    ''' </summary>
    Private mPointer1 As Integer = -1, mPointer2 As Integer = -1, mPointer3 As Integer = -1, mPointer4 As Integer = -1, mPointer5 As Integer = -1
    ''' <summary>
    ''' mPointerread counts read replies, successful or timed out. mPointerwrite counts write
    ''' replies against mpointerstowrite, the number of write missions sent.
    ''' </summary>
    Private mPointerread As Integer = 0, mPointerwrite As Integer = 0, mpointerstowrite As Integer = 0
    ''' <summary>
    ''' Set by any write timeout in the current batch, so the whole batch is reported as a timeout.
    ''' </summary>
    Private mwriteerror As Boolean
    ''' <summary>
    ''' Set only when the last pointer read to arrive succeeded. SetToViewMode uses it to enable the
    ''' graph button.
    ''' </summary>
    Private mpointerisread As Boolean
    ''' <summary>
    ''' Set when the form starts closing. Only the pointer-read callbacks check it, so a late reply
    ''' does not touch the controls of a closing form.
    ''' </summary>
    Private mClosing As Boolean = False

    ''' <summary>
    ''' Wrapper used as the combo item, so the empty first entry can show a text even though its Tag
    ''' is Nothing. The combos bind Description as display text and Tag as value.
    ''' </summary>
    Private Class TagState
        Private mtag As CalvoRix.Client.SystemStructure.Tag

        Public Sub New()

        End Sub

        Public Property Tag() As CalvoRix.Client.SystemStructure.Tag
            Get
                Return mtag
            End Get
            Set(ByVal value As CalvoRix.Client.SystemStructure.Tag)
                mtag = value
            End Set
        End Property

        Public ReadOnly Property Description() As String
            Get
                If Tag Is Nothing Then
                    Return "Nessun Tag"
                Else
                    Return Tag.Description
                End If
            End Get
        End Property
    End Class

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        mpointerisread = False
    End Sub

    ''' <summary>
    ''' The setter does all of the form's layout and starts the pointer reads. The getter only
    ''' forwards to the base property.
    ''' </summary>
    Public Shadows Property IconLinked() As CalvoRix.Client.SystemStructure.Icon
        Get
            Return MyBase.IconLinked
        End Get
        Set(ByVal value As CalvoRix.Client.SystemStructure.Icon)
            MyBase.IconLinked = value
            Me.lblTrack1.Visible = False
            Me.cmbTrack1.Visible = False
            Me.lblTrack2.Visible = False
            Me.cmbTrack2.Visible = False
            Me.lblTrack3.Visible = False
            Me.cmbTrack3.Visible = False
            Me.lblTrack4.Visible = False
            Me.cmbTrack4.Visible = False
            Me.lblTrack5.Visible = False
            Me.cmbTrack5.Visible = False
            Dim tag As DataLoggerTag
            tag = value.GetMainTag
            mtag = tag
            ' Rows beyond tag.Tracks stay hidden. Visible rows start disabled until the pointer
            ' reads complete. For example, with Tracks = 3, rows 1–3 are shown and rows 4–5 stay
            ' hidden.
            If tag.Tracks >= 1 Then
                Me.lblTrack1.Visible = True
                Me.cmbTrack1.Visible = True
                Me.cmbTrack1.Enabled = False
            End If
            If tag.Tracks >= 2 Then
                Me.lblTrack2.Visible = True
                Me.cmbTrack2.Visible = True
                Me.cmbTrack2.Enabled = False
            End If
            If tag.Tracks >= 3 Then
                Me.lblTrack3.Visible = True
                Me.cmbTrack3.Visible = True
                Me.cmbTrack3.Enabled = False
            End If
            If tag.Tracks >= 4 Then
                Me.lblTrack4.Visible = True
                Me.cmbTrack4.Visible = True
                Me.cmbTrack4.Enabled = False
            End If
            If tag.Tracks >= 5 Then
                Me.lblTrack5.Visible = True
                Me.cmbTrack5.Visible = True
                Me.cmbTrack5.Enabled = False
            End If
            ' A pointer track gets a pick list of compatible tags. A fixed track gets an editable
            ' combo that only shows "Name(Remark)" and has no items.
            If tag.IsPointer1 Then
                FillTags(1, tag.Type1, Me.cmbTrack1, tag)
            Else
                cmbTrack1.DropDownStyle = ComboBoxStyle.DropDown
                cmbTrack1.Text = tag.Name1 & "(" & tag.Remark1 & ")"
            End If
            If tag.IsPointer2 Then
                FillTags(2, tag.Type2, Me.cmbTrack2, tag)
            Else
                cmbTrack2.DropDownStyle = ComboBoxStyle.DropDown
                cmbTrack2.Text = tag.Name2 & "(" & tag.Remark2 & ")"
            End If
            If tag.IsPointer3 Then
                FillTags(3, tag.Type3, Me.cmbTrack3, tag)
            Else
                cmbTrack3.DropDownStyle = ComboBoxStyle.DropDown
                cmbTrack3.Text = tag.Name3 & "(" & tag.Remark3 & ")"
            End If
            If tag.IsPointer4 Then
                FillTags(4, tag.Type4, Me.cmbTrack4, tag)
            Else
                cmbTrack4.DropDownStyle = ComboBoxStyle.DropDown
                cmbTrack4.Text = tag.Name4 & "(" & tag.Remark4 & ")"
            End If
            If tag.IsPointer5 Then
                FillTags(5, tag.Type5, Me.cmbTrack5, tag)
            Else
                cmbTrack5.DropDownStyle = ComboBoxStyle.DropDown
                cmbTrack5.Text = tag.Name5 & "(" & tag.Remark5 & ")"
            End If

            Dim mission As ReadBufferMission

            ' One read mission per pointer track. Each track has its own success callback so
            ' FillPointer knows which slot to fill, while all tracks share one timeout handler,
            ' because a timeout only needs to be counted.
            mpointers = 0
            If mtag.IsPointer1 Then
                mission = tag.GetPointerMission(1, AddressOf ReadPointer1Ok, AddressOf ReadPointerTimeout)
                ClientEngine.SendMission(mission)
                mpointers += 1
            End If
            If mtag.IsPointer2 Then
                mission = tag.GetPointerMission(2, AddressOf ReadPointer2Ok, AddressOf ReadPointerTimeout)
                ClientEngine.SendMission(mission)
                mpointers += 1
            End If
            If mtag.IsPointer3 Then
                mission = tag.GetPointerMission(3, AddressOf ReadPointer3Ok, AddressOf ReadPointerTimeout)
                ClientEngine.SendMission(mission)
                mpointers += 1
            End If
            If mtag.IsPointer4 Then
                mission = tag.GetPointerMission(4, AddressOf ReadPointer4Ok, AddressOf ReadPointerTimeout)
                ClientEngine.SendMission(mission)
                mpointers += 1
            End If
            If mtag.IsPointer5 Then
                mission = tag.GetPointerMission(5, AddressOf ReadPointer5Ok, AddressOf ReadPointerTimeout)
                ClientEngine.SendMission(mission)
                mpointers += 1
            End If

            ' Modify stays disabled until RunThreadSafeReadPointers runs after the last reply.
            btnModify.Enabled = False

            ' With no pointer tracks no reply will ever come, so the UI-side completion is run
            ' directly.
            If mpointers = 0 Then
                Me.btnModify.Visible = False
                RunThreadSafeReadPointers()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The five success callbacks differ only in the track number they pass to FillPointer.
    ''' </summary>
    Private Sub ReadPointer1Ok(ByVal Mission As ClientMission)
        FillPointer(Mission, 1)
    End Sub

    Private Sub ReadPointer2Ok(ByVal Mission As ClientMission)
        FillPointer(Mission, 2)
    End Sub

    Private Sub ReadPointer3Ok(ByVal Mission As ClientMission)
        FillPointer(Mission, 3)
    End Sub

    Private Sub ReadPointer4Ok(ByVal Mission As ClientMission)
        FillPointer(Mission, 4)
    End Sub
    Private Sub ReadPointer5Ok(ByVal Mission As ClientMission)
        FillPointer(Mission, 5)
    End Sub

    ''' <summary>
    ''' Runs on the thread that completes the mission. It stores the pointer word and, on the last
    ''' expected reply, hands off to the UI thread.
    ''' </summary>
    Private Sub FillPointer(ByVal Mission As ClientMission, ByVal track As Integer)
        If mClosing Then
            Return
        End If
        If Mission.Invalid = False Then
            Dim val() As Byte = DirectCast(Mission, ReadBufferMission).Buffer
            ' Forces the buffer to exactly four bytes, padding with zeros or truncating, so
            ' ToInt32 always has enough bytes to read from offset 0.
            ReDim Preserve val(3)
            If track = 1 Then mPointer1 = BitConverter.ToInt32(val, 0)
            If track = 2 Then mPointer2 = BitConverter.ToInt32(val, 0)
            If track = 3 Then mPointer3 = BitConverter.ToInt32(val, 0)
            If track = 4 Then mPointer4 = BitConverter.ToInt32(val, 0)
            If track = 5 Then mPointer5 = BitConverter.ToInt32(val, 0)
        End If
        ' Non-BOOL pointers keep only the low 24 address bits. For example, 0x05001234 becomes
        ' 0x001234. BOOL pointers keep their top byte, which FindTag reads as a bit mask. All five
        ' slots are re-masked on every call; masking an already masked value changes nothing.
        If mtag.Type1 <> "BOOL" AndAlso mPointer1 <> -1 Then mPointer1 = mPointer1 And &HFFFFFF
        If mtag.Type2 <> "BOOL" AndAlso mPointer2 <> -1 Then mPointer2 = mPointer2 And &HFFFFFF
        If mtag.Type3 <> "BOOL" AndAlso mPointer3 <> -1 Then mPointer3 = mPointer3 And &HFFFFFF
        If mtag.Type4 <> "BOOL" AndAlso mPointer4 <> -1 Then mPointer4 = mPointer4 And &HFFFFFF
        If mtag.Type5 <> "BOOL" AndAlso mPointer5 <> -1 Then mPointer5 = mPointer5 And &HFFFFFF

        ' Replies can arrive on other threads, so the counter test and the flag update happen
        ' under the lock on Me. BeginInvoke queues the combo updates to the UI thread.
        Monitor.Enter(Me)
        mPointerread += 1
        If mPointerread = mpointers Then
            Me.mpointerisread = True
            BeginInvoke(New MethodInvoker(AddressOf RunThreadSafeReadPointers))
        End If
        Monitor.Exit(Me)
    End Sub

    ''' <summary>
    ''' A timeout still counts as a reply, so the UI completes even when some reads fail. The slot
    ''' for that track keeps -1.
    ''' </summary>
    Private Sub ReadPointerTimeout(ByVal Mission As ClientMission)
        If mClosing Then
            Return
        End If
        Monitor.Enter(Me)
        mPointerread += 1
        If mPointerread = mpointers Then BeginInvoke(New MethodInvoker(AddressOf RunThreadSafeReadPointers))
        Monitor.Exit(Me)
    End Sub

    ''' <summary>
    ''' UI-thread completion of the read phase. Tracks that were never read select the empty entry.
    ''' The others are enabled and matched against their list. The form then enters view mode with
    ''' Modify enabled.
    ''' </summary>
    Private Sub RunThreadSafeReadPointers()
        If mtag.IsPointer1 Then
            If mPointer1 = -1 Then
                Me.cmbTrack1.SelectedIndex = 0
            Else
                Me.cmbTrack1.Enabled = True
                FindTag(mPointer1, cmbTrack1)
            End If
        End If
        If mtag.IsPointer2 Then
            If mPointer2 = -1 Then
                Me.cmbTrack2.SelectedIndex = 0
            Else
                Me.cmbTrack2.Enabled = True
                FindTag(mPointer2, cmbTrack2)
            End If
        End If
        If mtag.IsPointer3 Then
            If mPointer3 = -1 Then
                Me.cmbTrack3.SelectedIndex = 0
            Else
                Me.cmbTrack3.Enabled = True
                FindTag(mPointer3, cmbTrack3)
            End If
        End If
        If mtag.IsPointer4 Then
            If mPointer4 = -1 Then
                Me.cmbTrack4.SelectedIndex = 0
            Else
                Me.cmbTrack4.Enabled = True
                FindTag(mPointer4, cmbTrack4)
            End If
        End If
        If mtag.IsPointer5 Then
            If mPointer5 = -1 Then
                Me.cmbTrack5.SelectedIndex = 0
            Else
                Me.cmbTrack5.Enabled = True
                FindTag(mPointer5, cmbTrack5)
            End If
        End If
        Me.btnModify.Enabled = True
        SetToViewMode()
    End Sub

    ''' <summary>
    ''' Selects the combo entry whose tag matches a pointer word, or index 0 when nothing matches.
    ''' </summary>
    Private Sub FindTag(ByVal address As Integer, ByRef combo As ComboBox)
        Dim index As Integer = 0
        Dim value As Integer
        Dim bit As Integer
        ' Splits the word into a 24-bit address and a top-byte bit mask. Masking with &HFF after
        ' the shift removes the sign extension that the arithmetic shift copies down when bit 31
        ' is set. For example, 0x80000010 gives address 0x10 and mask 128.
        value = address And &HFFFFFF
        bit = address And &HFF000000
        bit = (bit >> 24) And &HFF
        For Each state As TagState In combo.Items
            Dim tag As CalvoRix.Client.SystemStructure.Tag = state.Tag
            If Not tag Is Nothing Then
                ' Numeric tags match on address alone. Their pointer words were masked in
                ' FillPointer, so the mask is 0.
                If TypeOf tag Is CalvoRix.Client.SystemStructure.NumericTag And tag.Source.FromAddress = value Then
                    combo.SelectedIndex = index
                    Exit Sub
                ElseIf TypeOf tag Is CalvoRix.Client.SystemStructure.DigitalTag AndAlso tag.Source.FromAddress = value Then
                    ' A digital tag also needs its single bit to equal the mask. For example, word
                    ' 0x04000010 matches the digital tag at address 0x10 with NumberOfBit 2,
                    ' because 1 << 2 = 4.
                    If 1 << (CType(tag, CalvoRix.Client.SystemStructure.DigitalTag).NumberOfBit) = bit Then
                        combo.SelectedIndex = index
                        Exit Sub
                    End If
                End If
            End If
            index += 1
        Next
        combo.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Index 0 is always an empty entry, with Tag Nothing. RunThreadSafeReadPointers, FindTag and
    ''' the write checks rely on that position. Only tags from the same controller (Source.Header)
    ''' are listed (tags with no source, such as OPC items, are skipped). BOOL tracks list digital tags; other tracks list numeric tags whose
    ''' Source.Length equals GetTypeLen(track).
    ''' </summary>
    Private Sub FillTags(ByVal track As Integer, ByVal type As String, ByRef combo As ComboBox, ByVal dl As DataLoggerTag)
        Dim tags As New List(Of TagState)
        combo.DropDownStyle = ComboBoxStyle.DropDownList

        Dim item As TagState
        item = New TagState
        item.Tag = Nothing
        tags.Add(item)

        For Each tag As Tag In ClientEngine.OpenSystem.Tags
            ' Tags without a source have no Header to compare, so they are skipped before the
            ' comparisons below read tag.Source.
            If Not tag.HasSource() Then Continue For
            If dl.Source.Header = tag.Source.Header And type = "BOOL" And TypeOf tag Is DigitalTag Then
                item = New TagState
                item.Tag = tag
                tags.Add(item)
            End If
            If dl.Source.Header = tag.Source.Header And Not type = "BOOL" And TypeOf tag Is NumericTag Then
                ' Numeric tags are listed only when their source length equals the length
                ' GetTypeLen gives for this track, so the pointer targets data of matching size.
                If tag.Source.Length = dl.GetTypeLen(track) Then
                    item = New TagState
                    item.Tag = tag
                    tags.Add(item)
                End If
            End If
        Next

        ' Binding a list makes Description the shown text and Tag the selected value.
        combo.DataSource = tags
        combo.DisplayMember = "Description"
        combo.ValueMember = "Tag"
    End Sub


    ''' <summary>
    ''' Runs the base load and then a first IconUpdated with no tag.
    ''' </summary>
    Protected Overrides Sub LoadForm(ByVal sender As Object, ByVal e As System.EventArgs)
        MyBase.LoadForm(Nothing, Nothing)
        IconUpdated(Nothing)
    End Sub

    Public Overrides Function InvalidData() As Boolean

    End Function

    Public Overrides Sub IconUpdated(ByVal Tag As Tag)
        MyBase.IconUpdated(Tag)
    End Sub

    ''' <summary>
    ''' Only pointer tracks become editable. The current indices are saved first, so Cancel can
    ''' restore them. Graph is hidden while editing.
    ''' </summary>
    Protected Overrides Sub SetToModifyMode()
        MyBase.SetToModifyMode()
        Me.cmbTrack1.Enabled = mtag.IsPointer1
        Me.cmbTrack2.Enabled = mtag.IsPointer2
        Me.cmbTrack3.Enabled = mtag.IsPointer3
        Me.cmbTrack4.Enabled = mtag.IsPointer4
        Me.cmbTrack5.Enabled = mtag.IsPointer5
        mpointer1index = Me.cmbTrack1.SelectedIndex
        mpointer2index = Me.cmbTrack2.SelectedIndex
        mpointer3index = Me.cmbTrack3.SelectedIndex
        mpointer4index = Me.cmbTrack4.SelectedIndex
        mpointer5index = Me.cmbTrack5.SelectedIndex
        btnReset.Enabled = True
        btnGraph.Visible = False
        If mpointers = 0 Then
            Me.btnModify.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Disables every combo and Reset. Graph is enabled only after a successful final read.
    ''' </summary>
    Protected Overrides Sub SetToViewMode()
        MyBase.SetToViewMode()
        Me.cmbTrack1.Enabled = False
        Me.cmbTrack2.Enabled = False
        Me.cmbTrack3.Enabled = False
        Me.cmbTrack4.Enabled = False
        Me.btnReset.Enabled = False
        Me.cmbTrack5.Enabled = False
        Me.btnGraph.Enabled = mpointerisread
        If mpointers = 0 Then
            Me.btnModify.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Sends one write mission per pointer track whose selection differs from the pointer word read
    ''' earlier. The counters are cleared first, so a new batch starts from zero.
    ''' </summary>
    Protected Sub btnWrite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWrite.Click
        mPointerwrite = 0
        mpointerstowrite = 0
        mwriteerror = False

        Dim pnt As Integer

        If mtag.IsPointer1 Then
            Dim tag As Tag
            tag = CType(cmbTrack1.SelectedItem, TagState).Tag
            If TypeOf tag Is DigitalTag Then
                ' A digital target sends a one-bit mask for the top byte, and a numeric target
                ' sends 0. For example, NumberOfBit 3 gives pnt = 8.
                pnt = 1 << CType(tag, DigitalTag).NumberOfBit
            Else
                pnt = 0
            End If
            Dim mission As WriteBufferMission
            Dim addres As Long

            If tag Is Nothing Then
                addres = 0
            Else
                addres = tag.Source.FromAddress
            End If


            ' The write is skipped for the empty entry, or when the new word equals the current
            ' one. For example, a digital tag at 0x10 with bit 3 gives 0x08000010. A numeric tag
            ' compares its plain address with the masked pointer.
            If Not tag Is Nothing And Not mPointer1 = (addres Or pnt << 24) Then
                mission = mtag.GetWritePointerMission(1, addres, pnt, AddressOf WritePointerOk, AddressOf WritePointerTimeout)
                ClientEngine.SendMission(mission)
                mpointerstowrite += 1
            End If
        End If
        If mtag.IsPointer2 Then
            Dim tag As Tag
            tag = CType(cmbTrack2.SelectedItem, TagState).Tag
            If TypeOf tag Is DigitalTag Then
                pnt = 1 << CType(tag, DigitalTag).NumberOfBit
            Else
                pnt = 0
            End If
            Dim mission As WriteBufferMission
            Dim addres As Long
            If tag Is Nothing Then
                addres = 0
            Else
                addres = tag.Source.FromAddress
            End If
            If Not tag Is Nothing And Not mPointer2 = (addres Or pnt << 24) Then
                mission = mtag.GetWritePointerMission(2, addres, pnt, AddressOf WritePointerOk, AddressOf WritePointerTimeout)
                ClientEngine.SendMission(mission)
                mpointerstowrite += 1
            End If
        End If
        If mtag.IsPointer3 Then
            Dim tag As Tag
            tag = CType(cmbTrack3.SelectedItem, TagState).Tag
            If TypeOf tag Is DigitalTag Then
                pnt = 1 << CType(tag, DigitalTag).NumberOfBit
            Else
                pnt = 0
            End If
            Dim mission As WriteBufferMission
            Dim addres As Long
            If tag Is Nothing Then
                addres = 0
            Else
                addres = tag.Source.FromAddress
            End If
            If Not tag Is Nothing And Not mPointer3 = (addres Or pnt << 24) Then
                mission = mtag.GetWritePointerMission(3, addres, pnt, AddressOf WritePointerOk, AddressOf WritePointerTimeout)
                ClientEngine.SendMission(mission)
                mpointerstowrite += 1
            End If
        End If
        If mtag.IsPointer4 Then
            Dim tag As Tag
            tag = CType(cmbTrack4.SelectedItem, TagState).Tag
            If TypeOf tag Is DigitalTag Then
                pnt = 1 << CType(tag, DigitalTag).NumberOfBit
            Else
                pnt = 0
            End If
            Dim mission As WriteBufferMission
            Dim addres As Long
            If tag Is Nothing Then
                addres = 0
            Else
                addres = tag.Source.FromAddress
            End If
            If Not tag Is Nothing And Not mPointer4 = (addres Or pnt << 24) Then
                mission = mtag.GetWritePointerMission(4, addres, pnt, AddressOf WritePointerOk, AddressOf WritePointerTimeout)
                ClientEngine.SendMission(mission)
                mpointerstowrite += 1
            End If
        End If
        If mtag.IsPointer5 Then
            Dim tag As Tag
            tag = CType(cmbTrack5.SelectedItem, TagState).Tag
            If TypeOf tag Is DigitalTag Then
                pnt = 1 << CType(tag, DigitalTag).NumberOfBit
            Else
                pnt = 0
            End If
            Dim mission As WriteBufferMission
            Dim addres As Long
            If tag Is Nothing Then
                addres = 0
            Else
                addres = tag.Source.FromAddress
            End If
            If Not tag Is Nothing And Not mPointer5 = (addres Or pnt << 24) Then
                mission = mtag.GetWritePointerMission(5, addres, pnt, AddressOf WritePointerOk, AddressOf WritePointerTimeout)
                ClientEngine.SendMission(mission)
                mpointerstowrite += 1
            End If
        End If
        ' The progress message is shown only when at least one mission went out. If nothing
        ' changed, no callback follows and the form stays as it is.
        If Me.mpointerstowrite > 0 Then
            ShowMessage(StringResources.StringName(StringResources.StringNames.DataModify), StringResources.StringName(StringResources.StringNames.Writing))
            mtag.ModifyString = "Modifica Tracce in Trend"
        End If
    End Sub

    ''' <summary>
    ''' Counts a write reply under the lock. The last one triggers a single report on the UI thread.
    ''' </summary>
    Private Sub WritePointerOk(ByVal Mission As ClientMission)
        Monitor.Enter(Me)
        mPointerwrite += 1
        mwritemission = Mission
        If mPointerwrite = mpointerstowrite Then BeginInvoke(New MethodInvoker(AddressOf RunThreadSafeWritePointers))
        Monitor.Exit(Me)
    End Sub

    ''' <summary>
    ''' The progress message is closed at once. The timeout is still counted, so the batch finishes
    ''' and is reported as failed.
    ''' </summary>
    Private Sub WritePointerTimeout(ByVal Mission As ClientMission)
        CloseMessage()
        Monitor.Enter(Me)
        mPointerwrite += 1
        mwriteerror = True
        mwritemission = Mission
        If mPointerwrite = mpointerstowrite Then BeginInvoke(New MethodInvoker(AddressOf RunThreadSafeWritePointers))
        Monitor.Exit(Me)
    End Sub

    ''' <summary>
    ''' Reports the whole batch through the base class using the last mission received. The
    ''' mission's Invalid flag is set to match the batch outcome.
    ''' </summary>
    Private Sub RunThreadSafeWritePointers()
        CloseMessage()
        If Not mwriteerror Then
            mwritemission.Invalid = False
            MyBase.WriteOk(mwritemission)
        Else
            mwritemission.Invalid = True
            MyBase.WriteTimeout(mwritemission)
        End If
    End Sub

    Private Sub UIRunTimeDataLoggerIconProperties_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        mClosing = True
    End Sub
    ''' <summary>
    ''' Builds one descriptor per visible track from the tag's fixed settings, with a fixed color
    ''' per track. Pointer tracks are then overridden from the selected tag, and the result is shown
    ''' modally.
    ''' </summary>
    Private Sub btnGraph_Click(sender As Object, e As System.EventArgs) Handles btnGraph.Click
        Dim com As ClientCom
        Dim cmdlogger As New List(Of DataLoggers.DataLogger.TrackDescriptor)(5)
        Dim track As DataLoggers.DataLogger.TrackDescriptor
        If mtag.Tracks >= 1 Then
            track = New DataLoggers.DataLogger.TrackDescriptor
            track.Formula = mtag.Formula1
            track.Format = mtag.Format1
            track.EU = mtag.EU1
            track.Name = mtag.Name1
            track.Remark = mtag.Remark1
            track.Type = mtag.Type1
            track.Color = Color.Blue
            If mtag.IsPointer1 Then
                ' If the empty entry is selected, FillTrack receives Nothing and the track keeps
                ' the fixed settings from the data-logger tag.
                FillTrack(DirectCast(cmbTrack1.SelectedItem, TagState).Tag, track)
            End If
            cmdlogger.Add(track)
        End If
        If mtag.Tracks >= 2 Then
            track = New DataLoggers.DataLogger.TrackDescriptor
            track.Formula = mtag.Formula2
            track.Format = mtag.Format2
            track.EU = mtag.EU2
            track.Name = mtag.Name2
            track.Remark = mtag.Remark2
            track.Type = mtag.Type2
            track.Color = Color.Red
            If mtag.IsPointer2 Then
                FillTrack(DirectCast(cmbTrack2.SelectedItem, TagState).Tag, track)
            End If
            cmdlogger.Add(track)
        End If
        If mtag.Tracks >= 3 Then
            track = New DataLoggers.DataLogger.TrackDescriptor
            track.Formula = mtag.Formula3
            track.Format = mtag.Format3
            track.EU = mtag.EU3
            track.Name = mtag.Name3
            track.Remark = mtag.Remark3
            track.Type = mtag.Type3
            track.Color = Color.Green
            If mtag.IsPointer3 Then
                FillTrack(DirectCast(cmbTrack3.SelectedItem, TagState).Tag, track)
            End If
            cmdlogger.Add(track)
        End If
        If mtag.Tracks >= 4 Then
            track = New DataLoggers.DataLogger.TrackDescriptor
            track.Formula = mtag.Formula4
            track.Format = mtag.Format4
            track.EU = mtag.EU4
            track.Name = mtag.Name4
            track.Remark = mtag.Remark4
            track.Type = mtag.Type4
            track.Color = Color.Orange
            If mtag.IsPointer4 Then
                FillTrack(DirectCast(cmbTrack4.SelectedItem, TagState).Tag, track)
            End If
            cmdlogger.Add(track)
        End If
        If mtag.Tracks >= 5 Then
            track = New DataLoggers.DataLogger.TrackDescriptor
            track.Formula = mtag.Formula5
            track.Format = mtag.Format5
            track.EU = mtag.EU5
            track.Name = mtag.Name5
            track.Remark = mtag.Remark5
            track.Type = mtag.Type5
            track.Color = Color.Azure
            If mtag.IsPointer5 Then
                FillTrack(DirectCast(cmbTrack5.SelectedItem, TagState).Tag, track)
            End If
            cmdlogger.Add(track)
        End If
        com = New ClientCom(mtag)
        Dim logger As New DataLoggers.DataLogger(mtag.IsDateTime, cmdlogger)
        ' The viewer reads its index 4 bytes into the work buffer and its samples from the program
        ' buffer, on the same controller (Header) as the data-logger tag.
        logger.IndexAddress = mtag.WorkBufferAddress + 4
        logger.DataAddress = mtag.ProgramBufferAddress
        logger.PLCCode = mtag.Source.Header
        logger.SamplingTime = mtag.SamplingTime
        logger.Size = mtag.Size
        Dim win As New DataLoggers.UIDataLogger(logger, com)
        win.StartPosition = FormStartPosition.CenterParent
        win.ShowDialog(Me)
        win.Dispose()
    End Sub

    ''' <summary>
    ''' Only numeric tags change the descriptor. Units and number format are taken only when the
    ''' tag's icon is an AnalogIcon; otherwise the fixed values stay.
    ''' </summary>
    Private Sub FillTrack(ByVal tag As Tag, ByVal trackdes As DataLoggers.DataLogger.TrackDescriptor)
        If TypeOf tag Is NumericTag Then
            Dim num As NumericTag = CType(tag, NumericTag)
            trackdes.Formula = num.Formula.Expression
            trackdes.Remark = num.Description
            trackdes.Name = num.ShortName
            Dim icon As CalvoRix.Client.SystemStructure.Icon = ClientEngine.OpenSystem.GetIcon(num)
            If Not icon Is Nothing And TypeOf icon Is CalvoRix.Client.SystemStructure.AnalogIcon Then
                Dim ai As AnalogIcon = CType(icon, AnalogIcon)
                trackdes.EU = ai.UM
                If ai.Digits > 0 Then
                    ' Builds a format with as many decimal places as the icon's Digits. For
                    ' example, Digits = 2 gives "{0:0.00}".
                    trackdes.Format = "{0:0." & "".PadLeft(ai.Digits, "0"c) & "}"
                Else
                    trackdes.Format = "{0:0}"
                End If
            End If

        End If
    End Sub
    ''' <summary>
    ''' Restores the selections saved by SetToModifyMode.
    ''' </summary>
    Private Sub btnCancel_Click(sender As Object, e As System.EventArgs) Handles btnCancel.Click
        Me.cmbTrack1.SelectedIndex = mpointer1index
        Me.cmbTrack2.SelectedIndex = mpointer2index
        Me.cmbTrack3.SelectedIndex = mpointer3index
        Me.cmbTrack4.SelectedIndex = mpointer4index
        Me.cmbTrack5.SelectedIndex = mpointer5index
    End Sub

    ''' <summary>
    ''' After confirmation, starts a two-step reset. GetWriteResetMission(True) goes first; its
    ''' success leads to GetWriteResetMission(False).
    ''' </summary>
    Private Sub btnReset_Click(sender As Object, e As System.EventArgs) Handles btnReset.Click
        If Questions.ShowQuestionDialog(Me, Questions.QuestionNames.ResetDataLogger) = DialogResult.Yes Then
            ShowMessage(StringResources.StringName(StringResources.StringNames.DataModify), StringResources.StringName(StringResources.StringNames.Writing))
            mtag.ModifyString = "Reset tracce Trend"
            mwritemission = mtag.GetWriteResetMission(True, AddressOf ResetOk1, AddressOf ResetTimeout)
            ClientEngine.SendMission(mwritemission)
        End If
    End Sub

    Private Sub ResetOk1(ByVal Mission As ClientMission)
        ' Blocks the callback thread for three sampling periods, read as milliseconds by
        ' Thread.Sleep, before the second step is queued. For example, SamplingTime 500 waits 1500
        ' ms.
        Thread.Sleep(mtag.SamplingTime * 3)
        BeginInvoke(New MethodInvoker(AddressOf RunThreadSafeResetOk1))
    End Sub

    Private Sub ResetTimeout(ByVal Mission As ClientMission)
        BeginInvoke(New MethodInvoker(AddressOf RunThreadSafeResetTimeout))
    End Sub

    Private Sub ResetOk2(ByVal Mission As ClientMission)
        BeginInvoke(New MethodInvoker(AddressOf RunThreadSafeResetOk2))
    End Sub

    ''' <summary>
    ''' Second reset step. It runs on the UI thread, and its success or timeout ends the operation.
    ''' </summary>
    Private Sub RunThreadSafeResetOk1()
        mwritemission = mtag.GetWriteResetMission(False, AddressOf ResetOk2, AddressOf ResetTimeout)
        ClientEngine.SendMission(mwritemission)
    End Sub

    ''' <summary>
    ''' Both reset steps succeeded, so the last reset mission is reported as written.
    ''' </summary>
    Private Sub RunThreadSafeResetOk2()
        CloseMessage()
        MyBase.WriteOk(mwritemission)
    End Sub

    Private Sub RunThreadSafeResetTimeout()
        CloseMessage()
        MyBase.WriteTimeout(mwritemission)
    End Sub
End Class
End Namespace
