' Holds the supervision client's paths, IO server address and port, and startup options as public
' fields for XML serialization, with initializers that stay in place when an element is absent.
Imports System.Xml.Serialization

Namespace Client
    ''' <summary>
    ''' Parametri del client di supervisione (non sempre usato)
    ''' </summary>
    Public Class ClientConfiguration
        Public DataServerPath As String = ""
        Public IOServerPath As String = ""
        Public AlarmServerPath As String = ""
        Public IOServerIP As String = "localhost"
        Public IOServerListenPort As Integer = 13
        Public EventStartUp As String = ""
        Public OpenLoginRequested As Boolean = True
        ''' <summary>
        ''' XmlIgnore keeps this out of the serialized file, so after loading it carries its
        ''' initializer value.
        ''' </summary>
        <XmlIgnore()> Public NetPassword As String = "<net-password>"
    End Class
End Namespace
