' Runs the runtime properties window of a PID controller icon. A timer polls the controller's tag
' through ClientEngine, turns each returned buffer into field values, status labels and the curve
' drawn in pic, and lets the user write new parameters and an auto/manual choice. Each read is a
' mission with an OK and a timeout callback that arrive off the UI thread. Each callback checks
' mClosing and posts a ThreadSafe delegate with BeginInvoke; that handler updates the controls and
' clears its "reading" flag, so the timer may send that read again. Whether the main tag is an
' EXPPIDTag decides which missions are sent and which parse methods run.
Imports CalvoRix.Client.Network
Imports CalvoRix.Client.SystemStructure
Imports CalvoRix.Common.Network
Imports CalvoRix.Common.Resources

Namespace Client.UserInterfaces
Public Class UIRunTimePIDIconProperties
    Inherits UIRunTimeIconProperties

    ''' <summary>
    ''' Each delegate is what BeginInvoke receives, so the matching ThreadSafe handler runs on the
    ''' form's thread with the mission as its single argument; one exists per callback so none is
    ''' allocated per reply.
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
    Private RunThreadSafeWriteParametersOk As New ThreadSafe(AddressOf ThreadSafeWriteParametersOk)
    Private RunThreadSafeReadETimeout As New ThreadSafe(AddressOf ThreadSafeReadETimeout)
    Private RunThreadSafeReadEOK As New ThreadSafe(AddressOf ThreadSafeReadEOk)
    Private RunThreadSafeReadCorrectTimeout As New ThreadSafe(AddressOf ThreadSafeReadCorrectTimeout)
    Private RunThreadSafeReadCorrectOK As New ThreadSafe(AddressOf ThreadSafeReadCorrectOk)

    ''' <summary>
    ''' Last output read; pic_Paint draws it as a green horizontal line when mDrawOutput is True.
    ''' </summary>
    Private mOutput As Double     'Valore dell'uscita
    ''' <summary>
    ''' Filled from the tag's Integral in IconUpdated along with mSetPoint.
    ''' </summary>
    Private mIntegral As Long        'Valore dell'integrale
    ''' <summary>
    ''' Set from the digital input read; True draws the curve falling from MaxOut to MinOut as the
    ''' input rises, False draws it rising.
    ''' </summary>
    Private mDirect As Boolean = True
    ''' <summary>
    ''' True after a successful digital input read, False after a failed or timed out one.
    ''' </summary>
    Private mActionRead As Boolean = False  'Valore di Auto/Man ritornato dal server di connessione
    ''' <summary>
    ''' Gates the green output line in pic_Paint; cleared on invalid or timed out output reads.
    ''' </summary>
    Private mDrawOutput As Boolean = False  'Indica se non ci sono problemi di comunicazione
    ''' <summary>
    ''' Gates the red input line in pic_Paint; False also when the input is outside the icon's
    ''' range.
    ''' </summary>
    Private mDrawInput As Boolean = False
    ''' <summary>
    ''' Auto/manual choice shared by the flags read, the btnAuto/btnManual toggles, EnableDataEntry
    ''' and the write path (IsOff for EXPPIDTag, the follow-up auto/man mission for PICPIDTag).
    ''' </summary>
    Private mManual As Boolean
    Private mInput As Double
    'Parameters stuff
    Private mBp As Double
    ''' <summary>
    ''' mBp through mMaxOut cache the last valid parameter read; btnWrite_Click uses them as the
    ''' "old" values in ModifyString and pic_Paint uses Bp and the output limits.
    ''' </summary>
    Private mTi As Double
    Private mTn As Double
    Private mTd As Double
    Private mManualValue As Double
    Private mWindup As Double
    ''' <summary>
    ''' Centre of the curve; set from the tag value in IconUpdated, not from the parameter read.
    ''' </summary>
    Private mSetPoint As Double
    Private mMinOut As Double
    Private mMaxOut As Double
    ''' <summary>
    ''' True only after a valid parameter read, so pic_Paint draws nothing until the limits and Bp
    ''' are known.
    ''' </summary>
    Private mDraw As Boolean = False
    'Flag is true when the close command is arrived
    Private mClosing As Boolean = False
    'Flag is True when the polling of Input is active
    Private mInputReading As Boolean = False
    'Input polling time
    Private mInputCount As Integer = 0
    'Flag is True when the polling of output is active
    Private mOutputReading As Boolean = False
    'Output polling time
    Private mOutputCount As Integer = 1
    'Flag is True when the polling of parameters is active
    Private mParametersReading As Boolean = False
    'Parameters polling time
    Private mParametersCount As Integer = 2
    'Flag is True when the polling of flags is active
    Private mFlagsReading As Boolean = False
    'Flag is True when read E is active
    Private mEReading As Boolean = False
    'Flag is True when read Correct is active
    Private mCorrectReading As Boolean = False
    'Flags polling time
    Private mFlagsCount As Integer = 4
    'Flag is True when the polling of digital inputs is active
    Private mDIReading As Boolean = False
    'Digital inputs polling time
    Private mDICount As Integer = 3
    'Correct polling time
    Private mCorrectCount As Integer = 5


    'Font Object
    Private mFont As New Font("Arial", 8)
    'StringFormat Object
    Private mFormat As New StringFormat()
    'Colore ON dello stato
    Private OnColor As Color = Color.FromArgb(0, 200, 0)
    'Colore OFF dello stato
    Private OffColor As Color = Color.FromArgb(0, 50, 0)
    'Colore disabilitato dello stato
    Private DisableColor As Color = Color.Gray

    ''' <summary>
    ''' Three states of a status label: grey and blank, lit with its "on" text, or dark with its
    ''' "off" text.
    ''' </summary>
    Private Enum Status
        STATUS_DISABLE
        STATUS_ON
        STATUS_OFF
    End Enum

    'status of polling
    Private Enum Pollings
        ''' <summary>
        ''' Reload values for the countdown counters, in timer ticks; duplicate values are allowed
        ''' in a VB enum, so several names share 10 or 2.
        ''' </summary>
        PARAMETERS = 10
        FLAGS = 10
        INPUT = 2
        OUTPUT = 2
        DI = 10
        CORRECT = 10
    End Enum

    ''' <summary>
    ''' Besides the base setup, hooks pic.Paint here so the curve is redrawn whenever pic is
    ''' invalidated.
    ''' </summary>
    Public Sub New()
        MyBase.New()


        'Initialize all components
        Me.InitializeComponent()
        'HELP Setup
        Hlp.SetHelpKeyword(Me, "Icona Regolatore")
        ' The form and pic share one help keyword, opened through the keyword index.
        Hlp.SetHelpNavigator(Me, HelpNavigator.KeywordIndex)
        Hlp.SetHelpKeyword(Me.pic, "Icona Regolatore")
        Hlp.SetHelpNavigator(Me.pic, HelpNavigator.KeywordIndex)
        'Help End
        AddHandler pic.Paint, AddressOf pic_Paint
    End Sub

#Region " Thread from reading polling "


    'Regola il rendering dopo che è stata chiamata la funzione di lettura
    'dei parameters
    Private Sub ReadParametersOK(ByVal Mission As ClientMission)
        ' Once Closing has run, no handler is posted, so no update reaches controls of a form that
        ' is going away and BeginInvoke is not called on a destroyed handle; the same check guards
        ' every callback in this region.
        If mClosing Then Return
        Me.BeginInvoke(RunThreadSafeReadParametersOK, New Object() {Mission})
    End Sub
    'Regola il rendering se non si riescono a leggere i parameters
    Private Sub ReadParametersTimeOut(ByVal Mission As ClientMission)
        If mClosing Then Return
        Me.BeginInvoke(RunThreadSafeReadParametersTimeout, New Object() {Mission})
    End Sub
    'Regola il rendering dopo che è stata chiamata la funzione di lettura
    'dei flags
    Private Sub ReadFlagsOk(ByVal Mission As ClientMission)
        If mClosing Then Return
        Me.BeginInvoke(RunThreadSafeReadFlagsOK, New Object() {Mission})
    End Sub
    'Regola il rendering se non si riescono a leggere i flags
    Private Sub ReadFlagsTimeout(ByVal Mission As ClientMission)
        If mClosing Then Return
        Me.BeginInvoke(RunThreadSafeReadFlagsTimeout, New Object() {Mission})
    End Sub
    ''' <summary>
    ''' Used instead of the flags read when the tag is an EXPPIDTag.
    ''' </summary>
    Private Sub ReadEOk(ByVal Mission As ClientMission)
        If mClosing Then Return
        Me.BeginInvoke(RunThreadSafeReadEOK, New Object() {Mission})
    End Sub
    'Regola il rendering se non si riesce a leggere lo stato E
    Private Sub ReadETimeout(ByVal Mission As ClientMission)
        If mClosing Then Return
        Me.BeginInvoke(RunThreadSafeReadETimeout, New Object() {Mission})
    End Sub
    ''' <summary>
    ''' Correction replies come only for EXPPIDTag tags; the tick sends that read for no other type.
    ''' </summary>
    Private Sub ReadCorrectOk(ByVal Mission As ClientMission)
        If mClosing Then Return
        Me.BeginInvoke(RunThreadSafeReadCorrectOK, New Object() {Mission})
    End Sub
    'Regola il rendering se non si riesce a leggere la correzione
    Private Sub ReadCorrectTimeout(ByVal Mission As ClientMission)
        If mClosing Then Return
        Me.BeginInvoke(RunThreadSafeReadCorrectTimeout, New Object() {Mission})
    End Sub

    'Regola il rendering dopo che è stata chiamata la funzione di lettura
    'delle digital inputs
    Private Sub ReadDIOk(ByVal Mission As ClientMission)
        If mClosing Then Return
        Me.BeginInvoke(RunThreadSafeReadDIOK, New Object() {Mission})
    End Sub
    'Regola il rendering se non si riescono a leggere i digital inputs
    Private Sub ReadDITimeout(ByVal Mission As ClientMission)
        If mClosing Then Return
        Me.BeginInvoke(RunThreadSafeReadDITimeout, New Object() {Mission})
    End Sub

    Private Sub ReadInputOk(ByVal Mission As ClientMission)
        If mClosing Then Return
        Me.BeginInvoke(RunThreadSafeReadInputOK, New Object() {Mission})
    End Sub
    'Cosa fare in caso di TimeOut
    Private Sub ReadInputTimeout(ByVal Mission As ClientMission)
        If mClosing Then Return
        Me.BeginInvoke(RunThreadSafeReadInputTimeout, New Object() {Mission})
    End Sub


    'Cosa fare in caso di TimeOut
    Private Sub ReadOutputTimeout(ByVal Mission As ClientMission)
        If mClosing Then Return
        Me.BeginInvoke(RunThreadSafeReadOutputTimeout, New Object() {Mission})
    End Sub

    Private Sub ReadOutputOk(ByVal Mission As ClientMission)
        If mClosing Then Return
        Me.BeginInvoke(RunThreadSafeReadOutputOK, New Object() {Mission})
    End Sub

#End Region

#Region "Thread Safe Functions "

    'Thread safe invokation
    Private Sub ThreadSafeReadParametersTimeout(ByVal Mission As ClientMission)
        ' The flag is cleared before the Modify check so polling resumes; in Modify mode the
        ' fields are left alone so the user's edits survive a timeout.
        mParametersReading = False
        If mStatus = TypeOfStatus.Modify Then Return
        txtSetpoint.Text = ""
        txtBp.Text = ""
        txtTi.Text = ""
        txtTd.Text = ""
        txtWindUp.Text = ""
        txtMinOutput.Text = ""
        txtMaxOutput.Text = ""
        lblManualValue.Text = ""
        trkManualValue.Value = 0
        ' The auto label is blanked only for EXPPIDTag, whose auto state comes from this parameter
        ' buffer; other tags get it from the flags read.
        Dim Tag As PIDTag = CType(IconLinked.GetMainTag, PIDTag)
        If TypeOf Tag Is EXPPIDTag Then
            SetAuto(Status.STATUS_DISABLE)
        End If
    End Sub
    Private Sub ThreadSafeReadParametersOk(ByVal Mission As ClientMission)
        ' In Modify mode the reply is dropped so values being edited are not overwritten, but the
        ' flag is still cleared so polling can go on.
        If IconLinked Is Nothing Then Return
        If mStatus = TypeOfStatus.Modify Then
            mParametersReading = False
            Return
        End If
        Dim Tag As PIDTag = CType(IconLinked.GetMainTag, PIDTag)
        Dim BP, MaxOutput, MinOutput, ManualValue, Windup, Td, Ti, SetPoint As Double
        Dim IsOff As Boolean
        Dim Tn As Integer
        ' EXPPIDTag buffers go through ParseParametersBuffer2, which also returns IsOff and drives
        ' the auto label; other tags use ParseParametersBuffer and leave IsOff False.
        If Not Mission.Invalid Then
            If TypeOf Tag Is EXPPIDTag Then
                CType(Tag, EXPPIDTag).ParseParametersBuffer2(CType(Mission, ReadBufferMission).Buffer, SetPoint, BP, Ti, Td, Windup, MinOutput, MaxOutput, Tn, ManualValue, IsOff)
                If IsOff Then
                    SetAuto(Status.STATUS_OFF)
                Else
                    SetAuto(Status.STATUS_ON)
                End If
            Else
                Tag.ParseParametersBuffer(CType(Mission, ReadBufferMission).Buffer, SetPoint, BP, Ti, Td, Windup, MinOutput, MaxOutput, Tn, ManualValue)
            End If
            txtSetpoint.Value = SetPoint
            ' A Bp outside the icon's Min/MaxValue shows "F.S." but is still cached in mBp below.
            If IsInputRange(BP) Then
                txtBp.Value = BP
            Else
                txtBp.Text = "F.S."
            End If
            txtTi.Value = Ti
            txtTd.Value = Td
            ' Int drops the fraction, so a windup of 37.9 shows as 37.
            txtWindUp.Value = Int(Windup)
            txtMinOutput.Value = Int(MinOutput)
            txtMaxOutput.Value = Int(MaxOutput)
            ' Setting Value from code does not raise Scroll, so the handler is called directly to
            ' refresh the percent label.
            trkManualValue.Value = CInt(ManualValue)
            trkManualValue_Scroll(trkManualValue, Nothing)
            ' Tn is used as a list index, so its value must fall within txtTn's items.
            txtTn.SelectedIndex = Tn
            mBp = BP
            mMinOut = MinOutput
            mMaxOut = MaxOutput
            mManualValue = ManualValue
            mWindup = Windup
            mTd = Td
            mTn = Tn
            mTi = Ti
            mDraw = True
        Else
            txtSetpoint.Text = ""
            txtBp.Text = ""
            txtTi.Text = ""
            txtTd.Text = ""
            txtWindUp.Text = ""
            txtMinOutput.Text = ""
            txtMaxOutput.Text = ""
            lblManualValue.Text = ""
            mDraw = False
        End If
        ' Redraws the curve with the new Bp and limits, or clears it when mDraw became False.
        pic.Invalidate()
        mParametersReading = False
    End Sub

    Private Sub ThreadSafeReadFlagsOk(ByVal Mission As ClientMission)
        If IconLinked Is Nothing Then Return
        ' Reached for tags that are not EXPPIDTag, since the tick sends a flags mission for those
        ' alone.
        Dim Tag As PIDTag = CType(IconLinked.GetMainTag, PICPIDTag)
        Dim Compensating, Out, InAuto As Boolean
        If Not Mission.Invalid Then
            Tag.ParseFlagsBuffer(CType(Mission, ReadBufferMission).Buffer, Out, Compensating, InAuto)
            If Out Then
                SetStatus(Status.STATUS_ON)
            Else
                SetStatus(Status.STATUS_OFF)
            End If
            ' The compensation label is touched only when the tag has compensation; PIDType hides
            ' it otherwise.
            If Tag.Compensation Then
                If Compensating Then
                    SetCompensation(Status.STATUS_ON)
                Else
                    SetCompensation(Status.STATUS_OFF)
                End If
            End If
            ' A True InAuto flag shows the auto label in its "off" state (MANUALE) and sets
            ' mManual, which then chooses the button EnableDataEntry shows and the auto/man write
            ' after a parameter write.
            If InAuto Then
                SetAuto(Status.STATUS_OFF)
                mManual = True
            Else
                mManual = False
                SetAuto(Status.STATUS_ON)
            End If
        Else
            SetStatus(Status.STATUS_DISABLE)
            SetCompensation(Status.STATUS_DISABLE)
            SetAuto(Status.STATUS_DISABLE)
        End If
        mFlagsReading = False
    End Sub
    Private Sub ThreadSafeReadEOk(ByVal Mission As ClientMission)
        If IconLinked Is Nothing Then Return
        Dim Tag As EXPPIDTag = CType(IconLinked.GetMainTag, EXPPIDTag)
        Dim Out As Boolean
        If Not Mission.Invalid Then
            Tag.ParseEBuffer(CType(Mission, ReadBufferMission).Buffer, Out)
            If Out Then
                SetStatus(Status.STATUS_ON)
            Else
                SetStatus(Status.STATUS_OFF)
            End If
        Else
            SetStatus(Status.STATUS_DISABLE)
        End If
        mEReading = False
        ' For an EXPPIDTag the tick tracks the pending E read through mFlagsReading, so both flags
        ' are cleared for the next read to be sent.
        mFlagsReading = False
    End Sub
    Private Sub ThreadSafeReadCorrectOk(ByVal Mission As ClientMission)
        If IconLinked Is Nothing Then Return
        Dim Tag As EXPPIDTag = CType(IconLinked.GetMainTag, EXPPIDTag)
        Dim Compensating As Boolean
        If Not Mission.Invalid Then
            Tag.ParseCorrectBuffer(CType(Mission, ReadBufferMission).Buffer, Compensating)
            If Tag.Compensation Then
                If Compensating Then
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
    ''' SetStatus, SetAuto and SetCompensation differ only in target label and texts.
    ''' </summary>
    Private Sub SetStatus(ByVal newStatus As Status)
        SetDescriptionLED(newStatus, txtStatus, "ABILITATO", "DISABILITATO")
    End Sub
    Private Sub SetAuto(ByVal newStatus As Status)
        SetDescriptionLED(newStatus, txtAuto, "AUTOMATICO", "MANUALE")
    End Sub
    Private Sub SetCompensation(ByVal newStatus As Status)
        SetDescriptionLED(newStatus, txtCompensation, "COMPENSAZIONE", "NON COMPENSATO")
    End Sub
    ''' <summary>
    ''' Example: SetAuto(STATUS_OFF) gives txtAuto a dark green background and white "MANUALE";
    ''' STATUS_DISABLE turns it grey with empty text and leaves the fore color as it was.
    ''' </summary>
    Private Sub SetDescriptionLED(ByVal newStatus As Status, ByVal txt As Label, ByVal ontext As String, ByVal offtext As String)
        Select Case newStatus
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
    ''' A flags timeout turns all three labels grey, the same as an invalid reply.
    ''' </summary>
    Private Sub ThreadSafeReadFlagsTimeout(ByVal Mission As ClientMission)
        SetStatus(Status.STATUS_DISABLE)
        SetCompensation(Status.STATUS_DISABLE)
        SetAuto(Status.STATUS_DISABLE)
        mFlagsReading = False
    End Sub
    Private Sub ThreadSafeReadETimeout(ByVal Mission As ClientMission)
        SetStatus(Status.STATUS_DISABLE)
        mEReading = False
        mFlagsReading = False
    End Sub
    Private Sub ThreadSafeReadCorrectTimeout(ByVal Mission As ClientMission)
        SetCompensation(Status.STATUS_DISABLE)
        mCorrectReading = False
    End Sub
    ''' <summary>
    ''' mDirect keeps its last value, so the curve keeps the last known direction.
    ''' </summary>
    Private Sub ThreadSafeReadDITimeout(ByVal Mission As ClientMission)
        mDIReading = False
        mActionRead = False
    End Sub
    Private Sub ThreadSafeReadDIOk(ByVal Mission As ClientMission)
        If IconLinked Is Nothing Then Return
        Dim Tag As PIDTag = CType(IconLinked.GetMainTag, PIDTag)
        Dim Act As Boolean
        If Not Mission.Invalid Then
            Tag.ParseDIBuffer(CType(Mission, ReadBufferMission).Buffer, Act)
            ' Changes the slope of the curve at the next paint; no Invalidate happens here.
            mDirect = Act
            mActionRead = True
        Else
            mActionRead = False
        End If
        mDIReading = False
    End Sub
    Private Sub ThreadSafeReadInputTimeout(ByVal Mission As ClientMission)
        TxtInput.Text = ""
        mInputReading = False
        mDrawInput = False
    End Sub
    Private Sub ThreadSafeReadInputOk(ByVal Mission As ClientMission)
        If IconLinked Is Nothing Then Return
        Dim Tag As PIDTag = CType(IconLinked.GetMainTag, PIDTag)
        Dim NewInput As Double
        Dim PidIconLinked As PIDIcon = CType(IconLinked, PIDIcon)
        If Not Mission.Invalid Then
            Tag.ParseInputBuffer(CType(Mission, ReadBufferMission).Buffer, NewInput)
            ' An input outside the icon's range is stored as Double.MaxValue and shows "F.S.", and
            ' no red line is drawn.
            If IsInputRange(NewInput) Then
                mInput = NewInput
                TxtInput.Value = NewInput
                mDrawInput = True
            Else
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


    'Thread safe invokation
    Private Sub ThreadSafeReadOutputOk(ByVal Mission As ClientMission)
        If IconLinked Is Nothing Then Return
        Dim Tag As PIDTag = CType(IconLinked.GetMainTag, PIDTag)
        Dim NewOutput As Double
        If Not Mission.Invalid Then
            Tag.ParseOutputBuffer(CType(Mission, ReadBufferMission).Buffer, NewOutput)
            txtOutput.Value = NewOutput
            mOutput = NewOutput
            mDrawOutput = True
            ' btnModify appears only after a valid output read on a writable tag; LoadForm hides
            ' it at start.
            If Tag.WriteTag Then
                btnModify.Visible = True
            End If
        Else
            txtOutput.Text = ""
            mDrawOutput = False
        End If
        mOutputReading = False
    End Sub


    Private Sub ThreadSafeReadOutputTimeout(ByVal Mission As ClientMission)
        mOutputReading = False
        ' In Modify mode the output field is left as is.
        If mStatus = TypeOfStatus.Modify Then Return
        txtOutput.Text = ""
        mDrawOutput = False
        mOutputReading = False
    End Sub


