Namespace Common.Network
Public Class Events
    Inherits CollectionBase
    Public Sub Add(ByRef value As [Event])
        Me.InnerList.Add(value)
    End Sub
    Public Sub Remove(ByRef value As [Event])
        Me.InnerList.Remove(value)
    End Sub
End Class
End Namespace
