' Whole-number box on CalvoRixTextBox with its filter locked to numbers. Value reads the base
' field mText as a Long. On validation, a value outside MinValue..MaxValue is undone by restoring
' moldText.
Imports System.ComponentModel
Public Class CalvoRixNumericBox
    Inherits CalvoRixTextBox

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
    ''' <summary>
    ''' Both bounds start at zero, so until they are set only 0 passes validation.
    ''' </summary>
    Private mMinValue, mMaxValue As Long
    Public Property Value() As Long
        Get
            If mText <> "" Then
                Return Long.Parse(mText)
            Else
                Return 0
            End If
        End Get
        Set(ByVal value As Long)

            Try
                Me.Text = value.ToString
            Catch
                ' If the assignment throws, the box is left empty instead of raising.
                Me.Text = ""
            End Try

        End Set
    End Property
    Protected Overrides Sub OnValidating(ByVal e As System.ComponentModel.CancelEventArgs)
        MyBase.OnValidating(e)
        Dim val As Long = Value
        ' Bounds are inclusive: with MinValue 1 and MaxValue 10, a value of 10 is kept and 11 is
        ' rolled back.
        If val >= MinValue And val <= MaxValue Then
            Exit Sub
        Else
            Me.Text = moldText
        End If
    End Sub
    Public Sub New()
        Filter = AcceptFilter.Number
    End Sub
    ''' <summary>
    ''' Hidden from the designer. The getter always reports Number and the setter ignores its
    ''' argument, so the filter cannot change.
    ''' </summary>
    <Browsable(False)> Public Overrides Property Filter() As CalvoRix.Lib.CalvoRixTextBox.AcceptFilter
        Get
            Return CalvoRixTextBox.AcceptFilter.Number
        End Get
        Set(ByVal value As CalvoRix.Lib.CalvoRixTextBox.AcceptFilter)
            MyBase.Filter = AcceptFilter.Number
        End Set
    End Property
End Class