#End Region

#Region " Programmer defined Functions "

    ''' <summary>
    ''' Casts IconLinked, so it must be set after the linked icon. Controls are hidden in three
    ''' passes: Tn for EXPPIDTag, then by type, then all tuning fields when ParametersSimplified is
    ''' set.
    ''' </summary>
    Public WriteOnly Property PIDType() As PIDTag.PIDType
        Set(ByVal Value As PIDTag.PIDType)
            Dim Pidic As PIDIcon = CType(IconLinked, PIDIcon)
            'Dai peso ai componenti in funzione del tipo di regolatore
            Dim Tag As PIDTag = CType(Pidic.GetMainTag, PIDTag)
            If TypeOf Tag Is EXPPIDTag Then
                Me.lblTn.Visible = False
                Me.txtTn.Visible = False
            End If
            Select Case Value
                ' P type hides Ti, Td, windup and Tn with their labels and units.
                Case PIDTag.PIDType.P
                    Me.txtTi.Visible = False
                    Me.txtWindUp.Visible = False
                    Me.txtTd.Visible = False
                    Me.lblTi.Visible = False
                    Me.lblWindUp.Visible = False
                    Me.lblTd.Visible = False
                    Me.lblUMTi.Visible = False
                    Me.lblUMWindUp.Visible = False
                    Me.lblUMTd.Visible = False
                    Me.lblTn.Visible = False
                    Me.txtTn.Visible = False
                Case PIDTag.PIDType.PD
                    Me.txtTi.Visible = False
                    Me.txtWindUp.Visible = False
                    Me.lblTi.Visible = False
                    Me.lblWindUp.Visible = False
                    Me.lblUMTi.Visible = False
                    Me.lblUMWindUp.Visible = False
                    ' PD moves the Td row into the empty Ti slot so no gap is left in the layout.
                    Me.lblTd.Location = Me.lblTi.Location
                    Me.txtTd.Location = Me.txtTi.Location
                    Me.lblUMTd.Location = Me.lblUMTi.Location
                Case PIDTag.PIDType.PI
                    Me.txtTd.Visible = False
                    Me.lblTd.Visible = False
                    Me.lblUMTd.Visible = False
                    Me.lblTn.Visible = False
                    Me.txtTn.Visible = False
            End Select
            ' Simplified parameters leave setpoint, output limits and manual value visible.
            If Pidic.ParametersSimplified Then
                Me.txtBp.Visible = False
                Me.txtTi.Visible = False
                Me.txtTn.Visible = False
                Me.txtTd.Visible = False
                Me.txtWindUp.Visible = False
                Me.lblBp.Visible = False
                Me.lblTi.Visible = False
                Me.lblWindUp.Visible = False
                Me.lblTd.Visible = False
                Me.lblTn.Visible = False
                Me.lblUMBP.Visible = False
                Me.lblUMTi.Visible = False
                Me.lblUMWindUp.Visible = False
                Me.lblUMTd.Visible = False
            End If
            Dim Val As Boolean = Tag.Compensation
            ' The compensation label is shown only for tags that have compensation.
            Me.txtCompensation.Visible = Val
        End Set
    End Property

#End Region

#Region " Form Loading "

    ''' <summary>
    ''' Calls the base with Nothing arguments, then fills tooltips and clears every field so no old
    ''' values show before the first poll replies.
    ''' </summary>
    Protected Overloads Overrides Sub LoadForm(ByVal sender As Object, ByVal e As EventArgs)
        MyBase.LoadForm(Nothing, Nothing)
        'Impostazioni dei tooltip
        tlt.SetToolTip(Me.txtStatus, "Se acceso il regolatore è attivo se spento il regolatore è disabilitato")
        tlt.SetToolTip(Me.txtAuto, "Se acceso il regolatore è in modalità automatica altrimenti si trova in modalità manuale")
        tlt.SetToolTip(Me.txtCompensation, "Se acceso la compensazione sta agendo sul regolatore se spento la compensazione è momentaneamente disattivata.")
        tlt.SetToolTip(Me.pic, "Curva di trasferimento della parte proporzionale del regolatore")
        tlt.SetToolTip(Me.TxtInput, "Ingresso del regolatore ossia la grandezza che viene regolata")
        tlt.SetToolTip(Me.txtWorkSetpoint, "Setpoint a cui l'ingresso deve essere mantenuto su cui sta lavorando il regolatore." & Chr(13) & Chr(10) & "Questo valore può essere differente dal setpoint impostato per via di una eventuale compensazione.")
        tlt.SetToolTip(Me.txtOutput, "Comando all'organo di regolazione")
        tlt.SetToolTip(Me.txtSetpoint, "Setpoint di regolazione a cui deve essere mantenuta la grandezza da regolare")
        tlt.SetToolTip(Me.txtBp, "Banda proporzionale di regolazione")
        tlt.SetToolTip(Me.txtTi, "Tempo integrale di regolazione, un valore elevato determina un effetto integrale piccolo.")
        tlt.SetToolTip(Me.txtTd, "Tempo derivativo di regolazione, un valore elevato determina un effetto derivativo elevato.")
        tlt.SetToolTip(Me.txtTn, "Loops in cui viene valutata la derivata da parte del regolatore")
        tlt.SetToolTip(Me.txtWindUp, "Range di intervento dell'azione integrale, è espresso in percentuale della banda proporzionale.")
        tlt.SetToolTip(Me.txtMinOutput, "Escursione minima che si vuole far fare all'organo di regolazione")
        tlt.SetToolTip(Me.txtMaxOutput, "Escursione massima che si vuole far fare all'organo di regolazione")
        'Pick up the real digital object data information
        Dim Pid As PIDIcon = CType(IconLinked, PIDIcon)
        ' The auto/manual frame is shown only when the icon allows changing it.
        Me.fraAutoman.Visible = Pid.ModifyAutoMan
        Me.txtTn.SelectedIndex = 0
        'nasconde btnModify nel caso in cui lo stato sia stato modificato prima 
        Me.btnModify.Visible = False
        ' Digits and unit come from the icon, so input, setpoints and Bp show the same precision
        ' and unit.
        Me.TxtInput.Digits = Pid.Digits
        Me.txtWorkSetpoint.Digits = Pid.Digits
        Me.txtSetpoint.Digits = Pid.Digits
        Me.txtBp.Digits = Pid.Digits
        Me.lblUMSetPoint.Text = Pid.UM
        Me.lblUMBP.Text = Pid.UM
        Me.lblUMInput.Text = Pid.UM
        Me.lblUMWorkSetpoint.Text = Pid.UM
        Me.txtWorkSetpoint.Digits = Pid.Digits
        Me.txtSetpoint.Text = ""
        Me.txtBp.Text = ""
        Me.txtTi.Text = ""
        Me.txtTd.Text = ""
        Me.txtWindUp.Text = ""
        Me.txtOutput.Text = ""
        Me.txtMinOutput.Text = ""
        Me.txtMaxOutput.Text = ""
        Me.lblManualValue.Text = ""
        Me.trkManualValue.Value = 0
        Me.TxtInput.Text = ""
        Me.txtWorkSetpoint.Text = ""
        ' Polling starts only when connected; if not, the fields stay blank.
        If ClientEngine.Connected Then
            tmrPolling.Start()
        End If
    End Sub

#End Region

#Region " Data Modifying "
    ''' <summary>
    ''' Reads every field, checks ranges and, if all pass, sends one write mission for the whole
    ''' parameter set.
    ''' </summary>
    Protected Sub btnWrite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWrite.Click
        Dim NewSetPoint, NewBP, NewTi, NewTd, NewWindup, NewMinOutput, NewMaxOutput, NewManualValue As Double
        Dim Valid As Boolean = True
        ' Tn is the selected index in txtTn, not a typed value.
        Dim NewTn As Double

        'Leggo  i miei parameterss
        'Setpoint
        NewSetPoint = txtSetpoint.Value
        'Bp
        NewBP = txtBp.Value
        'Integral time
        NewTi = txtTi.Value
        'Derivative time
        NewTd = txtTd.Value
        'Windup
        NewWindup = txtWindUp.Value
        'MinOutput
        NewMinOutput = txtMinOutput.Value
        'MaxOutput
        NewMaxOutput = txtMaxOutput.Value
        'ManualValue
        NewManualValue = trkManualValue.Value
        'Read Tn Value
        NewTn = txtTn.SelectedIndex
        Dim PID As PIDTag = CType(IconLinked.GetMainTag, PIDTag)
        Dim PIDIC As PIDIcon = CType(IconLinked, PIDIcon)
        'Verifiche di validità
        If NewSetPoint < PIDIC.MinValue Or NewSetPoint > PIDIC.MaxValue Then Valid = False
        If NewBP = 0 Then Valid = False
        If NewMinOutput >= NewMaxOutput Then Valid = False
        If NewMinOutput > 100 Or NewMinOutput < 0 Then Valid = False
        If NewMaxOutput > 100 Or NewMaxOutput < 0 Then Valid = False
        If NewWindup > 100 Or NewWindup < 0 Then Valid = False
        If NewManualValue > 100 Or NewManualValue < 0 Then Valid = False
        If Valid Then
            'Creo la mission per la scrittura del valore
            Dim Mis As WriteBufferMission
            ' PICPIDTag writes include Tn; other tags are cast to EXPPIDTag and carry IsOff from
            ' mManual in place of Tn, so the auto/manual choice travels with the parameters.
            If TypeOf PID Is PICPIDTag Then
                Mis = PID.CreateWriteParametersMission(NewSetPoint, NewBP, NewTi, NewTd, NewWindup, NewMinOutput, NewMaxOutput, NewTn, NewManualValue, AddressOf WriteParametersOk, AddressOf WriteTimeout)
            Else
                Dim IsOff As Boolean = mManual
                Mis = CType(PID, EXPPIDTag).CreateWriteParametersMission2(NewSetPoint, NewBP, NewTi, NewTd, NewWindup, NewMinOutput, NewMaxOutput, NewManualValue, IsOff, AddressOf WriteParametersOk, AddressOf WriteTimeout)
            End If
            'Last step lancia la mission
            If Not Mis Is Nothing Then
                ShowMessage(StringResources.StringName(StringResources.StringNames.DataModify), _
                            StringResources.StringName(StringResources.StringNames.Writing))

                ' Builds an old/new text for the tag from the cached values of the last read;
                ' percent fields use "{0:#0} %", so 37.6 gives "38 %", and times use "{0:#0.0}
                ' sec", so 2.37 gives "2.4 sec".
                PID.ModifyString = StringResources.StringName(StringResources.StringNames.OldValue) & " Bp:" & String.Format(PIDIC.Format, mBp) & " " & _
                                    StringResources.StringName(StringResources.StringNames.NewValue) & " Bp:" & String.Format(PIDIC.Format, NewBP) & _
                                   ", MinOut:" & String.Format("{0:#0} %", mMinOut) & " " & _
                                   StringResources.StringName(StringResources.StringNames.NewValue) & " MinOut:" & String.Format("{0:#0} %", NewMinOutput) & _
                                   ", MaxOut:" & String.Format("{0:#0} %", mMaxOut) & " " & _
                                   StringResources.StringName(StringResources.StringNames.NewValue) & " MaxOut:" & String.Format("{0:#0} %", NewMaxOutput) & ","

                PID.ModifyString = PID.ModifyString & " Ti:" & String.Format("{0:#0.0} sec", mTi) & " " & _
                                    StringResources.StringName(StringResources.StringNames.NewValue) & " Ti:" & String.Format("{0:#0.0} sec", NewTi) & _
                                   " Wup:" & String.Format("{0:#0} %", mWindup) & " " & _
                                   StringResources.StringName(StringResources.StringNames.NewValue) & " Wup:" & String.Format("{0:#0} %", NewWindup) & ","

                PID.ModifyString = PID.ModifyString & " Td:" & String.Format("{0:#0.0} sec", mTd) & " " & _
                                    StringResources.StringName(StringResources.StringNames.NewValue) & " Td:" & String.Format("{0:#0.0} sec", NewTd) & _
                                   " Tn:" & String.Format("{0:#0}", mTn) & " " & _
                                   StringResources.StringName(StringResources.StringNames.NewValue) & " Tn:" & String.Format("{0:#0}", NewTn)

                PID.ModifyString = PID.ModifyString & " Man:" & String.Format("{0:#0}", mManualValue) & " " & _
                                    StringResources.StringName(StringResources.StringNames.NewValue) & " Man:" & String.Format("{0:#0}", NewManualValue)
                ' The reply goes to WriteParametersOk or WriteTimeout.
                ClientEngine.SendMission(Mis)
                'Azzero il contatore dei parameterss
                mParametersCount = 0
            Else
                Messages.ShowMessageDialog(Me, Messages.MessageNames.InvalidPIDParameters)
            End If

        Else
            Messages.ShowMessageDialog(Me, Messages.MessageNames.InvalidPIDParameters)
        End If
    End Sub
    Protected Overridable Sub WriteParametersOk(ByVal Mission As ClientMission)
        ' Posts to the UI thread like the read callbacks.
        Me.BeginInvoke(RunThreadSafeWriteParametersOk, New Object() {Mission})
    End Sub
    ''' <summary>
    ''' A PICPIDTag write is followed by a separate auto/man mission chosen by mManual, whose reply
    ''' reaches WriteAutoManOk and the base WriteOk; an EXPPIDTag already carried IsOff, so it calls
    ''' WriteOk at once.
    ''' </summary>
    Protected Overridable Sub ThreadSafeWriteParametersOk(ByVal Mission As ClientMission)
        Dim Tag As PIDTag = CType(IconLinked.GetMainTag, PIDTag)
        If TypeOf Tag Is PICPIDTag Then
            If mManual Then
                SetManual()
            Else
                SetAuto()
            End If
        End If
        If TypeOf Tag Is EXPPIDTag Then
            MyBase.WriteOk(Mission)
        End If
    End Sub

    Protected Overridable Sub WriteAutoManOk(ByVal Mission As ClientMission)
        MyBase.WriteOk(Mission)
    End Sub


