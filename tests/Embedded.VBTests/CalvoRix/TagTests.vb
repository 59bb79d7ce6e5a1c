Imports CalvoRix.Client.SystemStructure

Namespace CalvoRix
    Public Class TagTests
        <Fact>
        Public Sub NumericTagReadsBigAndLittleEndianBuffersWithTheirSign()
            Dim Tag As New NumericTag With {.LH = False, .Signed = True}
            Tag.SourceArray = New Byte() {&H12, &H34}
            Assert.Equal(&H1234L, Tag.BinaryValue)
            Tag.SourceArray = New Byte() {&HFF, &HFE}
            Assert.Equal(-2L, Tag.BinaryValue)
            Tag.LH = True
            Assert.Equal(-257L, Tag.BinaryValue)
        End Sub
    End Class
End Namespace
