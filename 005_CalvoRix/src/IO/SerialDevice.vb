' Wraps an Rs232 port behind IComunicationDevice. Configure parses a setting string into port
' parameters, Open pushes the stored timeouts onto the port and opens it, and Send, Receive and
' ReadString then move data. The timeout properties reach the port only on the next Open, so set
' them before opening; ReadString and ChangeSpeed alter the port for a while and then restore or
' reopen it.
Namespace IO
Public Class SerialDevice
    Implements IComunicationDevice

#Region " Attributes "
    Private WithEvents mobjPort As Rs232
    ''' <summary>
    ''' These three values are copied to the port only in Open; changing them afterwards has no
    ''' effect until the port is reopened.
    ''' </summary>
    Private mintTimeout As Integer = 300
    Private mintReceiveDelayTimeout As Integer = 300
    Private mintSendDelayTimeout As Integer = 150
    Private mstrSend As String
    Private mbolEcho As Boolean

    Private mbolTimeOutElapsed As Boolean
    Private mName As String

#Region " Events "
    Delegate Sub DataReceivedEventHandler(ByVal data() As Byte)
    Event DataReceived As DataReceivedEventHandler

#End Region


#End Region

#Region " Methods "

    ''' <summary>
    ''' Sends the configuration string and then the address command, each ending in a carriage
    ''' return, without reading any reply, so True is returned whatever the remote side does.
    ''' </summary>
    Public Function RemoteConnection(ByVal Configuration As String, ByVal Address As String) As Boolean Implements IComunicationDevice.RemoteConnection
        Dim strCommand As String

        'Entrata in modalità configurazione remota
        Send(Configuration & Chr(&HD))
        'impostazione indirizzo
        strCommand = "ATtd," & Address & Chr(&HD)
        Send(strCommand)
        Return True

    End Function

    Public Sub Open() Implements IComunicationDevice.Open
        ' Any failure while applying settings or opening is rethrown as
        ' DeviceAlreadyOpenException, so the original cause does not reach the caller.
        Try
            'Set parameters and open port
            mobjPort.ReceiveTimeout = ReceiveTimeOut
            mobjPort.ReceiveDelayTimeout = ReceiveDelayTimeOut
            mobjPort.SendDelayTimeout = SendDelayTimeOut
            mobjPort.ReadTotalTimeoutMultiplier = 25
            mobjPort.WriteTotalTimeoutMultiplier = 25
            mobjPort.Open()
        Catch
            Throw New Exceptions.DeviceAlreadyOpenException
        End Try
    End Sub

    Public Sub Close() Implements IComunicationDevice.Close
        ' A failure on close is likewise reported as DeviceAlreadyOpenException.
        Try
            'Close device
            mobjPort.Close()
        Catch
            Throw New Exceptions.DeviceAlreadyOpenException
        End Try
    End Sub

    Public Sub Configure(Optional ByVal Setting As String = "") Implements IComunicationDevice.Configure
        'Se non viene passata una stringa di setting setto i valori Default.
        If Setting = "" Then Setting = "COM1,9600,n,8,1"

        Dim BaudRate As Integer
        Dim DataBit As Integer
        Dim StopBit As Rs232.DataStopBit
        Dim Parity As Rs232.DataParity
        Dim Port As Integer
        Try
            Dim strSetting As String = Setting
            Dim lastPosition As Integer
            Dim index As Integer
            Dim j As Integer

            ' Without a comma j is -1, the loop never runs and Port, BaudRate and DataBit stay 0.
            j = strSetting.IndexOf(",")
            lastPosition = 0
            index = 0

            ' j is the position of the next comma, or the remainder's length for the last token.
            ' For "COM1,9600,n,8,1" the tokens are COM1, 9600, n, 8 and 1. The loop stops once the
            ' last token is read.
            While j > 0
                ' On the last pass strSetting has shrunk to "1" with no comma left, so j is 1 and
                ' the token is "1"; since j is not below the length, j becomes 0 and the loop
                ' ends.
                Dim token As String = strSetting.Substring(0, j)
                Select Case index
                    Case 0
                        ' The port number starts after the three-letter prefix: "COM1" gives 1 and
                        ' "COM12" gives 12; Val turns non-numeric text into 0.
                        If token.Length = 4 Then
                            Port = CInt(Val(token.Substring(3, 1)))
                        Else
                            Port = CInt(Val(token.Substring(3, 2)))
                        End If
                    Case 1
                        BaudRate = CInt(Val(token))
                    Case 2
                        ' The parity and stop-bit tokens are not read; parity is always None and
                        ' one stop bit is used.
                        Parity = Rs232.DataParity.Parity_None
                    Case 3
                        DataBit = CInt(Val(token))
                    Case 4
                        StopBit = Rs232.DataStopBit.StopBit_1
                End Select
                lastPosition = j
                If j < strSetting.Length Then
                    strSetting = strSetting.Substring(j + 1, strSetting.Length - j - 1)
                    If strSetting.IndexOf(",") >= 0 Then
                        j = strSetting.IndexOf(",")
                    Else
                        j = strSetting.Length
                    End If
                    index = index + 1
                Else
                    j = 0
                End If
            End While

            mbolEcho = True

            'Set port parameters
            mobjPort.Port = Port
            mobjPort.BufferSize = 4096
            mobjPort.BaudRate = BaudRate
            mobjPort.Parity = Parity
            mobjPort.DataBit = DataBit
            mobjPort.StopBit = Rs232.DataStopBit.StopBit_1
        Catch ex As Exception
            Throw New Exceptions.DeviceConfigurationException
        End Try
    End Sub

    Public Property ReceiveTimeOut() As Integer Implements IComunicationDevice.ReceiveTimeOut
        Get
            Return mintTimeout
        End Get
        Set(ByVal Value As Integer)
            mintTimeout = Value
        End Set
    End Property

    Public Property ReceiveDelayTimeOut() As Integer Implements IComunicationDevice.ReceiveDelayTimeOut
        Get
            Return mintReceiveDelayTimeout
        End Get
        Set(ByVal Value As Integer)
            mintReceiveDelayTimeout = Value
        End Set
    End Property

    Public Property SendDelayTimeOut() As Integer Implements IComunicationDevice.SendDelayTimeOut
        Get
            Return mintSendDelayTimeout
        End Get
        Set(ByVal Value As Integer)
            mintSendDelayTimeout = Value
        End Set
    End Property

    Public Sub Send(ByVal Data() As Byte) Implements IComunicationDevice.Send
        ' The byte overload forces non-overlapped mode before writing; the string overload writes
        ' in whatever mode is current.
        mobjPort.WorkingMode = Rs232.Mode.NonOverlapped
        mobjPort.Write(Data)
    End Sub

    ''' <summary>
    ''' ASCII encoding turns characters outside ASCII into '?'.
    ''' </summary>
    Public Sub Send(ByVal Data As String) Implements IComunicationDevice.Send
        'Send data
        mobjPort.Write(System.Text.Encoding.ASCII.GetBytes(Data))

    End Sub

    ''' <summary>
    ''' Reads nb bytes in non-overlapped mode and returns the port's InputStream, which holds what
    ''' that read collected.
    ''' </summary>
    Public Function Receive(ByVal nb As Integer) As Byte() Implements IComunicationDevice.Receive
        mobjPort.WorkingMode = Rs232.Mode.NonOverlapped
        mobjPort.Read(nb)
        Return mobjPort.InputStream
    End Function

    Public Property WorkingMode() As Rs232.Mode
        Get
            Return mobjPort.WorkingMode
        End Get
        Set(ByVal Value As Rs232.Mode)
            mobjPort.WorkingMode = Value
        End Set
    End Property

    Public Sub ClearInputBuffer()
        mobjPort.ClearInputBuffer()
    End Sub

    ''' <summary>
    ''' Collects whatever text arrives within TimeOut milliseconds: the port's timeouts are saved
    ''' and zeroed, the thread sleeps so data can build up, and one read drains it. The Finally
    ''' block restores the saved timeouts even when the read fails, so later Receive calls keep
    ''' their normal timing.
    ''' </summary>
    Public Function ReadString(ByVal TimeOut As Integer) As String
        Dim strResponse As String
        Dim intReceiveTimeout As Integer
        Dim intReceiveDelayTimeout As Integer
        Dim intSendeDelaytimeout As Integer
        Dim intReadTotalTimeoutMultiplier As Integer
        Dim intWriteTotalTimeoutMultiplier As Integer

        mobjPort.WorkingMode = Rs232.Mode.NonOverlapped

        'Save port configuration.
        intReceiveTimeout = mobjPort.ReceiveTimeout
        intReceiveDelayTimeout = mobjPort.ReceiveDelayTimeout
        intSendeDelaytimeout = mobjPort.SendDelayTimeout
        intReadTotalTimeoutMultiplier = mobjPort.ReadTotalTimeoutMultiplier
        intWriteTotalTimeoutMultiplier = mobjPort.WriteTotalTimeoutMultiplier
        'Change port configuration.
        mobjPort.ReceiveTimeout = -1
        mobjPort.ReceiveDelayTimeout = 0
        mobjPort.ReadTotalTimeoutMultiplier = 0
        mobjPort.SendDelayTimeout = 0
        mobjPort.WriteTotalTimeoutMultiplier = 0
        strResponse = ""
        Try
            'Se la stringa non è terminata ritorna, altriment esce con eccezione.
            Threading.Thread.Sleep(TimeOut)
            mobjPort.Read(0)
            strResponse = mobjPort.InputStreamString
        Catch ex As Exceptions.IOTimeoutException
            'Se ho TimeOut ho ricevuto tutta la stringa e la leggo.
            strResponse = mobjPort.InputStreamString
        Finally
            'Reset  port configuration.
            mobjPort.ReceiveTimeout = intReceiveTimeout
            mobjPort.ReceiveDelayTimeout = intReceiveDelayTimeout
            mobjPort.SendDelayTimeout = intSendeDelaytimeout
            mobjPort.ReadTotalTimeoutMultiplier = intReadTotalTimeoutMultiplier
            mobjPort.WriteTotalTimeoutMultiplier = intWriteTotalTimeoutMultiplier
        End Try

        'Return results
        Return strResponse

    End Function

    Public Sub New()
        mobjPort = New Rs232

    End Sub


    ''' <summary>
    ''' Closes the port, sets the new baud rate and reopens it, pausing 500 ms on each side of the
    ''' change, so a call takes at least a second. If closing or reopening throws, the catch repeats
    ''' the rate change and Open, which covers a port that was already closed; a second failure
    ''' propagates.
    ''' </summary>
    Public Sub ChangeSpeed(ByVal newSpeed As Integer) Implements IComunicationDevice.ChangeSpeed
        Try
            'Close the port
            mobjPort.Close()
            System.Threading.Thread.Sleep(500)
            'Change the baud rate
            mobjPort.BaudRate = newSpeed
            System.Threading.Thread.Sleep(500)
            'Reopen the port    
            mobjPort.Open()


        Catch
            System.Threading.Thread.Sleep(500)
            'Change the baud rate
            mobjPort.BaudRate = newSpeed
            System.Threading.Thread.Sleep(500)
            'Reopen the port    
            mobjPort.Open()
        End Try
    End Sub

    ''' <summary>
    ''' Read straight from the port, so it reflects ChangeSpeed and Configure at once.
    ''' </summary>
    Public ReadOnly Property CurrentSpeed() As Integer Implements IComunicationDevice.CurrentSpeed
        Get
            Return mobjPort.BaudRate

        End Get
    End Property


#End Region

End Class
End Namespace
