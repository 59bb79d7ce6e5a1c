Imports Microsoft.Win32.Registry, System.Threading

Namespace OPC.ClientX
Public Class OPCServer


    Public OPCGroups As OPCGroups
    Public ClientName As String
    Public ServerName As String


    Public Sub Connect(ByVal a As String, ByVal b As String)

    End Sub

    Public Sub Disconnect()

    End Sub
    Public Sub Dispose()

    End Sub

End Class

End Namespace
