' Stand-in for the devices on 005's serial lines: a controller that answers the frame of
' CalvoRix.IO.Drivers.IPICIODriver/eZ80IODriver from its own memory (what is written is read back),
' and a GSM modem that answers the AT commands of ModemDriver/GSMModemDriver (text-mode SMS are
' printed; ATD connects the line to a controller until "+++").
' It listens on loopback TCP; socat joins it to a pseudo-terminal that Rs232 opens (README):
'   CalvoRixDevice.exe device|modem PORT
'   socat pty,link=DIR/COM1,raw,echo=0 tcp:127.0.0.1:PORT      and CALVORIX_COM1=DIR/COM1
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports CalvoRix.Lib

Module Program
    Private Memory As New Dictionary(Of Integer, Byte())
    Private Specials As New Dictionary(Of String, Byte())

    Sub Main(ByVal Args() As String)
        Dim Listener As New TcpListener(IPAddress.Loopback, Integer.Parse(Args(1)))
        Listener.Start()
        Console.WriteLine("CalvoRixDevice " & Args(0) & " on " & Args(1))
        Do
            Dim Stream As NetworkStream = Listener.AcceptTcpClient().GetStream()
            Dim Serve As New Threading.Thread(Sub()
                                                  Try
                                                      If Args(0) = "modem" Then Modem(Stream) Else Device(Stream, "")
                                                  Catch ex As IOException
                                                  End Try
                                              End Sub)
            Serve.Start()
        Loop
    End Sub

    Private Function ReadBytes(ByVal s As Stream, ByVal n As Integer) As Byte()
        Dim b(n - 1) As Byte, got As Integer
        While got < n
            Dim r As Integer = s.Read(b, got, n - got)
            If r <= 0 Then Throw New IOException("closed")
            got += r
        End While
        Return b
    End Function

    ''' <summary>Answers controller frames. Stops when Escape ("+++", as a modem line) starts a frame.</summary>
    Private Sub Device(ByVal s As Stream, ByVal Escape As String)
        Do
            Dim Head As Byte() = ReadBytes(s, 8)
            If Escape <> "" AndAlso Text.Encoding.ASCII.GetString(Head, 0, 3) = Escape Then Return
            Dim Code As Integer = Head(0) * 256 + Head(1), Op As Char = ChrW(Head(2))
            Dim Address As Integer = (CInt(Head(3)) << 16) + (CInt(Head(4)) << 8) + Head(5), Count As Integer = Head(6) * 256 + Head(7)
            Dim Data As Byte() = ReadBytes(s, If(Op = "R"c, 0, Count) + 1)
            Dim Frame(Head.Length + Data.Length - 1) As Byte
            Head.CopyTo(Frame, 0) : Data.CopyTo(Frame, 8)
            If BinaryConverter.CRC(Frame, 0, Frame.Length - 2)(0) <> Frame(Frame.Length - 1) Then Continue Do
            If Not Memory.ContainsKey(Code) Then Memory(Code) = New Byte(65535) {}
            Dim m As Byte() = Memory(Code), Reply As Byte() = New Byte() {}, Status As Byte = 0
            If Address + If(Op = "S"c, 0, Count) > 65536 Then
                Status = 1
            Else
                Select Case Op
                    Case "R"c : Reply = New Byte(Count - 1) {} : Array.Copy(m, Address, Reply, 0, Count)
                    Case "W"c : Array.Copy(Data, 0, m, Address, Count)
                    Case "B"c : If Data(1) <> 0 Then m(Address) = m(Address) Or CByte(1 << Data(0)) Else m(Address) = m(Address) And Not CByte(1 << Data(0))
                    Case "S"c
                        Specials(Code & "." & Address) = Data.Take(Count).ToArray()
                        Reply = Specials(Code & "." & Address)
                    Case Else : Status = 1
                End Select
            End If
            Dim Answer(6 + Reply.Length) As Byte
            Answer(0) = Head(0) : Answer(1) = Head(1) : Answer(2) = Head(2) : Answer(3) = Status
            Answer(4) = CByte(Reply.Length >> 8) : Answer(5) = CByte(Reply.Length And 255)
            Reply.CopyTo(Answer, 6)
            Answer(Answer.Length - 1) = BinaryConverter.CRC(Answer, 0, Answer.Length - 2)(0)
            s.Write(Answer, 0, Answer.Length)
        Loop
    End Sub

    Private Sub Say(ByVal s As Stream, ByVal Text As String)
        Dim b As Byte() = System.Text.Encoding.ASCII.GetBytes(vbCrLf & Text & vbCrLf)
        s.Write(b, 0, b.Length)
    End Sub

    ''' <summary>Answers AT commands, one per carriage return.</summary>
    Private Sub Modem(ByVal s As Stream)
        Dim Line As String = "", SmsTo As String = Nothing, Sent As Integer
        Do
            Dim c As Char = ChrW(ReadBytes(s, 1)(0))
            If SmsTo IsNot Nothing Then
                If c = ChrW(27) Then SmsTo = Nothing : Line = "" : Continue Do
                If c <> ChrW(26) Then Line &= c : Continue Do
                Sent += 1
                Console.WriteLine("SMS to " & SmsTo & ": " & Line)
                Say(s, "+CMGS: " & Sent) : Say(s, "OK")
                SmsTo = Nothing : Line = ""
                Continue Do
            End If
            If c = ChrW(27) OrElse c = vbLf Then Continue Do
            If c <> vbCr Then Line &= c : Continue Do
            Dim Command As String = Line.Trim().ToUpper()
            Line = ""
            If Command.StartsWith("AT+CMGS=") Then
                SmsTo = Command.Substring(8).Trim(""""c)
                Dim Prompt As Byte() = System.Text.Encoding.ASCII.GetBytes(vbCrLf & "> ")
                s.Write(Prompt, 0, Prompt.Length)
            ElseIf Command.StartsWith("ATD") Then
                Say(s, "CONNECT 9600")
                Device(s, "+++")
                Say(s, "OK")
            ElseIf Command = "AT" OrElse Command.StartsWith("ATE") OrElse Command.StartsWith("ATH") OrElse Command.StartsWith("AT+CMGF") OrElse Command.StartsWith("AT&") Then
                Say(s, "OK")
            ElseIf Command <> "" Then
                Say(s, "ERROR")
            End If
        Loop
    End Sub
End Module
