' Holds alarm statuses keyed by tag name: lookup scans for the first matching TagName, and Add
' uses that lookup to ignore a status whose tag name is already present.
Namespace Client.AlarmServer
    Public Class AlarmStatuses
        Inherits CollectionBase


        Default Public ReadOnly Property Item(ByVal TagName As String) As AlarmStatus
            Get
                Dim obj As AlarmStatus

                For Each obj In Me
                    If obj.TagName = TagName Then Return obj
                Next
                ' An unknown name gives Nothing, which Remove and Contains then pass on to the
                ' inner list.
                Return Nothing
            End Get
        End Property

        Public Sub Remove(ByVal Tagname As String)
            Me.InnerList.Remove(Me.Item(Tagname))
        End Sub

        Public Sub Add(ByRef value As AlarmStatus)
            If Not Contains(value.TagName) Then
                Me.InnerList.Add(value)
            End If
        End Sub


        Public Function Contains(ByRef TagName As String) As Boolean
            Return Me.InnerList.Contains(Me.Item(TagName))
        End Function

    End Class
End Namespace
