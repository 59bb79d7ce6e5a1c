' Runtime properties form for an on/off regulator icon with up to four stages. It polls the linked
' RegOnOffTag and shows the regulator's parameters, status LEDs, input, stage outputs and a plot
' of its transfer function. tmrPolling_Tick sends read missions through ClientEngine on separate
' countdowns while the form is in View mode. Each reply reaches a Read* forwarder, which, unless
' the form is closing, marshals it with BeginInvoke to the matching ThreadSafeRead* handler; that
' handler parses the buffer through the tag, updates controls and m* fields, and clears the
' *Reading flag so the next tick may poll again. PIC tags are read in whole blocks, while EXP tags
' use their own E, Correct and per-stage output missions. In modify mode EnableDataEntry unlocks
' the boxes, and btnWrite_Click sends the edited values and records in ModifyString how each one
' differs from the last read value.
Imports CalvoRix.Client.SystemStructure
Imports CalvoRix.Client.Network
Imports CalvoRix.Client.Engine
Imports CalvoRix.Common.Resources
Imports CalvoRix.Common.Network

Namespace Client.UserInterfaces
''' <summary>
''' The Overrides members below (LoadForm, EnableDataEntry, DisableDataEntry, SetToModifyMode,
''' IconUpdated, Focused) are hooks of the inherited form, and each calls its base version first
''' where it calls it at all.
''' </summary>
Public Class UIRunTimeRegOnOffIconProperties
    Inherits UIRunTimeIconProperties

    ''' <summary>
    ''' Index (0 to 3) of the next EXP output mission to request; tmrPolling_Tick advances it after
    ''' each EXP output poll and wraps it back to 0 when it reaches mSteps.
    ''' </summary>
    Private m_ycount As Integer
    ''' <summary>
    ''' Number of visible stages, 1 to 4, set by RegOnOffType; it decides which parameter boxes are
    ''' filled and how many curves picfdt_Paint draws, and it stays 0 until that property is set, so
    ''' nothing is plotted before then.
    ''' </summary>
    Private mSteps As Integer
    ''' <summary>
    ''' Differentials from the last valid parameters read; they stay as the baseline that
    ''' btnWrite_Click compares against and that the plot uses, and are not cleared on timeout or
    ''' invalid reads.
    ''' </summary>
    Private mDx1 As Double
    Private mDx2 As Double
    Private mDx3 As Double
    Private mDx4 As Double
    ''' <summary>
    ''' Dead zones from the last valid parameters read; ThreadSafeReadParametersOk sets all four to
    ''' 0 for EXP tags.
    ''' </summary>
    Private mXdz1 As Double
    Private mXdz2 As Double
    Private mXdz3 As Double
    Private mXdz4 As Double
    ''' <summary>
    ''' Last in-range working setpoint received through IconUpdated.
    ''' </summary>
    Private mXp As Double
    ''' <summary>
    ''' Setpoint from the last valid parameters read; it is the centre of the plot's horizontal
    ''' scale and the old value logged by btnWrite_Click.
    ''' </summary>
    Private mSetpoint As Double
    ''' <summary>
    ''' Stage outputs after ZeroLogic has been applied, so YON always means the stage is on as shown
    ''' on the LEDs.
    ''' </summary>
    Private mY1 As RegOnOffTag.YStatus
    Private mY2 As RegOnOffTag.YStatus
    Private mY3 As RegOnOffTag.YStatus
    Private mY4 As RegOnOffTag.YStatus
    ''' <summary>
    ''' Raw output flags as parsed; for EXP tags each one is refreshed by a separate reply, so the
    ''' four can come from different polls.
    ''' </summary>
    Private mOut1 As Boolean
    Private mOut2 As Boolean
    Private mOut3 As Boolean
    Private mOut4 As Boolean

    Private Format As String = "##.0#"
    Private X As Single

    ''' <summary>
    ''' True between EnableDataEntry and DisableDataEntry; btnManStatus_Click toggles a stage button
    ''' only while it is set.
    ''' </summary>
    Private Modifing As Boolean = False
    Private legendfont As Font

    ''' <summary>
    ''' Action direction per stage from the DI read: 0 when the DI flag is set and 1 when it is
    ''' clear; all four always receive the same value.
    ''' </summary>
    Private mAction1 As Integer
    Private mAction2 As Integer
    Private mAction3 As Integer
    Private mAction4 As Integer

    Private mEReading As Boolean = False
    ''' <summary>
    ''' True while an EXP Correct mission is outstanding; it blocks further Correct polls until its
    ''' reply or timeout is handled.
    ''' </summary>
    Private mCorrectReading As Boolean = False

    ''' <summary>
    ''' Delegates built once per form and passed to BeginInvoke with the mission as argument; each
    ''' reply kind has one OK and one timeout target.
    ''' </summary>
    Private RunThreadSafeReadOutputOK As New ThreadSafe(AddressOf ThreadSafeReadOutputOk)
    Private RunThreadSafeReadOutputTimeout As New ThreadSafe(AddressOf ThreadSafeReadOutputTimeout)
    Private RunThreadSafeReadInputOK As New ThreadSafe(AddressOf ThreadSafeReadInputOk)
    Private RunThreadSafeReadInputTimeout As New ThreadSafe(AddressOf ThreadSafeReadInputTimeout)
    Private RunThreadSafeReadParametersOK As New ThreadSafe(AddressOf ThreadSafeReadParametersOk)
    Private RunThreadSafeReadParametersTimeout As New ThreadSafe(AddressOf ThreadSafeReadParametersTimeout)
    Private RunThreadSafeReadDIOK As New ThreadSafe(AddressOf ThreadSafeReadDIOk)
    Private RunThreadSafeReadDITimeout As New ThreadSafe(AddressOf ThreadSafeReadDITimeout)
    Private RunThreadSafeReadFlagsOK As New ThreadSafe(AddressOf ThreadSafeReadFlagsOk)
    Private RunThreadSafeReadFlagsTimeout As New ThreadSafe(AddressOf ThreadSafeReadFlagsTimeout)
    Private RunThreadSafeReadETimeout As New ThreadSafe(AddressOf ThreadSafeReadETimeout)
    Private RunThreadSafeReadEOK As New ThreadSafe(AddressOf ThreadSafeReadEOk)
    Private RunThreadSafeReadCorrectTimeout As New ThreadSafe(AddressOf ThreadSafeReadCorrectTimeout)
    Private RunThreadSafeReadCorrectOK As New ThreadSafe(AddressOf ThreadSafeReadCorrectOk)

    ''' <summary>
    ''' True only after a valid DI reply; cleared on an invalid reply or a timeout.
    ''' </summary>
    Private mActionRead As Boolean = False
    ''' <summary>
    ''' These flags record whether the last output and input reads were valid; mDrawInput also gates
    ''' the red input line in picfdt_Paint.
    ''' </summary>
    Private mDrawOutput As Boolean = False
    Private mDrawInput As Boolean = False
    ''' <summary>
    ''' Last in-range input value; set to Double.MaxValue when the reading is invalid or outside the
    ''' icon range, and then mDrawInput is False so it is not plotted.
    ''' </summary>
    Private mInput As Double
    Private mMinOut As Double
    Private mMaxOut As Double

    ''' <summary>
    ''' Set only by a valid parameters read and cleared by an invalid one; picfdt_Paint draws
    ''' nothing while it is False.
    ''' </summary>
    Private mDraw As Boolean = False
    ''' <summary>
    ''' Set first thing in the Closing handler; once True every Read* forwarder drops its reply
    ''' instead of queuing it on the form.
    ''' </summary>
    Private mClosing As Boolean = False

    ''' <summary>
    ''' Each *Reading flag is True while a mission of that kind is outstanding, and each *Count is
    ''' the number of ticks to wait before the next send. The starting values 0 to 5 stagger the
    ''' first sends one per tick: tick 1 input, tick 2 output, tick 3 parameters, tick 4 DI, tick 5
    ''' flags, tick 6 Correct for EXP tags.
    ''' </summary>
    Private mInputReading As Boolean = False
    Private mInputCount As Integer = 0
    Private mOutputReading As Boolean = False
    Private mOutputCount As Integer = 1
    Private mCorrectCount As Integer = 5
    Private mParametersReading As Boolean = False
    Private mParametersCount As Integer = 2
    Private mFlagsReading As Boolean = False
    Private mFlagsCount As Integer = 4
    Private mDIReading As Boolean = False
    Private mDICount As Integer = 3

    Private mFont As New Font("Arial", 8)

    Private mFormat As New StringFormat

    ''' <summary>
    ''' Manual on/off state of each stage as last read; btnWrite_Click logs any difference from the
    ''' button colours.
    ''' </summary>
    Private mManStatus1 As Boolean
    Private mManStatus2 As Boolean
    Private mManStatus3 As Boolean
    Private mManStatus4 As Boolean
    ''' <summary>
    ''' mManual1 is the mode being edited and is changed by btnAuto_Click and btnManual_Click;
    ''' mManual2 to mManual4 are only stored from reads.
    ''' </summary>
    Private mManual1 As Boolean
    Private mManual2 As Boolean
    Private mManual3 As Boolean
    Private mManual4 As Boolean
    ''' <summary>
    ''' Mode of stage 1 exactly as last read; the mode buttons never change it, so btnWrite_Click
    ''' can log a Man/Auto change.
    ''' </summary>
    Private mReadManual1 As Boolean

    ''' <summary>
    ''' Ticks to wait after a send before that kind is requested again; VB allows several members
    ''' with the same value. With INPUT = 2, once the reply is handled the count goes 2, 1, 0 and
    ''' the input is re-sent on the third tick, since counts do not move while a read is
    ''' outstanding.
    ''' </summary>
    Private Enum Pollings
        PARAMETERS = 10
        FLAGS = 10
        INPUT = 2
        OUTPUT = 2
        DI = 10
        CORRECT = 10
    End Enum

    ''' <summary>
    ''' The three LED states rendered by SetDescriptionLED: grey with no text, dark green with the
    ''' off text, or green with the on text.
    ''' </summary>
    Private Enum Status
        STATUS_DISABLE = 0
        STATUS_ON = 1
        STATUS_OFF = 2
    End Enum

    ''' <summary>
    ''' These colours also carry state: btnWrite_Click and btnManStatus_Click compare button
    ''' BackColor with them, so changing a colour here changes what counts as on.
    ''' </summary>
    Private OnColor As Color = Color.FromArgb(0, 200, 0)
    Private OffColor As Color = Color.FromArgb(0, 50, 0)
    Private DisableColor As Color = Color.Gray

    ''' <summary>
    ''' The plot Paint handler is attached here by hand rather than through a Handles clause.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        AddHandler picFdt.Paint, AddressOf picfdt_Paint
    End Sub

    ''' <summary>
    ''' Reply forwarders, one per mission kind and outcome: each hands the mission to its
    ''' ThreadSafe* handler through BeginInvoke, which queues the call on the form's thread and
    ''' returns at once.
    ''' </summary>
    Private Sub ReadParametersOK(ByVal Mission As ClientMission)
        ' After Closing has set mClosing the reply is dropped, so nothing is queued on a form that
        ' is going away.
        If mClosing Then Exit Sub
        Me.BeginInvoke(RunThreadSafeReadParametersOK, Mission)
    End Sub

    Private Sub ReadParametersTimeOut(ByVal Mission As ClientMission)
        If mClosing Then Exit Sub
        Me.BeginInvoke(RunThreadSafeReadParametersTimeout, Mission)
    End Sub

    Private Sub ReadFlagsOk(ByVal Mission As ClientMission)
        If mClosing Then Exit Sub
        Me.BeginInvoke(RunThreadSafeReadFlagsOK, Mission)
    End Sub

    Private Sub ReadFlagsTimeout(ByVal Mission As ClientMission)
        If mClosing Then Exit Sub
        Me.BeginInvoke(RunThreadSafeReadFlagsTimeout, Mission)
    End Sub

    Private Sub ReadDIOk(ByVal Mission As ClientMission)
        If mClosing Then Exit Sub
        Me.BeginInvoke(RunThreadSafeReadDIOK, Mission)
    End Sub

    Private Sub ReadDITimeout(ByVal Mission As ClientMission)
        If mClosing Then Exit Sub
        Me.BeginInvoke(RunThreadSafeReadDITimeout, Mission)
    End Sub

    Private Sub ReadInputOk(ByVal Mission As ClientMission)
        If mClosing Then Exit Sub
        Me.BeginInvoke(RunThreadSafeReadInputOK, Mission)
    End Sub

    Private Sub ReadInputTimeout(ByVal Mission As ClientMission)
        If mClosing Then Exit Sub
        Me.BeginInvoke(RunThreadSafeReadInputTimeout, Mission)
    End Sub

    ''' <summary>
    ''' Output forwarders serve both the single PIC output mission and each of the four EXP
    ''' per-stage missions.
    ''' </summary>
    Private Sub ReadOutputTimeout(ByVal Mission As ClientMission)
        If mClosing Then Exit Sub
        Me.BeginInvoke(RunThreadSafeReadOutputTimeout, Mission)
    End Sub


    Private Sub ReadOutputOk(ByVal Mission As ClientMission)
        If mClosing Then Exit Sub
        Me.BeginInvoke(RunThreadSafeReadOutputOK, Mission)
    End Sub

    ''' <summary>
    ''' E replies come from the mission sent in the flags slot for EXP tags.
    ''' </summary>
    Private Sub ReadEOk(ByVal Mission As ClientMission)
        If mClosing Then Exit Sub
        Me.BeginInvoke(RunThreadSafeReadEOK, Mission)
    End Sub

    Private Sub ReadETimeout(ByVal Mission As ClientMission)
        If mClosing Then Exit Sub
        Me.BeginInvoke(RunThreadSafeReadETimeout, Mission)
    End Sub

    ''' <summary>
    ''' Correct replies exist only for EXP tags.
    ''' </summary>
    Private Sub ReadCorrectOk(ByVal Mission As ClientMission)
        If mClosing Then Exit Sub
        Me.BeginInvoke(RunThreadSafeReadCorrectOK, Mission)
    End Sub

    Private Sub ReadCorrectTimeout(ByVal Mission As ClientMission)
        If mClosing Then Exit Sub
        Me.BeginInvoke(RunThreadSafeReadCorrectTimeout, Mission)
    End Sub

    ''' <summary>
    ''' Outside modify mode, a timeout clears the boxes and LEDs but keeps the stored values and mDraw. A later write
    ''' therefore still logs against the last valid read.
    ''' </summary>
    Private Sub ThreadSafeReadParametersTimeout(ByVal Mission As ClientMission)
        ' The reading flag is cleared before the mode check so polling of parameters can resume
        ' even if the form is in modify mode.
        mParametersReading = False
        ' In modify mode the boxes are left alone so the user's unsent edits survive a timeout.
        If (mStatus = TypeOfStatus.Modify) Then Exit Sub
        txtSetpoint.Text = ""
        txtDx1.Text = ""
        txtDx2.Text = ""
        txtDx3.Text = ""
        txtDx4.Text = ""
        txtXdz1.Text = ""
        txtXdz2.Text = ""
        txtXdz3.Text = ""
        txtXdz4.Text = ""
        ' Status, compensation and mode LEDs all go grey because none of them can be trusted after
        ' a lost parameters read.
        SetStatus(Status.STATUS_DISABLE)
        SetCompensation(Status.STATUS_DISABLE)
        SetAuto(Status.STATUS_DISABLE)
        btnManual.Visible = False
        btnAuto.Visible = False
    End Sub
    ''' <summary>
    ''' Handles a parameters reply: parses it for PIC or EXP, fills the visible boxes, stores the
    ''' values as the write baseline and refreshes the manual-state buttons, mode LED and plot.
    ''' </summary>
    Private Sub ThreadSafeReadParametersOk(ByVal Mission As ClientMission)
        Dim lRegTag As RegOnOffTag
        Dim lRegIcon As RegOnOffIcon
        Dim lManual As Boolean
        Dim lDx1 As Double
        Dim lDx2 As Double
        Dim lDx3 As Double
        Dim lDx4 As Double
        Dim lXp As Double

        Dim lMan2 As Boolean
        Dim lMan3 As Boolean
        Dim lMan4 As Boolean

        Dim lManStatus1 As Boolean
        Dim lManStatus2 As Boolean
        Dim lManStatus3 As Boolean
        Dim lManStatus4 As Boolean
        Dim lXdz1 As Double
        Dim lXdz2 As Double
        Dim lXdz3 As Double
        Dim lXdz4 As Double

        ' Without a linked icon the handler leaves at once, before touching mParametersReading.
        If IconLinked Is Nothing Then Exit Sub
        ' In modify mode the reply is discarded so it cannot overwrite values the user is editing;
        ' only the reading flag is cleared.
        If (mStatus = TypeOfStatus.Modify) Then
            mParametersReading = False
            Exit Sub
        End If

        ' The linked icon must be a RegOnOffIcon whose main tag is a RegOnOffTag, either PIC or
        ' EXP.
        lRegTag = CType(IconLinked.GetMainTag, RegOnOffTag)
        lRegIcon = CType(IconLinked, RegOnOffIcon)

        If Not Mission.Invalid Then

            ' PIC buffers carry a dead zone, differential and manual flag per stage; EXP buffers
            ' carry only the mode, one differential and the four manual output states.
            If TypeOf lRegTag Is PICRegOnOffTag Then
                lRegTag.ParseParametersBuffer(CType(Mission, ReadBufferMission).Buffer, lXp, lManual, lManStatus1, lXdz1, lDx1, lMan2, lManStatus2, lXdz2, lDx2, lMan3, lManStatus3, lXdz3, lDx3, lMan4, lManStatus4, lXdz4, lDx4)
            Else
                ' For EXP tags the single differential is copied to all four stages and the dead
                ' zones are zero, so the plot shows every stage switching at the same thresholds;
                ' lMan2 to lMan4 stay False.
                CType(lRegTag, EXPRegOnOffTag).ParseParametersBuffer2(CType(Mission, ReadBufferMission).Buffer, lXp, lManual, lManStatus1, lDx1, lManStatus2, lManStatus3, lManStatus4)
                lDx2 = lDx1
                lDx3 = lDx1
                lDx4 = lDx1
                lXdz1 = 0
                lXdz2 = 0
                lXdz3 = 0
                lXdz4 = 0
            End If


            ' Only the boxes of visible stages are filled, so with mSteps = 2 the boxes for stages
            ' 3 and 4 keep whatever text they had.
            txtSetpoint.Value = lXp
            If mSteps >= 1 Then
                txtDx1.Value = lDx1
                txtXdz1.Value = lXdz1
            End If
            If mSteps >= 2 Then
                txtDx2.Value = lDx2
                txtXdz2.Value = lXdz2
            End If
            If mSteps >= 3 Then
                txtDx3.Value = lDx3
                txtXdz3.Value = lXdz3
            End If
            If mSteps >= 4 Then
                txtDx4.Value = lDx4
                txtXdz4.Value = lXdz4
            End If

            ' All four stages are stored whatever mSteps is, because btnWrite_Click compares every
            ' stage against these fields.
            mDx1 = lDx1
            mDx2 = lDx2
            mDx3 = lDx3
            mDx4 = lDx4
            mXdz1 = lXdz1
            mXdz2 = lXdz2
            mXdz3 = lXdz3
            mXdz4 = lXdz4

            mSetpoint = lXp

            mManStatus1 = lManStatus1
            mManStatus2 = lManStatus2
            mManStatus3 = lManStatus3
            mManStatus4 = lManStatus4

            ' A valid read enables the plot; the Invalidate at the end of the handler redraws it.
            mDraw = True

            ' mManual1 and mReadManual1 start equal on each read; only the mode buttons later
            ' change mManual1.
            mManual1 = lManual
            mReadManual1 = lManual
            mManual2 = lMan2
            mManual3 = lMan3
            mManual4 = lMan4

            ' The button colour is itself the manual output state: btnWrite_Click reads it back,
            ' so these assignments define what gets written if the user saves without touching
            ' them.
            If lManStatus1 Then btnManStatus1.BackColor = OnColor Else btnManStatus1.BackColor = OffColor
            If lManStatus2 Then btnManStatus2.BackColor = OnColor Else btnManStatus2.BackColor = OffColor
            If lManStatus3 Then btnManStatus3.BackColor = OnColor Else btnManStatus3.BackColor = OffColor
            If lManStatus4 Then btnManStatus4.BackColor = OnColor Else btnManStatus4.BackColor = OffColor

            ' Manual mode shows the LED off with the MANUALE text, automatic shows it on with
            ' AUTOMATICO.
            If lManual Then
                SetAuto(Status.STATUS_OFF)
            Else
                SetAuto(Status.STATUS_ON)
            End If
        Else

            ' Invalid reply: boxes, mode LED and plot are cleared and the mode buttons hidden, but
            ' the stored m* values are kept.
            txtSetpoint.Text = ""
            txtDx1.Text = ""
            txtDx2.Text = ""
            txtDx3.Text = ""
            txtDx4.Text = ""
            txtXdz1.Text = ""
            txtXdz2.Text = ""
            txtXdz3.Text = ""
            txtXdz4.Text = ""

            SetAuto(Status.STATUS_DISABLE)

            mDraw = False
            btnManual.Visible = False
            btnAuto.Visible = False

        End If

        ' Redrawn in both branches so the plot either shows the new values or disappears when
        ' mDraw is False.
        picFdt.Invalidate()
        mParametersReading = False
    End Sub

    ''' <summary>
    ''' Handles the EXP E reply, which gives only the enable status; the compensation LED is left to
    ''' ThreadSafeReadCorrectOk.
    ''' </summary>
    Private Sub ThreadSafeReadEOk(ByVal Mission As ClientMission)
        Dim lRegTag As EXPRegOnOffTag
        Dim lStatus As Boolean
        If IconLinked Is Nothing Then Exit Sub
        lRegTag = CType(IconLinked.GetMainTag, EXPRegOnOffTag)
        If Not Mission.Invalid Then
            lRegTag.ParseEBuffer(CType(Mission, ReadBufferMission).Buffer, lStatus)
            If lStatus Then
                SetStatus(Status.STATUS_ON)
            Else
                SetStatus(Status.STATUS_OFF)
            End If
        Else
            SetStatus(Status.STATUS_DISABLE)
        End If
        ' The E mission is sent in the flags slot of tmrPolling_Tick, so mFlagsReading must be
        ' cleared here or no further E or flags poll would be sent.
        mEReading = False
        mFlagsReading = False
    End Sub

    ''' <summary>
    ''' Handles the EXP Correct reply; the compensation LED changes only when the tag has
    ''' compensation, while an invalid reply greys it in every case.
    ''' </summary>
    Private Sub ThreadSafeReadCorrectOk(ByVal Mission As ClientMission)
        Dim lRegTag As EXPRegOnOffTag
        Dim lStatus As Boolean
        If IconLinked Is Nothing Then Exit Sub
        lRegTag = CType(IconLinked.GetMainTag, EXPRegOnOffTag)
        If Not Mission.Invalid Then
            lRegTag.ParseCorrectBuffer(CType(Mission, ReadBufferMission).Buffer, lStatus)
            If lRegTag.Compensation Then
                If lStatus Then
                    SetCompensation(Status.STATUS_ON)
                Else
                    SetCompensation(Status.STATUS_OFF)
                End If
            End If
        Else
            SetCompensation(Status.STATUS_DISABLE)
        End If
        mCorrectReading = False
    End Sub

    ''' <summary>
    ''' A lost E reply greys the status LED and frees the flags slot for the next poll.
    ''' </summary>
    Private Sub ThreadSafeReadETimeout(ByVal Mission As ClientMission)
        SetStatus(Status.STATUS_DISABLE)
        mEReading = False
        mFlagsReading = False
    End Sub

    ''' <summary>
    ''' A lost Correct reply greys the compensation LED and lets the next Correct poll proceed.
    ''' </summary>
    Private Sub ThreadSafeReadCorrectTimeout(ByVal Mission As ClientMission)
        SetCompensation(Status.STATUS_DISABLE)
        mCorrectReading = False
    End Sub

    ''' <summary>
    ''' Handles the PIC flags reply, which carries the enable status and the compensation status in
    ''' one buffer.
    ''' </summary>
    Private Sub ThreadSafeReadFlagsOk(ByVal Mission As ClientMission)
        Dim lRegTag As RegOnOffTag
        Dim lStatus As Boolean
        Dim lCompensationStatus As Boolean

        If IconLinked Is Nothing Then Exit Sub

        lRegTag = CType(IconLinked.GetMainTag, RegOnOffTag)
        If Not Mission.Invalid Then

            lRegTag.ParseFlagsBuffer(CType(Mission, ReadBufferMission).Buffer, lStatus, lCompensationStatus)
            If lStatus Then
                SetStatus(Status.STATUS_ON)
            Else
                SetStatus(Status.STATUS_OFF)
            End If
            ' Compensation is shown only for tags that have it; otherwise the LED keeps its
            ' previous look and RegOnOffType has already hidden it.
            If lRegTag.Compensation Then
                If lCompensationStatus Then
                    SetCompensation(Status.STATUS_ON)
                Else
                    SetCompensation(Status.STATUS_OFF)
                End If
            End If
        Else
            ' SetStatus also sets this colour; both leave the status LED grey.
            txtStatus.BackColor = DisableColor
            SetStatus(Status.STATUS_DISABLE)
            SetCompensation(Status.STATUS_DISABLE)
        End If
        mFlagsReading = False
    End Sub

    ''' <summary>
    ''' A lost flags reply greys both LEDs and frees the flags slot.
    ''' </summary>
    Private Sub ThreadSafeReadFlagsTimeout(ByVal Mission As ClientMission)
        SetStatus(Status.STATUS_DISABLE)
        SetCompensation(Status.STATUS_DISABLE)
        mFlagsReading = False
    End Sub

    ''' <summary>
    ''' A lost DI reply marks the action as unknown and frees the DI slot.
    ''' </summary>
    Private Sub ThreadSafeReadDITimeout(ByVal Mission As ClientMission)
        mDIReading = False
        mActionRead = False
    End Sub

    ''' <summary>
    ''' Handles the DI reply, which carries one action flag applied to all four stages.
    ''' </summary>
    Private Sub ThreadSafeReadDIOk(ByVal Mission As ClientMission)
        Dim lRegTag As RegOnOffTag
        Dim lAction As Boolean

        If IconLinked Is Nothing Then Exit Sub

        lRegTag = CType(IconLinked.GetMainTag, RegOnOffTag)
        If Not Mission.Invalid Then

            lRegTag.ParseDIBuffer(CType(Mission, ReadBufferMission).Buffer, lAction)
            ' A set DI flag maps to 0 and a clear one to 1 for every stage.
            mAction1 = CInt(IIf(lAction, 0, 1)) ' reverse
            mAction2 = CInt(IIf(lAction, 0, 1)) ' reverse
            mAction3 = CInt(IIf(lAction, 0, 1)) ' reverse
            mAction4 = CInt(IIf(lAction, 0, 1)) ' reverse
            mActionRead = True
        Else
            mActionRead = False
        End If
        mDIReading = False
    End Sub

    ''' <summary>
    ''' A lost input reply blanks the box and hides the red input line without changing mInput.
    ''' </summary>
    Private Sub ThreadSafeReadInputTimeout(ByVal Mission As ClientMission)
        TxtInput.Text = ""
        mInputReading = False
        mDrawInput = False
    End Sub

    ''' <summary>
    ''' Handles the input reply: in-range values are shown and plotted, while out-of-range ones show
    ''' F.S. and are not plotted.
    ''' </summary>
    Private Sub ThreadSafeReadInputOk(ByVal Mission As ClientMission)
        Dim lRegTag As RegOnOffTag
        Dim lRegIcon As RegOnOffIcon
        Dim lInput As Double

        If IconLinked Is Nothing Then Exit Sub
        lRegTag = CType(IconLinked.GetMainTag, RegOnOffTag)
        lRegIcon = CType(IconLinked, RegOnOffIcon)
        If Not Mission.Invalid Then
            lRegTag.ParseInputBuffer(CType(Mission, ReadBufferMission).Buffer, lInput)
            ' With MinValue 0 and MaxValue 50, a reading of 50 is shown and a reading of 60 shows
            ' F.S.
            If IsInputRange(lInput) Then
                mInput = lInput
                TxtInput.Value = lInput
                mDrawInput = True
            Else
                ' Double.MaxValue marks the input as unusable; picfdt_Paint does not draw it
                ' because mDrawInput is False.
                mInput = Double.MaxValue
                TxtInput.Text = "F.S."
                mDrawInput = False
            End If
        Else
            mInput = Double.MaxValue
            TxtInput.Text = ""
            mDrawInput = False
        End If
        mInputReading = False
    End Sub

    ''' <summary>
    ''' Handles an output reply: updates the raw flags, applies ZeroLogic, colours and labels the
    ''' four output LEDs and shows btnModify for writable tags.
    ''' </summary>
    Private Sub ThreadSafeReadOutputOk(ByVal Mission As ClientMission)
        Dim lRegTag As RegOnOffTag
        Dim lRegIcon As RegOnOffIcon
        Dim y1 As RegOnOffTag.YStatus
        Dim y2 As RegOnOffTag.YStatus
        Dim y3 As RegOnOffTag.YStatus
        Dim y4 As RegOnOffTag.YStatus

        If IconLinked Is Nothing Then Exit Sub
        lRegTag = CType(IconLinked.GetMainTag, RegOnOffTag)
        lRegIcon = CType(IconLinked, RegOnOffIcon)

        If Not Mission.Invalid Then
            ' PIC tags return all four outputs in one buffer.
            If TypeOf lRegIcon.GetMainTag Is PICRegOnOffTag Then
                lRegTag.ParseOutputBuffer(CType(Mission, ReadBufferMission).Buffer, mOut1, mOut2, mOut3, mOut4)
            Else
                ' EXP tags return one output per reply; the flag parsed is chosen by m_ycount as
                ' it stands when this handler runs, and the other three keep their earlier values.
                If m_ycount = 0 Then CType(lRegIcon.GetMainTag(), EXPRegOnOffTag).ParseOutput1Buffer(CType(Mission, ReadBufferMission).Buffer, mOut1)
                If m_ycount = 1 Then CType(lRegIcon.GetMainTag(), EXPRegOnOffTag).ParseOutput2Buffer(CType(Mission, ReadBufferMission).Buffer, mOut2)
                If m_ycount = 2 Then CType(lRegIcon.GetMainTag(), EXPRegOnOffTag).ParseOutput3Buffer(CType(Mission, ReadBufferMission).Buffer, mOut3)
                If m_ycount = 3 Then CType(lRegIcon.GetMainTag(), EXPRegOnOffTag).ParseOutput4Buffer(CType(Mission, ReadBufferMission).Buffer, mOut4)
            End If
            ' With ZeroLogic a False output is shown as on: for example mOut1 = False gives y1 =
            ' YON and a green ON label.
            If Not lRegIcon.ZeroLogic Then
                y1 = CType(IIf(mOut1, RegOnOffTag.YStatus.YON, RegOnOffTag.YStatus.YOFF), RegOnOffTag.YStatus)
                y2 = CType(IIf(mOut2, RegOnOffTag.YStatus.YON, RegOnOffTag.YStatus.YOFF), RegOnOffTag.YStatus)
                y3 = CType(IIf(mOut3, RegOnOffTag.YStatus.YON, RegOnOffTag.YStatus.YOFF), RegOnOffTag.YStatus)
                y4 = CType(IIf(mOut4, RegOnOffTag.YStatus.YON, RegOnOffTag.YStatus.YOFF), RegOnOffTag.YStatus)
            Else
                y1 = CType(IIf(Not mOut1, RegOnOffTag.YStatus.YON, RegOnOffTag.YStatus.YOFF), RegOnOffTag.YStatus)
                y2 = CType(IIf(Not mOut2, RegOnOffTag.YStatus.YON, RegOnOffTag.YStatus.YOFF), RegOnOffTag.YStatus)
                y3 = CType(IIf(Not mOut3, RegOnOffTag.YStatus.YON, RegOnOffTag.YStatus.YOFF), RegOnOffTag.YStatus)
                y4 = CType(IIf(Not mOut4, RegOnOffTag.YStatus.YON, RegOnOffTag.YStatus.YOFF), RegOnOffTag.YStatus)
            End If
            mY1 = y1
            mY2 = y2
            mY3 = y3
            mY4 = y4

            ' The LEDs of all four stages are updated, including hidden ones, so they are correct
            ' if more stages are shown later.
            lblOut1.BackColor = CType(IIf(y1 = RegOnOffTag.YStatus.YON, OnColor, OffColor), Color)
            lblOut2.BackColor = CType(IIf(y2 = RegOnOffTag.YStatus.YON, OnColor, OffColor), Color)
            lblOut3.BackColor = CType(IIf(y3 = RegOnOffTag.YStatus.YON, OnColor, OffColor), Color)
            lblOut4.BackColor = CType(IIf(y4 = RegOnOffTag.YStatus.YON, OnColor, OffColor), Color)

            lblOut1.Text = CType(IIf(y1 = RegOnOffTag.YStatus.YON, "ON", "OFF"), String)
            lblOut2.Text = CType(IIf(y2 = RegOnOffTag.YStatus.YON, "ON", "OFF"), String)
            lblOut3.Text = CType(IIf(y3 = RegOnOffTag.YStatus.YON, "ON", "OFF"), String)
            lblOut4.Text = CType(IIf(y4 = RegOnOffTag.YStatus.YON, "ON", "OFF"), String)

            ' btnModify is hidden in LoadForm and becomes visible only after the first valid
            ' output reply for a writable tag.
            If lRegTag.WriteTag Then btnModify.Visible = True

            mDrawOutput = True

        Else
            ' An invalid reply leaves the LEDs as they were and only marks the outputs as not
            ' drawable.
            mDrawOutput = False
        End If

        mOutputReading = False
    End Sub

    ''' <summary>
    ''' A lost output reply greys and blanks the four LEDs, except in modify mode where they are
    ''' left unchanged.
    ''' </summary>
    Private Sub ThreadSafeReadOutputTimeout(ByVal Mission As ClientMission)
        mOutputReading = False
        If (mStatus = TypeOfStatus.Modify) Then Exit Sub
        lblOut1.BackColor = Color.Gray
        lblOut2.BackColor = Color.Gray
        lblOut3.BackColor = Color.Gray
        lblOut4.BackColor = Color.Gray
        lblOut1.Text = ""
        lblOut2.Text = ""
        lblOut3.Text = ""
        lblOut4.Text = ""
        mDrawOutput = False
        mOutputReading = False
    End Sub

    ''' <summary>
    ''' Lays out the form for the stage count: each check uses &gt;=, so STEP3 shows the controls of
    ''' stages 1 to 3 and sets mSteps to 3. PIC forms grow by 20 pixels per stage from 552 (one
    ''' stage) to 612 (four stages), while EXP forms are 592 high for any stage count. It must be
    ''' set after IconLinked, which it casts.
    ''' </summary>
    Public WriteOnly Property RegOnOffType() As RegOnOffTag.RegType
        Set(ByVal Value As RegOnOffTag.RegType)
            Dim lModifyFlag As Integer
            Dim lRegons As RegOnOffIcon

            Dim lRegTag As RegOnOffTag
            Dim lShowCompensation As Boolean

            lRegons = CType(IconLinked, RegOnOffIcon)
            lRegTag = CType(lRegons.GetMainTag, RegOnOffTag)

            ' PIC tags show a dead zone and differential box for each stage.
            If TypeOf lRegons.GetMainTag Is PICRegOnOffTag Then

                If Value >= RegOnOffTag.RegType.STEP1 Then
                    lblOut1.Visible = True
                    txtDx1.Visible = True
                    lblUMDx1.Visible = True
                    txtXdz1.Visible = True
                    lblUMXdz1.Visible = True
                    btnManStatus1.Visible = True
                    lblStep1.Visible = True
                    lblOutStep1.Visible = True
                    lblManStep1.Visible = True
                    lModifyFlag = 552
                    mSteps = 1
                End If

                If Value >= RegOnOffTag.RegType.STEP2 Then
                    lblOut2.Visible = True
                    txtDx2.Visible = True
                    lblUMDx2.Visible = True
                    txtXdz2.Visible = True
                    lblUMXdz2.Visible = True
                    btnManStatus2.Visible = True
                    lblStep2.Visible = True
                    lblOutStep2.Visible = True
                    lblManStep2.Visible = True
                    lModifyFlag = 572
                    mSteps = 2
                End If

                If Value >= RegOnOffTag.RegType.STEP3 Then
                    lblOut3.Visible = True
                    txtDx3.Visible = True
                    lblUMDx3.Visible = True
                    txtXdz3.Visible = True
                    lblUMXdz3.Visible = True
                    btnManStatus3.Visible = True
                    lblStep3.Visible = True
                    lblOutStep3.Visible = True
                    lblManStep3.Visible = True
                    lModifyFlag = 592
                    mSteps = 3
                End If

                If Value >= RegOnOffTag.RegType.STEP4 Then
                    lblOut4.Visible = True
                    txtDx4.Visible = True
                    lblUMDx4.Visible = True
                    txtXdz4.Visible = True
                    lblUMXdz4.Visible = True
                    btnManStatus4.Visible = True
                    lblStep4.Visible = True
                    lblOutStep4.Visible = True
                    lblManStep4.Visible = True
                    lModifyFlag = 612
                    mSteps = 4
                End If

                Me.Height = lModifyFlag

                lShowCompensation = lRegTag.Compensation
                txtCompensation.Visible = lShowCompensation
            Else
                txtDx1.Visible = True
                lblUMDx1.Visible = True
                txtXdz1.Visible = False
                lblUMXdz1.Visible = False
                lblNeutra.Visible = False
                If Value >= RegOnOffTag.RegType.STEP1 Then
                    lblOut1.Visible = True
                    btnManStatus1.Visible = True
                    lblManStep1.Visible = True
                    lblStep1.Visible = True
                    lblOutStep1.Visible = True
                    lModifyFlag = 592
                    mSteps = 1
                End If
                If Value >= RegOnOffTag.RegType.STEP2 Then
                    lblOut2.Visible = True
                    btnManStatus2.Visible = True
                    lblManStep2.Visible = True
                    lblStep2.Visible = False
                    lblOutStep2.Visible = True
                    lModifyFlag = 592
                    mSteps = 2
                End If

                If Value >= RegOnOffTag.RegType.STEP3 Then
                    lblOut3.Visible = True
                    btnManStatus3.Visible = True
                    lblManStep3.Visible = True
                    lblStep3.Visible = False
                    lblOutStep3.Visible = True
                    lModifyFlag = 592
                    mSteps = 3
                End If

                If Value >= RegOnOffTag.RegType.STEP4 Then
                    lblOut4.Visible = True
                    btnManStatus4.Visible = True
                    lblManStep4.Visible = True
                    lblStep4.Visible = False
                    lblOutStep4.Visible = True
                    lModifyFlag = 592
                    mSteps = 4
                End If
                ' The compensation LED is shown only when the tag has compensation, in both
                ' branches.
                Me.Height = lModifyFlag
                lShowCompensation = lRegTag.Compensation
                txtCompensation.Visible = lShowCompensation
            End If
        End Set
    End Property

    ''' <summary>
    ''' Prepares the form after the base load: tooltips, the mode frame, digits and units from the
    ''' icon, and empty boxes; polling starts only when the client is connected.
    ''' </summary>
    Protected Overrides Sub LoadForm(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim lRegons As RegOnOffIcon

        MyBase.LoadForm(Nothing, Nothing)

        tlt.SetToolTip(txtStatus, "Se acceso il regolatore è attivo se spento il regolatore è disabilitato")
        tlt.SetToolTip(txtAuto, "Se acceso il regolatore è in modalità automatica altrimenti si trova in modalità manuale")
        tlt.SetToolTip(txtCompensation, "Se acceso la compensazione sta agendo sul regolatore se spento la compensazione è momentaneamente disattivata.")
        tlt.SetToolTip(picFdt, "Curva di trasferimento del regolatore")
        tlt.SetToolTip(TxtInput, "Ingresso del regolatore ossia la grandezza che viene regolata")
        tlt.SetToolTip(txtWorkSetpoint, "Setpoint a cui l'ingresso deve essere mantenuto su cui sta lavorando il regolatore." & vbCrLf & "Questo valore può essere differente dal setpoint impostato per via di una eventuale compensazione.")
        tlt.SetToolTip(lblOut1, "Comando dell'organo di regolazione gradino 1")
        tlt.SetToolTip(lblOut2, "Comando dell'organo di regolazione gradino 2")
        tlt.SetToolTip(lblOut3, "Comando dell'organo di regolazione gradino 3")
        tlt.SetToolTip(lblOut4, "Comando dell'organo di regolazione gradino 4")
        tlt.SetToolTip(txtSetpoint, "Setpoint di regolazione a cui deve essere mantenuta la grandezza da regolare")
        tlt.SetToolTip(txtDx1, "Differenziale ossia scostamento dalla soglia di aggancio della soglia di sgancio del gradino/i")
        tlt.SetToolTip(txtDx2, "Differenziale ossia scostamento dalla soglia di aggancio della soglia di sgancio del gradino 2")
        tlt.SetToolTip(txtDx3, "Differenziale ossia scostamento dalla soglia di aggancio della soglia di sgancio del gradino 3")
        tlt.SetToolTip(txtDx4, "Differenziale ossia scostamento dalla soglia di aggancio della soglia di sgancio del gradino 4")
        tlt.SetToolTip(txtXdz1, "Scostamento dal setpoint della soglia di aggancio del regolatore gradino 1")
        tlt.SetToolTip(txtXdz2, "Scostamento dal setpoint della soglia di aggancio del regolatore gradino 2")
        tlt.SetToolTip(txtXdz3, "Scostamento dal setpoint della soglia di aggancio del regolatore gradino 3")
        tlt.SetToolTip(txtXdz4, "Scostamento dal setpoint della soglia di aggancio del regolatore gradino 4")

        btnGraph.Visible = False

        lRegons = CType(IconLinked, RegOnOffIcon)

        ' The Auto/Manual frame is shown only for icons that allow changing the mode; mManual1 is
        ' still written by btnWrite_Click when it is hidden.
        fraAutoman.Visible = lRegons.ModifyAutoMan

        ' Hidden until ThreadSafeReadOutputOk sees a valid reply for a writable tag.
        btnModify.Visible = False

        legendfont = New Font("Arial", 7, FontStyle.Regular)

        TxtInput.Digits = lRegons.Digits
        txtWorkSetpoint.Digits = lRegons.Digits
        txtSetpoint.Digits = lRegons.Digits
        txtDx1.Digits = lRegons.Digits
        txtDx2.Digits = lRegons.Digits
        txtDx3.Digits = lRegons.Digits
        txtDx4.Digits = lRegons.Digits
        txtXdz1.Digits = lRegons.Digits
        txtXdz2.Digits = lRegons.Digits
        txtXdz3.Digits = lRegons.Digits
        txtXdz4.Digits = lRegons.Digits

        lblUMSetPoint.Text = lRegons.UM
        lblUMDx1.Text = lRegons.UM
        lblUMDx2.Text = lRegons.UM
        lblUMDx3.Text = lRegons.UM
        lblUMDx4.Text = lRegons.UM
        lblUMXdz1.Text = lRegons.UM
        lblUMXdz2.Text = lRegons.UM
        lblUMXdz3.Text = lRegons.UM
        lblUMXdz4.Text = lRegons.UM
        lblUMInput.Text = lRegons.UM
        lblUMWorkSetpoint.Text = lRegons.UM
        txtWorkSetpoint.Digits = lRegons.Digits
        txtSetpoint.Text = ""
        txtDx1.Text = ""
        txtDx2.Text = ""
        txtDx3.Text = ""
        txtDx4.Text = ""
        txtXdz1.Text = ""
        txtXdz2.Text = ""
        txtXdz3.Text = ""
        txtXdz4.Text = ""
        TxtInput.Text = ""
        txtWorkSetpoint.Text = ""
        ' If the client is not connected here, nothing in this form starts the timer later.
        If ClientEngine.Connected Then tmrPolling.Start()

    End Sub
    ''' <summary>
    ''' Sends the edited parameters: reads the stage manual states from button colours, checks the
    ''' setpoint against the icon range, builds the write mission for PIC or EXP, records every
    ''' changed field in ModifyString and forces a parameters re-read.
    ''' </summary>
    Protected Sub btnWrite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWrite.Click
        Dim lMexOk As Boolean = True
        Dim lRegTag As RegOnOffTag
        Dim lCtrlMode As Boolean
        Dim lRegIcon As RegOnOffIcon

        Dim lMan2 As Boolean
        Dim lMan3 As Boolean
        Dim lMan4 As Boolean
        Dim lManStatus1 As Boolean
        Dim lManStatus2 As Boolean
        Dim lManStatus3 As Boolean
        Dim lManStatus4 As Boolean
        Dim lSetpoint As Double
        Dim lLowerValue1 As Double
        Dim lLowerValue2 As Double
        Dim lLowerValue3 As Double
        Dim lLowerValue4 As Double
        Dim lMidValue1 As Double
        Dim lMidValue2 As Double
        Dim lMidValue3 As Double
        Dim lMidValue4 As Double

        lRegTag = CType(IconLinked.GetMainTag, RegOnOffTag)
        lRegIcon = CType(IconLinked, RegOnOffIcon)

        ' Only OnColor counts as on; a grey (disabled) or dark green button is written as off.
        If Me.btnManStatus1.BackColor.Equals(OnColor) Then
            lManStatus1 = True
        Else
            lManStatus1 = False
        End If
        If Me.btnManStatus2.BackColor.Equals(OnColor) Then
            lManStatus2 = True
        Else
            lManStatus2 = False
        End If
        If Me.btnManStatus3.BackColor.Equals(OnColor) Then
            lManStatus3 = True
        Else
            lManStatus3 = False
        End If
        If Me.btnManStatus4.BackColor.Equals(OnColor) Then
            lManStatus4 = True
        Else
            lManStatus4 = False
        End If

        ' mManual1 holds the edited mode (see EnableDataEntry and the two mode click handlers),
        ' also when the mode frame is hidden. Steps 2 to 4 always follow the mode of step 1.
        If mManual1 Then
            lCtrlMode = True
        Else
            lCtrlMode = False
        End If

        lMan2 = lCtrlMode
        lMan3 = lCtrlMode
        lMan4 = lCtrlMode

        ' All four stage boxes are read whatever mSteps is.
        lSetpoint = txtSetpoint.Value
        lMidValue1 = txtXdz1.Value
        lMidValue2 = txtXdz2.Value
        lMidValue3 = txtXdz3.Value
        lMidValue4 = txtXdz4.Value
        lLowerValue1 = txtDx1.Value
        lLowerValue2 = txtDx2.Value
        lLowerValue3 = txtDx3.Value
        lLowerValue4 = txtDx4.Value

        ' Only the setpoint is range-checked here, and the bounds are inclusive: with MinValue 0
        ' and MaxValue 100, 100 is accepted while 100.5 shows the error dialog and nothing is
        ' sent. The other values are left to CreateWriteParametersMission, which returns Nothing
        ' when it rejects them.
        If lSetpoint < lRegIcon.MinValue Or lSetpoint > lRegIcon.MaxValue Then
            lMexOk = False
        End If

        If lMexOk Then

            Dim lMission As WriteBufferMission

            ' PIC tags write every stage's dead zone and differential; EXP tags write the
            ' setpoint, the one differential, the mode and the manual outputs, with zeros in the
            ' unused positions.
            If TypeOf lRegIcon.GetMainTag Is PICRegOnOffTag Then
                lMission = lRegTag.CreateWriteParametersMission(lSetpoint, lCtrlMode, lManStatus1, lMidValue1, lLowerValue1, lMan2, lManStatus2, lMidValue2, lLowerValue2, lMan3, lManStatus3, lMidValue3, lLowerValue3, lMan4, lManStatus4, lMidValue4, lLowerValue4, AddressOf WriteOk, AddressOf WriteTimeout)
                If lMission IsNot Nothing Then
                    ShowMessage(StringResources.StringName(StringResources.StringNames.DataModify), StringResources.StringName(StringResources.StringNames.Writing))
                    ' ModifyString starts with the OldValue text and gets one clause for each
                    ' field whose last read value differs from the new one. For example mSetpoint
                    ' 20 and a new setpoint of 22 add " SP:" with 20, the NewValue text and 22,
                    ' each formatted with the icon's Format.
                    lRegTag.ModifyString = StringResources.StringName(StringResources.StringNames.OldValue)
                    If mSetpoint <> lSetpoint Then lRegTag.ModifyString = lRegTag.ModifyString & " SP:" & String.Format(lRegIcon.Format, mSetpoint) & " " & StringResources.StringName(StringResources.StringNames.NewValue) & " " & String.Format(lRegIcon.Format, lSetpoint)
                    If mXdz1 <> lMidValue1 Then lRegTag.ModifyString = lRegTag.ModifyString & " Xdz1:" & String.Format(lRegIcon.Format, mXdz1) & " " & StringResources.StringName(StringResources.StringNames.NewValue) & " " & String.Format(lRegIcon.Format, lMidValue1)
                    If mXdz2 <> lMidValue2 Then lRegTag.ModifyString = lRegTag.ModifyString & " Xdz2:" & String.Format(lRegIcon.Format, mXdz2) & " " & StringResources.StringName(StringResources.StringNames.NewValue) & " " & String.Format(lRegIcon.Format, lMidValue2)
                    If mXdz3 <> lMidValue3 Then lRegTag.ModifyString = lRegTag.ModifyString & " Xdz3:" & String.Format(lRegIcon.Format, mXdz3) & " " & StringResources.StringName(StringResources.StringNames.NewValue) & " " & String.Format(lRegIcon.Format, lMidValue3)
                    If mXdz4 <> lMidValue4 Then lRegTag.ModifyString = lRegTag.ModifyString & " Xdz4:" & String.Format(lRegIcon.Format, mXdz4) & " " & StringResources.StringName(StringResources.StringNames.NewValue) & " " & String.Format(lRegIcon.Format, lMidValue4)
                    If mDx1 <> lLowerValue1 Then lRegTag.ModifyString = lRegTag.ModifyString & " Dx1:" & String.Format(lRegIcon.Format, mDx1) & " " & StringResources.StringName(StringResources.StringNames.NewValue) & " " & String.Format(lRegIcon.Format, lLowerValue1)
                    If mDx2 <> lLowerValue2 Then lRegTag.ModifyString = lRegTag.ModifyString & " Dx2:" & String.Format(lRegIcon.Format, mDx2) & " " & StringResources.StringName(StringResources.StringNames.NewValue) & " " & String.Format(lRegIcon.Format, lLowerValue2)
                    If mDx3 <> lLowerValue3 Then lRegTag.ModifyString = lRegTag.ModifyString & " Dx3:" & String.Format(lRegIcon.Format, mDx3) & " " & StringResources.StringName(StringResources.StringNames.NewValue) & " " & String.Format(lRegIcon.Format, lLowerValue3)
                    If mDx4 <> lLowerValue4 Then lRegTag.ModifyString = lRegTag.ModifyString & " Dx4:" & String.Format(lRegIcon.Format, mDx4) & " " & StringResources.StringName(StringResources.StringNames.NewValue) & " " & String.Format(lRegIcon.Format, lLowerValue4)
                    If mReadManual1 <> lCtrlMode Then lRegTag.ModifyString = lRegTag.ModifyString & CStr(IIf(mReadManual1, "Man", "Auto")) & StringResources.StringName(StringResources.StringNames.NewValue) & " " & CStr(IIf(lCtrlMode, "Man", "Auto"))
                    If mManStatus1 <> lManStatus1 Then lRegTag.ModifyString = lRegTag.ModifyString & " MOut1:" & CStr(IIf(mManStatus1, "ON ", "OFF ")) & StringResources.StringName(StringResources.StringNames.NewValue) & " " & CStr(IIf(lManStatus1, "ON ", "OFF "))
                    If mManStatus2 <> lManStatus2 Then lRegTag.ModifyString = lRegTag.ModifyString & " MOut2:" & CStr(IIf(mManStatus2, "ON ", "OFF ")) & StringResources.StringName(StringResources.StringNames.NewValue) & " " & CStr(IIf(lManStatus2, "ON ", "OFF "))
                    If mManStatus3 <> lManStatus3 Then lRegTag.ModifyString = lRegTag.ModifyString & " MOut3:" & CStr(IIf(mManStatus3, "ON ", "OFF ")) & StringResources.StringName(StringResources.StringNames.NewValue) & " " & CStr(IIf(lManStatus3, "ON ", "OFF "))
                    If mManStatus4 <> lManStatus4 Then lRegTag.ModifyString = lRegTag.ModifyString & " MOut4:" & CStr(IIf(mManStatus4, "ON ", "OFF ")) & StringResources.StringName(StringResources.StringNames.NewValue) & " " & CStr(IIf(lManStatus4, "ON ", "OFF "))

                    ' Setting the parameters count to 0 makes the next View-mode tick re-read the
                    ' parameters, which refreshes the boxes and the baseline m* fields.
                    ClientEngine.SendMission(lMission)
                    mParametersCount = 0
                Else
                    Messages.ShowMessageDialog(Me, Messages.MessageNames.InvalidRegOnOffParameters)
                End If
            Else
                ' Only stage 1's differential is sent for EXP tags, matching the single Dx box
                ' shown for them.
                lMission = lRegTag.CreateWriteParametersMission(lSetpoint, lCtrlMode, lManStatus1, 0, lLowerValue1, lMan2, lManStatus2, 0, 0, lMan3, lManStatus3, 0, 0, lMan4, lManStatus4, 0, 0, AddressOf WriteOk, AddressOf WriteTimeout)
                If lMission IsNot Nothing Then
                    ShowMessage(StringResources.StringName(StringResources.StringNames.DataModify), StringResources.StringName(StringResources.StringNames.Writing))
                    lRegTag.ModifyString = StringResources.StringName(StringResources.StringNames.OldValue)
                    If mSetpoint <> lSetpoint Then lRegTag.ModifyString = lRegTag.ModifyString & " SP:" & String.Format(lRegIcon.Format, mSetpoint) & " " & StringResources.StringName(StringResources.StringNames.NewValue) & " " & String.Format(lRegIcon.Format, lSetpoint)
                    If mDx1 <> lLowerValue1 Then lRegTag.ModifyString = lRegTag.ModifyString & " Dx:" & String.Format(lRegIcon.Format, mDx1) & " " & StringResources.StringName(StringResources.StringNames.NewValue) & " " & String.Format(lRegIcon.Format, lLowerValue1)
                    If mReadManual1 <> lCtrlMode Then lRegTag.ModifyString = lRegTag.ModifyString & CStr(IIf(mReadManual1, "Man", "Auto")) & StringResources.StringName(StringResources.StringNames.NewValue) & " " & CStr(IIf(lCtrlMode, "Man", "Auto"))
                    If mManStatus1 <> lManStatus1 Then lRegTag.ModifyString = lRegTag.ModifyString & " MY1:" & CStr(IIf(mManStatus1, "ON ", "OFF ")) & StringResources.StringName(StringResources.StringNames.NewValue) & " " & CStr(IIf(lManStatus1, "ON ", "OFF "))
                    If mManStatus2 <> lManStatus2 Then lRegTag.ModifyString = lRegTag.ModifyString & " MY2:" & CStr(IIf(mManStatus2, "ON ", "OFF ")) & StringResources.StringName(StringResources.StringNames.NewValue) & " " & CStr(IIf(lManStatus2, "ON ", "OFF "))
                    If mManStatus3 <> lManStatus3 Then lRegTag.ModifyString = lRegTag.ModifyString & " MY3:" & CStr(IIf(mManStatus3, "ON ", "OFF ")) & StringResources.StringName(StringResources.StringNames.NewValue) & " " & CStr(IIf(lManStatus3, "ON ", "OFF "))
                    If mManStatus4 <> lManStatus4 Then lRegTag.ModifyString = lRegTag.ModifyString & " MY4:" & CStr(IIf(mManStatus4, "ON ", "OFF ")) & StringResources.StringName(StringResources.StringNames.NewValue) & " " & CStr(IIf(lManStatus4, "ON ", "OFF "))

                    ClientEngine.SendMission(lMission)
                    mParametersCount = 0
                Else
                    Messages.ShowMessageDialog(Me, Messages.MessageNames.InvalidRegOnOffParameters)
                End If
            End If

        Else
            Messages.ShowMessageDialog(Me, Messages.MessageNames.InvalidRegOnOffParameters)
        End If
    End Sub

    ''' <summary>
    ''' Polling scheduler: in View mode each read kind with no mission outstanding counts down one
    ''' tick and sends a new mission when its count is 0. The timer is stopped during the handler
    ''' and restarted at the end, so the interval is counted from the end of each pass.
    ''' </summary>
    Private Sub tmrPolling_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrPolling.Tick
        Dim lRegTag As RegOnOffTag

        lRegTag = CType(IconLinked.GetMainTag(), RegOnOffTag)
        tmrPolling.Stop()
        ' Outside View mode nothing is sent and no counts change, so edits in modify mode are not
        ' disturbed by replies.
        If mStatus = TypeOfStatus.View Then

            If Not mParametersReading Then
                If mParametersCount = 0 Then
                    Dim lBuffer As ReadBufferMission
                    lBuffer = lRegTag.GetParametersMission(AddressOf ReadParametersOK, AddressOf ReadParametersTimeOut)
                    ClientEngine.SendMission(lBuffer)
                    mParametersCount = Pollings.PARAMETERS
                    mParametersReading = True
                Else
                    mParametersCount -= 1
                End If
            End If

            If Not mFlagsReading Then
                If mFlagsCount = 0 Then
                    Dim lBuffer As ReadBufferMission
                    ' The flags slot sends the flags mission for PIC tags and the E mission for
                    ' EXP tags; both reply paths clear mFlagsReading.
                    If TypeOf lRegTag Is PICRegOnOffTag Then
                        lBuffer = lRegTag.GetFlagsMission(AddressOf ReadFlagsOk, AddressOf ReadFlagsTimeout)
                    Else
                        lBuffer = CType(lRegTag, EXPRegOnOffTag).GetEMission(AddressOf ReadEOk, AddressOf ReadETimeout)
                    End If
                    ClientEngine.SendMission(lBuffer)
                    mFlagsCount = Pollings.FLAGS
                    mFlagsReading = True
                Else
                    mFlagsCount -= 1
                End If
            End If

            If Not mDIReading Then
                If mDICount = 0 Then
                    Dim lBuffer As ReadBufferMission
                    lBuffer = lRegTag.GetDIMission(AddressOf ReadDIOk, AddressOf ReadDITimeout)
                    ClientEngine.SendMission(lBuffer)
                    mDICount = Pollings.DI
                    mDIReading = True
                Else
                    mDICount -= 1
                End If
            End If

            If Not mInputReading Then
                If mInputCount = 0 Then
                    Dim lBuffer As ReadBufferMission
                    lBuffer = lRegTag.GetInputMission(AddressOf ReadInputOk, AddressOf ReadInputTimeout)
                    ClientEngine.SendMission(lBuffer)
                    mInputCount = Pollings.INPUT
                    mInputReading = True
                Else
                    mInputCount -= 1
                End If
            End If

            If Not mOutputReading Then
                If mOutputCount = 0 Then
                    Dim lBuffer As ReadBufferMission = Nothing
                    ' PIC tags read all outputs at once. EXP tags read one stage per output poll
                    ' in turn: with mSteps = 3, m_ycount goes 0, 1, 2 and wraps back to 0, so each
                    ' stage is requested every third output poll.
                    If TypeOf IconLinked.GetMainTag() Is PICRegOnOffTag Then
                        lBuffer = lRegTag.GetOutputMission(AddressOf ReadOutputOk, AddressOf ReadOutputTimeout)
                    Else
                        If m_ycount = 0 Then lBuffer = CType(IconLinked.GetMainTag(), EXPRegOnOffTag).GetOutput1Mission(AddressOf ReadOutputOk, AddressOf ReadOutputTimeout)
                        If m_ycount = 1 Then lBuffer = CType(IconLinked.GetMainTag(), EXPRegOnOffTag).GetOutput2Mission(AddressOf ReadOutputOk, AddressOf ReadOutputTimeout)
                        If m_ycount = 2 Then lBuffer = CType(IconLinked.GetMainTag(), EXPRegOnOffTag).GetOutput3Mission(AddressOf ReadOutputOk, AddressOf ReadOutputTimeout)
                        If m_ycount = 3 Then lBuffer = CType(IconLinked.GetMainTag(), EXPRegOnOffTag).GetOutput4Mission(AddressOf ReadOutputOk, AddressOf ReadOutputTimeout)
                        m_ycount = m_ycount + 1
                        If m_ycount = mSteps Then m_ycount = 0
                    End If
                    ClientEngine.SendMission(lBuffer)
                    mOutputCount = Pollings.OUTPUT
                    mOutputReading = True
                Else
                    mOutputCount -= 1
                End If
            End If

            ' Correct polling exists only for EXP tags; PIC tags get compensation from the flags
            ' reply.
            If Not mCorrectReading AndAlso TypeOf lRegTag Is EXPRegOnOffTag Then
                If mCorrectCount = 0 Then
                    Dim lBuffer As ReadBufferMission
                    lBuffer = CType(lRegTag, EXPRegOnOffTag).GetCorrectMission(AddressOf ReadCorrectOk, AddressOf ReadCorrectTimeout)
                    ClientEngine.SendMission(lBuffer)
                    mCorrectCount = Pollings.CORRECT
                    mCorrectReading = True
                Else
                    mCorrectCount -= 1
                End If
            End If

        End If

        tmrPolling.Start()
    End Sub

    ''' <summary>
    ''' Handles this form's Closing: mClosing stops replies from being queued and the timer stops
    ''' further sends.
    ''' </summary>
    Private Sub UIRunTimePIDIconProperties_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        mClosing = True
        tmrPolling.Stop()
    End Sub

    Protected Overrides Sub SetToModifyMode()
        MyBase.SetToModifyMode()
    End Sub

    ''' <summary>
    ''' Unlocks every parameter box and the manual-state buttons, including those of hidden stages,
    ''' and shows the one mode button that matches mManual1.
    ''' </summary>
    Protected Overrides Sub EnableDataEntry()
        MyBase.EnableDataEntry()
        txtSetpoint.ReadOnly = False
        txtXdz1.ReadOnly = False
        txtXdz2.ReadOnly = False
        txtXdz3.ReadOnly = False
        txtXdz4.ReadOnly = False
        txtDx1.ReadOnly = False
        txtDx2.ReadOnly = False
        txtDx3.ReadOnly = False
        txtDx4.ReadOnly = False
        btnManStatus1.Enabled = True
        btnManStatus2.Enabled = True
        btnManStatus3.Enabled = True
        btnManStatus4.Enabled = True

        ' The visible mode button shows the current mode: btnManual is visible while manual is
        ' selected, and clicking it switches to automatic.
        If mManual1 Then
            btnManual.Visible = True
            btnAuto.Visible = False
        Else
            btnManual.Visible = False
            btnAuto.Visible = True
        End If
        Modifing = True
    End Sub

    ''' <summary>
    ''' Locks every box, disables the manual-state buttons, hides both mode buttons and ends
    ''' toggling in btnManStatus_Click.
    ''' </summary>
    Protected Overrides Sub DisableDataEntry()
        MyBase.DisableDataEntry()
        txtSetpoint.ReadOnly = True
        txtXdz1.ReadOnly = True
        txtXdz2.ReadOnly = True
        txtXdz3.ReadOnly = True
        txtXdz4.ReadOnly = True
        txtDx1.ReadOnly = True
        txtDx2.ReadOnly = True
        txtDx3.ReadOnly = True
        txtDx4.ReadOnly = True
        btnManStatus1.Enabled = False
        btnManStatus2.Enabled = False
        btnManStatus3.Enabled = False
        btnManStatus4.Enabled = False

        btnManual.Visible = False
        btnAuto.Visible = False

        Modifing = False
    End Sub

    ''' <summary>
    ''' Switches the edited mode to automatic; nothing is sent until btnWrite_Click.
    ''' </summary>
    Private Sub btnManual_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnManual.Click
        btnAuto.Visible = True
        btnManual.Visible = False
        mManual1 = False
    End Sub

    ''' <summary>
    ''' Inclusive check against the icon's MinValue and MaxValue, used for both the input reading
    ''' and the working setpoint.
    ''' </summary>
    Private Function IsInputRange(ByVal d As Double) As Boolean
        Dim lRegOnOffIcon As RegOnOffIcon

        lRegOnOffIcon = CType(IconLinked, RegOnOffIcon)
        If d >= lRegOnOffIcon.MinValue And d <= lRegOnOffIcon.MaxValue Then Return True
        Return False

    End Function

    ''' <summary>
    ''' In View mode the tag value is shown as the working setpoint and stored in mXp when in range,
    ''' F.S. when out of range, and blank when the source is invalid; the base update always runs
    ''' afterwards.
    ''' </summary>
    Public Overrides Sub IconUpdated(ByVal Tag As CalvoRix.Client.SystemStructure.Tag)
        Dim lInput As Double
        Dim lRegTag As RegOnOffTag

        If mStatus = TypeOfStatus.View Then

            If Not Tag.InvalidSource Then

                ' When the details panel is open its text is refreshed from the linked icon.
                If mDetailsMode Then mUIDetails.txtDetails.Text = IconLinked.Details()

                lRegTag = CType(Tag, RegOnOffTag)
                lInput = lRegTag.Value

                If IsInputRange(lInput) Then
                    txtWorkSetpoint.Value = lInput
                    mXp = lInput
                Else
                    txtWorkSetpoint.Text = "F.S."
                End If
            Else
                txtWorkSetpoint.Text = ""
            End If

        End If

        MyBase.IconUpdated(Tag)

    End Sub

    ''' <summary>
    ''' Switches the edited mode to manual; nothing is sent until btnWrite_Click.
    ''' </summary>
    Private Sub btnAuto_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAuto.Click
        btnAuto.Visible = False
        btnManual.Visible = True
        mManual1 = True
    End Sub

    ''' <summary>
    ''' Shared click handler for the four manual-state buttons: while Modifing it toggles between
    ''' OnColor and OffColor, and a grey (disabled) button becomes on. btnWrite_Click later reads
    ''' these colours.
    ''' </summary>
    Private Sub btnManStatus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnManStatus1.Click, btnManStatus2.Click, btnManStatus3.Click, btnManStatus4.Click
        Dim lIconLinked As RegOnOffIcon
        Dim lManStatusButton As Button

        If Modifing Then
            lIconLinked = CType(IconLinked, RegOnOffIcon)
            lManStatusButton = CType(sender, Button)
            If lManStatusButton.BackColor.Equals(OnColor) Then
                lManStatusButton.BackColor = OffColor
            ElseIf lManStatusButton.BackColor.Equals(OffColor) Then
                lManStatusButton.BackColor = OnColor
            ElseIf lManStatusButton.BackColor.Equals(DisableColor) Then
                lManStatusButton.BackColor = OnColor
            End If
        End If
    End Sub

    ''' <summary>
    ''' Enable-status LED, with ABILITATO shown when on and DISABILITATO when off.
    ''' </summary>
    Private Sub SetStatus(ByVal ledStatus As Status)
        SetDescriptionLED(ledStatus, txtStatus, "ABILITATO", "DISABILITATO")
    End Sub

    ''' <summary>
    ''' Mode LED: on means automatic and off means manual.
    ''' </summary>
    Private Sub SetAuto(ByVal ledStatus As Status)
        SetDescriptionLED(ledStatus, txtAuto, "AUTOMATICO", "MANUALE")
    End Sub
    ''' <summary>
    ''' Compensation LED, showing whether compensation is acting.
    ''' </summary>
    Private Sub SetCompensation(ByVal ledStatus As Status)
        SetDescriptionLED(ledStatus, txtCompensation, "COMPENSAZIONE", "NON COMPENSATO")
    End Sub

    ''' <summary>
    ''' STATUS_DISABLE changes only the background and clears the text, leaving ForeColor as the
    ''' last on or off state set it.
    ''' </summary>
    Private Sub SetDescriptionLED(ByVal ledStatus As Status, ByVal txt As Label, ByVal ontext As String, ByVal offtext As String)
        Select Case ledStatus
            Case Status.STATUS_DISABLE
                txt.BackColor = DisableColor
                txt.Text = ""
            Case Status.STATUS_OFF
                txt.BackColor = OffColor
                txt.ForeColor = Color.White
                txt.Text = offtext
            Case Status.STATUS_ON
                txt.BackColor = OnColor
                txt.ForeColor = Color.Black
                txt.Text = ontext
        End Select
    End Sub

    ''' <summary>
    ''' Always reports False, whatever control has the input focus.
    ''' </summary>
    Public Overrides ReadOnly Property Focused() As Boolean
        Get
            Return (False)
        End Get
    End Property


    ''' <summary>
    ''' Draws the transfer function of the stages: stage k switches on below the set point less its
    ''' dead zone Xdz and off again a differential Dx higher, one level per stage; the input read in red.
    ''' </summary>
    Private Sub picfdt_Paint(ByVal sender As Object, ByVal e As PaintEventArgs)
        ' Nothing is drawn until a valid parameters read has set mDraw and RegOnOffType has set at
        ' least one stage.
        If Not mDraw OrElse mSteps < 1 Then Exit Sub
        ' Index k selects the stage in both arrays, so stage 1 is element 0.
        Dim Xdz As Double() = {mXdz1, mXdz2, mXdz3, mXdz4}, Dx As Double() = {mDx1, mDx2, mDx3, mDx4}
        ' Span is the widest dead zone plus differential among the visible stages, never less than
        ' 1, so the scale cannot collapse when all values are 0.
        Dim Span As Double = 1
        For k As Integer = 0 To mSteps - 1
            Span = Math.Max(Span, Math.Abs(Xdz(k)) + Math.Abs(Dx(k)))
        Next
        ' Width and height less one so that coordinates w and h fall on the last visible pixel.
        Dim w As Single = picFdt.Width - 1, h As Single = picFdt.Height - 1
        ' Maps a value so that mSetpoint - 2*Span lands at 0 and mSetpoint + Span at w. For
        ' example with setpoint 20, Xdz 1, Dx 2 (Span 3) and w 300, X(v) = (v - 14) / 9 * 300, so
        ' the setpoint falls at 200. The local X hides the field of the same name inside this
        ' method.
        Dim X As Func(Of Double, Single) = Function(v) CSng((v - mSetpoint + 2 * Span) / (3 * Span) * w)
        ' Grey vertical reference line at the setpoint.
        e.Graphics.DrawLine(Pens.Gray, X(mSetpoint), 0, X(mSetpoint), h)
        For k As Integer = 0 To mSteps - 1
            ' Stages are stacked in equal bands from the bottom: with mSteps = 2 and h = 100,
            ' stage 1 sits at 66.7 and stage 2 at 33.3. In the example, OnAt = 20 - 1 - 2 = 17
            ' maps to x = 100 and OffAt = 19 maps to x = 166.7.
            Dim Level As Single = h - (k + 1) * h / (mSteps + 1), OnAt As Double = mSetpoint - Xdz(k) - Dx(k), OffAt As Double = mSetpoint - Xdz(k)
            ' The stage is drawn at its level from the left edge up to OffAt, dropped to the
            ' baseline there and carried along the baseline to the right edge.
            e.Graphics.DrawLines(Pens.Blue, New PointF() {New PointF(0, Level), New PointF(X(OffAt), Level), New PointF(X(OffAt), h), New PointF(w, h)})
            ' A vertical line at OnAt closes the hysteresis loop between the two thresholds.
            e.Graphics.DrawLine(Pens.Blue, X(OnAt), Level, X(OnAt), h)
        Next
        ' The measured input is drawn in red only when the last input read was valid and in range.
        If mDrawInput Then e.Graphics.DrawLine(Pens.Red, X(mInput), 0, X(mInput), h)
    End Sub

End Class
End Namespace
