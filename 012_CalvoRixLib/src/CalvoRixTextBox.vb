' A text input control that filters each typed character by the chosen AcceptFilter, turns the
' Enter key into an EnterPressed event, and keeps its own copy of the text in mText. Keystrokes
' pass through the KeyPress handler, where setting Handled to True discards the character. Text
' assigned in code goes through the Text setter and TextFormat into the base text. OnTextChanged
' copies the base text back into mText on every change, so mText follows both typed and assigned
' text.
Option Explicit On

Public Class CalvoRixTextBox

#Region " Variables "
    ''' <summary>
    ''' Each value picks one rule set in the KeyPress handler; Formula is the only one that places
    ''' no restriction on characters.
    ''' </summary>
    Public Enum AcceptFilter
        FileName
        DigitAndNumber
        Number
        TelephoneNumber
        DigitalNumber
        HexNumber
        Formula
        eMail
        VariableName
    End Enum
    Private mFilter As AcceptFilter = AcceptFilter.FileName
    Protected mText As String = ""
    Private mUM As String = ""
    Private mFormat As String = ""
    Protected moldText As String
    Protected Shared nfi As System.Globalization.NumberFormatInfo = System.Globalization.NumberFormatInfo.InvariantInfo
#End Region

#Region " Properties "
    <System.ComponentModel.Browsable(True)> _
    Property UM() As String
        Get
            Return mUM
        End Get
        Set(ByVal Value As String)
            mUM = Value
        End Set
    End Property
    ''' <summary>
    ''' Format is only tested for being empty in TextFormat; its content is not applied to the
    ''' displayed text.
    ''' </summary>
    <System.ComponentModel.Browsable(True)> _
    Property Format() As String
        Get
            Return mFormat
        End Get
        Set(ByVal Value As String)
            mFormat = Value
        End Set
    End Property
    <System.ComponentModel.Browsable(True)> _
    Overridable Property Filter() As AcceptFilter
        Get
            Return mFilter
        End Get
        Set(ByVal Value As AcceptFilter)
            mFilter = Value
        End Set
    End Property
#End Region

#Region " Events "
    Public Event EnterPressed(ByVal sender As Object)
    ''' <summary>
    ''' Lets derived controls raise EnterPressed with a sender of their choice, while the KeyPress
    ''' path always passes Me.
    ''' </summary>
    Protected Sub DoEnterPress(ByVal sender As Object)
        RaiseEvent EnterPressed(sender)
    End Sub
    ''' <summary>
    ''' A rejected character is dropped by setting e.Handled to True. Every filter lets control
    ''' characters through, so Backspace and other editing keys keep working whatever the filter.
    ''' </summary>
    Protected Overridable Sub CalvoRixTextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        Select Case mFilter
            Case AcceptFilter.eMail
                e.Handled = Not (Char.IsLetter(e.KeyChar) Or _
                                 Char.IsDigit(e.KeyChar) Or _
                                 Char.IsControl(e.KeyChar) Or _
                                 Char.IsPunctuation(e.KeyChar) Or _
                                 e.KeyChar = CChar("@"))
            Case AcceptFilter.FileName
                e.Handled = Not (Char.IsLetter(e.KeyChar) Or _
                                 Char.IsWhiteSpace(e.KeyChar) Or _
                                 Char.IsDigit(e.KeyChar) Or _
                                 Char.IsControl(e.KeyChar) Or _
                                 Char.IsPunctuation(e.KeyChar) Or _
                                 e.KeyChar = CChar("\") Or _
                                 e.KeyChar = CChar("/"))
            ' And binds tighter than Or, so the last term is true only for an underscore, which is
            ' never a comma. The accepted set is therefore letters, digits, control characters and
            ' underscore; a dot is rejected.
            Case AcceptFilter.VariableName
                e.Handled = Not (Char.IsLetter(e.KeyChar) Or _
                                 Char.IsDigit(e.KeyChar) Or _
                                 Char.IsControl(e.KeyChar) Or _
                                 e.KeyChar = CChar("_") And _
                                 (e.KeyChar <> "," Or _
                                 e.KeyChar = "."))
            ' Letters, whitespace, digits and the dot pass, so "Rev 2.1" can be typed, but a comma
            ' or hyphen cannot.
            Case AcceptFilter.DigitAndNumber
                e.Handled = Not (Char.IsLetter(e.KeyChar) Or _
                                 Char.IsWhiteSpace(e.KeyChar) Or _
                                 Char.IsDigit(e.KeyChar) Or _
                                 Char.IsControl(e.KeyChar) Or _
                                 e.KeyChar = CChar("."))
            Case AcceptFilter.Formula
                e.Handled = False
            Case AcceptFilter.Number
                e.Handled = Not (Char.IsDigit(e.KeyChar) Or _
                                 Char.IsControl(e.KeyChar))
            Case AcceptFilter.TelephoneNumber
                e.Handled = Not (Char.IsDigit(e.KeyChar) Or _
                                 Char.IsControl(e.KeyChar) Or e.KeyChar = CChar(",") Or e.KeyChar = CChar("@"))
            Case AcceptFilter.DigitalNumber
                e.Handled = Not (Char.IsDigit(e.KeyChar) Or _
                                                    Char.IsControl(e.KeyChar) Or _
                                                    e.KeyChar = CChar("."))
            ' Upper-casing first lets lower-case a to f through the A to F range test; any other
            ' character must be numeric or a control character.
            Case AcceptFilter.HexNumber
                Dim mychar As Char = Char.ToUpper(e.KeyChar)
                If mychar.CompareTo(CChar("A")) >= 0 And mychar.CompareTo(CChar("F")) <= 0 Then
                    e.Handled = False
                Else
                    e.Handled = Not (Char.IsNumber(mychar) Or _
                    Char.IsControl(mychar))
                End If
        End Select
        ' Runs after the filter, so Enter is always reported and swallowed whatever the filter
        ' decided, and the box never receives the carriage return.
        If CStr(e.KeyChar) = vbCr Then
            RaiseEvent EnterPressed(Me)
            e.Handled = True
        End If
    End Sub
    Private Sub CalvoRixTextBox_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Enter
    End Sub
    Private Sub CalvoRixTextBox_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Leave
    End Sub
#End Region

    ''' <summary>
    ''' Text set in code goes through mText and TextFormat, so moldText keeps the last value set;
    ''' typed text reaches mText through OnTextChanged.
    ''' </summary>
    Public Overrides Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal Value As String)
            mText = Value
            TextFormat()
        End Set
    End Property
    ''' <summary>
    ''' Copies the base text into mText on every change, whether typed or assigned, then calls the
    ''' base so TextChanged subscribers still run.
    ''' </summary>
    Protected Overrides Sub OnTextChanged(ByVal e As System.EventArgs)
        mText = MyBase.Text
        MyBase.OnTextChanged(e)
    End Sub
#Region " Methods "
    ''' <summary>
    ''' A non-empty value always reaches the base text unchanged. An empty value is written only
    ''' when Format is empty, so with a Format set, assigning "" leaves the old text on screen while
    ''' mText and moldText become empty.
    ''' </summary>
    Protected Sub TextFormat()
        moldText = mText
        If mFormat = "" Then
            MyBase.Text = mText
            Exit Sub
        End If
        If mText <> "" Then
            MyBase.Text = mText
        Else
            mText = ""
            Exit Sub
        End If
    End Sub
#End Region

End Class
