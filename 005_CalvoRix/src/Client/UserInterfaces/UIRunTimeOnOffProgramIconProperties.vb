' Shows and edits an on/off time program held in a device buffer: it reads the buffer through a
' read mission, parses it on a timer tick, fills the week-band and special-day editors, and writes
' back only the bytes that changed. RunThreadSafeReadOk stores a copy of the buffer and raises
' mUpdateData, and tmr_Tick then does the parsing and filling. btnWrite_Click compares the new
' buffer with OldBuffer, which the write-failure handlers clear. The concrete tag type picks which
' auto/manual controls and special-day properties are used, and the Mode property lays the form
' out for one of four program kinds.
Option Strict On
Imports CalvoRix.Client.SystemStructure
Imports CalvoRix.Common.Network
Imports CalvoRix.Common.Resources

Namespace Client.UserInterfaces
Public Class UIRunTimeOnOffProgramIconProperties
    Inherits UIRunTimeIconProperties
    Public Enum ProgramMode
        FULL
        DAILYWEEKLY
        DAILY
        DAILYWITHOUTMANUAL
    End Enum
    ''' <summary>
    ''' Last buffer sent by btnWrite_Click; RunThreadSafeWriteOk clears it on an invalid mission and
    ''' RunThreadSafeWriteTimeout always clears it.
    ''' </summary>
    Dim OldBuffer() As Byte
    ''' <summary>
    ''' True between EnableDataEntry and DisableDataEntry; RunThreadSafeReadOk uses it to put the
    ''' form back into the same edit or view state after a read.
    ''' </summary>
    Dim mModify As Boolean = False
    ''' <summary>
    ''' Copy of the last read buffer, waiting for tmr_Tick to parse it while mUpdateData is True.
    ''' </summary>
    Dim ReadBuffer() As Byte
    Dim mOutput As Boolean
    ''' <summary>
    ''' Cached from the last parse (Not AutoMan) and updated by each write; EnableDataEntry uses it
    ''' to show the output checkbox only in manual mode.
    ''' </summary>
    Dim mManual As Boolean
    ''' <summary>
    ''' Handoff flag between the read callback and the timer, so parsing and filling always happen
    ''' in tmr_Tick.
    ''' </summary>
    Dim mUpdateData As Boolean = False
    Dim LEDOnColor As Color = Color.FromArgb(0, 200, 0)
    Dim LEDOffColor As Color = Color.FromArgb(0, 50, 0)
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Hlp.SetHelpKeyword(Me, "Icona Programma Settimanale")
        Hlp.SetHelpNavigator(Me, HelpNavigator.KeywordIndex)
    End Sub

#Region "LaodForm Sub"
    ''' <summary>
    ''' Starts a read as soon as the form loads. For EXPOnOffProgramTag it hides the auto/manual
    ''' label and caps bands at 8; Mode sets the cap to 45, so the 8 holds only if Mode is set
    ''' before this runs.
    ''' </summary>
    Protected Overrides Sub LoadForm(ByVal sender As Object, ByVal e As System.EventArgs)
        MyBase.LoadForm(Nothing, Nothing)
        txtDescription.Size = New Size(320, 60)
        BeginRead()
        If TypeOf IconLinked.GetMainTag Is EXPOnOffProgramTag Then
            lblAutoMan.Visible = False
            WeekProgram.MaxBands = 8
        End If
        ' Stays blank until Fill or a radio-button handler writes Auto or Manual.
        lblAutoMan.Text = ""
    End Sub
#End Region

