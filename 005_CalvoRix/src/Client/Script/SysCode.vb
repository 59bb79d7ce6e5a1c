' Runs a small line-based command script against the form held in the shared RunnableForm field.
' Execute splits the script at carriage returns, upper-cases each line and tests it against every
' instruction pattern. Because there is no else between the tests, one line can trigger several
' commands, always dispatched in this order: OPENSYSTEM, OPENPAGE, SHELL, TILEHORIZONTAL,
' TILEVERTICAL, CLOSEHMI. Each match is handed to RunnableForm.ThreadSafeInvoker as a delegate,
' together with the captured operand when the instruction takes one. RunnableForm must be assigned
' before Execute runs, otherwise every matched command is skipped without error.
Imports System
Imports CalvoRix.Client.SystemStructure
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Reflection
Imports System.Drawing.Printing
Imports System.IO.Compression
Imports System.Windows.Forms
Imports CalvoRix.Client
Imports CalvoRix.Client.Serializer
Imports CalvoRix.Client.Page
Imports CalvoRix.Client.Session.SystemSession
Imports CalvoRix.Lib
Imports CalvoRix.Common
Imports DataLoggers
Imports System.Text.RegularExpressions

Namespace Client.Script

    Public Class SysCode

        ''' <summary>
        ''' Signature of the one-operand form methods (OpenSystem, OpenPage, Shell), so they can be
        ''' passed to ThreadSafeInvoker with a one-element argument array.
        ''' </summary>
        Private Delegate Sub ThreadSafeOperand1(ByVal op1 As String)

#Region "Syntax definition"

        ''' <summary>
        ''' Shared by every SysCode instance, so a single assignment serves all scripts run through
        ''' this class.
        ''' </summary>
        Public Shared RunnableForm As IRunnableForm
        ''' <summary>
        ''' Patterns are matched against the upper-cased line, so the keywords are written in upper
        ''' case and the captured Operand1 comes back upper-cased too. The optional leading and
        ''' trailing carriage-return and line-feed runs let a piece that still begins with a line
        ''' feed match.
        ''' </summary>
        Const REGEX_OPENPAGE As String = "\r*\n*(?<Istruction>OPENPAGE\s*\x28)\s*(?<Operand1>[\x2C\xC1\xC0\x3A\x2F\x2E\x2D\x5Ca-z A-Z 0-9]+)\x29\r*\n*"
        Const REGEX_OPENSYSTEM As String = "\r*\n*(?<Istruction>OPENSYSTEM\s*\x28)\s*(?<Operand1>[\x2C\xC1\xC0\x3A\x2F\x2E\x2D\x5Ca-z A-Z 0-9]+)\x29\r*\n*"
        Const REGEX_TILEHORIZONTAL As String = "\r*\n*(?<Istruction>TILEHORIZONTAL)\s*\r*\n*"
        Const REGEX_TILEVERTICAL As String = "\r*\n*(?<Istruction>TILEVERTICAL)\s*\r*\n*"
        Const REGEX_CLOSEHMI As String = "\r*\n*(?<Istruction>CLOSEHMI)\s*\r*\n*"
        ''' <summary>
        ''' Unlike OPENPAGE and OPENSYSTEM, the SHELL operand class has no digits, so an operand
        ''' containing a digit makes the match fail and the instruction is ignored.
        ''' </summary>
        Const REGEX_SHELL As String = "\r*\n*(?<Istruction>SHELL\s*\x28)\s*(?<Operand1>[\x3A\x2F\x2E\x5Ca-z A-Z]+)\x29\r*\n*"

#End Region

        Public Sub Execute(ByVal Code As String)
            Dim vbCrLf(0) As Char
            vbCrLf(0) = ControlChars.Cr
            If Code = "" Then Return
            Dim scmd As String()
            Dim i As Integer
            Dim m As Match
            Dim op1 As String
            ' Splitting on CR alone leaves the LF of each CRLF pair at the start of the next
            ' piece, which the patterns tolerate. An empty script has already returned before this
            ' point.
            scmd = Code.Split(vbCrLf)
            For i = 0 To scmd.Length - 1
                If scmd(i) <> ControlChars.Cr Then
                    ' Regex.Match is not anchored, so the instruction may appear anywhere in the
                    ' line and any surrounding text is ignored.
                    m = Regex.Match(scmd(i).ToUpper, REGEX_OPENSYSTEM)
                    If m.Success Then
                        op1 = m.Groups.Item("Operand1").Value
                        If RunnableForm IsNot Nothing Then
                            Dim op As ThreadSafeOperand1 = AddressOf RunnableForm.OpenSystem
                            RunnableForm.ThreadSafeInvoker(op, New Object() {op1})
                        End If
                    End If
                    m = Regex.Match(scmd(i).ToUpper, REGEX_OPENPAGE)
                    If m.Success Then
                        op1 = m.Groups.Item("Operand1").Value
                        If RunnableForm IsNot Nothing Then
                            Dim op As ThreadSafeOperand1 = AddressOf RunnableForm.OpenPage
                            RunnableForm.ThreadSafeInvoker(op, New Object() {op1})

                        End If

                    End If
                    m = Regex.Match(scmd(i).ToUpper, REGEX_SHELL)
                    If m.Success Then
                        op1 = m.Groups.Item("Operand1").Value
                        If RunnableForm IsNot Nothing Then
                            Dim op As ThreadSafeOperand1 = AddressOf RunnableForm.Shell
                            RunnableForm.ThreadSafeInvoker(op, New Object() {op1})
                        End If
                    End If
                    m = Regex.Match(scmd(i).ToUpper, REGEX_TILEHORIZONTAL)
                    If m.Success Then
                        op1 = m.Groups.Item("Operand1").Value
                        If RunnableForm IsNot Nothing Then
                            ' The tile and close instructions take no operand, so a MethodInvoker
                            ' is passed with no argument array.
                            Dim op As MethodInvoker = AddressOf RunnableForm.TileHorizontal
                            RunnableForm.ThreadSafeInvoker(op)
                        End If
                    End If
                    m = Regex.Match(scmd(i).ToUpper, REGEX_TILEVERTICAL)
                    If m.Success Then
                        op1 = m.Groups.Item("Operand1").Value
                        If RunnableForm IsNot Nothing Then
                            Dim op As MethodInvoker = AddressOf RunnableForm.TileVertical
                            RunnableForm.ThreadSafeInvoker(op)
                        End If
                    End If
                    m = Regex.Match(scmd(i).ToUpper, REGEX_CLOSEHMI)
                    If m.Success Then
                        op1 = m.Groups.Item("Operand1").Value
                        If RunnableForm IsNot Nothing Then
                            Dim op As MethodInvoker = AddressOf RunnableForm.CloseForm
                            RunnableForm.ThreadSafeInvoker(op)
                        End If
                    End If
                End If
            Next
        End Sub

    End Class

End Namespace
