' Evaluates a text arithmetic expression by rewriting it as a string. Constants and variables are
' first replaced by their numeric text. Regular-expression passes then collapse powers, products,
' function calls, sums and redundant parentheses into numbers until one number remains. The
' constructor scans the expression for identifiers and creates a Variable for each, all starting
' at 0, and callers set their Value before calling Evaluate. FirstZero bisects on the first
' variable to find a sign change, and InvEvaluate reuses it by temporarily appending a subtraction
' of a target value.
Imports System.Text.RegularExpressions
Imports System.Collections.Specialized
Imports System.Collections

Public Class Formula

    Private nfi As System.Globalization.NumberFormatInfo = _
        System.Globalization.NumberFormatInfo.InvariantInfo

    Public Expression As String
    ''' <summary>
    ''' Filled by the constructor in the order names appear in Expression, and FirstZero always
    ''' varies the item at index 0. A repeated name yields repeated entries, and DoVariables uses
    ''' the first one it finds.
    ''' </summary>
    Public Variables As New ArrayList()

    Public Class Variable
        Public Name As String
        Public Value As Double
    End Class

    ''' <summary>
    ''' Solves Expression(x) = y for the first variable by shifting the function down by y and
    ''' searching for its zero in [XMin, XMax]. For example, "2*x" with y = 6 becomes "2*x-6", whose
    ''' root is near 3. A negative y produces "--", which Evaluate turns into "+".
    ''' </summary>
    Public Function InvEvaluate(ByVal y As Double, ByVal XMin As Double, _
                                ByVal XMax As Double, ByVal Epsilon As Double) As Double

        Dim temp As String = Me.Expression
        Me.Expression &= "-" & y.ToString(nfi)
        Dim res As Double
        Try
            res = Me.FirstZero(XMin, XMax, Epsilon)
        Finally
            ' The Finally block restores the original text even when FirstZero throws, so a failed
            ' search leaves Expression unchanged.
            Me.Expression = temp
        End Try
        Return res

    End Function

    ''' <summary>
    ''' Bisection on Variables(0) that halves [Min, Max] each pass, keeping the half whose end
    ''' values still differ in sign. It stops once |f(Max) - f(Min)| &lt;= Epsilon, which tests
    ''' function values rather than interval width, and returns the midpoint. An expression with no
    ''' variables makes Variables(0) throw. The variable is left holding the last Max evaluated.
    ''' </summary>
    Public Function FirstZero(ByVal VarMin As Double, ByVal VarMax As Double, _
                             ByVal Epsilon As Double) As Double

        Dim V As Variable = CType(Me.Variables(0), Variable)
        Dim Min As Double = VarMin, Max As Double = VarMax, x As Double
        V.Value = Min
        Dim fMin As Double = Me.Evaluate()
        V.Value = Max
        Dim fMax As Double = Me.Evaluate(), f As Double

        Do
            ' Sign(0) is 0, so a zero at only one end still counts as a sign change. For example,
            ' with fMin = 0 and fMax = 4, every midpoint with positive f becomes Max, closing in
            ' on Min. Math.Sign throws ArithmeticException if Evaluate returned NaN.
            If Math.Sign(fMin) <> Math.Sign(fMax) Then
                x = (Min + (Max - Min) / 2)
                V.Value = x
                f = Me.Evaluate()
                If Math.Sign(f) = Math.Sign(fMin) Then
                    Min = x
                Else
                    Max = x
                End If
            Else
                ' This branch is reached only when both ends share a sign. Min is returned only
                ' when both ends are exactly zero, and every other case throws.
                If Math.Sign(fMin) = 0 Then
                    Return Min
                Else : Throw New Exception()
                End If
            End If
            ' Both ends are re-evaluated each pass so the loop test compares the current bracket.
            V.Value = Min
            fMin = Me.Evaluate()
            V.Value = Max
            fMax = Me.Evaluate()

        Loop While ((Math.Abs(fMax - fMin) > Epsilon))
        Return ((Max + Min) / 2)

    End Function

    ''' <summary>
    ''' Each outer pass applies rewrites in a fixed order: power, multiply/divide, min/max,
    ''' two-argument functions, one-argument functions, sign cleanup, add/subtract, then unwrapping
    ''' parentheses. Each inner While repeats until its pattern stops matching. A pass that changes
    ''' nothing returns NaN instead of looping forever.
    ''' </summary>
    Public Function Evaluate() As Double
        Dim e As String

        ' The lookbehind keeps a base from starting inside a longer number or right after ')'.
        ' Replace handles non-overlapping matches left to right, so "2^3^2" becomes "8^2" on one
        ' sweep, then 64.
        Dim expPow As New Regex("((?<![\d.)]\s*)\-?\d+\.?\d*)\s*(\^)\s*(\-?\d+\.?\d*)")
        ' With no lookbehind, the leftmost pair reduces first, so "1-2-3" gives "-1-3", then -4.
        Dim expAddSub As New Regex("(\-?\d+\.?\d*)\s*([-+])\s*(\-?\d+\.?\d*)")
        Dim expMulDiv As New Regex("((?<![\d.)]\s*)\-?\d+\.?\d*)\s*([*/])\s*(\-?\d+\.?\d*)")
        Dim expFunc1 As New Regex("(exp|ln|log|abs|sqr|sqrt|sin|cos|tan|asin" & _
            "|acos|atan|ni1000|pt100)\(\s*(\-?\d+\.?\d*)\s*\)", RegexOptions.IgnoreCase)
        Dim expFunc2 As New Regex("(atan2|and|or|xor|gray2bin|rightshift" & _
            "|leftshift)\(\s*(\-?\d+\.?\d*)\s*,\s*(\-?\d+\.?\d*)" & _
            "\s*\)", RegexOptions.IgnoreCase)
        ' Group 3 collects every argument except the last through its repeated captures, and group
        ' 4 holds the last, so at least two arguments are needed.
        Dim expFuncN As New Regex("(min|max)\((\s*(\-?\d+\.?\d*)\s*,)" & _
            "+\s*(\-?\d+\.?\d*)\s*\)", RegexOptions.IgnoreCase)
        ' Drops a unary plus after an operator, so "3*+2" becomes "3*2", which the next pass
        ' multiplies.
        Dim expSign As New Regex("([-+/*^])\s*\+")
        Dim expInvertSign As New Regex("\-\s*\-")
        ' Unwraps only when no letter or digit precedes '(', so "sin(1)" is left for expFunc1.
        Dim expPar As New Regex("(?<![A-Za-z0-9])\(\s*([-+]?\d+.?\d*)\s*\)")
        Dim expLot As New Regex("^\s*[-+]?\d+\.?\d*\s*$")
        ' Matches e or pi only as whole words: a neighbouring letter, digit, underscore or dot
        ' prevents the match.
        Dim expConstants As New Regex("\s*(?<![\w.])(e|pi)(?![\w.])\s*", RegexOptions.IgnoreCase)
        ' The (?!\() lookahead together with \b rejects names followed directly by '(', so
        ' function names survive substitution.
        Dim expCapitalLetter As New Regex("\s*([A-Z_a-z]+[A-Z_a-z.0-9]*[A-Z_a-z]*\b(?!\())\s*", _
                                           RegexOptions.IgnoreCase)

        e = Expression.ToLower()
        ' Constants must go first, because expCapitalLetter would otherwise treat pi and e as
        ' variables and replace them with their 0 values.
        e = expConstants.Replace(e, AddressOf DoConstants)
        e = expCapitalLetter.Replace(e, AddressOf DoVariables)

        While (expLot.IsMatch(e) = False)
            ' Snapshot that lets the pass detect when no rewrite applied.
            Dim et As String = e
            While expPow.IsMatch(e)
                e = expPow.Replace(e, AddressOf DoPower)
            End While
            While expMulDiv.IsMatch(e)
                e = expMulDiv.Replace(e, AddressOf DoMulDiv)
            End While
            While expFuncN.IsMatch(e)
                e = expFuncN.Replace(e, AddressOf DoFuncN)
            End While
            While expFunc2.IsMatch(e)
                e = expFunc2.Replace(e, AddressOf DoFunc2)
            End While
            While expFunc1.IsMatch(e)
                e = expFunc1.Replace(e, AddressOf DoFunc1)
            End While
            e = expSign.Replace(e, "$1")
            e = expInvertSign.Replace(e, "+")
            While expAddSub.IsMatch(e)
                e = expAddSub.Replace(e, AddressOf DoAddSub)
            End While
            ' Unwrapping lets the outer operators match on the next pass. For example, "2*(3+4)"
            ' becomes "2*(7)", then "2*7", and the next pass gives 14.
            e = expPar.Replace(e, "$1")
            Select Case e
                ' "NaN" is what Double.ToString writes for results such as ln(-1). No pattern can
                ' reduce it further.
                Case "NaN" : Return Double.NaN
                ' An unchanged text cannot be reduced further, for example "1/0" becomes
                ' "Infinity" and ends here as NaN.
                Case et : Return Double.NaN
            End Select
        End While
        Return Convert.ToDouble(e, nfi)
    End Function

    ''' <summary>
    ''' Lists every identifier match in the raw Expression in order of appearance, including
    ''' repeats, with names kept in their original case.
    ''' </summary>
    Public Function GetVariablesName() As StringCollection

        Dim expCapitalLetter As New Regex("\s*([A-Z_a-z]+[A-Z_a-z.0-9]*[A-Z_a-z]*\b(?!\())\s*", _
                                           RegexOptions.IgnoreCase)
        Dim m As Match
        Dim matches As MatchCollection

        matches = expCapitalLetter.Matches(Me.Expression)
        Dim _sc As New StringCollection()
        For Each m In matches
            _sc.Add(m.Groups(1).Value)
        Next
        Return _sc
    End Function

    ''' <summary>
    ''' Returns the full-precision text of pi or e, and the spaces the pattern matched around the
    ''' name are dropped with it.
    ''' </summary>
    Private Function DoConstants(ByVal m As Match) As String
        Dim result As Double
        Select Case m.Groups(1).Value.ToUpper()
            Case "PI"
                result = Math.PI
                Return result.ToString(nfi)
            Case "E"
                result = Math.E
                Return result.ToString(nfi)
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Finds the first Variable whose name matches case-insensitively; a name with no matching
    ''' Variable becomes "0".
    ''' </summary>
    Private Function DoVariables(ByVal m As Match) As String
        Dim value As String = "0"
        Dim S As String = m.Groups(1).Value.ToUpper()
        Dim V As Variable
        For Each V In Me.Variables
            If (V.Name.ToUpper() = S) Then
                value = V.Value.ToString(nfi)
                Exit For
            End If
        Next
        Return value
    End Function

    ''' <summary>
    ''' Either operand may carry a leading minus, so "2^-1" gives "0.5".
    ''' </summary>
    Private Function DoPower(ByVal m As Match) As String
        Dim x As Double = Convert.ToDouble(m.Groups(1).Value, nfi)
        Dim y As Double = Convert.ToDouble(m.Groups(3).Value, nfi)
        Return Math.Pow(x, y).ToString(nfi)

    End Function

    ''' <summary>
    ''' Division by zero yields Infinity or NaN text instead of throwing, because these are Double
    ''' operations.
    ''' </summary>
    Private Function DoMulDiv(ByVal m As Match) As String
        Dim V1 As Double = Convert.ToDouble(m.Groups(1).Value, nfi)
        Dim V2 As Double = Convert.ToDouble(m.Groups(3).Value, nfi)
        Dim result As Double
        Select Case m.Groups(2).Value
            Case "/"
                result = V1 / V2
                Return result.ToString(nfi)
            Case "*"
                result = V1 * V2
                Return result.ToString(nfi)
            Case Else
                Return ""
        End Select
    End Function

    Private Function DoAddSub(ByVal m As Match) As String
        Dim V1 As Double = Convert.ToDouble(m.Groups(1).Value, nfi)
        Dim V2 As Double = Convert.ToDouble(m.Groups(3).Value, nfi)
        Dim result As Double
        Select Case m.Groups(2).Value
            Case "+"
                result = V1 + V2
                Return result.ToString(nfi)
            Case "-"
                result = V1 - V2
                Return result.ToString(nfi)
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Trigonometric functions work in radians as in Math. For ni1000 and pt100, the argument is
    ''' passed to Ni1000.GetTemperature and Pt100.GetTemperature respectively.
    ''' </summary>
    Private Function DoFunc1(ByVal m As Match) As String
        Dim V As Double = Convert.ToDouble(m.Groups(2).Value, nfi)
        Dim result As Double
        Select Case m.Groups(1).Value.ToUpper()
            Case "EXP"
                result = Math.Exp(V)
                Return result.ToString(nfi)
            Case "LN"
                result = Math.Log(V)
                Return result.ToString(nfi)
            Case "LOG"
                result = Math.Log10(V)
                Return result.ToString(nfi)
            Case "ABS"
                result = Math.Abs(V)
                Return result.ToString(nfi)
            Case "SQR", "SQRT"
                result = Math.Sqrt(V)
                Return result.ToString(nfi)
            Case "SIN"
                result = Math.Sin(V)
                Return result.ToString(nfi)
            Case "COS"
                result = Math.Cos(V)
                Return result.ToString(nfi)
            Case "TAN"
                result = Math.Tan(V)
                Return result.ToString(nfi)
            Case "ASIN"
                result = Math.Asin(V)
                Return result.ToString(nfi)
            Case "ACOS"
                result = Math.Acos(V)
                Return result.ToString(nfi)
            Case "ATAN"
                result = Math.Atan(V)
                Return result.ToString(nfi)
            Case "NI1000"
                result = Ni1000.GetTemperature(V)
                Return result.ToString(nfi)
            Case "PT100"
                result = Pt100.GetTemperature(V)
                Return result.ToString(nfi)
            Case Else
                Return ""
        End Select
    End Function

    Private Function DoFunc2(ByVal m As Match) As String
        Dim V1 As Double = Convert.ToDouble(m.Groups(2).Value, nfi)
        Dim V2 As Double = Convert.ToDouble(m.Groups(3).Value, nfi)
        Dim result As Double
        Select Case m.Groups(1).Value.ToUpper()
            Case "ATAN2"
                result = Math.Atan2(V1, V2)
                Return result.ToString(nfi)
            Case "AND"
                ' Implicit conversion to Long rounds to the nearest integer, with ties going to
                ' the even value, before the bitwise operation.
                Dim l1 As Long = V1
                Dim l2 As Long = V2
                result = l1 And l2
                Return result.ToString(nfi)
            Case "OR"
                Dim l1 As Long = V1
                Dim l2 As Long = V2
                result = l1 Or l2
                Return result.ToString(nfi)
            Case "XOR"
                Dim l1 As Long = V1
                Dim l2 As Long = V2
                result = l1 Xor l2
                Return result.ToString(nfi)
            Case "RIGHTSHIFT"
                Dim l As Int64 = Convert.ToInt64(V1)
                ' Convert.ToByte throws for shift counts outside 0-255.
                Dim s As Byte = Convert.ToByte(V2)

                ' Integer division by 2^s shifts right, so rightshift(20,2) gives 20 \ 4 = 5.
                l = l \ Math.Pow(2, s)
                Return l.ToString()

            Case "LEFTSHIFT"
                Dim l As Int64 = Convert.ToInt64(V1)
                Dim s As Byte = Convert.ToByte(V2)
                Dim i As Int32
                Dim mask As Long = 0
                ' Builds a mask of the low s bits, so s = 3 gives 7.
                For i = 0 To s - 1
                    mask += CLng(Math.Pow(2, i))
                Next

                ' The value is cut to its low s bits, shifted left by s, then its low s bits
                ' cleared. For example, leftshift(13,2): 13 And 3 = 1, 1*4 = 4, and 4 And Not 3 =
                ' 4.
                Dim masking As Long = Not mask
                l = l And mask
                Dim res As Long = l * CLng(Math.Pow(2, s))
                res = res And masking
                Return res.ToString()
            Case "GRAY2BIN" ' V1 gray code V2 number of bits (max 16)
                Dim gray As Int64 = Convert.ToInt64(V1) And &HFFFF
                Dim bit As Byte = Convert.ToByte(V2)
                ' gray keeps only its low 16 bits, so requests above 16 bits return "0".
                If (bit > 16) Then
                    Return "0"
                End If

                Dim lastbit As Boolean = False
                Dim binlastbit As Boolean = False
                Dim ret As Long = 0

                ' Each binary bit is the running XOR of all Gray bits from the top down. For
                ' example, gray 6 (110) sets bit 2 to give 4, and bits 1 and 0 cancel to 0, so the
                ' result is 4.
                For i As Integer = (bit + 1) To 0 Step -1
                    binlastbit = (gray And Math.Pow(2, i)) <> 0
                    If (lastbit Xor binlastbit) Then
                        ret = ret + CLng(Math.Pow(2, i))
                    End If
                    lastbit = (lastbit Xor binlastbit)
                Next
                Return ret.ToString()
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Sorts all arguments ascending and takes the first or last. For example, max(3,-1,7) sorts to
    ''' -1,3,7 and returns 7.
    ''' </summary>
    Private Function DoFuncN(ByVal m As Match) As String

        Dim list As New ArrayList()
        Dim c As Capture
        For Each c In m.Groups(3).Captures
            list.Add(Convert.ToDouble(c.Value, nfi))
        Next
        list.Add(Convert.ToDouble(m.Groups(4).Value, nfi))
        Dim result As Double
        Select Case m.Groups(1).Value.ToUpper()
            Case "MIN"
                list.Sort()
                result = Convert.ToDouble(list(0), nfi)
                Return result.ToString(nfi)
            Case "MAX"
                list.Sort()
                result = Convert.ToDouble(list(list.Count - 1), nfi)
                Return result.ToString(nfi)
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Creates one Variable for each identifier found, starting at 0.0; the first one becomes the
    ''' variable FirstZero and InvEvaluate solve for.
    ''' </summary>
    Public Sub New(ByVal Expression As String)
        Me.Expression = Expression
        Dim cs As StringCollection = Me.GetVariablesName()
        Dim s As String
        For Each s In cs
            Dim v As New Variable()
            v.Name = s
            v.Value = 0.0
            Me.Variables.Add(v)
        Next

    End Sub

End Class