#Region "Fill"

    ''' <summary>
    ''' Runs every 500 ms, the interval set in the Load handler. The flag is cleared before parsing,
    ''' so a failed parse shows the error dialog once, not on every tick.
    ''' </summary>
    Private Sub tmr_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmr.Tick
        If mUpdateData Then
            ' Status(6) has seven entries, one per week day. The other outputs are passed to
            ' ParseProgramBuffer and, when it returns True, handed on to Fill.
            Dim Bands As New ArrayList, Status(6) As Boolean, SpecialDays() As DateTime = Nothing, AutoMan As Boolean, Output As Boolean, StartDates() As DateTime = Nothing, StopDates() As DateTime = Nothing
            Dim OnOffTag As OnOffProgramTag = CType(IconLinked.GetMainTag, OnOffProgramTag)
            mUpdateData = False
            If OnOffTag.ParseProgramBuffer(ReadBuffer, Bands, Status, SpecialDays, AutoMan, Output, StartDates, StopDates) Then
                mOutput = Output
                mManual = Not AutoMan
                CloseMessage()
                Fill(Bands, Status, SpecialDays, AutoMan, Output, StartDates, StopDates)
            Else
                CloseMessage()
                Messages.ShowMessageDialog(Me, Messages.MessageNames.InvalidOnOffProgram)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Band overflow and special-day overflow are caught separately, so a program with too many
    ''' bands still gets its day status and special days shown.
    ''' </summary>
    Private Sub Fill(ByVal Bands As ArrayList, ByVal Status() As Boolean, ByVal SpecialDays() As DateTime, ByVal AutoMan As Boolean, ByVal Output As Boolean, ByRef StartDates() As DateTime, ByRef StopDates() As DateTime)
        Try
            WeekProgram.Bands() = Bands
        Catch TMBEX As CalvoRix.Lib.TooMuchBandsException
            Messages.ShowMessageDialog(Me, Messages.MessageNames.TooMuchBands)
        End Try
        Dim i As Integer
        ' Copies only the first WeekProgram.Days entries: one in the daily modes, seven otherwise.
        ' Status has seven elements, so Days must not exceed 7.
        For i = 0 To WeekProgram.Days - 1
            WeekProgram.dayStatus(i) = Status(i)
        Next

        ' Only PIC tags show the auto/manual choice. Both branches set chkOutput the same way;
        ' they differ only in the radio button, LED colour and label.
        If TypeOf IconLinked.GetMainTag Is PICOnOffProgramTag Then
            If AutoMan Then
                rdbAuto.Checked = True
                lblAutoMan.BackColor = LEDOnColor
                chkOutput.Checked = Output
                lblAutoMan.Text = "Auto"
            Else
                rdbMan.Checked = True
                lblAutoMan.BackColor = LEDOffColor
                chkOutput.Checked = Output
                lblAutoMan.Text = "Manual"
            End If
        End If
        Try
            ' PIC tags take a plain day list. Other tags also carry start and stop date ranges,
            ' which are assigned before Days1.
            If TypeOf IconLinked.GetMainTag Is PICOnOffProgramTag Then
                Me.SpecialDays.Days() = SpecialDays
            Else
                Me.SpecialDays.StartDates = StartDates
                Me.SpecialDays.StopDates = StopDates
                Me.SpecialDays.Days1() = SpecialDays
            End If
        Catch TMSDEx As CalvoRix.Lib.TooMuchSpecialDaysException
            Messages.ShowMessageDialog(Me, Messages.MessageNames.TooMuchSpecialDays)
        End Try

    End Sub

#End Region

