Imports CalvoRix.Lib

Namespace CalvoRixLib
    Public Class BoxesTests
        Private Class NumericBox
            Inherits CalvoRixNumericBox
            Public Sub Type(ByVal s As String)
                SelectAll()
                Paste(s)
            End Sub
            Public Sub Validate()
                OnValidating(New System.ComponentModel.CancelEventArgs)
            End Sub
        End Class

        Private Class LinkBox
            Inherits CalvoRixNumericLinkBox
            Public Sub Key(ByVal k As Keys)
                OnKeyDown(New KeyEventArgs(k))
            End Sub
        End Class

        Private Class DigitalBox
            Inherits CalvoRixDigitalNumber
            Public Function Refused(ByVal c As Char) As Boolean
                Dim e As New KeyPressEventArgs(c)
                OnKeyPress(e)
                Return e.Handled
            End Function
        End Class

        <Fact>
        Public Sub NumericBoxPutsBackTheLastValueWhenOutOfRange()
            Dim b As New NumericBox With {.MinValue = 0, .MaxValue = 100}
            b.Value = 42
            b.Type("77")
            b.Validate()
            Assert.Equal(77L, b.Value)
            b.Type("999")
            b.Validate()
            Assert.Equal("42", b.Text)
            Assert.Equal(42L, b.Value)
        End Sub

        <Fact>
        Public Sub LinkBoxFormatsHexAndOverwritesWithinLimits()
            Dim b As New LinkBox With {.Filter = CalvoRixNumericLinkBox.AcceptFilter.Hexadecimal, .Digits = 2, .MinValue = 0, .MaxValue = &HCF}
            b.Value = 171
            Assert.Equal("AB", b.Text)
            b.SelectionStart = 0
            b.Key(Keys.C)
            Assert.Equal(&HCBL, b.Value)
            b.SelectionStart = 0
            b.Key(Keys.F)
            Assert.Equal("CB", b.Text)
        End Sub

        <Fact>
        Public Sub DigitalNumberFormatsDecimalsAndRefusesLetters()
            Dim b As New DigitalBox With {.Digits = 2}
            b.Value = 3.14159
            Assert.Equal("3.14", b.Text)
            Assert.True(b.Refused("a"c))
            Assert.True(b.Refused("-"c))
            ' Two decimals are there already, so a digit is taken only to replace the whole text.
            Assert.True(b.Refused("7"c))
            b.SelectAll()
            Assert.False(b.Refused("7"c))
        End Sub
    End Class
End Namespace
