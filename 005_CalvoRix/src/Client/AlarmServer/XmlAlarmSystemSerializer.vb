Imports System.IO
Imports System.Xml
Imports System.Text
Namespace Client.AlarmServer
''' <summary>
''' Writes a SystemAllarm as a SystemAlarmStatus root holding one Statuses list of Status elements,
''' and reads it back. Reading matches elements by name, so unknown elements are skipped and missing
''' ones keep the AlarmStatus defaults.
''' </summary>
Public Class XmlAlarmSystemSerializer
#Region "Xml Allarm System delimiter"
    ''' <summary>
    ''' These names are the file format; renaming one stops files already written from loading that
    ''' field.
    ''' </summary>
    Friend Const XMLSYSTEMDELIMITER As String = "SystemAlarmStatus"
    'Status
    Friend Const XMLSTATUS As String = "Status"
    Friend Const XMLSTATUSES As String = "Statuses"
    Friend Const XMLDATE As String = "Date"
    Friend Const XMLALARMNOTIFIED As String = "AlarmNotified"
    Friend Const XMLEMAILDATE As String = "DateEmailNotified"
    Friend Const XMLALARMEMAILNOTIFIED As String = "AlarmEmailNotified"
    Friend Const XMLALARM As String = "Alarm"
    Friend Const XMLTAGNAME As String = "TagName"
#End Region
    'This sub serialize the SystemAllarm iinto an FileStream and save it to an Xml file
    Public Sub Serialize(ByRef filestream As FileStream, ByVal System As SystemAllarm)
        Dim xmldoc As New XmlDocument()
        'serialize the SystemAllarm into an xml document
        SerializeSystem(xmldoc, System)
        ' The writer wraps the caller's stream and is not closed here, so the caller keeps
        ' ownership of filestream.
        Dim writer As New XmlTextWriter(filestream, Encoding.UTF8)
        writer.WriteStartDocument(True)
        writer.Formatting = Formatting.Indented
        writer.Indentation = 2
        writer.QuoteChar = ControlChars.Quote
        'save to the xml file
        xmldoc.Save(writer)
    End Sub

    'this function serialize SystemAllrm and return the node to the xmlsystem
    Friend Shared Function SerializeSystem(ByRef xmldocument As XmlDocument, ByVal System As SystemAllarm) As XmlNode
        'serialize SystemAllarm delimiter
        Dim xmlsystem As XmlNode = xmldocument.CreateElement(XMLSYSTEMDELIMITER)
        ' An XmlDocument takes only one root element, so each document can hold only one
        ' serialized system.
        xmldocument.AppendChild(xmlsystem)

        'serialize the list of astatus
        Dim xmlstatuses As XmlNode = xmldocument.CreateElement(XmlAlarmSystemSerializer.XMLSTATUSES)
        xmlsystem.AppendChild(xmlstatuses)
        Dim tmpStatus As AlarmStatus
        Dim tmpXmlStatus As XmlNode
        For Each tmpStatus In System.AlarmStatuses
            'serialize status
            tmpXmlStatus = SerializeAlarmStatus(xmldocument, tmpStatus)
            'and add to the status
            xmlstatuses.AppendChild(tmpXmlStatus)
        Next
        Return xmlsystem
    End Function

    'This function serialize an alarmStatus and return the xmlnode
    Friend Shared Function SerializeAlarmStatus(ByRef xmldocument As XmlDocument, ByVal Status As AlarmStatus) As XmlNode
        ' Only TagName, the three flags and the two dates are written; SMSNotify, EmailNotify,
        ' System and EmailRecipents come back at their defaults after a load.
        Dim xmlstatus As XmlNode = xmldocument.CreateElement(XmlAlarmSystemSerializer.XMLSTATUS)
        Dim tmp As XmlNode
        'TagName
        tmp = CreateData(xmldocument, XMLTAGNAME, Status.TagName)
        xmlstatus.AppendChild(tmp)
        'Status.AlarmNotified
        If Status.AlarmSMSNotified = True Then
            tmp = CreateData(xmldocument, XMLALARMNOTIFIED, "True")
            xmlstatus.AppendChild(tmp)
        Else
            tmp = CreateData(xmldocument, XMLALARMNOTIFIED, "False")
            xmlstatus.AppendChild(tmp)
        End If
        'Status.AlarmEmailNotified
        If Status.AlarmEmailNotified = True Then
            tmp = CreateData(xmldocument, XMLALARMEMAILNOTIFIED, "True")
            xmlstatus.AppendChild(tmp)
        Else
            tmp = CreateData(xmldocument, XMLALARMEMAILNOTIFIED, "False")
            xmlstatus.AppendChild(tmp)
        End If
        'Status.EmailDateNotified
        tmp = CreateData(xmldocument, XMLEMAILDATE, Status.DateEmailNotification.ToShortDateString + " " + Status.DateEmailNotification.ToShortTimeString)
        ' The date is written as short date plus short time in the current culture, so seconds are
        ' dropped: 14:37:52 reads back as 14:37:00.
        xmlstatus.AppendChild(tmp)
        'Status.Allarm
        If Status.Alarm = True Then
            tmp = CreateData(xmldocument, XMLALARM, "True")
            xmlstatus.AppendChild(tmp)
        Else
            tmp = CreateData(xmldocument, XMLALARM, "False")
            xmlstatus.AppendChild(tmp)
        End If
        'date
        tmp = CreateData(xmldocument, XMLDATE, Status.DateNotification.ToShortDateString + " " + Status.DateNotification.ToShortTimeString)
        xmlstatus.AppendChild(tmp)
        Return xmlstatus
    End Function
    'creates the status data header/value
    Private Shared Function CreateData(ByRef xmldocument As XmlDocument, ByVal Header As String, ByVal Value As String) As XmlNode
        Dim xmlheader As XmlNode = xmldocument.CreateElement(Header)
        Dim xmlvalue As XmlNode = xmldocument.CreateTextNode(Value)
        xmlheader.AppendChild(xmlvalue)
        Return xmlheader
    End Function
    'deserialize SystemAllarm from an Xml file
    Public Shared Function Deserialize(ByRef filestream As FileStream) As SystemAllarm
        Dim xmldoc As New XmlDocument()
        ' With no resolver the parser does not fetch external DTDs or entities named in the file.
        xmldoc.XmlResolver = Nothing
        xmldoc.Load(filestream)
        Return DeserializeRoot(xmldoc.InnerXml)
    End Function
    'this function deserialize the Root in an Node and read the SystemAllarm
    Friend Shared Function DeserializeRoot(ByVal xml As String) As SystemAllarm
        ' Stays Nothing when the file has no SystemAlarmStatus root, so callers must handle a
        ' Nothing result.
        Dim result As SystemAllarm = Nothing
        Dim tmp As XmlNode
        Dim tmpList As XmlNodeList
        'Instantiates the XmlDocument 
        Dim doc As New XmlDocument()
        doc.XmlResolver = Nothing
        'loads the xml
        doc.LoadXml(xml)
        'check the configuration root
        tmpList = doc.ChildNodes
        ' ChildNodes also includes the XML declaration and comments; only the matching element is
        ' read.
        For Each tmp In tmpList
            Select Case tmp.NodeType
                Case XmlNodeType.Element
                    Select Case tmp.Name
                        Case XMLSYSTEMDELIMITER
                            'system allarm read
                            result = DeserializeSystem(tmp.OuterXml)
                    End Select
            End Select
        Next
        Return result
    End Function
    'This functin load SystemAllarm
    Friend Shared Function DeserializeSystem(ByVal xml As String) As SystemAllarm
        Dim Allarm As New SystemAllarm
        Dim tmp As XmlNode
        Dim tmpList As XmlNodeList
        'Instantiates the XmlDocument 
        Dim doc As New XmlDocument()
        'loads the xml
        doc.LoadXml(xml)
        ' The first child is the root element, since OuterXml carries no declaration. Only
        ' AlarmStatuses is filled in here.
        tmpList = doc.ChildNodes(0).ChildNodes
        For Each tmp In tmpList
            Select Case tmp.NodeType
                Case XmlNodeType.Element
                    Select Case tmp.Name
                        Case XMLSTATUSES
                            Allarm.AlarmStatuses = DeserializeAlarmStatuses(tmp.OuterXml)
                    End Select
            End Select
        Next
        Return Allarm
    End Function
    'this function deserialize AlarmStatuses
    Friend Shared Function DeserializeAlarmStatuses(ByVal xml As String) As AlarmStatuses
        Dim Statuses As New AlarmStatuses
        Dim tmp As XmlNode
        Dim tmpList As XmlNodeList
        'Instantiates the XmlDocument 
        Dim doc As New XmlDocument()
        'loads the xml
        doc.LoadXml(xml)
        tmpList = doc.ChildNodes(0).ChildNodes
        Dim Status As AlarmStatus
        For Each tmp In tmpList
            Select Case tmp.NodeType
                Case XmlNodeType.Element
                    Select Case tmp.Name
                        Case XMLSTATUS
                            Status = New AlarmStatus
                            DeserializeAlarmStatus(Status, tmp.OuterXml)
                            ' A Status element is added even when its TagName repeats an earlier
                            ' one.
                            Statuses.Add(Status)
                    End Select
            End Select
        Next
        Return Statuses
    End Function
    'This deserialize Alarmstatus
    Friend Shared Sub DeserializeAlarmStatus(ByRef Status As AlarmStatus, ByVal xml As String)
        Dim tmp As XmlNode
        Dim tmpList As XmlNodeList
        'Instantiates the XmlDocument 
        Dim doc As New XmlDocument()
        'loads the xml
        doc.LoadXml(xml)
        tmpList = doc.ChildNodes(0).ChildNodes
        For Each tmp In tmpList
            Select Case tmp.NodeType
                Case XmlNodeType.Element
                    Select Case tmp.Name
                        Case XMLTAGNAME
                            Status.TagName = tmp.InnerText
                        Case XMLALARMNOTIFIED
                            ' Any text other than "true", ignoring case and surrounding spaces,
                            ' reads as False, including an empty element.
                            If tmp.InnerText.ToUpper.Trim = "TRUE" Then
                                Status.AlarmSMSNotified = True
                            Else
                                Status.AlarmSMSNotified = False
                            End If
                        Case XMLALARMEMAILNOTIFIED
                            If tmp.InnerText.ToUpper.Trim = "TRUE" Then
                                Status.AlarmEmailNotified = True
                            Else
                                Status.AlarmEmailNotified = False
                            End If
                        Case XMLALARM
                            If tmp.InnerText.ToUpper.Trim = "TRUE" Then
                                Status.Alarm = True
                            Else
                                Status.Alarm = False
                            End If
                        Case XMLDATE
                            ' Date.Parse uses the current culture and throws on empty or
                            ' unreadable text, which aborts the whole load.
                            Status.DateNotification = Date.Parse(tmp.InnerText)
                        Case XMLEMAILDATE
                            Status.DateEmailNotification = Date.Parse(tmp.InnerText)
                    End Select
            End Select
        Next
    End Sub
End Class
End Namespace