#Region "Mode Property"

    ''' <summary>
    ''' Resets the band cap to 45 and then sizes the form. FULL is 540 wide with special days.
    ''' DAILYWEEKLY narrows to 406 and hides special days. Both daily modes edit a single day at 257
    ''' high, and DAILYWITHOUTMANUAL also hides the auto/manual buttons.
    ''' </summary>
    Public WriteOnly Property Mode() As OnOffProgramTag.ProgramMode
        Set(ByVal Value As OnOffProgramTag.ProgramMode)
            WeekProgram.MaxBands = 45
            Select Case Value
                Case OnOffProgramTag.ProgramMode.FULL
                    Me.Size = New System.Drawing.Size(540, 348)
                    panData.Width = 540
                    WeekProgram.Days = 7
                Case OnOffProgramTag.ProgramMode.DAILYWEEKLY
                    Me.Size = New System.Drawing.Size(406, 348)
                    panData.Width = 406
                    WeekProgram.Days = 7
                    SpecialDays.Visible = False
                Case OnOffProgramTag.ProgramMode.DAILY
                    Me.Size = New System.Drawing.Size(406, 257)
                    panData.Width = 410
                    WeekProgram.Days = 1
                    SpecialDays.Visible = False
                    ' Puts the output panel 6 pixels above the bottom of the day grid. For
                    ' example, Top 10, Height 200 and panel height 40 give Top 164. BringToFront
                    ' keeps both panels above the grid they now overlap.
                    panOutput.Top = WeekProgram.Top + WeekProgram.Height - panOutput.Height - 6
                    panOutput.BringToFront()
                    panButtons.BringToFront()
                Case OnOffProgramTag.ProgramMode.DAILYWITHOUTMANUAL
                    Me.Size = New System.Drawing.Size(406, 257)
                    panData.Width = 410
                    WeekProgram.Days = 1
                    SpecialDays.Visible = False
                    rdbAuto.Visible = False
                    rdbMan.Visible = False
                    panOutput.Top = WeekProgram.Top + WeekProgram.Height - panOutput.Height - 6
                    panOutput.BringToFront()
                    panButtons.BringToFront()
            End Select
        End Set
    End Property

#End Region

#Region "rdbMan Checked or Not Events"
    ''' <summary>
    ''' The output can be set by hand only in manual mode, so the checkbox is shown only while
    ''' Manual is selected. Each switch fires both handlers.
    ''' </summary>
    Private Sub rdbMan_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdbMan.CheckedChanged
        chkOutput.Visible = rdbMan.Checked
        lblAutoMan.Text = "Manual"
    End Sub

    Private Sub rdbAuto_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdbAuto.CheckedChanged
        chkOutput.Visible = Not rdbAuto.Checked
        lblAutoMan.Text = "Auto"
    End Sub
#End Region

#Region "chkOutput CheckedChanged Events"
    ''' <summary>
    ''' Gives the checkbox the same text and LED colours as the status label; EnableDataEntry calls
    ''' this directly so the look is refreshed even when Checked does not change.
    ''' </summary>
    Private Sub chkOutput_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkOutput.CheckedChanged
        If chkOutput.Checked Then
            chkOutput.Text = "ON"
            chkOutput.ForeColor = Color.Black
            chkOutput.BackColor = LEDOnColor
        Else
            chkOutput.Text = "OFF"
            chkOutput.ForeColor = Color.White
            chkOutput.BackColor = LEDOffColor
        End If
    End Sub
#End Region

#Region "IconUpdated"

    ''' <summary>
    ''' Acts only in View status, and the base update is called only then. With ZeroLogic the
    ''' display is inverted: a Value of True shows OFF in the dim colour and clears chkOutput. An
    ''' invalid source blanks the label and turns it gray.
    ''' </summary>
    Public Overrides Sub IconUpdated(ByVal Tag As CalvoRix.Client.SystemStructure.Tag)
        Dim Status As Boolean = False
        If mStatus = TypeOfStatus.View Then
            If Not Tag.InvalidSource Then
                If mDetailsMode Then
                    mUIDetails.txtDetails.Text = IconLinked.Details
                End If

                Status = CType(Tag, OnOffProgramTag).Value
                If Not CType(IconLinked, OnOffProgramIcon).ZeroLogic Then
                    lblStatus.Text = CStr(IIf(Status, "ON", "OFF"))
                    chkOutput.Checked = Status
                    If Status Then
                        lblStatus.BackColor = LEDOnColor
                        lblStatus.ForeColor = Color.Black
                    Else
                        lblStatus.BackColor = LEDOffColor
                        lblStatus.ForeColor = Color.Black
                    End If
                Else
                    lblStatus.Text = CStr(IIf(Status, "OFF", "ON"))
                    chkOutput.Checked = Not Status
                    If Status Then
                        lblStatus.BackColor = LEDOffColor
                        lblStatus.ForeColor = Color.Black
                    Else
                        lblStatus.BackColor = LEDOnColor
                        lblStatus.ForeColor = Color.Black
                    End If
                End If

            Else
                chkOutput.Checked = False
                lblStatus.Text = ""
                lblStatus.BackColor = Color.Gray
            End If
            MyBase.IconUpdated(Tag)
        End If
    End Sub

#End Region

#Region "LoadForm Event"
    ''' <summary>
    ''' Adds one default band, moves btnRead into the button panel 5 pixels right of btnWrite, and
    ''' starts the timer that drives tmr_Tick.
    ''' </summary>
    Private Sub UIYearProgram_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim B As New CalvoRix.Lib.Band

        WeekProgram.AddBand(B)
        btnRead.Location = New Point(btnWrite.Left + btnWrite.Width + 5, btnWrite.Top)
        panButtons.Controls.Add(btnRead)

        tmr.Interval = 500
        tmr.Start()

    End Sub
#End Region

