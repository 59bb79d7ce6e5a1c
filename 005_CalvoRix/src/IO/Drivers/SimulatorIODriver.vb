' SimulatorIODriver: the driver that simulates a controller in memory (the
' configuration loader names it). Each Code has its own 64 KB; what is written is read back.
Namespace IO.Drivers
Public Class SimulatorIODriver
    Implements IIODriver

    Private mMemory As New Dictionary(Of Long, Byte())
    Private mIODevice As IComunicationDevice
    Private mEcho As Boolean
    Private mLastError As IIODriver.Errors

    Private Function Memory(ByVal Code As Long, ByVal Address As Long, ByVal Count As Long) As Byte()
        If Address < 0 OrElse Address + Count > 65536 Then Return Nothing
        If Not mMemory.ContainsKey(Code) Then mMemory(Code) = New Byte(65535) {}
        Return mMemory(Code)
    End Function

    Public Function ReadBuffer(ByVal Code As Long, ByVal StartAddress As Long, ByVal EndAddress As Long, ByRef Buffer() As Byte) As Boolean Implements IIODriver.ReadBuffer
        Dim m As Byte() = Memory(Code, StartAddress, EndAddress - StartAddress + 1)
        If m Is Nothing OrElse EndAddress < StartAddress Then mLastError = IIODriver.Errors.ILLEGALACCESS : Return False
        ReDim Buffer(CInt(EndAddress - StartAddress))
        Array.Copy(m, StartAddress, Buffer, 0, Buffer.Length)
        mLastError = IIODriver.Errors.NONE
        Return True
    End Function

    Public Function WriteBuffer(ByVal Code As Long, ByVal StartAddress As Long, ByRef Buffer() As Byte) As Boolean Implements IIODriver.WriteBuffer
        Dim m As Byte() = Memory(Code, StartAddress, Buffer.Length)
        If m Is Nothing Then mLastError = IIODriver.Errors.ILLEGALACCESS : Return False
        Array.Copy(Buffer, 0, m, StartAddress, Buffer.Length)
        mLastError = IIODriver.Errors.NONE
        Return True
    End Function

    Public Function WriteBit(ByVal Code As Long, ByVal Address As Long, ByVal StatusBit As Boolean, ByVal bit As Byte) As Boolean Implements IIODriver.WriteBit
        Dim m As Byte() = Memory(Code, Address, 1)
        If m Is Nothing OrElse bit > 7 Then mLastError = IIODriver.Errors.ILLEGALACCESS : Return False
        If StatusBit Then m(Address) = m(Address) Or CByte(1 << bit) Else m(Address) = m(Address) And Not CByte(1 << bit)
        mLastError = IIODriver.Errors.NONE
        Return True
    End Function

    ''' <summary>A simulated controller has no special functions.</summary>
    Public Function Special(ByVal Code As Long, ByVal FunctionCode As Byte, ByVal Buffer() As Byte, ByRef ReceivedBuffer() As Byte) As Boolean Implements IIODriver.Special
        mLastError = IIODriver.Errors.SIMULATEERROR
        Return False
    End Function

    Public Function Name() As String Implements IIODriver.Name
        Return "SimulatorIODriver"
    End Function

    Public Function HaveDevice() As Boolean Implements IIODriver.HaveDevice
        Return False
    End Function

    Public Function Description() As String Implements IIODriver.Description
        Return "Simulator"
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
