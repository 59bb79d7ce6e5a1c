Imports CalvoRix.Common.Network
Namespace Server.Network
Public Class Client
    Public DateOfConnection As Date
    Public DNS As String
    Public CurrentUserName As String
    Public ID As Integer
    Public Refused As Boolean = False
    Public Connection As ClientConnection
    Public ReadOnly Property TimeOfConnection() As TimeSpan
        Get
            Return Now.Subtract(DateOfConnection)
        End Get
    End Property
    Public Shared Function ConvertToDate(ByVal t As TimeSpan) As String
        Dim hours As Integer = t.Hours + t.Days * 24
        Return hours.ToString.PadLeft(4, "0"c) + ":" + t.Minutes.ToString.PadLeft(2, "0"c) + ":" + t.Seconds.ToString.PadLeft(2, "0"c)
    End Function
    Private Shared mIDCOunter As Integer
    Public Shared ReadOnly Property GetNewID() As Integer
        Get
            mIDCOunter += 1
            If mIDCOunter = 100000 Then
                mIDCOunter = 1
            End If
            Return mIDCOunter
        End Get
    End Property
End Class
End Namespace
