' ModemDriver: the Hayes (AT command) modem that Device dials through.
' It talks through the device's serial port.
Namespace IO
Public Class ModemDriver
    Public IODevice As IComunicationDevice
    ''' <summary>Set to stop a dial or a wait in progress.</summary>
    Public Break As Boolean

    Public Enum TypeOfResponse
        OK
        CONNECT
        RING
        NOCARRIER
        [ERROR]
        NODIALTONE
        BUSY
        NOANSWER
        TIMEOUT
        BREAK
    End Enum

    Public Class ModemResponse
        Public ResponseString As String = ""
        Public TypeOfResponse As TypeOfResponse = TypeOfResponse.TIMEOUT
    End Class

    Private Const DIALTIMEOUT As Integer = 60000
    Private Const COMMANDTIMEOUT As Integer = 3000

    Public Function SendATCommand(ByVal Command As String) As Boolean
        IODevice.Send(Command & vbCr)
        Return Wait(COMMANDTIMEOUT).TypeOfResponse = TypeOfResponse.OK
    End Function

    Public Sub CallNumber(ByVal Number As String)
        IODevice.Send("ATD" & Number & vbCr)
    End Sub

    Public Function WaitForResponse() As ModemResponse
        Return Wait(DIALTIMEOUT)
    End Function

    ''' <summary>Leaves data mode with the escape sequence and hangs up.</summary>
    Public Function EndCall() As Boolean
        Threading.Thread.Sleep(1100)
        IODevice.Send("+++")
        Wait(2000)
        Return SendATCommand("ATH0")
    End Function

    ''' <summary>True when the modem has reported that the line dropped.</summary>
    Public Function Attention() As Boolean
        Return ReadText().Contains("NO CARRIER")
    End Function

    Protected Function ReadText() As String
        Return CType(IODevice, SerialDevice).ReadString(100)
    End Function

    ''' <summary>Collects the modem's text until a result code comes, Break is set or the time runs out.</summary>
    Protected Function Wait(ByVal TimeOut As Integer) As ModemResponse
        Dim Response As New ModemResponse
        Dim Limit As Date = Now.AddMilliseconds(TimeOut)
        Dim Codes As String() = {"OK", "CONNECT", "RING", "NO CARRIER", "ERROR", "NO DIALTONE", "BUSY", "NO ANSWER"}
        While Now < Limit
            If Break Then
                Response.TypeOfResponse = TypeOfResponse.BREAK
                Return Response
            End If
            Response.ResponseString &= ReadText()
            For i As Integer = 0 To Codes.Length - 1
                If Response.ResponseString.Contains(Codes(i)) Then
                    Response.ResponseString = Response.ResponseString.Trim()
                    Response.TypeOfResponse = CType(i, TypeOfResponse)
                    Return Response
                End If
            Next
        End While
        Return Response
    End Function
End Class
End Namespace
