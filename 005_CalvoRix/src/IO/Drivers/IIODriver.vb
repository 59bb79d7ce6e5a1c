' Declares the contract for an IO driver: reading an address range into a buffer, writing a buffer
' or a single bit at an address, and a Special call that sends one buffer and returns another.
' Each of these operations reports success as a Boolean, and LastError exposes a value of Errors.
' The driver communicates through the IComunicationDevice held in IODevice.
Namespace IO.Drivers
    Public Interface IIODriver 
        Function ReadBuffer(ByVal Code As Long, ByVal StartAddress As Long, ByVal EndAddress As Long, ByRef Buffer() As Byte) As Boolean
        Function WriteBuffer(ByVal Code As Long, ByVal StartAddress As Long, ByRef Buffer() As Byte) As Boolean
        Function WriteBit(ByVal Code As Long, ByVal Address As Long, ByVal StatusBit As Boolean, ByVal bit As Byte) As Boolean
        Function [Special](ByVal Code As Long, ByVal FunctionCode As Byte, ByVal Buffer() As Byte, ByRef ReceivedBuffer() As Byte) As Boolean
        Function Name() As String
        Function HaveDevice() As Boolean
        Function Description() As String
        Property IODevice() As CalvoRix.IO.IComunicationDevice
        Property Echo() As Boolean

        ReadOnly Property LastError() As Errors

        Enum Errors
            NONE
            TIMEOUTERROR
            CRCERROR
            FAILED
            SIMULATEERROR
            ILLEGALACCESS
        End Enum
    End Interface
End Namespace
