' Shows at run time the parameters of a compensator linked to an icon (base point, right and left
' deltas, authority), with its live input and output and a drawing of its transfer curve, and lets
' them be edited and written. A polling timer sends parameter and input read missions through
' ClientEngine on separate tick countdowns. Their completion callbacks arrive off the UI thread
' and are forwarded with BeginInvoke to the ThreadSafe handlers, which fill the text boxes, cache
' the values in fields and repaint the picture. Output comes instead from IconUpdated when the tag
' changes. The mode (View or Modify) gates polling and stops replies from overwriting values being
' edited.
Imports CalvoRix.Common.Network
Imports CalvoRix.Common.Utils
Imports CalvoRix.Common.LogEvents
Imports CalvoRix.Common.Structure
Imports CalvoRix.Common.UserAuthentication
Imports CalvoRix.Common.Devices
Imports CalvoRix.Client.Network
Imports CalvoRix.Client.SystemStructure
Imports System.Net.Sockets
Imports System.ComponentModel
Imports System.Drawing
Imports CalvoRix.Common.Resources

Namespace Client.UserInterfaces
Partial Public Class UIRunTimeCompensatorIconProperties
    Inherits UIRunTimeIconProperties

    ''' <summary>
    ''' Ticks to wait between reads of each kind; a counter reset to N sends again on the (N+1)th
    ''' free tick, so input is reread every third tick and parameters every eleventh.
    ''' </summary>
    Private Enum Pollings
        PARAMETERS = 10
        INPUT = 2
    End Enum


    ''' <summary>
    ''' Delegates handed to BeginInvoke so mission replies are processed on the form's UI thread;
    ''' built once per form.
    ''' </summary>
    Dim RunThreadSafeReadInputOK As New ThreadSafe(AddressOf ThreadSafeReadInputOk)
    Dim RunThreadSafeReadInputTimeout As New ThreadSafe(AddressOf ThreadSafeReadInputTimeout)
    Dim RunThreadSafeReadParametersOK As New ThreadSafe(AddressOf ThreadSafeReadParametersOk)
    Dim RunThreadSafeReadParametersTimeout As New ThreadSafe(AddressOf ThreadSafeReadParametersTimeout)

    Dim mOutput As Double
    Dim mFont As Font = New Font("Arial", 8.0!)
    Dim mFormat As StringFormat = New StringFormat
    Dim mDrawOutput As Boolean = False
    Dim mDrawInput As Boolean = False
    Dim mInput As Double
    ''' <summary>
    ''' The deltas and the base point hold the last in-range values read; pic_Paint uses them, and
    ''' btnWrite_Click reports them as the old values.
    ''' </summary>
    Dim mDeltaDX As Double
    Dim mDeltaSX As Double
    Dim mBasePoint As Double
    ''' <summary>
    ''' Authority as a fraction: the reply carries a percentage and is stored divided by 100, so 50
    ''' becomes 0.5.
    ''' </summary>
    Dim mA As Double
    ''' <summary>
    ''' Set only after a valid parameter reply; until then pic_Paint draws nothing.
    ''' </summary>
    Dim mDraw As Boolean = False
    ''' <summary>
    ''' Set on Closing so late mission callbacks stop marshalling onto the closing form.
    ''' </summary>
    Dim mClosing As Boolean = False

    ''' <summary>
    ''' A reading flag blocks a second request while one is outstanding; the counter counts ticks
    ''' down. Input starts at 0, so it is read on the first tick.
    ''' </summary>
    Dim mInputReading As Boolean = False
    Dim mInputCount As Integer = 0

    Dim mOutputReading As Boolean = False
    Dim mOutputCount As Integer = 1


    Dim mParametersReading As Boolean = False
    ''' <summary>
    ''' Starting at 2 delays the first parameter read to the third tick.
    ''' </summary>
    Dim mParametersCount As Integer = 2


    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        AddHandler pic.Paint, AddressOf pic_Paint
    End Sub 'New

    Protected Overrides Sub LoadForm(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim PIDIcon As CompensatorIcon
        MyBase.LoadForm(Nothing, Nothing)


        ' compensator point base tooltip
        tlt.SetToolTip(Me.txtBasePoint, "Punto base di compensazione, questo è il valore dell'ingresso a cui il compensatore agisce con una correzione nulla.")


        ' compensator delta sx tooltip
        tlt.SetToolTip(Me.txtDeltaSX, "Variazione negativa dal punto base in cui il compensatore deve agire.")

        ' compensator delta dx tooltip
        tlt.SetToolTip(Me.txtDeltaDX, "Variazione positiva dal punto base in cui il compensatore deve agire.")

        ' compensator autorità tooltip
        tlt.SetToolTip(Me.txtA, "Autorità del compensatore.")

        ' compensator input tooltip
        tlt.SetToolTip(Me.TxtInput, "Ingresso del compensatore, in base a questo valore il compensatore corregge la sua uscita.")

        ' compensator output tooltip
        tlt.SetToolTip(Me.txtOutput, "Uscita del compensatore, questo valore dipende dall'ingresso in base ai parametri impostati.")

        ' compensator grafico tooltip
        tlt.SetToolTip(Me.pic, "Curva di trasferimento del compensatore")


        ' Input, delta and base point boxes use the icon's input digits and unit; the output box
        ' uses the output ones.
        PIDIcon = CType(Me.IconLinked, CompensatorIcon)

        Me.TxtInput.Digits = PIDIcon.Digits
        Me.txtDeltaDX.Digits = PIDIcon.Digits
        Me.txtDeltaSX.Digits = PIDIcon.Digits
        Me.txtBasePoint.Digits = PIDIcon.Digits
        Me.txtOutput.Digits = PIDIcon.OutDigits
        ' Authority is shown as a whole percentage.
        Me.txtA.Digits = 0

        Me.lblUMBiasPoint.Text = PIDIcon.UM
        Me.lblUMInput.Text = PIDIcon.UM
        Me.lblUMDeltaDX.Text = PIDIcon.UM
        Me.lblUMDeltaSX.Text = PIDIcon.UM
        Me.lblUMOutput.Text = PIDIcon.OutUM

        ' Boxes stay empty until the first reply arrives.
        Me.TxtInput.Text = ""
        Me.txtOutput.Text = ""
        Me.txtBasePoint.Text = ""
        Me.txtDeltaDX.Text = ""
        Me.txtDeltaSX.Text = ""
        Me.txtA.Text = ""

        ' Polling starts only if the client is connected when the form loads.
        If ClientEngine.Connected Then
            Me.tmrPolling.Start()
        End If

    End Sub

    Protected Sub btnWrite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWrite.Click


        Dim NewAllOK As Boolean
        Dim NewBasePoint As Double
        Dim NewDeltaDX As Double
        Dim NewDeltaSX As Double
        Dim NewA As Double
        Dim PIDTag As CompensatorTag
        Dim PIDIcon As CompensatorIcon
        Dim mission As WriteBufferMission

        NewAllOK = True
        NewBasePoint = Me.txtBasePoint.Value
        NewDeltaDX = Me.txtDeltaDX.Value
        NewDeltaSX = Me.txtDeltaSX.Value
        NewA = txtA.Value

        PIDTag = CType(Me.IconLinked.GetMainTag, PICCompensatorTag)
        PIDIcon = CType(Me.IconLinked, CompensatorIcon)

        If NewAllOK Then

            mission = PIDTag.CreateWriteParametersMission(NewBasePoint, NewDeltaDX, NewDeltaSX, NewA, AddressOf WriteOk, AddressOf WriteTimeout)

            ' When the tag returns no mission, the invalid-parameters message is shown and nothing
            ' is sent.
            If Not mission Is Nothing Then

                ShowMessage(StringResources.StringName(StringResources.StringNames.DataModify), StringResources.StringName(StringResources.StringNames.Writing))

                ' Audit text pairs the last values read with the new ones. Old authority is mA*100
                ' and the new one is used as typed, because txtA holds a percentage, so both print
                ' alike, e.g. 50 %.
                PIDTag.ModifyString = StringResources.StringName(StringResources.StringNames.OldValue) & " Bp:" & _
                                        String.Format(PIDIcon.Format, mBasePoint) & _
                                      " " & StringResources.StringName(StringResources.StringNames.NewValue) & " Bp:" & String.Format(PIDIcon.Format, NewBasePoint) & _
                                      ", DDX:" & String.Format(PIDIcon.Format, mDeltaDX) & _
                                      " " & StringResources.StringName(StringResources.StringNames.NewValue) & " DDX:" & String.Format(PIDIcon.Format, NewDeltaDX) & _
                                      ", DSX:" & String.Format(PIDIcon.Format, mDeltaSX) & _
                                      " " & StringResources.StringName(StringResources.StringNames.NewValue) & " DSX:" & String.Format(PIDIcon.Format, NewDeltaSX) & _
                                      ", A:" & String.Format("{0:#0} %", mA * 100) & _
                                      " " & StringResources.StringName(StringResources.StringNames.NewValue) & " A:" & String.Format("{0:#0} %", NewA)

                ClientEngine.SendMission(mission)
                ' Zeroing the countdown makes the next tick reread parameters if no read is
                ' pending, so the boxes show values read back after the write.
                mParametersCount = 0

            Else

                Messages.ShowMessageDialog(Me, Messages.MessageNames.InvalidCompensatorParameters)

            End If

        Else

            Messages.ShowMessageDialog(Me, Messages.MessageNames.InvalidCompensatorParameters)

        End If

    End Sub

    Private Sub tmrPolling_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrPolling.Tick
        Dim PidTag As CompensatorTag

        PidTag = CType(Me.IconLinked.GetMainTag, PICCompensatorTag)

        ' Stopping and restarting around the work makes the next tick come a full interval after
        ' this handler ends.
        Me.tmrPolling.Stop()

        ' In Modify mode no reads are sent and both countdowns hold their values.
        If mStatus = TypeOfStatus.View Then

            ' Trace for parameters: count 2 gives 2→1, 1→0, then a send on the third tick, after
            ' which the count is reset to 10.
            If Not mParametersReading Then
                If mParametersCount = 0 Then
                    ClientEngine.SendMission(PidTag.GetParametersMission(AddressOf ReadParametersOK, AddressOf ReadParametersTimeOut))
                    mParametersCount = Pollings.PARAMETERS
                    mParametersReading = True
                Else
                    mParametersCount -= 1
                End If
            End If

            If Not mInputReading Then
                If mInputCount = 0 Then
                    ClientEngine.SendMission(PidTag.GetInputMission(AddressOf ReadInputOk, AddressOf ReadInputTimeout))
                    mInputCount = Pollings.INPUT
                    mInputReading = True
                Else
                    mInputCount -= 1
                End If
            End If

        End If

        Me.tmrPolling.Start()

    End Sub

    ''' <summary>
    ''' Runs on the thread that completes the mission; BeginInvoke queues the real handler on the UI
    ''' thread and returns without waiting.
    ''' </summary>
    Private Sub ReadParametersOK(ByVal Mission As ClientMission)
        If mClosing = True Then Exit Sub
        Me.BeginInvoke(Me.RunThreadSafeReadParametersOK, New Object(0) {Mission})
    End Sub

    Private Sub ReadParametersTimeOut(ByVal Mission As ClientMission)
        If mClosing = True Then Exit Sub
        Me.BeginInvoke(Me.RunThreadSafeReadParametersTimeout, New Object(0) {Mission})
    End Sub

    Private Sub ReadInputOk(ByVal Mission As ClientMission)
        If mClosing = True Then Exit Sub
        Me.BeginInvoke(Me.RunThreadSafeReadInputOK, New Object(0) {Mission})
    End Sub


    Private Sub ReadInputTimeout(ByVal Mission As ClientMission)
        If mClosing = True Then Exit Sub
        Me.BeginInvoke(Me.RunThreadSafeReadInputTimeout, New Object(0) {Mission})
    End Sub

    Private Sub ThreadSafeReadParametersTimeout(ByVal Mission As ClientMission)

        ' The flag is cleared before the Modify check, so polling resumes even when the reply is
        ' ignored.
        Me.mParametersReading = False
        If mStatus = TypeOfStatus.Modify Then Exit Sub


        Me.txtBasePoint.Text = ""
        Me.txtDeltaDX.Text = ""
        Me.txtDeltaSX.Text = ""
        Me.txtA.Text = ""

    End Sub

    Private Sub ThreadSafeReadParametersOk(ByVal Mission As ClientMission)
        Dim PidTag As CompensatorTag
        Dim Action As Double
        Dim BasePoint, DeltaSX, DeltaDX As Double

        If IconLinked Is Nothing Then Exit Sub
        ' In Modify mode the reply is discarded so the user's edits are not overwritten.
        If mStatus = TypeOfStatus.Modify Then
            Me.mParametersReading = False
            Exit Sub
        End If

        PidTag = CType(Me.IconLinked.GetMainTag, PICCompensatorTag)

        If Not Mission.Invalid Then

            PidTag.ParseParametersBuffer(CType(Mission, ReadBufferMission).Buffer, BasePoint, DeltaDX, DeltaSX, Action)


            ' Deltas are checked against the same input range as the base point. An out-of-range
            ' value shows F.S. and leaves the cached field unchanged, so the curve keeps the
            ' previous value.
            If IsInputRange(BasePoint) Then
                Me.txtBasePoint.Value = BasePoint
                mBasePoint = BasePoint
            Else
                Me.txtBasePoint.Text = "F.S."
            End If

            If IsInputRange(DeltaDX) Then
                Me.txtDeltaDX.Value = DeltaDX
                mDeltaDX = DeltaDX
            Else
                Me.txtDeltaDX.Text = "F.S."
            End If

            If IsInputRange(DeltaSX) Then
                Me.txtDeltaSX.Value = DeltaSX
                mDeltaSX = DeltaSX
            Else
                Me.txtDeltaSX.Text = "F.S."
            End If

            txtA.Value = Action
            ' txtA keeps the percentage while mA keeps the fraction used for drawing.
            mA = Action / 100
            mDraw = True

        Else

            ' An invalid reply clears the boxes and hides the curve until a valid one arrives.
            Me.txtBasePoint.Text = ""

            Me.txtDeltaDX.Text = ""

            Me.txtDeltaSX.Text = ""

            Me.txtA.Text = ""

            mDraw = False

        End If

        ' Repaints so the curve follows the new parameters or disappears.
        Me.pic.Invalidate()

        Me.mParametersReading = False

    End Sub


    ''' <summary>
    ''' On timeout the box is cleared and the red input line hidden. mInput keeps its old value but
    ''' is not drawn.
    ''' </summary>
    Private Sub ThreadSafeReadInputTimeout(ByVal Mission As ClientMission)
        Me.TxtInput.Text = ""
        Me.mInputReading = False
        mDrawInput = False
    End Sub


    Private Sub ThreadSafeReadInputOk(ByVal Mission As ClientMission)
        Dim PidTag As CompensatorTag
        Dim PidIcon As CompensatorIcon
        Dim Value As Double

        If IconLinked Is Nothing Then Exit Sub

        PidTag = CType(Me.IconLinked.GetMainTag, PICCompensatorTag)
        PidIcon = CType(Me.IconLinked, CompensatorIcon)

        If Not Mission.Invalid Then

            PidTag.ParseInputBuffer(CType(Mission, ReadBufferMission).Buffer, Value)

            If IsInputRange(Value) Then
                mInput = Value
                Me.TxtInput.Value = Value
                mDrawInput = True
            Else
                ' A value no curve can reach is stored, and drawing is disabled with it.
                mInput = Double.MaxValue
                Me.TxtInput.Text = "F.S."
                mDrawInput = False
            End If

        Else

            mInput = Double.MaxValue
            Me.TxtInput.Text = ""
            mDrawInput = False

        End If

        Me.mInputReading = False

    End Sub

    ''' <summary>
    ''' Stops the timer and flags closing so callbacks still in flight return early.
    ''' </summary>
    Private Sub UIRunTimeCompensatorIconProperties_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        mClosing = True
        Me.tmrPolling.Stop()
    End Sub

    Protected Overrides Sub SetToModifyMode()
        MyBase.SetToModifyMode()

    End Sub

    ''' <summary>
    ''' Only the four parameter boxes become editable; input and output are not touched here.
    ''' </summary>
    Protected Overrides Sub EnableDataEntry()
        'Call EnableDataEntry 
        MyBase.EnableDataEntry()

        Me.txtBasePoint.ReadOnly = False
        Me.txtDeltaDX.ReadOnly = False
        Me.txtDeltaSX.ReadOnly = False
        Me.txtA.ReadOnly = False

    End Sub

    Protected Overrides Sub DisableDataEntry()
        'Call DisableDataEntry
        MyBase.DisableDataEntry()

        Me.txtBasePoint.ReadOnly = True
        Me.txtDeltaDX.ReadOnly = True
        Me.txtDeltaSX.ReadOnly = True
        Me.txtA.ReadOnly = True
    End Sub

    ''' <summary>
    ''' Inclusive bounds from the icon's MinValue and MaxValue. For example, with 0 and 100, 100
    ''' passes and 100.01 fails.
    ''' </summary>
    Private Function IsInputRange(ByVal d As Double) As Boolean
        Dim PIDIcon As CompensatorIcon

        PIDIcon = CType(Me.IconLinked, CompensatorIcon)

        If d >= PIDIcon.MinValue And d <= PIDIcon.MaxValue Then

            Return True
        Else
            Return False
        End If

    End Function


    ''' <summary>
    ''' Same check against the icon's output bounds; used for the tag value in IconUpdated.
    ''' </summary>
    Private Function IsOutputRange(ByVal d As Double) As Boolean
        Dim PIDIcon As CompensatorIcon

        PIDIcon = CType(Me.IconLinked, CompensatorIcon)

        If d >= PIDIcon.OutMinValue And d <= PIDIcon.OutMaxValue Then

            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Output is taken from tag updates rather than polled. Updates are applied only in View mode,
    ''' and an invalid source clears the box.
    ''' </summary>
    Public Overrides Sub IconUpdated(ByVal Tag As Tag)
        Dim Value As Double
        Dim CompensatorTag As CompensatorTag


        If mStatus = TypeOfStatus.View Then

            If Not Tag.InvalidSource Then

                ' The details text is refreshed only while the details view is open.
                If mDetailsMode Then
                    mUIDetails.txtDetails.Text = Me.IconLinked.Details
                End If

                CompensatorTag = CType(Tag, CompensatorTag)

                Value = CompensatorTag.Value

                If IsOutputRange(Value) Then
                    Me.txtOutput.Value = Value
                    mOutput = Value
                Else
                    Me.txtOutput.Text = "F.S."
                End If
            Else
                Me.txtOutput.Text = ""
            End If


        End If

        ' The base class is called in every mode and for every source state.
        MyBase.IconUpdated(Tag)


    End Sub

    ''' <summary>
    ''' Draws the compensator curve: no correction at the base point, a correction growing with the
    ''' authority A up to DeltaDX to the right and DeltaSX to the left of it, flat beyond; the input
    ''' read in red and the output read in green.
    ''' </summary>
    Private Sub pic_Paint(ByVal sender As Object, ByVal e As PaintEventArgs)
        If Not mDraw Then Exit Sub
        Dim w As Single = pic.Width - 1, h As Single = pic.Height - 1
        ' Half-width of the horizontal window is twice the larger delta, and at least 1 so zero
        ' deltas do not divide by zero.
        Dim Span As Double = Math.Max(Math.Max(Math.Abs(mDeltaDX), Math.Abs(mDeltaSX)) * 2, 1)
        ' Vertical half-range is the correction the ramp would reach at Span, and at least 1.
        Dim Top As Double = Math.Max(Math.Abs(mA) * Span, 1)
        ' Maps mBasePoint-Span to x 0, mBasePoint to w/2 and mBasePoint+Span to w.
        Dim X As Func(Of Double, Single) = Function(v) CSng((v - mBasePoint + Span) / (2 * Span) * w)
        ' Maps 0 to the middle, +Top to the top edge and -Top to the bottom edge.
        Dim Y As Func(Of Double, Single) = Function(v) CSng(h / 2 - v / Top * h / 2)
        Dim Left As Double = mBasePoint - Math.Abs(mDeltaSX), Right As Double = mBasePoint + Math.Abs(mDeltaDX)
        e.Graphics.DrawLine(Pens.Gray, 0, h / 2, w, h / 2)
        ' Flat, then a ramp from Left to Right, then flat. Example: base 20, DDX 5, DSX 3, mA 0.5
        ' gives Span 10 and Top 5. Left 17 is at x 0.35w, y 0.65h (correction -1.5); Right 25 is
        ' at x 0.75w, y 0.25h (correction 2.5).
        e.Graphics.DrawLines(Pens.Blue, New PointF() {New PointF(0, Y(mA * (Left - mBasePoint))), New PointF(X(Left), Y(mA * (Left - mBasePoint))), New PointF(X(Right), Y(mA * (Right - mBasePoint))), New PointF(w, Y(mA * (Right - mBasePoint)))})
        ' The base point label sits at the centre of the zero axis.
        e.Graphics.DrawString(mBasePoint.ToString, mFont, Brushes.Gray, X(mBasePoint), h / 2, mFormat)
        ' The red input line uses the same horizontal scale as the curve.
        If mDrawInput Then e.Graphics.DrawLine(Pens.Red, X(mInput), 0, X(mInput), h)
        If mDrawOutput Then e.Graphics.DrawLine(Pens.Green, 0, Y(mOutput), w, Y(mOutput))
    End Sub

End Class
End Namespace
