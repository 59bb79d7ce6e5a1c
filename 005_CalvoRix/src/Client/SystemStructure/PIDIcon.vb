' Shows the value of a PID tag as text. On each tag update it reads the main tag's value, formats
' it when it lies within MinValue..MaxValue, and then runs the TextIcon update. Copies are made by
' an XML serialize and deserialize round trip.
Imports System.Collections.Specialized
Imports CalvoRix.Client.Serializer

Namespace Client.SystemStructure

Public Class PIDIcon
    Inherits TextIcon
    Public Format As String
    Public UM As String
    Public Digits As Integer = 0
    Public MinValue As Double = 0
    Public MaxValue As Double = 65535
    Public ModifyAutoMan As Boolean = True
    Public ParametersSimplified As Boolean = False

    Public Overrides Function GetValidTagsType() As Global.System.Collections.Specialized.StringCollection
        Dim coll As New StringCollection
        coll.Add("PICPIDTag")
        coll.Add("EXPPIDTag")
        Return coll
    End Function

    ''' <summary>
    ''' Both bounds are inclusive: with the defaults 0 and 65535, a value of 65535 is shown and
    ''' 65535.5 is not.
    ''' </summary>
    Public Function IsInRange(ByVal d As Double) As Boolean
        Return (d >= MinValue And d <= MaxValue)
    End Function

    Public Sub New()
        Me.Format = "{0:#0}"
    End Sub

    ''' <summary>
    ''' With no source tags the text stays as it was. An invalid source gives empty text and an
    ''' out-of-range value gives "F.S.". Any exception while reading or formatting gives "NaN".
    ''' </summary>
    Public Overrides Sub UpdateIconData(ByVal Tag As Tag)
        If mSourceTags.Count > 0 Then
            Dim mainTag As PIDTag = CType((Me.GetMainTag()), PIDTag)
            If Not mainTag.InvalidSource Then
                Try
                    Dim d As Double = mainTag.Value
                    If Me.IsInRange(d) Then
                        Me.mIconText = String.Format(Me.Format, d)
                    Else
                        Me.mIconText = "F.S."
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

    Public Overrides Function Clone() As Icon
        Dim doc As New Global.System.Xml.XmlDocument
        Dim clon As New PIDIcon
        Dim node As Global.System.Xml.XmlNode = CalvoRix.Client.Serializer.XmlSystemSerializer.SerializeIcon(doc, Me)
        CalvoRix.Client.Serializer.XmlSystemSerializer.DeserializePIDIcon(clon, node.OuterXml)
        Return clon
    End Function
End Class
End Namespace