#Region "ButtonsEnabled Property"
    ''' <summary>
    ''' Keeps btnRead enabled or disabled in step with the base class buttons.
    ''' </summary>
    Protected Overrides WriteOnly Property ButtonsEnabled() As Boolean
        Set(ByVal Value As Boolean)
            MyBase.ButtonsEnabled = Value
            btnRead.Enabled = Value
        End Set

    End Property
#End Region

#Region "EnableDataEntry"
    Protected Overrides Sub EnableDataEntry()
        MyBase.EnableDataEntry()
        mModify = True
        ' Restores the output state from the last read before editing starts.
        chkOutput.Checked = mOutput
        chkOutput_CheckedChanged(Nothing, Nothing)
        WeekProgram.Enabled = True
        WeekProgram.Readonly = False
        SpecialDays.Readonly = False
        ' On PIC tags the LED labels are hidden while editing and the output checkbox follows the
        ' manual setting. On other tags the auto/manual buttons are never shown.
        If TypeOf IconLinked.GetMainTag Is PICOnOffProgramTag Then
            chkOutput.Visible = mManual
            panOutput.Enabled = True
            lblAutoMan.Visible = False
            lblStatus.Visible = False
        Else
            rdbAuto.Visible = False
            rdbMan.Visible = False
        End If
    End Sub
#End Region

#Region "DisableDataEntry"
    ''' <summary>
    ''' Makes both editors read-only and hides the output checkbox. PIC tags get their status LEDs
    ''' back.
    ''' </summary>
    Protected Overrides Sub DisableDataEntry()
        MyBase.DisableDataEntry()
        mModify = False
        WeekProgram.Readonly = True
        SpecialDays.Readonly = True
        chkOutput.Visible = False
        panOutput.Enabled = False
        If TypeOf IconLinked.GetMainTag Is PICOnOffProgramTag Then
            lblAutoMan.Visible = True
            lblStatus.Visible = True
        Else
            rdbAuto.Visible = False
            rdbMan.Visible = False
        End If

    End Sub
#End Region

#Region "Set TagProgram Status"

    ''' <summary>
    ''' Checks the connection, the login and then the bands. Special days are validated only when
    ''' visible, because the daily and daily-weekly modes hide them.
    ''' </summary>
    Protected Sub btnWrite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWrite.Click
        If Not ClientEngine.Connected Then
            Messages.ShowMessageDialog(Me, Messages.MessageNames.ServerNotConnected)
            Exit Sub
        End If

        If LoginRequestOK() Then
            If Not WeekProgram.ValidateData Then
                Messages.ShowMessageDialog(Me, Messages.MessageNames.InvalidBand)
                Exit Sub
            End If
            If SpecialDays.Visible AndAlso Not SpecialDays.ValidateData Then
                Messages.ShowMessageDialog(Me, Messages.MessageNames.InvalidSpecialDays)
                Exit Sub
            End If
            ' Entries at or after WeekProgram.Days stay False, so a daily program sends one day
            ' status and six False values.
            Dim Status(6) As Boolean, i As Integer
            For i = 0 To WeekProgram.Days - 1
                Status(i) = WeekProgram.dayStatus(i)
            Next
            Dim OnOffTag As OnOffProgramTag = CType(IconLinked.GetMainTag, OnOffProgramTag), StartDifference As Integer = 0
            Dim Buffer() As Byte
            ' Mirrors Fill: PIC tags send Days, other tags send Days1 with the date ranges.
            If TypeOf IconLinked.GetMainTag Is PICOnOffProgramTag Then
                Buffer = OnOffTag.ParseProgram(WeekProgram.Bands, Status, SpecialDays.Days, rdbAuto.Checked, chkOutput.Checked, SpecialDays.StartDates, SpecialDays.StopDates)
            Else
                Buffer = OnOffTag.ParseProgram(WeekProgram.Bands, Status, SpecialDays.Days1, rdbAuto.Checked, chkOutput.Checked, SpecialDays.StartDates, SpecialDays.StopDates)
            End If
            mManual = Not rdbAuto.Checked
            ' OldBuffer is set only by this method and cleared when a write fails, so the first
            ' write after the dialog opens or after a failed write sends the whole buffer.
            ' StartDifference stays 0 when there is no previous buffer or the lengths differ.
            If (OldBuffer IsNot Nothing) AndAlso Buffer.Length = OldBuffer.Length Then
                ' Leaves StartDifference at the first differing byte, or at Buffer.Length when
                ' every byte matches. For example, old {1,2,3,4} and new {1,2,9,4} give 2, so
                ' {9,4} is sent to ProgramBufferAddress+2 through +3.
                For StartDifference = 0 To Buffer.Length - 1
                    If Buffer(StartDifference) <> OldBuffer(StartDifference) Then
                        Exit For
                    End If
                Next
            End If

            ReDim OldBuffer(Buffer.Length - 1)
            ' OldBuffer is replaced before the send, so it already holds this buffer while the
            ' write is in flight; the failure handlers clear it if the write does not succeed.
            OldBuffer = CType(Buffer.Clone, Byte())
            ' An identical buffer sends nothing and reports ProgramNotChanged.
            If StartDifference < Buffer.Length Then
                Dim StartAddress As Long = OnOffTag.ProgramBufferAddress + StartDifference
                Dim ModifiedBuffer(Buffer.Length - StartDifference - 1) As Byte
                Array.Copy(Buffer, StartDifference, ModifiedBuffer, 0, ModifiedBuffer.Length)

                Dim WBM As CalvoRix.Client.Network.WriteBufferMission = OnOffTag.GetWriteMission(ModifiedBuffer, AddressOf WriteOk, AddressOf WriteTimeout)
                ' Rewrites the mission's address range to cover only the changed tail instead of
                ' the whole program area.
                Dim Src As Source = Source.Parse(WBM.Source)
                Src.FromAddress = StartAddress
                Src.ToAddress = StartAddress + ModifiedBuffer.Length - 1
                WBM.Source = Src.ToString
                ClientEngine.SendMission(WBM)
                ShowMessage(StringResources.StringName(StringResources.StringNames.DataModify), StringResources.StringName(StringResources.StringNames.Writing))
            Else
                Messages.ShowMessageDialog(Me, Messages.MessageNames.ProgramNotChanged)
            End If

        End If
    End Sub
#End Region

#Region "BeginRead"

    Private Sub btnRead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRead.Click
        BeginRead()
    End Sub

    ''' <summary>
    ''' Shows the reading message and sends a read mission whose ReadOk or ReadTimeout callback ends
    ''' the operation. The source is parsed and written back unchanged.
    ''' </summary>
    Private Sub BeginRead()
        If Not ClientEngine.Connected Then
            Messages.ShowMessageDialog(Me, Messages.MessageNames.ServerNotConnected)
            Exit Sub
        End If
        Dim OnOffTag As OnOffProgramTag = CType(IconLinked.GetMainTag, OnOffProgramTag)
        ShowMessage(StringResources.StringName(StringResources.StringNames.DataReading), StringResources.StringName(StringResources.StringNames.Reading))
        Dim RBM As CalvoRix.Client.Network.ReadBufferMission = OnOffTag.GetReadMission(AddressOf ReadOk, AddressOf ReadTimeout)

        Dim Src As Source = Source.Parse(RBM.Source)
        RBM.Source = Src.ToString
        ClientEngine.SendMission(RBM)
    End Sub

#End Region

#Region "ReadOk"

    ''' <summary>
    ''' Clones the received buffer and raises the flag for tmr_Tick instead of filling the controls
    ''' here, then restores edit or view state from mModify.
    ''' </summary>
    Protected Overrides Sub RunThreadSafeReadOk(ByVal mission As CalvoRix.Common.Network.ClientMission)
        Dim RBM As CalvoRix.Client.Network.ReadBufferMission = CType(mission, CalvoRix.Client.Network.ReadBufferMission)
        mUpdateData = True
        ReadBuffer = CType(RBM.Buffer.Clone, Byte())
        panData.Visible = True
        If mModify Then
            EnableDataEntry()
        Else
            DisableDataEntry()
        End If
    End Sub

#End Region

#Region "WriteOk"

    Protected Overrides Sub RunThreadSafeWriteOk(ByVal Mission As CalvoRix.Common.Network.ClientMission)
        ' An invalid write clears the comparison buffer, so the next write sends the whole
        ' program.
        If Mission.Invalid Then OldBuffer = Nothing
        MyBase.RunThreadSafeWriteOk(Mission)
    End Sub

    Protected Overrides Sub RunThreadSafeWriteTimeout(ByVal Mission As CalvoRix.Common.Network.ClientMission)
        OldBuffer = Nothing
        MyBase.RunThreadSafeWriteTimeout(Mission)
    End Sub

#End Region

#Region "OnOffProgramTag Properties"
    ''' <summary>
    ''' Handles Activated: when the form is reactivated while a progress window is showing, that
    ''' window is kept on top.
    ''' </summary>
    Private Sub UIRunTimeOnOffProgramIconProperties_VisibleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        If Not Me.DesignMode AndAlso UIProgress IsNot Nothing AndAlso UIProgress.Visible Then
            UIProgress.TopMost = True
        End If
    End Sub
    Public Overrides Sub InitializeLayout()
        MyBase.InitializeLayout()

    End Sub
#End Region
End Class
End Namespace
