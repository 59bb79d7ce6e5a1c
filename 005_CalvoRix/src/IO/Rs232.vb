' Rs232: the serial port SerialDevice drives, over
' System.IO.Ports.SerialPort, with only the members SerialDevice uses.
' Port n is "COMn" on Windows; elsewhere it is the path in the environment variable CALVORIX_COMn
' (e.g. a pseudo-terminal made by socat), else /dev/ttyS(n-1). A device without modem lines (a
' pseudo-terminal refuses SerialPort's DTR call) is used as a plain file. A reader thread gathers
' what arrives.
Imports System.IO.Ports

Namespace IO
Public Class Rs232
    Public Enum DataParity
        Parity_None
        Parity_Odd
        Parity_Even
        Parity_Mark
    End Enum

    Public Enum DataStopBit
        StopBit_1 = 1
        StopBit_2
    End Enum

    Public Enum Mode
        NonOverlapped
        Overlapped
    End Enum

    Private mPort As New SerialPort
    Private mStream As System.IO.Stream
    Private mReceived As New List(Of Byte)
    Private mInput As Byte() = New Byte() {}

    Public Port As Integer = 1
    Public BaudRate As Integer = 9600
    Public Parity As DataParity = DataParity.Parity_None
    Public DataBit As Integer = 8
    Public StopBit As DataStopBit = DataStopBit.StopBit_1
    Public BufferSize As Integer = 4096
    Public WorkingMode As Mode = Mode.NonOverlapped
    ''' <summary>Milliseconds allowed for a read on top of ReadTotalTimeoutMultiplier per byte; -1 waits for nothing.</summary>
    Public ReceiveTimeout As Integer = 300
    Public ReceiveDelayTimeout As Integer = 300
    Public SendDelayTimeout As Integer = 150
    Public ReadTotalTimeoutMultiplier As Integer
    Public WriteTotalTimeoutMultiplier As Integer

    Public Sub Open()
        mPort.PortName = PortName()
        mPort.BaudRate = BaudRate
        mPort.Parity = CType(Parity, System.IO.Ports.Parity)
        mPort.DataBits = DataBit
        mPort.StopBits = CType(StopBit, StopBits)
        mPort.ReadBufferSize = BufferSize
        mPort.WriteBufferSize = BufferSize
        Try
            mPort.Open()
            mStream = mPort.BaseStream
        Catch ex As System.IO.IOException
            mStream = New System.IO.FileStream(mPort.PortName, System.IO.FileMode.Open, System.IO.FileAccess.ReadWrite, System.IO.FileShare.ReadWrite, 1)
        End Try
        Dim Reader As New Threading.Thread(AddressOf ReadLoop)
        Reader.IsBackground = True
        Reader.Start(mStream)
    End Sub

    Private Sub ReadLoop(ByVal Stream As Object)
        Dim b(BufferSize - 1) As Byte
        Try
            Do
                Dim n As Integer = CType(Stream, System.IO.Stream).Read(b, 0, b.Length)
                If n <= 0 Then Exit Do
                SyncLock mReceived
                    For i As Integer = 0 To n - 1
                        mReceived.Add(b(i))
                    Next
                End SyncLock
            Loop
        Catch
        End Try
    End Sub

    Private Function Take(ByVal Max As Integer) As Byte()
        SyncLock mReceived
            Dim n As Integer = mReceived.Count
            If Max > 0 Then n = Math.Min(n, Max)
            Dim b As Byte() = mReceived.GetRange(0, n).ToArray()
            mReceived.RemoveRange(0, n)
            Return b
        End SyncLock
    End Function

    Private Function PortName() As String
        If Environment.OSVersion.Platform = PlatformID.Win32NT Then Return "COM" & Port
        Dim Mapped As String = Environment.GetEnvironmentVariable("CALVORIX_COM" & Port)
        If Mapped <> "" Then Return Mapped
        Return "/dev/ttyS" & (Port - 1)
    End Function

    Public Sub Close()
        If mStream IsNot Nothing Then mStream.Close()
        mStream = Nothing
        If mPort.IsOpen Then mPort.Close()
    End Sub

    Public Sub Write(ByVal Buffer() As Byte)
        mStream.Write(Buffer, 0, Buffer.Length)
        mStream.Flush()
    End Sub

    ''' <summary>
    ''' Reads Bytes bytes into InputStream; 0 takes what has arrived. Throws IOTimeoutException,
    ''' with what came so far in InputStream, when they do not come in time.
    ''' </summary>
    Public Sub Read(ByVal Bytes As Integer)
        Dim Received As New System.IO.MemoryStream
        Dim Limit As Date = Now.AddMilliseconds(Math.Max(ReceiveTimeout, 0) + ReadTotalTimeoutMultiplier * Bytes)
        Do
            Dim b As Byte() = Take(Bytes - CInt(Received.Length))
            Received.Write(b, 0, b.Length)
            If Bytes = 0 Then Exit Do
            If Bytes > 0 AndAlso Received.Length >= Bytes Then Exit Do
            If Now > Limit Then
                mInput = Received.ToArray()
                Throw New Exceptions.IOTimeoutException("Rs232: " & Received.Length & " of " & Bytes & " bytes")
            End If
            Threading.Thread.Sleep(5)
        Loop
        mInput = Received.ToArray()
    End Sub

    Public ReadOnly Property InputStream() As Byte()
        Get
            Return mInput
        End Get
    End Property

    Public ReadOnly Property InputStreamString() As String
        Get
            Return System.Text.Encoding.ASCII.GetString(mInput)
        End Get
    End Property

    Public Sub ClearInputBuffer()
        Take(0)
        mInput = New Byte() {}
    End Sub
End Class
End Namespace
