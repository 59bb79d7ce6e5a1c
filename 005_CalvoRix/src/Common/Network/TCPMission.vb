' Base for messages that request a server mission. It adds an Invalid flag, counted as one byte,
' and CreateMission, which returns Nothing here and is overridden by subclasses to build their
' ServerMission.
Imports System.Net, System.Net.Sockets, System.Threading
Imports CalvoRix.Common
Imports CalvoRix.Common.Utils

Namespace Common.Network

    Public Class TCPMission
        Inherits TCPMessage
        Public Invalid As Boolean
        Overrides Function Length() As Integer
            Return MyBase.Length + 1
        End Function
        Sub New(ByVal TypeofClient As TypeOfClients)
            MyBase.New(TypeofClient)
        End Sub
        Overridable Function CreateMission() As ServerMission
            Return Nothing
        End Function

    End Class

End Namespace
