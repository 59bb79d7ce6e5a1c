' Saves a ClientConfiguration as an indented UTF-8 XML document whose ClientConfiguration root
' holds one text element per setting, and loads it back. Deserialize loads the file and passes the
' markup to DeserializeRoot, which looks for the root element, and then to
' DeserializeClientConfiguration, which maps each known child element onto a property. Each stage
' reparses its XML string into a fresh XmlDocument with XmlResolver cleared. The element names
' come from the shared constants, so the writer and reader agree; child order does not matter when
' reading.
Namespace Client.Serializer

    Public Class XmlClientConfigurationSerializer

#Region " Const "
        ''' <summary>
        ''' DeserializeRoot builds a configuration only from a top-level element with this name.
        ''' </summary>
        Const XMLCLIENTCONFIGURATIONDELIMITER As String = "ClientConfiguration"

        Const XMLDATASERVERPATH As String = "DataServerPath"
        Const XMLIOSERVERPATH As String = "IOServerPath"
        Const XMLALARMSERVERPATH As String = "AlarmServerPath"
        Const XMLIOSERVERIP As String = "IOServerIP"
        Const XMLNETPASSWORD As String = "NetPassword"
        Const XMLIOSERVERNAME As String = "IOServerName"
        ''' <summary>
        ''' The stored element name is "IOServerPort", not the constant's name.
        ''' </summary>
        Const XMLIOSERVERLISTENPORT As String = "IOServerPort"
        Const XMLEVENTSTARTUP As String = "EventStartUp"
        ''' <summary>
        ''' Friend, so other code in the assembly can refer to this element name.
        ''' </summary>
        Friend Const XMLOPENREQUESTLOGIN As String = "OpenRequestLogin"

#End Region

#Region " Serialize "
        Public Sub Serialize(ByRef filestream As System.IO.FileStream, ByVal ClientConfiguration As CalvoRix.Client.ClientConfiguration)

            'Create XML document:
            Dim xmldocument As New System.Xml.XmlDocument

            Dim xmlroot As System.Xml.XmlNode
            Dim XMLData As System.Xml.XmlNode

            xmlroot = xmldocument.CreateElement(XMLCLIENTCONFIGURATIONDELIMITER)
            xmldocument.AppendChild(xmlroot)


            XMLData = CreateData(xmldocument, XMLDATASERVERPATH, ClientConfiguration.DataServerPath)
            xmlroot.AppendChild(XMLData)

            XMLData = CreateData(xmldocument, XMLIOSERVERIP, ClientConfiguration.IOServerIP)
            xmlroot.AppendChild(XMLData)

            XMLData = CreateData(xmldocument, XMLNETPASSWORD, ClientConfiguration.NetPassword)
            xmlroot.AppendChild(XMLData)

            XMLData = CreateData(xmldocument, XMLIOSERVERPATH, ClientConfiguration.IOServerPath)
            xmlroot.AppendChild(XMLData)


            XMLData = CreateData(xmldocument, XMLALARMSERVERPATH, ClientConfiguration.AlarmServerPath)
            xmlroot.AppendChild(XMLData)

            XMLData = CreateData(xmldocument, XMLEVENTSTARTUP, ClientConfiguration.EventStartUp)
            xmlroot.AppendChild(XMLData)

            ' The boolean is stored as "TRUE" or "FALSE"; the reader upper-cases the text and
            ' compares it to "TRUE", so any other text reads back as False.
            XMLData = CreateData(xmldocument, XMLOPENREQUESTLOGIN, IIf(ClientConfiguration.OpenLoginRequested, "TRUE", "FALSE"))
            xmlroot.AppendChild(XMLData)

            ' The port is stored as decimal text, for example 8080 as "8080"; Integer.Parse throws
            ' on reading empty or non-numeric text.
            XMLData = CreateData(xmldocument, XMLIOSERVERLISTENPORT, ClientConfiguration.IOServerListenPort.ToString)
            xmlroot.AppendChild(XMLData)
            'Save XML document
            Dim xmlwriter As New System.Xml.XmlTextWriter(filestream, System.Text.Encoding.UTF8)
            ' Writes the XML declaration with standalone="yes".
            xmlwriter.WriteStartDocument(True)
            xmlwriter.Formatting = System.Xml.Formatting.Indented
            xmlwriter.Indentation = 2

            'Quote
            xmlwriter.QuoteChar = Chr(34)

            xmldocument.Save(xmlwriter)

        End Sub


        ''' <summary>
        ''' Builds an element containing a single text node; XmlDocument escapes characters such as
        ''' &lt; and &amp; on save, so such values survive the round trip.
        ''' </summary>
        Private Function CreateData(ByRef xmldocument As System.Xml.XmlDocument, ByVal Header As String, ByVal Value As String) As System.Xml.XmlNode
            'Creo un nodo

            Dim XMLnode As System.Xml.XmlNode
            Dim XMLvalue As System.Xml.XmlNode
            XMLnode = xmldocument.CreateElement(Header)
            XMLvalue = xmldocument.CreateTextNode(Value)

            XMLnode.AppendChild(XMLvalue)
            Return XMLnode
        End Function

#End Region

#Region " Deserialize "

        Function Deserialize(ByRef filestream As System.IO.FileStream) As CalvoRix.Client.ClientConfiguration

            Dim xmldocument As New System.Xml.XmlDocument
            ' With no resolver, loading does not fetch external resources such as DTDs named in
            ' the file.
            xmldocument.XmlResolver = Nothing
            xmldocument.Load(filestream)

            'Metto il nodo nel client()
            Deserialize = DeserializeRoot(xmldocument.InnerXml)

        End Function

        Private Function DeserializeRoot(ByVal xml As String) As CalvoRix.Client.ClientConfiguration
            ' Stays Nothing when no top-level element is named ClientConfiguration, so the caller
            ' then receives Nothing.
            Dim ClientConfiguration As CalvoRix.Client.ClientConfiguration = Nothing
            Dim XMLNode As System.Xml.XmlNode
            Dim XMLNodeList As System.Xml.XmlNodeList
            Dim XMLDocument As New System.Xml.XmlDocument
            XMLDocument.XmlResolver = Nothing
            XMLDocument.LoadXml(xml)
            XMLNodeList = XMLDocument.ChildNodes
            For Each XMLNode In XMLNodeList
                Select Case XMLNode.NodeType
                    Case System.Xml.XmlNodeType.Element
                        Select Case XMLNode.Name
                            Case XMLCLIENTCONFIGURATIONDELIMITER
                                ClientConfiguration = DeserializeClientConfiguration(XMLNode.OuterXml)
                        End Select
                End Select
            Next
            'Ritorno il ClientConfiguration
            DeserializeRoot = ClientConfiguration
        End Function

        Private Function DeserializeClientConfiguration(ByVal xml As String) As CalvoRix.Client.ClientConfiguration
            Dim ClientConfiguration As New CalvoRix.Client.ClientConfiguration
            Dim XMLNode As System.Xml.XmlNode
            Dim XMLNodeList As System.Xml.XmlNodeList
            Dim XMLDocument As New System.Xml.XmlDocument
            XMLDocument.XmlResolver = Nothing
            XMLDocument.LoadXml(xml)
            ' ChildNodes(0) is the one element loaded from OuterXml; unknown names and non-element
            ' nodes such as comments are skipped, and settings missing from the file keep the
            ' values a new ClientConfiguration starts with.
            XMLNodeList = XMLDocument.ChildNodes(0).ChildNodes
            For Each XMLNode In XMLNodeList
                Select Case XMLNode.NodeType
                    Case System.Xml.XmlNodeType.Element
                        Select Case XMLNode.Name
                            Case XMLDATASERVERPATH
                                ClientConfiguration.DataServerPath = XMLNode.InnerText
                            Case XMLIOSERVERIP
                                ClientConfiguration.IOServerIP = XMLNode.InnerText
                            Case XMLNETPASSWORD
                                ClientConfiguration.NetPassword = XMLNode.InnerText
                            Case XMLIOSERVERPATH
                                ClientConfiguration.IOServerPath = XMLNode.InnerText
                            Case XMLALARMSERVERPATH
                                ClientConfiguration.AlarmServerPath = XMLNode.InnerText
                            Case XMLIOSERVERLISTENPORT
                                ClientConfiguration.IOServerListenPort = Integer.Parse(XMLNode.InnerText)
                            Case XMLEVENTSTARTUP
                                ClientConfiguration.EventStartUp = XMLNode.InnerText
                            Case XMLOPENREQUESTLOGIN
                                ' Because of ToUpper, "true" and "True" also read as True.
                                ClientConfiguration.OpenLoginRequested = IIf(XMLNode.InnerText.ToUpper = "TRUE", True, False)
                        End Select
                End Select

            Next

            DeserializeClientConfiguration = ClientConfiguration
        End Function


#End Region

    End Class

End Namespace
