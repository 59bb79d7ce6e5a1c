' Offers shared helpers that shorten or filter strings and apply a single-byte XOR to streams.
' Encrypt rewrites its stream in place, while Decrypt returns a new MemoryStream. Because XOR with
' the same seed undoes itself, each method reverses the other.
Namespace Utility
Public Class StringConverter

    Public Shared Function CutDescription(ByVal nchars As Integer, ByVal stringtocut As String) As String
        If stringtocut.Length > nchars Then
            ' The result is exactly nchars long. For example, with nchars 10, a 21-character text
            ' keeps its first 7 characters plus three dots.
            stringtocut = stringtocut.Substring(0, nchars - 3) & "..."
        End If
        Return stringtocut
    End Function
    Public Shared Function DeleteControlChars(ByVal stringtoclean As String) As String
        Dim i As Integer
        Dim Reply As String = ""
        For i = 0 To stringtoclean.Length - 1
            If (stringtoclean.Chars(i) <> vbCr) And (stringtoclean.Chars(i) <> vbLf) And (stringtoclean.Chars(i) <> vbTab) Then
                Reply = Reply & stringtoclean.Chars(i)
            Else
                ' Each CR, LF or tab becomes one space, so the length is unchanged: "a", CR, LF,
                ' "b" gives "a  b".
                Reply = Reply & " "
            End If
        Next i
        Return Reply
    End Function
    Public Shared Function Clean(ByVal stringtoclean As String) As String
        Dim i As Integer
        Dim Reply As String = ""
        For i = 0 To stringtoclean.Length - 1
            ' Only codes 32 through 127 are kept; all other characters are dropped rather than
            ' replaced.
            If (stringtoclean.Chars(i) >= Chr(32)) And (stringtoclean.Chars(i) <= Chr(127)) Then
                Reply = Reply & stringtoclean.Chars(i)
            End If
        Next i
        Return Reply
    End Function
End Class

Public Class Crypto

    Public Shared Sub Encrypt(ByRef stream As System.IO.Stream, ByVal Seed As Byte)
        Dim tmp As Byte
        Dim position As Long
        Dim streamend As Long = stream.Length

        stream.Position = 0
        For position = 0 To streamend - 1
            ' The position is reset before both the read and the write because ReadByte advances
            ' it, so the stream must be seekable and writable.
            stream.Position = position
            tmp = CType(stream.ReadByte(), Byte)
            stream.Position = position
            stream.WriteByte(tmp Xor Seed)
        Next position
        stream.Position = 0
    End Sub
    Public Shared Function Decrypt(ByRef stream As System.IO.Stream, ByVal Seed As Byte) As System.IO.Stream
        Dim tmp As Byte
        Dim position As Long
        Dim streamend As Long = stream.Length
        Dim cryptStream As New System.IO.MemoryStream()

        stream.Position = 0
        For position = 0 To streamend - 1
            stream.Position = position
            tmp = CType(stream.ReadByte(), Byte)
            cryptStream.WriteByte(tmp Xor Seed)
        Next position

        cryptStream.Position = 0
        Return cryptStream
    End Function
End Class
End Namespace
