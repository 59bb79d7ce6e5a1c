Namespace Common.Network
Public Class Mission
    Public Enum MissionErrors

        NONE = 0
        'the remote answer is on the wrong channel
        WRONGCHANNEL = 1
        'after some milliseconds the answer has not arrived
        TIMEOUTOFFIELD = 2
        'crc error
        WRONGCRC = 3

        'operation fail
        FAILED = 4
        'System seems not working
        ACCESSERROR = 5

        SIMULATEERROR = 99
    End Enum
    Public Enum TypeOfMission
        ReadBuffer
        WriteBuffer
        ReadBit
        WriteBit
        Special
    End Enum
    Public Delegate Sub AnswerFromExchangeBuffer()
    Public RequestToIO As Boolean = False
    Public ErrorType As MissionErrors
    Public ToGarbage As Boolean
    Public Invalid As Boolean = True
    Public Responsed As Boolean
    Public InvalidReason As MissionErrors = MissionErrors.NONE
    Public Requested As Boolean
    Public ToUpdate As Boolean
    Public Time As Integer = 1000
    Public TimeOfResponse As Date
#Region "Properties"

    Public mSource As String
    Property Source() As String
        Get
            Return mSource
        End Get
        Set(ByVal value As String)
            mSource = value
        End Set
    End Property
#End Region
    Public UpdateData As Boolean
End Class
End Namespace
