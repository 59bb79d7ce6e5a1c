' Converts a ServerConfiguration to and from XML. Serialize builds an in-memory document whose
' root holds the scalar settings and then a Drivers and a Devices container, with one child
' element per driver or device, and writes it indented as UTF-8 to the caller's stream.
' Deserialize loads the stream with resolution of external references turned off. Each level then
' re-parses its node's OuterXml into a fresh XmlDocument and dispatches on element names, ignoring
' names it does not know. The private name constants serve both directions, so that one table
' defines the file format.
Imports System.Xml

Namespace Server.Serializer
    ''' <summary>
    ''' Objet permettant la gestion La sérialization/Désérialization de la configuration interne du serveur
    ''' </summary>
    Public Class XmlServerConfigurationSerializer
        ''' <summary>
        ''' Every name below is both written by Serialize and matched on load, so renaming one means
        ''' files written before the change no longer supply that value when read.
        ''' </summary>
        Private Const XMLSERVERCONFIGURATIONDELIMITER As String = "ServerConfiguration"

        Private Const XMLIOSERVERLISTENPORT As String = "Port"
        Private Const XMLIOSERVERIP As String = "IP"
        Private Const XMLNETPASSWORD As String = "NetPassword"
        Private Const XMLIOSERVERAUTOSTARTALARMSERVER As String = "AutoStartAlarmServer"
        Private Const XMLDATASERVERPATH As String = "DataServerPath"

        Private Const XMLDRIVER As String = "Driver"
        Private Const XMLNAME As String = "Name"
        Private Const XMLDRIVERS As String = "Drivers"


        Private Const XMLDEVICE As String = "Device"
        Private Const XMLECHO As String = "Echo"
        Private Const XMLIODEVICENAME As String = "IODevice"
        Private Const XMLDEVICES As String = "Devices"
        Private Const XMLCONFIGURATION As String = "Configuration"
        Private Const XMLREMOTECONFIGURATION As String = "RemoteConfiguration"

        Private Const XMLRECEIVETIMEOUT As String = "Timeout"
        Private Const XMLRECEIVEDELAYTIMEOUT As String = "ReceiveDelayTimeout"
        Private Const XMLSENDDELAYTIMEOUT As String = "SendDelayTimeout"

        Private Const XMLREMOTECONNECTION As String = "RemoteConnection"

        ''' <summary>
        ''' Type attribute values that select the driver class on load. Serialize writes
        ''' Driver.IODriver.Name into that attribute, so a driver comes back only if its name equals
        ''' one of these strings.
        ''' </summary>
        Private Const XMLIPICIODRIVER As String = "IPICIODriver"
        Private Const XMLEZ80IODRIVER As String = "eZ80IODriver"
        Private Const XMLSIMULATORIODRIVER As String = "SimulatorIODriver"

        Private Const XMLTYPE As String = "Type"

        ''' <summary>
        ''' The only Device Type recognised on load. Serialize writes TypeName of the IODevice
        ''' object, its class name, so only devices whose IODevice is a class named SerialDevice are
        ''' rebuilt.
        ''' </summary>
        Private Const XMLSERIALDEVICE As String = "SerialDevice"

        Private Const XMLCHANNEL As String = "Channel"


        ''' <summary>
        ''' The class holds no instance state beyond constants, so one instance can be used for any
        ''' number of reads and writes.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Serialize a serverconfiguration object in a XML file
        ''' </summary>
        Public Sub Serialize(ByRef filestream As System.IO.FileStream, ByVal ServerConfiguration As ServerConfiguration)
            ' The whole tree is built in memory and only handed to a writer at the end, so nothing
            ' reaches the stream if building a driver or device node throws.
            Dim doc As New Xml.XmlDocument

            ' Give a root node to the whole xml code
            Dim root As XmlNode
            root = doc.CreateElement(XMLSERVERCONFIGURATIONDELIMITER)
            doc.AppendChild(root)

            'Add the ListenPort
            Dim data As XmlNode = CreateData(doc, XMLIOSERVERLISTENPORT, ServerConfiguration.ListenPort.ToString)
            root.AppendChild(data)

            'Add the ServerIP
            data = CreateData(doc, XMLIOSERVERIP, ServerConfiguration.ServerIP)
            root.AppendChild(data)

            'Add password
            data = CreateData(doc, XMLNETPASSWORD, ServerConfiguration.NetPassword)
            root.AppendChild(data)

            'Add the Dataserverpath
            data = CreateData(doc, XMLDATASERVERPATH, ServerConfiguration.DataServerPath)
            root.AppendChild(data)

            'Add the autostartalarmserver
            data = CreateData(doc, XMLIOSERVERAUTOSTARTALARMSERVER, IIf(ServerConfiguration.AutoStartAlarmServer, "TRUE", "FALSE"))
            root.AppendChild(data)

            'Create a node for Drivers
            Dim xmldrivers As XmlNode = doc.CreateElement(XmlServerConfigurationSerializer.XMLDRIVERS)
            root.AppendChild(xmldrivers)

            Dim Driver As CalvoRix.IO.Drivers.Driver
            Dim xmldriver As XmlNode
            ' Serialize each driver
            For Each Driver In ServerConfiguration.Drivers
                xmldriver = SerializeDriver(doc, Driver)
                xmldrivers.AppendChild(xmldriver)
            Next


            'Serialize all IODevices

            Dim xmlDevices As XmlNode = doc.CreateElement(XmlServerConfigurationSerializer.XMLDEVICES)
            root.AppendChild(xmlDevices)

            'Start serialization
            Dim Device As IO.Device
            Dim xmlDevice As XmlNode
            ' Same pattern for devices; on load only SerialDevice entries are rebuilt.
            For Each Device In ServerConfiguration.Devices
                xmlDevice = SerializeDevice(doc, Device)
                xmlDevices.AppendChild(xmlDevice)
            Next

            Dim Writer As XmlTextWriter
            Writer = New XmlTextWriter(filestream, System.Text.Encoding.UTF8)
            ' True emits an XML declaration marked standalone.
            Writer.WriteStartDocument(True)
            ' Indentation and quote character only change layout, which the reader does not depend
            ' on.
            Writer.Formatting = Formatting.Indented
            Writer.Indentation = 2
            Writer.QuoteChar = Microsoft.VisualBasic.ChrW(&H22)

            'Use XmlDoc to create and write element to XML file from XML Textwriter
            doc.Save(Writer)
        End Sub

        ''' <summary>
        ''' Serialize driver
        ''' </summary>
        Friend Function SerializeDriver(ByRef xmldocument As System.Xml.XmlDocument, ByVal Driver As CalvoRix.IO.Drivers.Driver) As Xml.XmlNode
            Dim root As XmlNode = xmldocument.CreateElement(XMLDRIVER)

            Dim type As XmlAttribute = xmldocument.CreateAttribute(XMLTYPE)
            type.Value = Driver.IODriver.Name
            root.Attributes.Append(type)

            Dim data As XmlNode = CreateData(xmldocument, XMLCHANNEL, Driver.Channel.ToString)
            root.AppendChild(data)

            data = CreateData(xmldocument, XMLIODEVICENAME, Driver.IODeviceName)
            root.AppendChild(data)

            Return root

        End Function

        ''' <summary>
        ''' Serialize device
        ''' </summary>
        Friend Function SerializeDevice(ByRef xmldocument As System.Xml.XmlDocument, ByVal Device As IO.Device) As Xml.XmlNode
            Dim root As XmlNode = xmldocument.CreateElement(XMLDEVICE)

            Dim type As XmlAttribute = xmldocument.CreateAttribute(XMLTYPE)
            type.Value = TypeName(Device.IODevice)
            root.Attributes.Append(type)

            Dim data As XmlNode = CreateData(xmldocument, XMLNAME, Device.Name)
            root.AppendChild(data)

            data = CreateData(xmldocument, XMLREMOTECONFIGURATION, Device.RemoteConfiguration)
            root.AppendChild(data)

            data = CreateData(xmldocument, XMLCONFIGURATION, Device.Configuration)
            root.AppendChild(data)

            data = CreateData(xmldocument, XMLREMOTECONNECTION, Device.RemoteConnection.ToString.ToUpper)
            root.AppendChild(data)

            data = CreateData(xmldocument, XMLRECEIVETIMEOUT, Device.ReceiveTimeout.ToString)
            root.AppendChild(data)

            data = CreateData(xmldocument, XMLRECEIVEDELAYTIMEOUT, Device.ReceiveDelayTimeout.ToString)
            root.AppendChild(data)

            data = CreateData(xmldocument, XMLSENDDELAYTIMEOUT, Device.SendDelayTimeout.ToString)
            root.AppendChild(data)

            data = CreateData(xmldocument, XMLECHO, Device.Echo.ToString.ToUpper)
            root.AppendChild(data)

            Return root

        End Function

        ''' <summary>
        ''' Puts Value in a text node rather than parsing it as markup, so characters such as &lt;
        ''' or &amp; are escaped on save and return unchanged through InnerText; a password a&lt;b
        ''' is stored as a&amp;lt;b.
        ''' </summary>
        Private Function CreateData(ByRef xmldocument As XmlDocument, ByVal Header As String, ByVal Value As String) As XmlNode
            Dim root As XmlNode = xmldocument.CreateElement(Header)

            Dim data As XmlNode = xmldocument.CreateTextNode(Value)
            root.AppendChild(data)

            Return root
        End Function


        Public Function Deserialize(ByRef filestream As System.IO.FileStream) As ServerConfiguration
            'Load the filestream to the XMLDocument
            Dim xmldoc As New XmlDocument
            ' With no resolver, Load does not fetch external DTDs or entities that the file refers
            ' to.
            xmldoc.XmlResolver = Nothing
            xmldoc.Load(filestream)
            ' The loaded document is turned back into text and parsed again by DeserializeRoot;
            ' the stream is only read here.
            Return DeserializeRoot(xmldoc.InnerXml)
        End Function

        ''' <summary>
        ''' Returns Nothing when the top-level element is not named ServerConfiguration, because the
        ''' variable is set only in that case; a well-formed document has one root element, so there
        ''' is at most one match, and the declaration node is skipped by the NodeType test.
        ''' </summary>
        Private Function DeserializeRoot(ByVal xml As String) As ServerConfiguration
            Dim serverconfiguration As ServerConfiguration
            serverconfiguration = Nothing
            Dim node As XmlNode
            Dim xmldocument As New XmlDocument
            xmldocument.LoadXml(xml)
            For Each node In xmldocument.ChildNodes
                Select Case node.NodeType
                    Case XmlNodeType.Element
                        Select Case node.Name
                            Case XMLSERVERCONFIGURATIONDELIMITER
                                serverconfiguration = DeserializeServerConfiguration(node.OuterXml)
                        End Select
                End Select
            Next
            Return serverconfiguration
        End Function

        ''' <summary>
        ''' xml is the root element's OuterXml, so ChildNodes(0) is that element itself and the loop
        ''' walks its children. Settings whose element is absent keep the values of New
        ''' ServerConfiguration, and if an element repeats, the last one wins.
        ''' </summary>
        Private Function DeserializeServerConfiguration(ByVal xml As String) As ServerConfiguration
            Dim serverconfiguration As New ServerConfiguration
            Dim node As XmlNode
            Dim xmldocument As New XmlDocument
            xmldocument.LoadXml(xml)
            For Each node In xmldocument.ChildNodes(0).ChildNodes
                Select Case node.NodeType
                    Case XmlNodeType.Element
                        Select Case node.Name
                            Case XMLIOSERVERLISTENPORT
                                ' Integer.Parse throws on empty or non-numeric text; the exception
                                ' leaves Deserialize and no partial configuration is returned.
                                serverconfiguration.ListenPort = Integer.Parse(node.InnerText)
                            Case XMLIOSERVERIP
                                serverconfiguration.ServerIP = node.InnerText
                            Case XMLNETPASSWORD
                                serverconfiguration.NetPassword = node.InnerText
                            Case XMLIOSERVERAUTOSTARTALARMSERVER
                                ' There is no Else, so any text other than TRUE (trimmed, any
                                ' case) leaves the flag as the constructor set it.
                                If node.InnerText.Trim.ToUpper = "TRUE" Then serverconfiguration.AutoStartAlarmServer = True
                            Case XMLDATASERVERPATH
                                serverconfiguration.DataServerPath = node.InnerText
                            Case XMLDEVICES
                                ' Devices and Drivers are replaced by freshly built collections,
                                ' not merged into whatever the constructor provided.
                                serverconfiguration.Devices = DeserializeDevices(node.OuterXml)
                            Case XMLDRIVERS
                                serverconfiguration.Drivers = DeserializeDrivers(node.OuterXml)
                        End Select
                End Select
            Next
            Return serverconfiguration
        End Function

        ''' <summary>
        ''' Shared, so it needs no instance. Each Driver element gets a new Driver. The chosen
        ''' IODriver is assigned before DeserializeDriver fills Channel and IODeviceName from the
        ''' same element.
        ''' </summary>
        Friend Shared Function DeserializeDrivers(ByVal xml As String) As CalvoRix.IO.Drivers.Drivers
            Dim drivers As New CalvoRix.IO.Drivers.Drivers
            Dim node As XmlNode
            Dim xmldocument As New XmlDocument
            xmldocument.LoadXml(xml)
            '' Step thought each Driver node    
            Dim driver As CalvoRix.IO.Drivers.Driver
            For Each node In xmldocument.ChildNodes(0).ChildNodes
                Select Case node.NodeType
                    Case XmlNodeType.Element
                        Select Case node.Name
                            Case XMLDRIVER
                                driver = New CalvoRix.IO.Drivers.Driver
                                ' The driver is added only once a recognised Type has set its
                                ' IODriver. A missing or unrecognised Type yields no entry.
                                ''Detect if it's IP, ez80 or simulator device
                                If node.Attributes.Count > 0 Then
                                    ' Only the first attribute is examined, whatever its name, and
                                    ' its value must match one of the driver constants. Serialize
                                    ' writes Type as the sole attribute, so its own output
                                    ' satisfies this.
                                    Select Case node.Attributes(0).Value
                                        Case XMLIPICIODRIVER
                                            Dim IPICIODriver As New CalvoRix.IO.Drivers.IPICIODriver
                                            driver.IODriver = IPICIODriver
                                            DeserializeDriver(driver, node.OuterXml)
                                        Case XMLEZ80IODRIVER
                                            Dim eZ80IODriver As New CalvoRix.IO.Drivers.eZ80IODriver
                                            driver.IODriver = eZ80IODriver
                                            DeserializeDriver(driver, node.OuterXml)
                                        Case XMLSIMULATORIODRIVER
                                            Dim simulatorIODriver As New CalvoRix.IO.Drivers.SimulatorIODriver
                                            driver.IODriver = simulatorIODriver
                                            DeserializeDriver(driver, node.OuterXml)
                                    End Select
                                    If driver.IODriver IsNot Nothing Then drivers.Add(driver)
                                End If
                        End Select
                End Select
            Next
            Return drivers
        End Function

        ''' <summary>
        ''' Each Device element whose first attribute is SerialDevice becomes a Device filled by
        ''' DeserializeDevice, then gets a new SerialDevice as IODevice and is added. A device
        ''' element with no attributes or another type is skipped without error.
        ''' </summary>
        Friend Shared Function DeserializeDevices(ByVal xml As String) As CalvoRix.IO.Devices
            Dim devices As New CalvoRix.IO.Devices
            Dim node As XmlNode
            Dim xmldocument As New XmlDocument
            xmldocument.LoadXml(xml)

            ''Step thought each device node
            Dim device As CalvoRix.IO.Device
            For Each node In xmldocument.ChildNodes(0).ChildNodes
                Select Case node.NodeType
                    Case XmlNodeType.Element
                        Select Case node.Name
                            Case XMLDEVICE
                                ''Detect if device type is IP or Serial
                                If node.Attributes.Count > 0 Then
                                    Select Case node.Attributes(0).Value
                                        Case XMLSERIALDEVICE
                                            device = New CalvoRix.IO.Device(15)
                                            DeserializeDevice(device, node.OuterXml)
                                            device.IODevice = New CalvoRix.IO.SerialDevice()
                                            devices.Add(device)

                                    End Select
                                End If
                        End Select
                End Select
            Next
            Return devices
        End Function

        ''' <summary>
        ''' Fills only the Channel and IODeviceName of a Driver that already holds its IODriver. A
        ''' missing element leaves that field unchanged, and non-numeric Channel text makes
        ''' Integer.Parse throw.
        ''' </summary>
        Friend Shared Sub DeserializeDriver(ByRef Driver As CalvoRix.IO.Drivers.Driver, ByVal xml As String)
            Dim node As XmlNode
            Dim xmldocument As New XmlDocument
            xmldocument.LoadXml(xml)

            ''Retriev all device nodes
            Dim xmldevices As XmlNodeList
            ' xml is a single element's OuterXml, so Item(0) is that element and its children
            ' carry the settings; DeserializeDevice reads its input the same way.
            With xmldocument.ChildNodes
                xmldevices = .Item(0).ChildNodes
            End With

            ''Step thought each nodes
            For Each node In xmldevices
                Select Case node.NodeType
                    Case XmlNodeType.Element
                        Select Case node.Name
                            Case XMLCHANNEL
                                Driver.Channel = Integer.Parse(node.InnerText)
                            Case XMLIODEVICENAME
                                Driver.IODeviceName = node.InnerText
                        End Select
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Fills a Device from its element's children. Unlike AutoStartAlarmServer, Echo and
        ''' RemoteConnection are assigned both ways whenever their element is present: TRUE in any
        ''' case, with surrounding spaces, gives True, and any other text gives False.
        ''' </summary>
        Friend Shared Sub DeserializeDevice(ByRef Device As IO.Device, ByVal xml As String)
            Dim node As XmlNode
            Dim xmldocument As New XmlDocument
            xmldocument.LoadXml(xml)

            ''Retriev all device nodes
            Dim xmldevices As XmlNodeList
            With xmldocument.ChildNodes
                xmldevices = .Item(0).ChildNodes
            End With

            ''Step thought each nodes
            For Each node In xmldevices
                Select Case node.NodeType
                    Case XmlNodeType.Element
                        Select Case node.Name
                            Case XMLNAME
                                Device.Name = node.InnerText
                            Case XMLREMOTECONFIGURATION
                                Device.RemoteConfiguration = node.InnerText
                            Case XMLCONFIGURATION
                                Device.Configuration = node.InnerText
                            Case XMLECHO
                                If node.InnerText.ToUpper.Trim = "TRUE" Then
                                    Device.Echo = True
                                Else
                                    Device.Echo = False
                                End If
                            Case XMLREMOTECONNECTION
                                If node.InnerText.ToUpper.Trim = "TRUE" Then
                                    Device.RemoteConnection = True
                                Else
                                    Device.RemoteConnection = False
                                End If
                            Case XMLRECEIVETIMEOUT
                                ' Integer.Parse accepts surrounding spaces and a leading sign, so
                                ' " 500 " reads as 500, but empty text throws.
                                Device.ReceiveTimeout = Integer.Parse(node.InnerText)
                            Case XMLRECEIVEDELAYTIMEOUT
                                Device.ReceiveDelayTimeout = Integer.Parse(node.InnerText)
                            Case XMLSENDDELAYTIMEOUT
                                Device.SendDelayTimeout = Integer.Parse(node.InnerText)
                        End Select
                End Select
            Next
        End Sub

    End Class
End Namespace
