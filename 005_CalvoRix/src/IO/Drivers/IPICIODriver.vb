' IPICIODriver: the driver of the iPIC controllers (the
' configuration loader names it). Its frame is the one the device stand-in (stubs/CalvoRixDevice)
' answers, all numbers big-endian:
'   request  Code(2) Op(1) Address(3) Count(2) Data(Count) CRC(1)
'   reply    Code(2) Op(1) Status(1)  Count(2) Data(Count) CRC(1)
' Op: "R" read Count bytes, "W" write Data, "B" write bit (Data = bit number, status), "S" special
' (Address = function code). Status 0 = done, else illegal access. CRC = BinaryConverter.CRC(...)(0)
' over the bytes before it. With Echo on, the line first returns the request itself.
Imports CalvoRix.Lib

Namespace IO.Drivers
Public Class IPICIODriver
    Implements IIODriver

    Private mIODevice As IComunicationDevice
    Private mEcho As Boolean
    Private mLastError As IIODriver.Errors

    Public Function ReadBuffer(ByVal Code As Long, ByVal StartAddress As Long, ByVal EndAddress As Long, ByRef Buffer() As Byte) As Boolean Implements IIODriver.ReadBuffer
        Dim Reply As Byte() = Nothing
        If Not Transact(Code, AscW("R"c), StartAddress, CInt(EndAddress - StartAddress + 1), New Byte() {}, Reply) Then Return False
        Buffer = Reply
        Return True
    End Function

    Public Function WriteBuffer(ByVal Code As Long, ByVal StartAddress As Long, ByRef Buffer() As Byte) As Boolean Implements IIODriver.WriteBuffer
        Return Transact(Code, AscW("W"c), StartAddress, Buffer.Length, Buffer, Nothing)
    End Function

    Public Function WriteBit(ByVal Code As Long, ByVal Address As Long, ByVal StatusBit As Boolean, ByVal bit As Byte) As Boolean Implements IIODriver.WriteBit
        Return Transact(Code, AscW("B"c), Address, 2, New Byte() {bit, CByte(IIf(StatusBit, 1, 0))}, Nothing)
    End Function

    Public Function Special(ByVal Code As Long, ByVal FunctionCode As Byte, ByVal Buffer() As Byte, ByRef ReceivedBuffer() As Byte) As Boolean Implements IIODriver.Special
        Return Transact(Code, AscW("S"c), FunctionCode, Buffer.Length, Buffer, ReceivedBuffer)
    End Function

    ''' <summary>Sends one request and reads its reply; a read sends Count with no data.</summary>
    Private Function Transact(ByVal Code As Long, ByVal Op As Integer, ByVal Address As Long, ByVal Count As Integer, ByVal Data() As Byte, ByRef Reply() As Byte) As Boolean
        Dim Request(8 + Data.Length - 1) As Byte
        Request(0) = CByte((Code >> 8) And 255) : Request(1) = CByte(Code And 255) : Request(2) = CByte(Op)
        Request(3) = CByte((Address >> 16) And 255) : Request(4) = CByte((Address >> 8) And 255) : Request(5) = CByte(Address And 255)
        Request(6) = CByte(Count >> 8) : Request(7) = CByte(Count And 255)
        Data.CopyTo(Request, 8)
        ReDim Preserve Request(Request.Length)
        Request(Request.Length - 1) = BinaryConverter.CRC(Request, 0, Request.Length - 2)(0)
        Try
            mIODevice.Send(Request)
            If mEcho Then mIODevice.Receive(Request.Length)
            Dim Head As Byte() = CType(mIODevice.Receive(6).Clone(), Byte())
            Dim n As Integer = Head(4) * 256 + Head(5)
            Dim Tail As Byte() = mIODevice.Receive(n + 1)
            Dim Frame(6 + n) As Byte
            Head.CopyTo(Frame, 0) : Tail.CopyTo(Frame, 6)
            If BinaryConverter.CRC(Frame, 0, Frame.Length - 2)(0) <> Frame(Frame.Length - 1) Then
                mLastError = IIODriver.Errors.CRCERROR
                Return False
            End If
            If Frame(3) <> 0 Then
                mLastError = IIODriver.Errors.ILLEGALACCESS
                Return False
            End If
            ReDim Reply(n - 1)
            Array.Copy(Frame, 6, Reply, 0, n)
            mLastError = IIODriver.Errors.NONE
            Return True
        Catch ex As Exceptions.IOTimeoutException
            mLastError = IIODriver.Errors.TIMEOUTERROR
        Catch
            mLastError = IIODriver.Errors.FAILED
        End Try
        Return False
    End Function

    Public Overridable Function Name() As String Implements IIODriver.Name
        Return "IPICIODriver"
    End Function

    Public Function HaveDevice() As Boolean Implements IIODriver.HaveDevice
        Return True
    End Function

    Public Overridable Function Description() As String Implements IIODriver.Description
        Return "iPIC"
    End Function

    Public Property IODevice() As IComunicationDevice Implements IIODriver.IODevice
        Get
            Return mIODevice
        End Get
        Set(ByVal Value As IComunicationDevice)
            mIODevice = Value
        End Set
    End Property

    Public Property Echo() As Boolean Implements IIODriver.Echo
        Get
            Return mEcho
        End Get
        Set(ByVal Value As Boolean)
            mEcho = Value
        End Set
    End Property

    Public ReadOnly Property LastError() As IIODriver.Errors Implements IIODriver.LastError
        Get
            Return mLastError
        End Get
    End Property
End Class
End Namespace