#End Region

#Region " Polling Methods "
    'Alla chiusura bisogna interrompere il timer
    Private Sub tmrPolling_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrPolling.Tick

        ' The timer is stopped during the tick and restarted at its end, so a slow tick cannot
        ' overlap the next one.
        Dim Mis As ClientMission
        Dim Tag As PIDTag = CType(IconLinked.GetMainTag, PIDTag)

        'Interrompere il timer so che sberleffo ma non so che altro fare
        tmrPolling.Stop()
        ' Reads run only in View mode; in Modify mode the tick does nothing but restart the timer.
        If mStatus = TypeOfStatus.View Then
            'Legge periodicamente i parameters solo se il polling non è attivo
            If Not mParametersReading Then
                ' Each read follows one scheme: while its reply is pending the counter is frozen;
                ' otherwise it counts down and at zero the mission is sent, the counter reloaded
                ' and the flag set. Example: input reloads to 2, so after a reply two idle ticks
                ' pass and the third sends.
                If mParametersCount = 0 Then
                    If TypeOf Tag Is EXPPIDTag Then
                        Mis = CType(Tag, EXPPIDTag).GetParametersMission(AddressOf ReadParametersOK, AddressOf ReadParametersTimeOut)
                    Else
                        Mis = Tag.GetParametersMission(AddressOf ReadParametersOK, AddressOf ReadParametersTimeOut)
                    End If
                    ClientEngine.SendMission(Mis)
                    mParametersCount = Pollings.PARAMETERS
                    mParametersReading = True
                Else
                    mParametersCount -= 1
                End If
            End If
            'Fai una lettura dei flags solo se il polling è inattivo
            If Not mFlagsReading Then
                If mFlagsCount = 0 Then
                    ' For an EXPPIDTag the flags read is replaced by the E read, tracked with the
                    ' same counter and flag.
                    If TypeOf Tag Is EXPPIDTag Then
                        Mis = CType(Tag, EXPPIDTag).GetEMission(AddressOf ReadEOk, AddressOf ReadETimeout)
                    Else
                        Mis = Tag.GetFlagsMission(AddressOf ReadFlagsOk, AddressOf ReadFlagsTimeout)
                    End If
                    ClientEngine.SendMission(Mis)
                    mFlagsCount = Pollings.FLAGS
                    mFlagsReading = True
                Else
                    mFlagsCount -= 1
                End If
            End If
            'Fai una lettura delle digital inputs se e solo se il poliing è inattivo
            If Not mDIReading Then
                If mDICount = 0 Then
                    Mis = Tag.GetDIMission(AddressOf ReadDIOk, AddressOf ReadDITimeout)
                    ClientEngine.SendMission(Mis)
                    mDICount = Pollings.DI
                    mDIReading = True
                Else
                    mDICount -= 1
                End If
            End If
            'Fai una lettura dell'ingreso se e solo se il polling è inattivo
            If Not mInputReading Then
                If mInputCount = 0 Then
                    Mis = Tag.GetInputMission(AddressOf ReadInputOk, AddressOf ReadInputTimeout)
                    ClientEngine.SendMission(Mis)
                    mInputCount = Pollings.INPUT
                    mInputReading = True
                Else
                    mInputCount -= 1
                End If
            End If
            If Not mOutputReading Then
                If mOutputCount = 0 Then
                    Mis = Tag.GetOutputMission(AddressOf ReadOutputOk, AddressOf ReadOutputTimeout)
                    ClientEngine.SendMission(Mis)
                    mOutputCount = Pollings.OUTPUT
                    mOutputReading = True
                Else
                    mOutputCount -= 1
                End If
            End If
            ' L'segnale di correzione viene letto se e solo se il regolatore è gestito via rete, altrimenti non lo faccio perchè non so leggerlo
            If TypeOf Tag Is EXPPIDTag And Not mCorrectReading Then
                If mCorrectCount = 0 Then
                    Mis = CType(Tag, EXPPIDTag).GetCorrectMission(AddressOf ReadCorrectOk, AddressOf ReadCorrectTimeout)
                    ClientEngine.SendMission(Mis)
                    mCorrectCount = Pollings.CORRECT
                    mCorrectReading = True
                Else
                    mCorrectCount -= 1
                End If
            End If
        End If

        'Faccio ripartire il timer
        tmrPolling.Start()
    End Sub
    ''' <summary>
    ''' Setting mClosing first stops callbacks still on the way from posting to the form, then the
    ''' timer stops.
    ''' </summary>
    Private Sub UIRunTimePIDIconProperties_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        mClosing = True
        tmrPolling.Stop()
    End Sub


