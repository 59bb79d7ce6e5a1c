' Fixed-width box that edits a Long in base 10, hex or binary in overwrite mode, or takes letters.
' Focus passes to neighbours linked through the four public fields, so a grid of boxes acts like
' one editor. KeyDown does all editing: it builds candidate text in a buffer, checks it with
' CheckValue against MinValue and MaxValue, and only then commits it. KeyPress swallows characters
' so the default input never runs. GetValue and Value convert between text and number by Filter,
' with BinaryConverter for hex and binary.
Imports System.ComponentModel
Imports System.Text
Public Class CalvoRixNumericLinkBox
    Inherits TextBox

    ''' <summary>
    ''' Neighbour links are set from outside. A link left as Nothing stops navigation in that
    ''' direction.
    ''' </summary>
    Public LeftControl, RigthControl, UpControl, DownControl As CalvoRixNumericLinkBox
    Enum AcceptFilter
        Base10
        Hexadecimal
        Binary
        AllLetter
    End Enum


#Region "Descripcion"
    Private mMinValue, mMaxValue As Long
    Private mFilter As AcceptFilter
    Private mDigits As Integer
#End Region
    <Browsable(True)> Public Overridable Property MinValue() As Long
        Get
            Return mMinValue
        End Get
        Set(ByVal value As Long)
            mMinValue = value
        End Set
    End Property
    <Browsable(True)> Public Overridable Property MaxValue() As Long
        Get
            Return mMaxValue
        End Get
        Set(ByVal value As Long)
            mMaxValue = value
        End Set
    End Property
    <Browsable(True)> Public Property Filter() As AcceptFilter
        Get
            Return mFilter
        End Get
        Set(ByVal value As AcceptFilter)
            mFilter = value
        End Set
    End Property
    <Browsable(True)> Public Property Digits() As Integer
        Get
            Return mDigits
        End Get
        Set(ByVal value As Integer)
            mDigits = value
            ' MaxLength follows Digits. Digits is also the caret position at which KeyDown moves
            ' on to RigthControl.
            Me.MaxLength = value
        End Set
    End Property
    ''' <summary>
    ''' Empty text is 0 under every filter, and AllLetter text is 0 as well.
    ''' </summary>
    Private Function GetValue(ByVal txt As String) As Long
        If txt <> "" Then
            Select Case Filter
                Case AcceptFilter.Base10
                    Return Long.Parse(txt)
                Case AcceptFilter.Binary
                    Return BinaryConverter.BinToDec(txt)
                Case AcceptFilter.Hexadecimal
                    Return BinaryConverter.HexToDec(txt)
                Case Else
                    Return 0
            End Select
        Else
            Return 0
        End If
    End Function
    Public Property Value() As Long
        Get
            Return GetValue(MyBase.Text)
        End Get
        Set(ByVal value As Long)
            Select Case Filter
                Case AcceptFilter.Base10
                    ' Zero-padded to Digits, so 7 with Digits 3 gives "007". Hex is upper-cased to
                    ' match the keys KeyDown accepts.
                    Me.Text = value.ToString.PadLeft(Digits, "0")
                Case AcceptFilter.Binary
                    Me.Text = BinaryConverter.DecToBin(value, Digits)
                Case AcceptFilter.Hexadecimal
                    Me.Text = BinaryConverter.DecToHex(value, Digits).ToUpper
                Case Else
                    Me.Text = ""
            End Select
        End Set
    End Property
    Public Overloads Function CheckValue(ByVal txt As String) As Boolean
        Dim bValue As Long = GetValue(txt)
        ' Bounds are inclusive. With both left at zero, any non-zero candidate is rejected.
        If bValue < MinValue Or bValue > MaxValue Then Return False
        Return True
    End Function
    Private Sub CalvoRixNumericLinkBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If Me.ReadOnly Then Exit Sub

        ' A caret already at the end hands focus to the right neighbour before the key is handled.
        If Me.SelectionStart = Digits Then GoToRigthControl()
        Dim mBuffer As New System.Text.StringBuilder(Me.Text)
        Dim mSelectionStart As Integer = Me.SelectionStart
        Dim canWrite As Boolean = False
        ' Handled starts True so unlisted keys do nothing. The arrow branches below set it back to
        ' False so the caret can move.
        e.Handled = True

        Select Case Filter
            Case AcceptFilter.Base10
                If e.KeyCode >= Keys.D0 And e.KeyCode <= Keys.D9 Then canWrite = True
                ' With Only5or0char set, the last position accepts only 5 or 0: for Digits 2 and
                ' the caret at 1, pressing 7 is ignored.
                If Only5or0char And Me.SelectionStart = Digits - 1 Then
                    If e.KeyCode = Keys.D5 Or e.KeyCode = Keys.D0 Then
                        canWrite = True
                    Else
                        canWrite = False
                    End If
                End If
            Case AcceptFilter.Binary
                If e.KeyCode = Keys.D0 Or e.KeyCode = Keys.D1 Then canWrite = True
            Case AcceptFilter.Hexadecimal
                If e.KeyCode >= Keys.D0 And e.KeyCode <= Keys.D9 Or e.KeyCode >= Keys.A And e.KeyCode <= Keys.F Then canWrite = True
            Case AcceptFilter.AllLetter
                If e.KeyCode >= Keys.A And e.KeyCode <= Keys.Z Then canWrite = True
        End Select

        If canWrite Then
            ' With the caret at the end, the buffer is lengthened so the key has a slot to
            ' overwrite.
            If Me.SelectionStart >= mBuffer.Length Then mBuffer.Length = Me.SelectionStart + 1
            ' The key overwrites the character instead of inserting one. Chr works because D0..D9
            ' and A..Z codes equal their ASCII values, e.g. Keys.D3 is 51, "3".
            mBuffer(Me.SelectionStart) = Chr(e.KeyCode)
            ' For Digits 2, MaxValue 50, text "40" and the caret at 0, pressing 6 builds "60",
            ' which fails the check and leaves the text unchanged.
            If CheckValue(mBuffer.ToString) Then
                e.Handled = True
                Me.Text = mBuffer.ToString
                Me.SelectionStart = mSelectionStart + 1
                ' Filling the last position advances to the right neighbour, so typing flows
                ' across linked boxes.
                If Me.SelectionStart >= Digits Then GoToRigthControl()

            Else
                e.Handled = True
            End If
        End If

        If e.KeyCode = Keys.Left Then
            e.Handled = False
            If Me.SelectionStart = 0 Then GoToLeftControl()
        End If

        If e.KeyCode = Keys.Right Then
            e.Handled = False
            If Me.SelectionStart >= Digits - 1 Then GoToRigthControl()
        End If

        If e.KeyCode = Keys.Up Then
            e.Handled = False
            GoToUpControl()
        End If

        If e.KeyCode = Keys.Down Then
            e.Handled = False
            GoToDownControl()
        End If

    End Sub
#Region "Link Controls"

    Private Function GoToRigthControl() As Boolean
        ' The box parks its own caret on its last position first. The result tells whether a
        ' neighbour took focus.
        Me.SelectionStart = Digits - 1
        If Not RigthControl Is Nothing Then
            RigthControl.Select()
            RigthControl.SelectionStart = 0
            RigthControl.SelectionLength = 0
            Return True
        End If
        Return False
    End Function

    Private Function GoToLeftControl() As Boolean
        Me.SelectionStart = 0
        If Not LeftControl Is Nothing Then
            LeftControl.Select()
            LeftControl.SelectionStart = LeftControl.Digits - 1
            LeftControl.SelectionLength = 0
            Return True
        End If
        Return False
    End Function

    Private Function GoToUpControl() As Boolean
        If Not UpControl Is Nothing Then
            UpControl.SelectionLength = 0
            ' Up and down keep the caret column, so position 2 here becomes position 2 in the
            ' linked box.
            UpControl.SelectionStart = Me.SelectionStart
            Me.SelectionStart = 0
            UpControl.Select()
            Return True
        End If
        Return False
    End Function

    Private Function GoToDownControl() As Boolean
        If Not DownControl Is Nothing Then
            DownControl.SelectionLength = 0
            DownControl.SelectionStart = Me.SelectionStart
            Me.SelectionStart = 0
            DownControl.Select()
            Return True
        End If
        Return False
    End Function

#End Region

    Public Sub New()

        mFilter = AcceptFilter.Base10
        Only5or0char = False
    End Sub

    Private Sub CalvoRixNumericLinkBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If Me.ReadOnly Then Exit Sub
        ' Every character is dropped here, since KeyDown only sets Handled and all writing goes
        ' through its buffer.
        e.Handled = True
    End Sub

    Private Sub CalvoRixNumericLinkBox_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Enter

    End Sub

    Private Sub CalvoRixNumericLinkBox_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave

    End Sub
#Region "Property For digital numbers"
    ''' <summary>
    ''' Read by KeyDown in base-10 mode to limit the last digit to 5 or 0.
    ''' </summary>
    Public Only5or0char As Boolean
#End Region
End Class
