' Defines icon types for module, compensator and data logger tags. It also defines a holder that
' pairs an icon with a tag collection while the icon is dragged. Each icon copies itself by
' serializing to XML and then deserializing into a fresh instance of its own type, so a clone
' carries exactly what the serializer writes and reads back. The compensator icon rebuilds its
' display text from its main tag on each update, then passes control to the TextIcon update.
Imports System.Collections.Specialized
Imports CalvoRix.Client.Serializer
Namespace Client.SystemStructure
'For dragging and Dropping
Public Class IconDragAndDrop
    Public Icon As Icon
    Public Tags As Tags
End Class

Public Class ModuloIcon
    Inherits Icon
    Public PLCCode As Integer
    Public Channel As Integer

    Public Overrides Function Clone() As Icon
        Dim doc As New Global.System.Xml.XmlDocument
        Dim clon As New ModuloIcon
        ' The node is built in a scratch XmlDocument, and only its OuterXml string is read back
        ' into the new ModuloIcon.
        Dim node As Global.System.Xml.XmlNode = CalvoRix.Client.Serializer.XmlSystemSerializer.SerializeIcon(doc, Me)
        CalvoRix.Client.Serializer.XmlSystemSerializer.DeserializeModuloIcon(clon, node.OuterXml)
        Return clon
    End Function
    Public Sub New()
    End Sub

End Class
Public Class CompensatorIcon
    Inherits TextIcon
    Public Format As String
    Public UM As String
    Public Digits As Integer = 0
    Public MinValue As Double = 0
    Public MaxValue As Double = 65535

    Public OutFormat As String
    Public OutUM As String
    Public OutDigits As Integer = 0
    Public OutMinValue As Double = 0
    Public OutMaxValue As Double = 65535
    ''' <summary>
    ''' Only tags of the type named here are offered as valid sources for this icon.
    ''' </summary>
    Public Overrides Function GetValidTagsType() As Global.System.Collections.Specialized.StringCollection
        Dim coll As New StringCollection
        coll.Add("PICCompensatorTag")
        Return coll
    End Function

    Public Sub New()
        Me.Format = "{0:#0}"
        Me.OutFormat = "{0:#0}"
    End Sub

    ''' <summary>
    ''' Text is rebuilt only when the icon has source tags. An invalid source blanks it, and a read
    ''' or format failure shows "NaN". Otherwise the value goes through OutFormat, so 12.6 with
    ''' "{0:#0}" becomes "13". Unlike the PID icon, no MinValue/MaxValue check is applied.
    ''' </summary>
    Public Overrides Sub UpdateIconData(ByVal Tag As Tag)
        If mSourceTags.Count > 0 Then
            Dim CTag As CompensatorTag = CType((Me.GetMainTag()), CompensatorTag)
            If Not CTag.InvalidSource Then
                Try
                    Dim d As Double = CTag.Value
                    Me.mIconText = String.Format(Me.OutFormat, d)
                Catch
                    Me.mIconText = "NaN"
                End Try
            Else
                Me.mIconText = ""
            End If
        End If
        MyBase.UpdateIconData(Tag)
    End Sub

    Public Overrides Function Clone() As Icon
        Dim doc As New Global.System.Xml.XmlDocument
        Dim clon As New CompensatorIcon
        ' Same round trip as ModuloIcon, but read back with the compensator-specific deserializer.
        Dim node As Global.System.Xml.XmlNode = CalvoRix.Client.Serializer.XmlSystemSerializer.SerializeIcon(doc, Me)
        CalvoRix.Client.Serializer.XmlSystemSerializer.DeserializeCompensatorIcon(clon, node.OuterXml)
        Return clon
    End Function
End Class
Public Class DataLoggerIcon
    Inherits Icon

    Public Overrides Function Clone() As Icon
        Dim doc As New Global.System.Xml.XmlDocument
        Dim clon As New DataLoggerIcon
        Dim node As Global.System.Xml.XmlNode = CalvoRix.Client.Serializer.XmlSystemSerializer.SerializeIcon(doc, Me)
        CalvoRix.Client.Serializer.XmlSystemSerializer.DeserializeDataLoggerIcon(clon, node.OuterXml)
        Return clon
    End Function

    ''' <summary>
    ''' Only "DataLoggerTag" sources are accepted.
    ''' </summary>
    Public Overrides Function GetValidTagsType() As Global.System.Collections.Specialized.StringCollection
        Dim coll As New StringCollection
        coll.Add("DataLoggerTag")
        Return coll
    End Function

    Public Sub New()
    End Sub

End Class
End Namespace
