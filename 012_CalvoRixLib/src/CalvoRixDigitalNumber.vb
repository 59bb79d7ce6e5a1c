' Edits a decimal number with a fixed count of fraction digits, using invariant formatting. The
' KeyPress handler filters keys against Digits and Signed. Value parses the text or rewrites it in
' the current format, and both the Digits setter and the Leave handler run Value = Value so the
' text snaps to that format.
Imports System.ComponentModel
Imports System.Globalization
Public Class CalvoRixDigitalNumber
    Inherits System.Windows.Forms.TextBox
    ''' <summary>
    ''' Shared by all instances. It fixes the decimal separator to ".", which is the only separator
    ''' the KeyPress filter lets through.
    ''' </summary>
    Protected Shared nfi As NumberFormatInfo = NumberFormatInfo.InvariantInfo

#Region "Descripcion"
    Private mDigits As Integer
    Private mSigned As Boolean
#End Region
    Public Sub New()
        MyBase.New()
        mSigned = False
    End Sub
    <Browsable(True)> Public Overridable Property Digits() As Integer
        Get
            Return mDigits
        End Get
        Set(ByVal value As Integer)
            mDigits = value
            ' Reading Value parses the text and writing it reformats. Changing Digits from 0 to 2
            ' turns "5" into "5.00", and empty text reads as 0, so it becomes "0.00".
            Value = Value
        End Set
    End Property
    <Browsable(True)> Public Overridable Property Signed() As Boolean
        Get
            Return mSigned
        End Get
        Set(ByVal value As Boolean)
            mSigned = value
        End Set
    End Property
    Protected Overridable Sub CalvoRixTextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If mDigits = 0 Then
            If Not mSigned Then
                e.Handled = Not (Char.IsDigit(e.KeyChar) Or Char.IsControl(e.KeyChar))

            Else
                e.Handled = Not (Char.IsDigit(e.KeyChar) Or Char.IsControl(e.KeyChar) Or e.KeyChar = "-")
            End If
        Else
            ' puntoPos ends as the count of characters after the last dot, whatever the caret
            ' position. For "3.14" it is 2.
            Dim puntoColocado As Boolean = False
            Dim puntoPos As Integer
            For i As Integer = 0 To Me.Text.Length - 1
                If puntoColocado Then puntoPos += 1
                If Me.Text.Chars(i) = "." Then
                    puntoColocado = True
                    puntoPos = 0
                End If

            Next


            If Not mSigned Then
                e.Handled = Not (Char.IsDigit(e.KeyChar) Or Char.IsControl(e.KeyChar) Or e.KeyChar = ".")
            Else
                e.Handled = Not (Char.IsDigit(e.KeyChar) Or Char.IsControl(e.KeyChar) Or e.KeyChar = "." Or e.KeyChar = "-")
            End If

            If e.KeyChar = "." Then
                If puntoColocado Then e.Handled = True
            End If
            ' Once that count reaches Digits, keys are blocked unless the whole text is selected,
            ' because typing then replaces all of it.
            If puntoPos >= Digits Then
                If Me.SelectionLength = Me.Text.Length Then
                Else
                    e.Handled = True
                End If
            End If


        End If

        ' Control characters such as Backspace stay allowed even after the limits above set
        ' Handled.
        If Char.IsControl(e.KeyChar) Then e.Handled = False

    End Sub
    Public Property Value() As Double
        Get
            Dim v As Double
            If Double.TryParse(Me.Text, Globalization.NumberStyles.Float, nfi, v) Then
                Return v
            End If
            Return 0.0
        End Get
        Set(ByVal value As Double)
            Dim f As String = ""
            If mDigits = 0 Then
                f = "0"
            Else
                ' For Digits 2 the format is "0.00", so 3.14159 is shown as "3.14". For Digits 0
                ' it is "0", so no fraction is shown.
                f = f.PadRight(mDigits, "0")
                f = "0." & f
            End If
            MyBase.Text = value.ToString(f, nfi)
        End Set
    End Property

    Private Sub CalvoRixDigitalNumber_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave

        ' Skipping empty text keeps a cleared box empty instead of filling it with zero.
        If Me.Text <> "" Then Value = Value
    End Sub
End Class
