Imports CalvoRix.Lib

Namespace CalvoRixLib
    Public Class BinaryConverterTests
        <Fact>
        Public Sub ConvertsBcdBinaryAndCrc8()
            Assert.Equal(CByte(&H45), BinaryConverter.Bin2BCD(45))
            Assert.Equal("00000101", BinaryConverter.DecToBin(5, 8))
            Assert.Equal(5L, BinaryConverter.BinToDec("101"))
            ' CRC8 check value of "123456789" (x^8+x^5+x^4+1, reflected).
            Dim buf As Byte() = System.Text.Encoding.ASCII.GetBytes("x123456789x")
            Assert.Equal(CByte(&HA1), BinaryConverter.CRC(buf, 1, 9)(0))
            Assert.Equal(CByte(0), BinaryConverter.CRC(New Byte() {&H12, BinaryConverter.CRC(New Byte() {&H12})(0)})(0))
        End Sub
    End Class
End Namespace
