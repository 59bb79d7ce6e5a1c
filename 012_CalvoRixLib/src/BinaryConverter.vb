''' <summary>
''' Text and byte conversions used by the number boxes, the tag serializer and the controller
''' buffers: hex and binary text padded to a number of digits, BCD and the CRC8 check byte.
''' </summary>
Public Class BinaryConverter

    ''' <summary>DecToHex(255, 4) gives "00ff"; callers upper-case it where needed.</summary>
    Public Shared Function DecToHex(ByVal Value As Long, ByVal Digits As Integer) As String
        Return Convert.ToString(Value, 16).PadLeft(Digits, "0"c)
    End Function

    ''' <summary>"FF", "ff" and "0xFF" give 255.</summary>
    Public Shared Function HexToDec(ByVal Value As String) As Long
        Value = Value.Trim()
        If Value.StartsWith("0x", StringComparison.OrdinalIgnoreCase) Then Value = Value.Substring(2)
        Return Convert.ToInt64(Value, 16)
    End Function

    ''' <summary>DecToBin(5, 8) gives "00000101".</summary>
    Public Shared Function DecToBin(ByVal Value As Long, ByVal Digits As Integer) As String
        Return Convert.ToString(Value, 2).PadLeft(Digits, "0"c)
    End Function

    Public Shared Function BinToDec(ByVal Value As String) As Long
        Return Convert.ToInt64(Value.Trim(), 2)
    End Function

    ''' <summary>A value 0..99 as two BCD digits: 45 gives &amp;H45.</summary>
    Public Shared Function Bin2BCD(ByVal Value As Integer) As Byte
        Return CByte(((Value \ 10) Mod 10) * 16 + (Value Mod 10))
    End Function

    ''' <summary>CRC8 (polynomial x^8+x^5+x^4+1, reflected, start 0) of the whole buffer.</summary>
    Public Shared Function CRC(ByVal Buffer As Byte()) As Byte()
        Return CRC(Buffer, 0, Buffer.Length - 1)
    End Function

    ''' <summary>CRC8 of Buffer(FromIndex) to Buffer(ToIndex), both included; one byte is returned.</summary>
    Public Shared Function CRC(ByVal Buffer As Byte(), ByVal FromIndex As Integer, ByVal ToIndex As Integer) As Byte()
        Dim c As Integer = 0
        For i As Integer = FromIndex To ToIndex
            c = c Xor Buffer(i)
            For b As Integer = 0 To 7
                If (c And 1) <> 0 Then
                    c = (c >> 1) Xor &H8C
                Else
                    c = c >> 1
                End If
            Next
        Next
        Return New Byte() {CByte(c)}
    End Function

End Class
