' Describes a five-track data logger and builds the network missions that read and write each
' track's pointer in device buffer memory, plus a mission that sets the reset bit. Each track's
' settings live in parallel numbered fields, and the methods pick the right copy with explicit
' checks for tracks 1 to 5. Every mission uses this tag's channel and header and the matching
' BufferN address, and carries the caller's Ok and TimeOut callbacks. Clone copies the tag by
' writing it to XML and reading it back into a new instance.
Imports CalvoRix.Common.Network
Imports CalvoRix.Client
Imports CalvoRix.Lib
Imports CalvoRix.Client.Serializer
Imports System.Xml

Namespace Client.SystemStructure
Public Class DataLoggerTag
    Inherits SpecialTag
    ''' <summary>
    ''' Each track's settings are five numbered copies of one field, and the selectors below test 1
    ''' to 5 explicitly, so adding a track means adding fields and a branch in each selector.
    ''' </summary>
    Public Tracks As Integer = 5
    Public Formula1, Formula2, Formula3, Formula4, Formula5 As String
    Public EU1, EU2, EU3, EU4, EU5 As String
    Public Format1, Format2, Format3, Format4, Format5 As String
    Public IsPointer1, IsPointer2, IsPointer3, IsPointer4, IsPointer5 As Boolean
    Public Type1, Type2, Type3, Type4, Type5 As String
    Public Name1, Name2, Name3, Name4, Name5 As String
    Public Remark1, Remark2, Remark3, Remark4, Remark5 As String
    Public IsDateTime As Boolean = True

    ''' <summary>
    ''' Neither value is read by the methods in this class.
    ''' </summary>
    Public Size As Integer = 1000
    Public SamplingTime As Integer = 1000

    ''' <summary>
    ''' Gives each track a readable name, type SHORT (2 bytes in GetTypeLen) and the formula Me/100,
    ''' and sets format, unit and remark to empty strings rather than Nothing.
    ''' </summary>
    Public Sub New()
        Name1 = "Traccia 1"
        Name2 = "Traccia 2"
        Name3 = "Traccia 3"
        Name4 = "Traccia 4"
        Name5 = "Traccia 5"

        Remark1 = ""
        Remark2 = ""
        Remark3 = ""
        Remark4 = ""
        Remark5 = ""

        Type1 = "SHORT"
        Type2 = "SHORT"
        Type3 = "SHORT"
        Type4 = "SHORT"
        Type5 = "SHORT"

        Format1 = ""
        Format2 = ""
        Format3 = ""
        Format4 = ""
        Format5 = ""

        EU1 = ""
        EU2 = ""
        EU3 = ""
        EU4 = ""
        EU5 = ""

        Formula1 = "Me/100"
        Formula2 = "Me/100"
        Formula3 = "Me/100"
        Formula4 = "Me/100"
        Formula5 = "Me/100"

    End Sub
    ''' <summary>
    ''' Copies through an XML round trip: SerializeTag writes the tag, and its outer XML is read
    ''' back into a new DataLoggerTag, so any field the serializer does not carry keeps the
    ''' constructor default in the copy.
    ''' </summary>
    Public Overrides Function Clone() As Tag
        Dim ReturnTag As DataLoggerTag
        Dim Doc As New XmlDocument
        Dim XMLParsed As XmlNode

        ReturnTag = New DataLoggerTag()
        XMLParsed = XmlSystemSerializer.SerializeTag(Doc, Me)

        XmlSystemSerializer.DeserializeDataLoggerTag(ReturnTag, XMLParsed.OuterXml)

        Return ReturnTag
    End Function

    ''' <summary>
    ''' Returns the byte length of track n's type: 1 for BOOL, BYTE and SBYTE, 2 for SHORT and
    ''' USHORT, 3 for INT and UINT, 4 for LONG and ULONG. The match is case-sensitive, and an n
    ''' outside 1 to 5 or an unlisted name gives 0. Example: Type3 = "INT" gives GetTypeLen(3) = 3.
    ''' </summary>
    Function GetTypeLen(ByVal n As Integer) As Integer
        Dim Type As String = ""
        If (n = 1) Then
            Type = Type1
        End If
        If (n = 2) Then
            Type = Type2
        End If
        If (n = 3) Then
            Type = Type3
        End If
        If (n = 4) Then
            Type = Type4
        End If
        If (n = 5) Then
            Type = Type5
        End If

        Select Case Type
            Case "BOOL"
                Return 1
            Case "BYTE"
                Return 1
            Case "SBYTE"
                Return 1
            Case "SHORT"
                Return 2
            Case "USHORT"
                Return 2
            Case "INT"
                Return 3
            Case "UINT"
                Return 3
            Case "LONG"
                Return 4
            Case "ULONG"
                Return 4
        End Select

        Return 0

    End Function

    ''' <summary>
    ''' Builds a one-shot read (Polling False) of four bytes, BufferNAddress to +3, matching the
    ''' four-element Buffer(3). For a track outside 1 to 5 the addresses keep whatever a new Source
    ''' holds.
    ''' </summary>
    Public Function GetPointerMission(ByVal track As Integer, ByVal OK As CalvoRix.Common.Network.ClientMission.OkCallBack, ByVal TimeOut As CalvoRix.Common.Network.ClientMission.TimeOutCallBack) As Client.Network.ReadBufferMission

        Dim Mission As New Client.Network.ReadBufferMission
        Dim Buffer(3) As Byte
        Dim Address As New CalvoRix.Common.Network.Source

        '-----> Inizializzazione proprietà
        Address.Channel = Source.Channel
        Address.Header = Source.Header

        If (track = 1) Then
            Address.FromAddress = Buffer1Address
            Address.ToAddress = Buffer1Address + 3
        End If

        If (track = 2) Then
            Address.FromAddress = Buffer2Address
            Address.ToAddress = Buffer2Address + 3
        End If

        If (track = 3) Then
            Address.FromAddress = Buffer3Address
            Address.ToAddress = Buffer3Address + 3
        End If

        If (track = 4) Then
            Address.FromAddress = Buffer4Address
            Address.ToAddress = Buffer4Address + 3
        End If

        If (track = 5) Then
            Address.FromAddress = Buffer5Address
            Address.ToAddress = Buffer5Address + 3
        End If

        Mission.Source = Address.ToString

        Mission.Buffer = Buffer
        Mission.Ok = OK
        Mission.TimeOut = TimeOut
        Mission.Tag = Me
        Mission.Polling = False

        Return Mission


    End Function

    ''' <summary>
    ''' With maskbit 0 the range is BufferNAddress to +2 and the payload holds the three low bytes
    ''' of val, with the fourth byte zero. Otherwise the range runs to +3 and the fourth byte is
    ''' replaced by maskbit. Example: val = &amp;H10203 with maskbit 0 gives 03 02 01 00 on a
    ''' little-endian machine.
    ''' </summary>
    Public Function GetWritePointerMission(ByVal track As Integer, ByVal val As Integer, ByVal maskbit As Integer, ByVal OK As CalvoRix.Common.Network.ClientMission.OkCallBack, ByVal TimeOut As CalvoRix.Common.Network.ClientMission.TimeOutCallBack) As Client.Network.WriteBufferMission


        Dim len As Integer

        Dim Address As New CalvoRix.Common.Network.Source


        If (maskbit = 0) Then
            len = 2
        Else
            len = 3
        End If


        ' Starts from a parsed copy of this tag's whole Source, not just its channel and header.
        Address = CalvoRix.Common.Network.Source.Parse(Me.Source.ToString())
        If (track = 1) Then
            Address.FromAddress = Buffer1Address
            Address.ToAddress = Buffer1Address + len
        End If

        If (track = 2) Then
            Address.FromAddress = Buffer2Address
            Address.ToAddress = Buffer2Address + len
        End If

        If (track = 3) Then
            Address.FromAddress = Buffer3Address
            Address.ToAddress = Buffer3Address + len
        End If

        If (track = 4) Then
            Address.FromAddress = Buffer4Address
            Address.ToAddress = Buffer4Address + len
        End If

        If (track = 5) Then
            Address.FromAddress = Buffer5Address
            Address.ToAddress = Buffer5Address + len
        End If

        Dim Mission As Client.Network.WriteBufferMission

        If (maskbit = 0) Then

            Dim Buffer(3) As Byte
            Dim Tmp(4) As Byte
            Tmp = BitConverter.GetBytes(val)
            Buffer(0) = Tmp(0)
            Buffer(1) = Tmp(1)
            Buffer(2) = Tmp(2)


            Mission = New Client.Network.WriteBufferMission(Address, Buffer, OK, TimeOut)
            Mission.Tag = Me

        Else

            Dim Tmp(4) As Byte
            Tmp = BitConverter.GetBytes(val)
            ' Convert.ToByte throws OverflowException for a maskbit outside 0 to 255, and nothing
            ' here catches it.
            Tmp(3) = Convert.ToByte(maskbit)
            Mission = New Client.Network.WriteBufferMission(Address, Tmp, OK, TimeOut)
            Mission.Tag = Me

        End If

        Mission.Ok = OK
        Mission.TimeOut = TimeOut

        Return Mission

    End Function

    ''' <summary>
    ''' Writes one bit, BitNumber10 at Buffer10Address, set to val.
    ''' </summary>
    Public Function GetWriteResetMission(ByVal val As Boolean, ByVal OK As CalvoRix.Common.Network.ClientMission.OkCallBack, ByVal TimeOut As CalvoRix.Common.Network.ClientMission.TimeOutCallBack) As Client.Network.WriteBitMission

        Dim AddBit As New CalvoRix.Common.Network.Source

        AddBit.FromAddress = Buffer10Address
        AddBit.ToAddress = Buffer10Address
        AddBit.Header = Source.Header
        AddBit.Channel = Source.Channel

        Dim Mission As Client.Network.WriteBitMission
        Mission = New Client.Network.WriteBitMission(AddBit, BitNumber10, val, OK, TimeOut)
        Mission.Tag = Me

        Return Mission

    End Function
End Class


End Namespace
