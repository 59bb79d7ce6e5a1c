Namespace OPC.ClientX
Public Class OPCGroup

    Public DeadBand As Object
    Public OPCItems As OPCItems

    Public IsSubscribed As Boolean
    Public Event DataChange(ByVal TransactionID As Integer, ByVal NumItems As Integer, ByRef ClientHandles As System.Array, ByRef ItemValues As System.Array, ByRef Qualities As System.Array, ByRef TimeStamps As System.Array)

End Class

Public Class OPCGroups
    Inherits ArrayList

    Public Sub RemoveAll()

    End Sub

    Public Function Add(a As String) As Object
        Return Nothing
    End Function
End Class

Public Class Item
End Class


Public Class OPCItems
    Inherits ArrayList
    Public Sub RemoveAll()

    End Sub

    Public Function AddItem(a As Object, b As Object) As Object
        Return Nothing
    End Function
End Class

End Namespace
