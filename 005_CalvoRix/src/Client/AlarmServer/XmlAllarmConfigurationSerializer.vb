Imports System.IO
Imports System.Xml
Imports System.Text
Namespace Client.AlarmServer
''' <summary>
''' This class represent the Configuration of the Allarm
''' </summary>
''' <remarks></remarks>
Public Class AllarmConfiguration
    ''' <summary>
    ''' These initial values remain when the matching element is missing from a loaded file.
    ''' </summary>
    Public DataServerPath As String = ""
    Public IOServerPath As String = ""
    Public IOServerIP As String = "localhost"
    Public IOServerListenPort As Integer = 13
    Public IOServerName As String = ""
    Public SMTPServer As String = ""
    Public SenderEmail As String = ""
    Public UserName As String = ""
    Public Password As String = ""
    ''' <summary>
    ''' Never-set times hold DateTime.MinValue and are still written to the file with a date part.
    ''' </summary>
    Public GSMStartTime As DateTime
    Public GSMStopTime As DateTime
    Public GSMSpecialDaysEnabled As Boolean = False
    Public GSMEnabled As Boolean = False
    ''' <summary>
    ''' Kept and saved as one string; its comma-separated parts are not checked here.
    ''' </summary>
    Public GSMConfiguration As String = "COM1,19200,n,8,1"
    Public NetPassword As String = "NET_PASSWORD_PLACEHOLDER"
End Class

''' <summary>
''' This class serialize and deserialize the Allarm Configuration
''' </summary>
''' <remarks></remarks>
Public Class XmlAllarmConfigurationSerializer
#Region "Xml Allarm Configuration Settings delimiter"
    ''' <summary>
    ''' These element names are the file format; the order of elements does not matter when reading,
    ''' since each is matched by name.
    ''' </summary>
    Private Const XMLAllarmConfigurationDELIMITER As String = "AlarmConfiguration"
    Private Const XMLDATASERVERPATH As String = "DataServerPath"
    Private Const XMLIOSERVERPATH As String = "IOServerPath"
    Private Const XMLIOSERVERIP As String = "IOServerIP"
    Private Const XMLNETPASSWORD As String = "NetPassword"
    Private Const XMLSMTPSERVER As String = "SmtpServer"
    Private Const XMLSENDEREMAIL As String = "SenderEmail"
    Private Const XMLUSERNAME As String = "Username"
    Private Const XMLPASSWORD As String = "Password"
    Private Const XMLIOSERVERNAME As String = "IOServerName"
    Private Const XMLIOSERVERLISTENPORT As String = "IOServerPort"
    Private Const XMLGSMENABLED As String = "GSMEnabled"
    Private Const XMLGSMCONFIGURATION As String = "GSMConfiguration"
    Private Const XMLGSMSPECIALDAYSENABLED As String = "GSMSpecialDaysEnabled"
    Private Const XMLGSMSTARTTIME As String = "GSMStartTime"
    Private Const XMLGSMSTOPTIME As String = "GSMStopTime"
#End Region

    'This sub serialize Allarm configuration into an FileStream and save it to an Xml file
    Public Sub Serialize(ByRef filestream As FileStream, ByVal AllarmConfiguration As AllarmConfiguration)
        ' Every field is written, empty strings included, so a save followed by a load returns the
        ' same values except that the two GSM times lose their seconds.
        Dim xmldoc As New XmlDocument()
        Dim xmlAllarmConfiguration As XmlNode = xmldoc.CreateElement(XMLAllarmConfigurationDELIMITER)
        xmldoc.AppendChild(xmlAllarmConfiguration)
        Dim Data As XmlNode
        'Serialize the dataServerPath
        Data = CreateData(xmldoc, XMLDATASERVERPATH, AllarmConfiguration.DataServerPath)
        xmlAllarmConfiguration.AppendChild(Data)
        'Serialize the IOServerIP
        Data = CreateData(xmldoc, XMLIOSERVERIP, AllarmConfiguration.IOServerIP)
        xmlAllarmConfiguration.AppendChild(Data)
        'Serialize the NetPassword
        Data = CreateData(xmldoc, XMLNETPASSWORD, AllarmConfiguration.NetPassword)
        xmlAllarmConfiguration.AppendChild(Data)
        'Serialize the IOServerPath
        Data = CreateData(xmldoc, XMLIOSERVERPATH, AllarmConfiguration.IOServerPath)
        xmlAllarmConfiguration.AppendChild(Data)
        'Serialize the IOServerName
        Data = CreateData(xmldoc, XMLIOSERVERNAME, AllarmConfiguration.IOServerName)
        xmlAllarmConfiguration.AppendChild(Data)
        'Serialize the IOServerListenPort
        Data = CreateData(xmldoc, XMLIOSERVERLISTENPORT, AllarmConfiguration.IOServerListenPort.ToString)
        ' Written with ToString and read back with Integer.Parse, so the port value round-trips.
        xmlAllarmConfiguration.AppendChild(Data)
        'Serialize the GSMConfiguration() As String
        Data = CreateData(xmldoc, XMLGSMCONFIGURATION, AllarmConfiguration.GSMConfiguration)
        xmlAllarmConfiguration.AppendChild(Data)
        'Serialize the SMTPServer As String 
        Data = CreateData(xmldoc, XMLSMTPSERVER, AllarmConfiguration.SMTPServer)
        xmlAllarmConfiguration.AppendChild(Data)
        'Serialize the SenderEmail As String 
        Data = CreateData(xmldoc, XMLSENDEREMAIL, AllarmConfiguration.SenderEmail)
        xmlAllarmConfiguration.AppendChild(Data)
        'Serialize the UserName As String 
        Data = CreateData(xmldoc, XMLUSERNAME, AllarmConfiguration.UserName)
        xmlAllarmConfiguration.AppendChild(Data)
        'Serialize the Password As String 
        Data = CreateData(xmldoc, XMLPASSWORD, AllarmConfiguration.Password)
        xmlAllarmConfiguration.AppendChild(Data)
        'Serialize the GSMEnabled As Boolean
        If AllarmConfiguration.GSMEnabled = True Then
            Data = CreateData(xmldoc, XMLGSMENABLED, "True")
            xmlAllarmConfiguration.AppendChild(Data)
        Else
            Data = CreateData(xmldoc, XMLGSMENABLED, "False")
            xmlAllarmConfiguration.AppendChild(Data)
        End If
        'Serialize the GSMSpecialDaysEnabled As Boolean
        If AllarmConfiguration.GSMSpecialDaysEnabled = True Then
            Data = CreateData(xmldoc, XMLGSMSPECIALDAYSENABLED, "True")
            xmlAllarmConfiguration.AppendChild(Data)
        Else
            Data = CreateData(xmldoc, XMLGSMSPECIALDAYSENABLED, "False")
            xmlAllarmConfiguration.AppendChild(Data)
        End If
        'Serialize the GSMStartTime
        Data = CreateData(xmldoc, XMLGSMSTARTTIME, AllarmConfiguration.GSMStartTime.ToShortDateString + " " + AllarmConfiguration.GSMStartTime.ToShortTimeString)
        ' Short date plus short time in the current culture: a start time of 08:15:30 is saved and
        ' read back as 08:15.
        xmlAllarmConfiguration.AppendChild(Data)
        'Serialize the GSMStopTime
        Data = CreateData(xmldoc, XMLGSMSTOPTIME, AllarmConfiguration.GSMStopTime.ToShortDateString + " " + AllarmConfiguration.GSMStopTime.ToShortTimeString)
        xmlAllarmConfiguration.AppendChild(Data)

        ' The writer is not closed here; the caller opens and closes filestream.
        Dim writer As New XmlTextWriter(filestream, System.Text.Encoding.UTF8)
        writer.WriteStartDocument(True)
        writer.Formatting = Formatting.Indented
        writer.Indentation = 2
        writer.QuoteChar = ControlChars.Quote
        'save to the xml file
        xmldoc.Save(writer)
    End Sub
    'creates the configuration data header/value
    Private Function CreateData(ByRef xmldocument As XmlDocument, ByVal Header As String, ByVal Value As String) As XmlNode
        ' The text node escapes markup characters in Value, so values containing < or & are stored
        ' as text.
        Dim xmlheader As XmlNode = xmldocument.CreateElement(Header)
        Dim xmlvalue As XmlNode = xmldocument.CreateTextNode(Value)
        xmlheader.AppendChild(xmlvalue)
        Return xmlheader
    End Function

    ''' <summary>
    ''' Loads the whole stream, reparses it as text, and leaves the stream open for the caller.
    ''' </summary>
    Public Function Deserialize(ByRef filestream As FileStream) As AllarmConfiguration
        'create instance of XmlDocument class
        Dim xmldoc As New XmlDocument()
        ' No resolver: external DTDs or entities named in the file are not fetched.
        xmldoc.XmlResolver = Nothing
        xmldoc.Load(filestream)
        'deserialize the allarmconfiguration
        Return DeserializeRoot(xmldoc.InnerXml)
    End Function
    'this function deserialize the node Root and read the Allarm configuration
    Private Function DeserializeRoot(ByVal xml As String) As AllarmConfiguration
        ' Stays Nothing when the root is not AlarmConfiguration; callers must check for Nothing.
        Dim result As AllarmConfiguration = Nothing
        Dim tmp As XmlNode
        Dim tmpList As XmlNodeList
        'Instantiates the XmlDocument 
        Dim doc As New XmlDocument()
        doc.XmlResolver = Nothing
        'loads the xml
        doc.LoadXml(xml)
        'check the configuration root
        tmpList = doc.ChildNodes
        For Each tmp In tmpList
            Select Case tmp.NodeType
                Case XmlNodeType.Element
                    Select Case tmp.Name
                        Case XMLAllarmConfigurationDELIMITER
                            'allarm configuration node.
                            result = DeserializeAllarmConfiguration(tmp.OuterXml)
                    End Select
            End Select
        Next
        Return result
    End Function
    'this function deserialize the node AllarmConfiguration into an AllarmConfiguration instance
    Private Function DeserializeAllarmConfiguration(ByVal xml As String) As AllarmConfiguration
        Dim AllarmConfiguration As New AllarmConfiguration
        Dim tmp As XmlNode
        Dim tmpList As XmlNodeList
        'Instantiates the XmlDocument 
        Dim doc As New XmlDocument()
        'loads the xml
        doc.LoadXml(xml)
        'check the configuration root
        tmpList = doc.ChildNodes(0).ChildNodes
        ' Children of the root element; text, comments and unknown element names are skipped.
        For Each tmp In tmpList
            Select Case tmp.NodeType
                Case XmlNodeType.Element
                    Select Case tmp.Name
                        Case XMLDATASERVERPATH
                            AllarmConfiguration.DataServerPath = tmp.InnerText
                        Case XMLIOSERVERIP
                            AllarmConfiguration.IOServerIP = tmp.InnerText
                        Case XMLNETPASSWORD
                            AllarmConfiguration.NetPassword = tmp.InnerText
                        Case XMLIOSERVERNAME
                            AllarmConfiguration.IOServerName = tmp.InnerText
                        Case XMLIOSERVERPATH
                            AllarmConfiguration.IOServerPath = tmp.InnerText
                        Case XMLGSMCONFIGURATION
                            AllarmConfiguration.GSMConfiguration = tmp.InnerText
                        Case XMLSMTPSERVER
                            AllarmConfiguration.SMTPServer = tmp.InnerText
                        Case XMLSENDEREMAIL
                            AllarmConfiguration.SenderEmail = tmp.InnerText
                        Case XMLUSERNAME
                            AllarmConfiguration.UserName = tmp.InnerText
                        Case XMLPASSWORD
                            AllarmConfiguration.Password = tmp.InnerText
                        Case XMLIOSERVERLISTENPORT
                            ' Integer.Parse throws on empty, non-numeric or out-of-range text, and
                            ' the exception escapes Deserialize.
                            AllarmConfiguration.IOServerListenPort = Integer.Parse(tmp.InnerText)
                        Case XMLGSMENABLED
                            ' Any text other than "true", ignoring case and spaces, turns GSM off.
                            If tmp.InnerText.ToUpper.Trim = "TRUE" Then
                                AllarmConfiguration.GSMEnabled = True
                            Else
                                AllarmConfiguration.GSMEnabled = False
                            End If
                        Case XMLGSMSPECIALDAYSENABLED
                            If tmp.InnerText.ToUpper.Trim = "TRUE" Then
                                AllarmConfiguration.GSMSpecialDaysEnabled = True
                            Else
                                AllarmConfiguration.GSMSpecialDaysEnabled = False
                            End If
                        Case XMLGSMSTARTTIME
                            ' DateTime.Parse uses the current culture, so a file saved under
                            ' another date format may fail to load or swap day and month.
                            AllarmConfiguration.GSMStartTime = DateTime.Parse(tmp.InnerText)
                        Case XMLGSMSTOPTIME
                            AllarmConfiguration.GSMStopTime = DateTime.Parse(tmp.InnerText)

                    End Select
            End Select
        Next
        Return AllarmConfiguration
    End Function
End Class
End Namespace
