' Exposes one bit of a device byte as a Boolean tag. Polling and on-demand reads both request a
' single byte from the tag's Source. GetMission picks bit NumberOfBit out of the reply and stores
' the value, the timestamp and the validity. GetOPC fills the same fields from an OPC value,
' quality and timestamp. Details formats them for display, and Clone copies the tag through an XML
' round trip.
Imports CalvoRix.Common.Resources
Imports CalvoRix.Common.Network
Imports CalvoRix.Client.Network
Imports System.Xml

Namespace Client.SystemStructure
    Public Class DigitalTag
        Inherits StatusTag

        ''' <summary>
        ''' Position of the bit inside the byte that is read. GetMission builds the mask
        ''' 2^NumberOfBit, which has to fit in a Byte, so the position must be 0 to 7.
        ''' </summary>
        Public NumberOfBit As Byte


        Public Sub New()
            MyBase.New()
        End Sub
        Public Overrides Function Details() As String
            Dim s As String = MyBase.Details()
            s += "Bit:" & vbTab & vbTab & NumberOfBit & vbCrLf
            ' State and stamp are shown only for valid data; otherwise the communication error
            ' text takes their place.
            If Not InvalidSource Then s += "Stato: " & vbTab & vbTab & IIf(Value, "1", "0") & vbCrLf
            If Not InvalidSource Then s += "Stamp: " & vbTab & vbTab & TimeStamp.ToLongTimeString
            If InvalidSource Then s += StringResources.StringName(StringResources.StringNames.ComunicationError)
            Return s

        End Function

        ''' <summary>
        ''' Metodo per l'aggiornamento dei dati specifici del tag
        ''' </summary>
        ''' <param name="Value">Stato del bit</param>
        ''' <param name="Quality">Qualità del dato</param>
        ''' <param name="TimeStamp">Timestamp dell'OPC Server</param>
        Public Sub GetOPC(ByVal Value As Boolean, ByVal Quality As OPC.ClientX.OPCQuality, ByVal TimeStamp As Date)
            Me.TimeStamp = TimeStamp
            Me.Value = Value
            ' Data is marked valid when Quality shares any bit with the Good flag.
            Me.InvalidSource = IIf(Quality And OPC.ClientX.OPCQuality.OPCQualityGood, False, True)
        End Sub

        Public Overrides Sub UpdateLinkedUI()
            ' With no system open, the UI refresh is skipped.
            If ClientEngine.OpenSystem Is Nothing Then Exit Sub
            MyBase.UpdateLinkedUI()
        End Sub

        Public Overrides Function Clone() As Tag
            Dim x As New Xml.XmlDocument
            Dim newTag As New DigitalTag
            Dim node As XmlNode = Serializer.XmlSystemSerializer.SerializeTag(x, Me)
            ' Deserializes in two passes: first the generic tag fields, then the digital-specific
            ' fields such as NumberOfBit.
            Serializer.XmlSystemSerializer.DeserializeTag(newTag, node.OuterXml)
            Serializer.XmlSystemSerializer.DeserializeDigitalTag(newTag, node.OuterXml)
            Return newTag
        End Function

        Public Overrides Function CreatePollingMission() As Common.Network.ClientMission
            ' The base result is discarded. Without a Source, the mission is returned with no
            ' source, buffer or tag set.
            MyBase.CreatePollingMission()
            Dim m As New Network.ReadBufferMission()
            If HasSource() Then
                Dim buffer As Byte() = New Byte(0) {}
                m.Source = Source.ToString
                m.Buffer = buffer
                m.Tag = Me
            End If
            Return m
        End Function

        Public Overrides Function CreateReadMission(ByVal Ok As Common.Network.ClientMission.OkCallBack, ByVal TimeOut As Common.Network.ClientMission.TimeOutCallBack) As Common.Network.ClientMission
            Dim m As New Network.ReadBufferMission()
            If HasSource() Then
                Dim buffer As Byte() = New Byte(0) {}
                m.Source = Source.ToString
                m.Buffer = buffer
                m.Tag = Me
                m.Ok = Ok
                m.TimeOut = TimeOut
                ' Unlike the polling mission, this one carries the Ok and TimeOut callbacks and is
                ' flagged as non-polling.
                m.Polling = False
            End If
            Return m
        End Function

        Public Overrides Sub GetMission(ByVal Mission As Common.Network.ClientMission)
            ' Missions are matched by type name, and any other type is ignored.
            Select Case TypeName(Mission)
                Case "ReadBufferMission"
                    Dim rbm = CType(Mission, ReadBufferMission)
                    TimeResponse = Mission.TimeOfResponse
                    TimeStamp = rbm.TimeStamp
                    ' Example: NumberOfBit 3 gives mask 8, and reply byte 0x0A has that bit set,
                    ' so Value becomes True. An invalid reply keeps the previous Value.
                    If Not rbm.Invalid Then Value = Not (rbm.Buffer(0) And CByte(Math.Pow(2, NumberOfBit))) = 0
                    InvalidSource = rbm.Invalid
            End Select
        End Sub

    End Class
End Namespace
