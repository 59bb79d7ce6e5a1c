' Describes data-point address ranges and a three-part OPC item path. A Source is a channel, a
' header and an inclusive from/to address range. It is written as dot-separated zero-padded hex,
' and Parse reads that form back. The shared helpers compare two ranges on the same channel and
' header: IsContained tests nesting, Optimizable tests that the range ends are close, and Link
' widens one range to cover both. OPCSource splits and rebuilds a backslash-separated machine,
' server and item string.
Imports CalvoRix.Common.Utils
Imports System.Text.RegularExpressions

Namespace Common.Network

    Public Class Source
        ''' <summary>
        ''' Largest difference between range ends, in addresses, that Optimizable still accepts.
        ''' </summary>
        Private Const OPTIMIZEDISTANCE As Long = 20
        Public Channel As Integer = 1
        Public Header As Long = 1
        Public FromAddress As Long = 0
        Public ToAddress As Long = 0

        ''' <summary>
        ''' Example: channel 1, header &amp;H2A, range &amp;H100 to &amp;H10F gives
        ''' "01.0002A.00100.0010F". Parse turns this string back into the same values.
        ''' </summary>
        Overrides Function ToString() As String
            Dim s As String
            s = Hex(Channel).PadLeft(2, "0"c)
            s += "." + Hex(Header).PadLeft(5, "0"c)
            s += "." + Hex(FromAddress).PadLeft(5, "0"c)
            s += "." + Hex(ToAddress).PadLeft(5, "0"c)
            Return s
        End Function
        Function ChannelAndHeaderToString() As String
            Dim s As String
            s = Hex(Channel).PadLeft(2, "0"c)
            s += "." + Hex(Header).PadLeft(5, "0"c)
            Return s
        End Function
        ''' <summary>
        ''' The range is inclusive at both ends, so &amp;H100 to &amp;H10F gives 16.
        ''' </summary>
        Function Length() As Long
            Length = ToAddress - FromAddress + 1
        End Function

        ''' <summary>
        ''' Only the end addresses decide. The ranges are ordered by start, and the result is true
        ''' when the later-starting range ends at most 20 past the other's end. Example:
        ''' &amp;H10..&amp;H20 and &amp;H18..&amp;H30 give 16, so the result is true. When channel
        ''' or header differ, the function reaches its end and returns the Boolean default, False.
        ''' </summary>
        Shared Function Optimizable(SourceA As Source, SourceB As Source) As Boolean
            If SourceA.Channel = SourceB.Channel And SourceA.Header = SourceB.Header Then
                Dim f1, f2, t1, t2 As Long
                If SourceA.FromAddress <= SourceB.FromAddress Then
                    f1 = SourceA.FromAddress
                    t1 = SourceA.ToAddress
                    f2 = SourceB.FromAddress
                    t2 = SourceB.ToAddress
                Else
                    f1 = SourceB.FromAddress
                    t1 = SourceB.ToAddress
                    f2 = SourceA.FromAddress
                    t2 = SourceA.ToAddress
                End If
                If (t2 - t1) <= OPTIMIZEDISTANCE Then
                    Return True
                Else
                    Return False
                End If
            End If
        End Function

        ''' <summary>
        ''' True when A's range lies inside B's, both ends inclusive, on the same channel and
        ''' header. Example: "01.0002A.00110.0011F" lies within "01.0002A.00100.001FF".
        ''' </summary>
        Shared Function IsContained(sSourceA As String, sSourceB As String) As Boolean
            Dim f1, f2, t1, t2 As Long
            Dim SourceA As Source = Parse(sSourceA)
            Dim SourceB As Source = Parse(sSourceB)
            If SourceA.Channel = SourceB.Channel And SourceA.Header = SourceB.Header Then
                f1 = SourceA.FromAddress
                t1 = SourceA.ToAddress
                f2 = SourceB.FromAddress
                t2 = SourceB.ToAddress
                If f1 >= f2 And t1 <= t2 Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Widens SourceA in place to the smallest start and largest end of the two ranges. Channel
        ''' and header are not compared.
        ''' </summary>
        Shared Sub Link(ByRef SourceA As Source, SourceB As Source)
            Dim f1, f2, t1, t2 As Long
            Dim NewSource As New Source
            f1 = SourceA.FromAddress
            t1 = SourceA.ToAddress
            f2 = SourceB.FromAddress
            t2 = SourceB.ToAddress
            SourceA.FromAddress = IIf(f1 < f2, f1, f2)
            SourceA.ToAddress = IIf(t1 > t2, t1, t2)
        End Sub
        ''' <summary>
        ''' Takes runs of 1 to 7 hex digits as the four fields. Any other match count, such as a run
        ''' longer than seven digits that splits in two, leaves the defaults: channel 1, header 1,
        ''' addresses 0.
        ''' </summary>
        Shared Function Parse(s As String) As Source
            Dim r As Regex = New Regex("[A-Fa-f0-9]{1,7}")
            Parse = New Source()
            Dim c = r.Matches(s)
            If c.Count = 4 Then
                Parse.Channel = Val("&H" + c(0).ToString)
                Parse.Header = Val("&H" + c(1).ToString)
                Parse.FromAddress = Val("&H" + c(2).ToString)
                Parse.ToAddress = Val("&H" + c(3).ToString)
            End If
        End Function
    End Class

    Public Class OPCSource

        Public Machine As String
        Public Server As String
        Public Item As String

        ''' <summary>
        ''' Example: "M1\Srv\Tag" gives M1, Srv and Tag. With no backslash, or with only one, the
        ''' first or second search finds none, so Item becomes the whole string and fields not found
        ''' keep their previous values.
        ''' </summary>
        Sub Parse(ByVal s As String)
            Dim i1 As Integer
            Dim i2 As Integer
            i1 = s.IndexOf("\", 0)
            If i1 >= 0 Then
                Machine = s.Substring(0, i1)
            End If
            i2 = s.IndexOf("\", i1 + 1)
            If i2 >= 0 Then
                Server = s.Substring(i1 + 1, i2 - i1 - 1)
            End If
            Item = s.Substring(i2 + 1)
        End Sub

        ''' <summary>
        ''' Joins the three parts with backslashes, which is the form that Parse splits.
        ''' </summary>
        Function ToString() As String

            Return Machine + "\" + Server + "\" + Item

        End Function

        Sub New()

        End Sub
    End Class

End Namespace