#End Region

#Region " Modifica stato della form "
    Protected Overrides Sub SetToModifyMode()
        MyBase.SetToModifyMode()
    End Sub

    ''' <summary>
    ''' Makes the parameter fields editable and shows btnManual when mManual is True, btnAuto
    ''' otherwise.
    ''' </summary>
    Protected Overrides Sub EnableDataEntry()
        MyBase.EnableDataEntry()
        txtSetpoint.ReadOnly = False
        txtBp.ReadOnly = False
        txtTi.ReadOnly = False
        txtTd.ReadOnly = False
        trkManualValue.Enabled = True
        txtWindUp.ReadOnly = False
        txtTn.Enabled = True
        txtMinOutput.ReadOnly = False
        txtMaxOutput.ReadOnly = False
        If mManual Then
            btnAuto.Visible = False
            btnManual.Visible = True
        Else
            btnAuto.Visible = True
            btnManual.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Locks the fields again and hides both auto/manual buttons.
    ''' </summary>
    Protected Overrides Sub DisableDataEntry()
        MyBase.DisableDataEntry()
        txtSetpoint.ReadOnly = True
        txtBp.ReadOnly = True
        txtTi.ReadOnly = True
        txtTd.ReadOnly = True
        trkManualValue.Enabled = False
        txtWindUp.ReadOnly = True
        txtTn.Enabled = False
        txtMinOutput.ReadOnly = True
        txtMaxOutput.ReadOnly = True
        btnAuto.Visible = False
        btnManual.Visible = False
    End Sub

#End Region

#Region " Auto/Man "
    ''' <summary>
    ''' Only flips the local choice and swaps the buttons; the controller learns it at the next
    ''' btnWrite_Click.
    ''' </summary>
    Private Sub btnManual_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnManual.Click
        mManual = False
        btnManual.Visible = False
        btnAuto.Visible = True
    End Sub
    ''' <summary>
    ''' Needs a connection and an accepted login, then sends the auto/man bit as True.
    ''' </summary>
    Private Sub SetManual()
        If ClientEngine.Connected = False Then
            Messages.ShowMessageDialog(Me, Messages.MessageNames.ServerNotConnected)
            Exit Sub
        End If
        If Not LoginRequestOK() Then
            Exit Sub
        End If
        Dim Tag As PIDTag = CType(IconLinked.GetMainTag, PIDTag)
        Dim PICIC As PIDIcon = CType(IconLinked, PIDIcon)
        ShowMessage(StringResources.StringName(StringResources.StringNames.DataModify), _
                    StringResources.StringName(StringResources.StringNames.Writing))
        Dim Mis As WriteBitMission = Tag.CreateAutoManMission(True, AddressOf WriteAutoManOk, AddressOf WriteTimeout)
        ClientEngine.SendMission(Mis)
        ' Makes the flags read due at the next tick that polls, so the auto label shows the new
        ' state.
        Me.mFlagsCount = 0

    End Sub
