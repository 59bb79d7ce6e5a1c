Namespace OPC.ClientX
''' <summary>
''' A group of items read from the server. While subscribed it reads them every UpdateRate ms and
''' raises DataChange on the subscribing thread with the items whose value or quality changed (numbers by more than DeadBand).
''' </summary>
Public Class OPCGroup

    Public Name As String
    Public DeadBand As Object
    Public OPCItems As New OPCItems
    Public UpdateRate As Integer = 500
    Private mServer As OPCServer
    Private mTimer As Threading.Timer
    Private mContext As Threading.SynchronizationContext

    Public Event DataChange(ByVal TransactionID As Integer, ByVal NumItems As Integer, ByRef ClientHandles As System.Array, ByRef ItemValues As System.Array, ByRef Qualities As System.Array, ByRef TimeStamps As System.Array)

    Friend Sub New(ByVal Name As String, ByVal Server As OPCServer)
        Me.Name = Name
        mServer = Server
    End Sub

    Public Property IsSubscribed() As Boolean
        Get
            Return mTimer IsNot Nothing
        End Get
        Set(ByVal value As Boolean)
            If value = IsSubscribed Then Exit Property
            If value Then
                mContext = Threading.SynchronizationContext.Current
                mTimer = New Threading.Timer(AddressOf Update, Nothing, 0, UpdateRate)
            Else
                mTimer.Dispose()
                mTimer = Nothing
            End If
        End Set
    End Property

    Private Sub Update(ByVal state As Object)
        Dim ClientHandles As New ArrayList, Values As New ArrayList, Qualities As New ArrayList, Times As New ArrayList
        Dim Value As Object = Nothing, Quality As Integer, Time As Date
        SyncLock OPCItems
            For Each it As Item In OPCItems
                If mServer.Server Is Nothing Then Exit Sub
                mServer.Server.Read(it.ItemID, Value, Quality, Time)
                If it.Quality <> Quality OrElse Moved(it.Value, Value) Then
                    it.Value = Value
                    it.Quality = Quality
                    ClientHandles.Add(it.ClientHandle) : Values.Add(Value) : Qualities.Add(Quality) : Times.Add(Time)
                End If
            Next
        End SyncLock
        If ClientHandles.Count = 0 Then Exit Sub
        ' Raised on the thread that subscribed the group (the window's), as a COM server's events are.
        Dim Raise As Threading.SendOrPostCallback = Sub(o) RaiseEvent DataChange(0, ClientHandles.Count, ClientHandles.ToArray(), Values.ToArray(), Qualities.ToArray(), Times.ToArray())
        If mContext Is Nothing Then Raise(Nothing) Else mContext.Post(Raise, Nothing)
    End Sub

    ' False when the new value stays within the dead band of the last one sent.
    Private Function Moved(ByVal Old As Object, ByVal Value As Object) As Boolean
        If Old Is Nothing OrElse Not IsNumeric(Old) OrElse Not IsNumeric(Value) Then Return Not Object.Equals(Old, Value)
        Return Math.Abs(CDbl(Value) - CDbl(Old)) > CDbl(DeadBand)
    End Function

End Class

''' <summary>The groups of a server, numbered from 1 as the OPC collections are, or found by name.</summary>
Public Class OPCGroups
    Inherits ArrayList

    Private mServer As OPCServer

    Friend Sub New(ByVal Server As OPCServer)
        mServer = Server
    End Sub

    Default Public Overloads ReadOnly Property Item(ByVal Index As Integer) As OPCGroup
        Get
            Return MyBase.Item(Index - 1)
        End Get
    End Property

    Default Public Overloads ReadOnly Property Item(ByVal Name As String) As OPCGroup
        Get
            For Each g As OPCGroup In Me
                If g.Name = Name Then Return g
            Next
            Return Nothing
        End Get
    End Property

    Public Overloads Sub Remove(ByVal Name As String)
        Dim g As OPCGroup = Item(Name)
        If g IsNot Nothing Then MyBase.Remove(g)
    End Sub

    Public Sub RemoveAll()
        For Each g As OPCGroup In Me
            g.IsSubscribed = False
        Next
        Clear()
    End Sub

    Public Function Add(a As String) As Object
        Dim g As New OPCGroup(a, mServer)
        MyBase.Add(g)
        Return g
    End Function
End Class

''' <summary>An item of a group: its ID on the server, the client's handle and the last value sent.</summary>
Public Class Item
    Public ItemID As String
    Public ClientHandle As Integer
    Public Value As Object
    Public Quality As Integer = -1
End Class


Public Class OPCItems
    Inherits ArrayList
    Public Sub RemoveAll()
        SyncLock Me
            Clear()
        End SyncLock
    End Sub

    Public Function AddItem(a As Object, b As Object) As Object
        Dim it As New Item With {.ItemID = a, .ClientHandle = b}
        SyncLock Me
            Add(it)
        End SyncLock
        Return it
    End Function
End Class

End Namespace
