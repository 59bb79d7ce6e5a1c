' Handshake messages of a client connection. The request carries the client's host name, IP, user
' name, ID and password. The response carries an assigned client ID and whether the connection was
' accepted.
Imports System.Net

Namespace Common.Network


    Public Class TCPConnectionRequest
        Inherits TCPMessage
        Public ClientDNS As String
        Public ClientIP As String
        Public ClientCurrentUserName As String
        Public ClientID As Integer
        Public Password As String
        ''' <summary>
        ''' Counts two bytes per character of the three name strings plus four for ClientID. The
        ''' password is not counted. The constructor sets all three strings, so this never meets
        ''' Nothing unless a caller assigns it.
        ''' </summary>
        Overrides Function Length() As Integer
            Return MyBase.Length + 2 * ClientDNS.Length + 2 * ClientIP.Length + 2 * ClientCurrentUserName.Length + 4
        End Function
        Sub New(ByVal TypeofClient As TypeOfClients, ByVal psw As String)
            MyBase.New(TypeofClient)
            ClientDNS = Dns.GetHostName
            ClientIP = ""
            Password = psw
            ClientCurrentUserName = ""
        End Sub
    End Class

    Public Class TCPConnectionResponse
        Inherits TCPMessage
        Public ClientID As Integer
        Public ConnectionAccepted As Boolean
        Overrides Function Length() As Integer
            Return MyBase.Length + 4
        End Function
        ''' <summary>
        ''' A response starts out as refused until ConnectionAccepted is set.
        ''' </summary>
        Sub New(ByVal TypeofClient As TypeOfClients)
            MyBase.New(TypeofClient)
            ConnectionAccepted = False
        End Sub
    End Class

End Namespace