#End Region

    ''' <summary>
    ''' Both bounds are inclusive: with MinValue 0 and MaxValue 100, 100 is in range and 100.1 is
    ''' not.
    ''' </summary>
    Private Function IsInputRange(ByVal d As Double) As Boolean
        Dim Pid As PIDIcon = CType(IconLinked, PIDIcon)
        If d >= Pid.MinValue And d <= Pid.MaxValue Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Overrides Sub IconUpdated(ByVal Tag As Tag)
        ' In View mode the tag value becomes the working setpoint and mSetPoint, the centre of the
        ' curve; an out-of-range value shows "F.S." and leaves mSetPoint unchanged.
        If mStatus = TypeOfStatus.View Then
            If Not Tag.InvalidSource Then
                ' The details text is refreshed only while details are open.
                If mDetailsMode Then mUIDetails.txtDetails.Text = IconLinked.Details()
                Dim PidTg As PIDTag = CType(Tag, PIDTag)
                Dim NewVal As Double = PidTg.Value
                If IsInputRange(NewVal) Then
                    txtWorkSetpoint.Value = NewVal
                    mSetPoint = NewVal
                    mIntegral = PidTg.Integral
                Else : txtWorkSetpoint.Text = "F.S."
                End If
            Else
                Me.txtWorkSetpoint.Text = ""
            End If
        End If
        ' The base runs in every mode, after the local fields.
        MyBase.IconUpdated(Tag)
    End Sub

