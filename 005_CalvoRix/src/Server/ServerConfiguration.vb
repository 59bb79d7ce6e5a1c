' Holds the server's listen port and address, data path, drivers and devices as public fields for
' XML serialization.
Imports System.Xml.Serialization
Imports CalvoRix.IO

Namespace Server
    ''' <summary>
    ''' Classe dedicata alla configurazione di CalvoRix.Server
    ''' </summary>
    Public Class ServerConfiguration
        Public ListenPort As Integer
        Public ServerIP As String
        Public DataServerPath As String
        Public Drivers As CalvoRix.IO.Drivers.Drivers
        Public Devices As CalvoRix.IO.Devices
        Public AutoStartAlarmServer As Boolean = False
        ''' <summary>
        ''' Excluded by XmlIgnore, so it is neither written nor read and keeps its initial value.
        ''' </summary>
        <XmlIgnore()> Public NetPassword As String = "<net-password>"
    End Class
End Namespace
