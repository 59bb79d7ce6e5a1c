' Saves a Template as XML under a Template root holding Name, Icons and Tags elements, and hands
' each icon and tag element to XmlSystemSerializer. Loading runs in stages: the file is loaded,
' DeserializeRoot finds the Template element, and DeserializeTemplate maps its children, handing
' the Icons and Tags blocks back to XmlSystemSerializer. SerializeTemplate is Friend Shared and
' returns the element it appends, so other code can build the same Template element. After
' loading, Deserialize gives every icon the template's tag collection.
Imports CalvoRix.Client.Templates


Namespace Client.Serializer

    ''Entry Level Class

    Public Class XmlTemplateSerializer

#Region " Const "

        Const XMLTEMPLATEDELIMITER As String = "Template"

        Const XMLNAME As String = "Name"
        Const XMLICONS As String = "Icons"
        Const XMLTAGS As String = "Tags"


#End Region

#Region " Serializator "

        ''' <summary>
        ''' Builds an element holding a single text node; the document escapes the value when it is
        ''' saved.
        ''' </summary>
        Private Shared Function CreateData(ByRef xmldocument As System.Xml.XmlDocument, ByVal Header As String, ByVal Value As String) As System.Xml.XmlNode
            'Creo un nodo

            Dim XMLnode As System.Xml.XmlNode
            Dim XMLvalue As System.Xml.XmlNode
            XMLnode = xmldocument.CreateElement(Header)
            XMLvalue = xmldocument.CreateTextNode(Value)

            XMLnode.AppendChild(XMLvalue)
            Return XMLnode
        End Function

#End Region

#Region " Serialize "

        Public Sub Serialize(ByRef filestream As System.IO.FileStream, ByVal Template As Template)
            Dim xmldocument As New System.Xml.XmlDocument
            SerializeTemplate(xmldocument, Template)

            Dim xmlwriter As New System.Xml.XmlTextWriter(filestream, System.Text.Encoding.UTF8)

            xmlwriter.WriteStartDocument(True)
            xmlwriter.Formatting = System.Xml.Formatting.Indented
            xmlwriter.Indentation = 2

            xmlwriter.QuoteChar = Chr(34)

            xmldocument.Save(xmlwriter)
        End Sub

        ''' <summary>
        ''' The Template element is appended at the document's top level; XmlDocument allows one
        ''' document element, so the passed document must not already have one.
        ''' </summary>
        Friend Shared Function SerializeTemplate(ByRef xmldocument As System.Xml.XmlDocument, ByVal Template As Template) As System.Xml.XmlNode
            Dim XMLTemplateRoot As System.Xml.XmlNode

            Dim XMLData As System.Xml.XmlNode

            'Populate Tags
            Dim Icon As SystemStructure.Icon
            Dim XMLIcon As System.Xml.XmlNode
            Dim XMLIconsNode As System.Xml.XmlNode

            Dim Tag As SystemStructure.Tag
            Dim XMLTag As System.Xml.XmlNode
            Dim XMLTagsNode As System.Xml.XmlNode


            XMLTemplateRoot = xmldocument.CreateElement(XMLTEMPLATEDELIMITER)
            xmldocument.AppendChild(XMLTemplateRoot)


            'Name property
            XMLData = CreateData(xmldocument, XMLNAME, Template.Name)
            XMLTemplateRoot.AppendChild(XMLData)


            'Icons property
            XMLIconsNode = xmldocument.CreateElement(XMLICONS)
            For Each Icon In Template.Icons
                XMLIcon = XmlSystemSerializer.SerializeIcon(xmldocument, Icon)
                XMLIconsNode.AppendChild(XMLIcon)
            Next
            XMLTemplateRoot.AppendChild(XMLIconsNode)


            'Tags property
            XMLTagsNode = xmldocument.CreateElement(XMLTAGS)
            For Each Tag In Template.Tags
                XMLTag = XmlSystemSerializer.SerializeTag(xmldocument, Tag)
                XMLTagsNode.AppendChild(XMLTag)
            Next
            XMLTemplateRoot.AppendChild(XMLTagsNode)


            Return XMLTemplateRoot
        End Function


#End Region

#Region " Deserialize "

        ''' <summary>
        ''' Shared, unlike Serialize, so loading needs no instance of the class.
        ''' </summary>
        Public Shared Function Deserialize(ByRef Filestream As System.IO.FileStream) As Template
            Dim Icon As SystemStructure.Icon

            Dim XMLDocument As New System.Xml.XmlDocument
            XMLDocument.XmlResolver = Nothing
            XMLDocument.Load(Filestream)

            Dim Template As Template

            ' The file needs a top-level Template element; otherwise DeserializeRoot returns
            ' Nothing and the loop below fails on Template.Icons.
            Template = DeserializeRoot(XMLDocument.InnerXml)

            ' Icons and Tags are read separately and in file order, so icons only receive the
            ' template's Tags once both collections have been read.
            For Each Icon In Template.Icons
                Icon.Tags = Template.Tags
            Next

            Return Template

        End Function

        Private Shared Function DeserializeRoot(ByVal xml As String) As Template
            Dim Template As Template = Nothing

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
                            Case XMLTEMPLATEDELIMITER
                                Template = DeserializeTemplate(XMLNode.OuterXml)
                        End Select
                End Select
            Next

            Return Template
        End Function

        Private Shared Function DeserializeTemplate(ByVal xml As String) As Template
            Dim Template As New Template

            Dim XMLDocument As New System.Xml.XmlDocument
            Dim XMLNode As System.Xml.XmlNode
            Dim XMLNodeList As System.Xml.XmlNodeList

            XMLDocument.XmlResolver = Nothing
            XMLDocument.LoadXml(xml)

            ' ChildNodes(0) is the Template element itself; its unknown children and non-element
            ' nodes are ignored.
            XMLNodeList = XMLDocument.ChildNodes(0).ChildNodes

            For Each XMLNode In XMLNodeList
                Select Case XMLNode.NodeType
                    Case System.Xml.XmlNodeType.Element
                        Select Case XMLNode.Name
                            Case XMLICONS
                                ' If the file has no Icons or Tags element, that property keeps
                                ' the value set by New Template.
                                Template.Icons = XmlSystemSerializer.DeserializeIcons(XMLNode.OuterXml)
                            Case XMLTAGS
                                Template.Tags = XmlSystemSerializer.DeserializeTags(XMLNode.OuterXml)
                            Case XMLNAME
                                Template.Name = XMLNode.InnerText
                        End Select
                End Select
            Next

            Return Template
        End Function

#End Region

    End Class

End Namespace