#Region " Auto/Man "
    ''' <summary>
    ''' Only flips the local choice and swaps the buttons, as btnManual_Click does the other way.
    ''' </summary>
    Private Sub btnAuto_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAuto.Click
        mManual = True
        btnManual.Visible = True
        btnAuto.Visible = False
    End Sub
    ''' <summary>
    ''' Same checks as SetManual, but sends the auto/man bit as False.
    ''' </summary>
    Private Sub SetAuto()
        If ClientEngine.Connected = False Then
            Messages.ShowMessageDialog(Me, Messages.MessageNames.ServerNotConnected)
            Exit Sub
        End If
        If Not LoginRequestOK() Then
            Exit Sub
        End If
        Dim Tag As PIDTag = CType(IconLinked.GetMainTag, PIDTag)
        Dim PICIC As PIDIcon = CType(IconLinked, PIDIcon)
        ShowMessage(StringResources.StringName(StringResources.StringNames.DataModify), _
                    StringResources.StringName(StringResources.StringNames.Writing))
        Dim Mis As WriteBitMission = Tag.CreateAutoManMission(False, AddressOf WriteAutoManOk, AddressOf WriteTimeout)
        ClientEngine.SendMission(Mis)
        Me.mFlagsCount = 0

    End Sub
#End Region

    ''' <summary>
    ''' Shows the track value as a percent, for example 40 gives "40%".
    ''' </summary>
    Private Sub trkManualValue_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles trkManualValue.Scroll
        lblManualValue.Text = trkManualValue.Value & "%"
    End Sub
    ''' <summary>
    ''' Draws the transfer curve of the proportional part: across the band Bp centred on the set
    ''' point the output goes from MaxOut to MinOut (the other way round for reverse action); the
    ''' set point in grey, the input read in red and the output read in green.
    ''' </summary>
    Private Sub pic_Paint(ByVal sender As Object, ByVal e As PaintEventArgs)
        ' The guard keeps X and Y from dividing by zero. Example: w 200, mSetPoint 50, mBp 10
        ' gives x0 40, a view from 40 to 60, and X(45) = 5/20*200 = 50.
        If Not mDraw OrElse mBp <= 0 OrElse mMaxOut <= mMinOut Then Exit Sub
        Dim w As Single = pic.Width - 1, h As Single = pic.Height - 1
        Dim x0 As Double = mSetPoint - mBp
        Dim X As Func(Of Double, Single) = Function(v) CSng((v - x0) / (2 * mBp) * w)
        ' Output is a 0 to 100 scale between MinOut and MaxOut; with h 100, MinOut 0 and MaxOut
        ' 100, Y(100) is 0 at the top and Y(0) is 100 at the bottom.
        Dim Y As Func(Of Double, Single) = Function(v) CSng(h - (v - mMinOut) / (mMaxOut - mMinOut) * h)
        ' With direct action the line starts at MaxOut on the left and ends at MinOut; IIf returns
        ' Object, which is converted to Double here.
        Dim yLow As Double = IIf(mDirect, mMaxOut, mMinOut), yHigh As Double = IIf(mDirect, mMinOut, mMaxOut)
        ' The ramp covers Bp/2 on each side of the setpoint while the view covers Bp on each side;
        ' with the example above it runs from x 50 to 150.
        e.Graphics.DrawLines(Pens.Blue, New PointF() {New PointF(0, Y(yLow)), New PointF(X(mSetPoint - mBp / 2), Y(yLow)), New PointF(X(mSetPoint + mBp / 2), Y(yHigh)), New PointF(w, Y(yHigh))})
        e.Graphics.DrawLine(Pens.Gray, X(mSetPoint), 0, X(mSetPoint), h)
        e.Graphics.DrawString(mSetPoint.ToString, mFont, Brushes.Gray, X(mSetPoint), 0, mFormat)
        ' An input outside the view maps to an x beyond the picture, and the line is clipped.
        If mDrawInput Then e.Graphics.DrawLine(Pens.Red, X(mInput), 0, X(mInput), h)
        If mDrawOutput Then e.Graphics.DrawLine(Pens.Green, 0, Y(mOutput), w, Y(mOutput))
    End Sub

End Class
End Namespace
