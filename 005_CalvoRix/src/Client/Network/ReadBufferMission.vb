' Tracks one read of a byte buffer from a source address. The constructor stamps a rolling ID and
' stores the callbacks, and FillWithResponse later copies the timestamp and bytes from the
' matching read response. ToGarbage is set only when Polling is off, so a polling mission stays
' active after each response.
Namespace Client.Network
Public Class ReadBufferMission
    Inherits Common.Network.ClientMission

    Private mBuffer() As Byte
    Public IsOptimized As Boolean
    Public IDOfOptimizedMission As Integer



    Public Property Buffer() As Byte()
        Get
            Return mBuffer
        End Get
        Set(ByVal Value As Byte())
            Dim CurrentSource As Common.Network.Source
            CurrentSource = Common.Network.Source.Parse(Me.Source)
            mBuffer = Value
            If mBuffer.Length <> CurrentSource.Length Then

            End If
        End Set
    End Property

    Public Overrides Sub FillWithResponse(ByVal TCPMessage As Common.Network.TCPMissionResponse)
        Responsed = True
        Invalid = TCPMessage.Invalid
        TimeStamp = (CType(TCPMessage, Common.Network.TCPReadBufferResponse)).TimeStamp
        ' The message must be a TCPReadBufferResponse or the cast throws; assigning through Buffer
        ' also parses Source, so Source must already be set.
        Buffer = (CType(TCPMessage, Common.Network.TCPReadBufferResponse)).Buffer
        If Polling Then
            ToGarbage = False
        Else
            ToGarbage = True
        End If
    End Sub

    Public ID As Integer


    Public TimeStamp As Date

    Public Sub New()
        ID = IDCounter
    End Sub

    Public Sub New(ByVal s As Common.Network.Source, ByVal OK As OkCallBack, ByVal Timeout As TimeOutCallBack)
        ID = IDCounter
        Me.Source = s.ToString

        Me.Ok = OK
        Me.TimeOut = Timeout
    End Sub

    Private Shared mIDCounter As Integer

    ''' <summary>
    ''' Each read advances a counter shared by all instances and wraps from 99999 back to 1, so IDs
    ''' run from 1 to 99999.
    ''' </summary>
    Protected ReadOnly Property IDCounter() As Integer
        Get
            mIDCounter = mIDCounter + 1
            If mIDCounter = 100000 Then
                mIDCounter = 1
            End If
            Return mIDCounter
        End Get
    End Property

End Class
End Namespace
