' Holds the field drivers attached to a device, each bound to a channel number, and rejects a
' second driver on a channel that is already in use.
Namespace IO.Drivers
Public Class Driver
    Public Channel As Integer
    Public IODriver As IIODriver
    Public IODeviceName As String
End Class

Public Class Drivers
    Inherits System.Collections.CollectionBase

    ''' <summary>
    ''' Linear scan that returns the first driver on the channel, or Nothing when none matches.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal Channel As Integer) As Driver
        Get
            For Each Driver As Driver In Me
                If Driver.Channel = Channel Then
                    Return Driver
                End If
            Next
            Return Nothing
        End Get
    End Property

    Public Sub Remove(ByVal Number As Integer)
        InnerList.Remove(Me(Number))
    End Sub

    Public Sub Add(ByRef value As Driver)
        If Contains(value.Channel) = False Then
            InnerList.Add(value)
        Else
            Throw New Global.CalvoRix.Exceptions.ChannelAlreadyExistsException()
        End If

    End Sub

    ''' <summary>
    ''' True when Item finds a driver on the channel; Add relies on this to keep channels unique.
    ''' </summary>
    Public Function Contains(ByRef Channel As Integer) As Boolean
        Return InnerList.Contains(Me(Channel))
    End Function
End Class
End Namespace
