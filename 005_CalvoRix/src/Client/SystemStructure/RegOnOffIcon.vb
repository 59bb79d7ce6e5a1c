' Shows the value of an on/off regulator tag as text, following the same update path as the PID
' icon. The main tag's value is formatted when in range and replaced by a marker otherwise, and
' then the TextIcon update runs. Cloning goes through the XML serializer with the type-specific
' deserializer.
Imports System.Collections.Specialized
Imports CalvoRix.Client.Serializer

Namespace Client.SystemStructure

Public Class RegOnOffIcon
    Inherits TextIcon

    Public Format As String
    Public UM As String
    Public Digits As Integer = 0
    Public MinValue As Double = 0
    Public MaxValue As Double = 65535
    Public ModifyAutoMan As Boolean = True

    Public ZeroLogic As Boolean = False

    Public Overrides Function GetValidTagsType() As Global.System.Collections.Specialized.StringCollection
        Dim coll As New StringCollection
        coll.Add("PICRegOnOffTag")
        coll.Add("EXPRegOnOffTag")
        Return coll
    End Function

    ''' <summary>
    ''' Both bounds are inclusive, so MinValue and MaxValue themselves are still displayed.
    ''' </summary>
    Public Function IsInRange(ByVal d As Double) As Boolean
        Return (d >= MinValue And d <= MaxValue)
    End Function

    ''' <summary>
    ''' Nothing changes when there are no source tags. An invalid source empties the text, and a
    ''' value outside MinValue..MaxValue shows "F.S.". A failure while reading or formatting shows
    ''' "NaN". With Format "{0:#0}", a value of 3.4 is shown as "3".
    ''' </summary>
    Public Overrides Sub UpdateIconData(ByVal Tag As Tag)
        If mSourceTags.Count > 0 Then
            Dim RegOnOffTag As RegOnOffTag = CType((Me.GetMainTag()), RegOnOffTag)
            If Not RegOnOffTag.InvalidSource Then
                Try
                    Dim d As Double = RegOnOffTag.Value
                    If IsInRange(d) Then
                        Me.mIconText = String.Format(Me.Format, d)
                    Else
                        mIconText = "F.S."
                    End If
                Catch
                    Me.mIconText = "NaN"
                End Try
            Else
                Me.mIconText = ""
            End If
        End If
        MyBase.UpdateIconData(Tag)
    End Sub

    Public Sub New()
        Me.Format = "{0:#0}"
    End Sub


    Public Overrides Function Clone() As Icon
        Dim doc As New Global.System.Xml.XmlDocument
        Dim clon As New RegOnOffIcon
        Dim node As Global.System.Xml.XmlNode = CalvoRix.Client.Serializer.XmlSystemSerializer.SerializeIcon(doc, Me)
        CalvoRix.Client.Serializer.XmlSystemSerializer.DeserializeRegOnOffIcon(clon, node.OuterXml)
        Return clon
    End Function

End Class
End Namespace
