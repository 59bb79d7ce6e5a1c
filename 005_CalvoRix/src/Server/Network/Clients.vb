Namespace Server.Network
Public Class Clients
    Inherits CollectionBase
    Public Sub New()
    End Sub
    Public Shadows Sub Remove(ByVal ID As Integer)
        Me.InnerList.Remove(Me.Item(ID))
    End Sub
    Public Shadows Sub Add(ByRef value As Client)
        If Not Me.Contains(value.ID) Then
            Me.InnerList.Add(value)
        Else
            Throw New Exceptions.ClientAlreadyExistsException
        End If
    End Sub
    Public Function Contains(ByVal ID As Integer) As Boolean
        Return Me.InnerList.Contains(Me.Item(ID))
    End Function
    Default Public ReadOnly Property Item(ByVal ID As Integer) As Client
        Get
            For Each Client As Client In Me
                If Client.ID = ID Then
                    Return Client
                End If
            Next
            Return Nothing
        End Get
    End Property
End Class
End Namespace
