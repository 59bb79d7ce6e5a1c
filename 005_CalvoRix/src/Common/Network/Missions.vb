Namespace Common.Network
Public Class MissionQueue
    Inherits Queue
    Public Sub Enqueue(ByRef obj As Mission)
        MyBase.Enqueue(obj)
    End Sub
    Public Overloads Function Dequeue() As Mission
        Return MyBase.Dequeue
    End Function
    Public Overloads Function Peek() As Mission
        Return MyBase.Peek
    End Function
End Class
Public Class Missions
    Inherits CollectionBase
    Public Sub Add(ByRef value As Mission)
        Me.InnerList.Insert(0, value)
    End Sub
    Public Sub AddLast(ByRef value As Mission)
        Me.InnerList.Insert(Me.InnerList.Count, value)
    End Sub
    Public Sub Remove(ByRef value As Mission)
        SyncLock GetType(Missions)
            Me.InnerList.Remove(value)

        End SyncLock
    End Sub
    Public Function GetAt(ByVal i As Integer) As Mission
        SyncLock GetType(Missions)
            Return CType(Me.InnerList.Item(i), Mission)

        End SyncLock
    End Function
    Public ReadOnly Property Count() As Integer
        Get
            SyncLock GetType(Missions)
                Return MyBase.Count

            End SyncLock
        End Get
    End Property
End Class
End Namespace
