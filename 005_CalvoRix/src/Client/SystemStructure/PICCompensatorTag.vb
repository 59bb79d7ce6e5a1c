' Adapts a compensator tag to a device that keeps its parameters and readings as raw 16-bit and
' 8-bit fields in buffer memory. Three formulas convert between these raw counts and engineering
' values, each reading the value through a variable named ME. Read missions fetch the six-byte
' parameter block, the input word and the polled word, and the parse methods decode what comes
' back. CreateWriteParametersMission encodes values into a seven-byte block that ends with a CRC,
' and GetMission stores converted polled values on the tag.
Imports CalvoRix.Client
Imports CalvoRix.Common.Network
Imports CalvoRix.Lib.Formula
Imports CalvoRix.Lib

Namespace Client.SystemStructure
Public Class PICCompensatorTag
    Inherits CompensatorTag

    '-----> Formula per dispaly (Inversa)

    Protected Function CalcOutFormula(ByVal MeValue As Int64) As Double

        ' Sets every variable named ME, in any letter case, to the argument and then evaluates. If
        ' OutFormula is Nothing the function reaches End Function without a Return and yields 0.
        If OutFormula IsNot Nothing Then

            For Each var As Variable In OutFormula.Variables
                If (var.Name.ToUpper() = "ME") Then
                    var.Value = MeValue
                End If
            Next

            Return OutFormula.Evaluate()

        End If

    End Function

    '-----> Formula per unità di ingegneria (Diretta)

    Protected Function CalcFormula(ByVal MeValue As Int64) As Double

        ' Works like CalcOutFormula but uses Formula, turning raw device counts into engineering
        ' units.
        If Formula IsNot Nothing Then

            For Each var As Variable In Formula.Variables
                If (var.Name.ToUpper() = "ME") Then
                    var.Value = MeValue
                End If
            Next

            Return Formula.Evaluate()

        End If

    End Function

    '-----> Formula per  request value (Inversa)

    Protected Function CalcInvFormula(ByVal MeValue As Double) As Int64

        ' Turns an engineering value back into raw counts; the evaluated result is converted to
        ' Int64, and a Nothing InvFormula yields 0.
        If InvFormula IsNot Nothing Then

            For Each var As Variable In InvFormula.Variables
                If (var.Name.ToUpper() = "ME") Then
                    var.Value = MeValue
                End If
            Next

            Return InvFormula.Evaluate()

        End If

    End Function


    ''' <summary>
    ''' Reads six bytes, ProgramBufferAddress to +5, which is exactly the length
    ''' ParseParametersBuffer accepts.
    ''' </summary>
    Public Overrides Function GetParametersMission(ByVal OK As CalvoRix.Common.Network.ClientMission.OkCallBack, ByVal TimeOut As CalvoRix.Common.Network.ClientMission.TimeOutCallBack) As Client.Network.ReadBufferMission

        Dim Mission As New Client.Network.ReadBufferMission
        Dim Buffer(5) As Byte
        Dim Address As New CalvoRix.Common.Network.Source

        '-----> Inizializzazione proprietà
        Address.Channel = Source.Channel
        Address.Header = Source.Header
        Address.FromAddress = ProgramBufferAddress
        Address.ToAddress = ProgramBufferAddress + 5
        Mission.Source = Address.ToString

        Mission.Buffer = Buffer
        Mission.Ok = OK
        Mission.TimeOut = TimeOut
        Mission.Tag = Me
        Mission.Polling = False

        Return Mission


    End Function

    '-----> Manage parameters buffer

    Public Overrides Function ParseParametersBuffer(ByVal Buffer() As Byte, ByRef BasePoint As Double, ByRef DeltaDX As Double, ByRef DeltaSX As Double, ByRef A As Double) As Boolean

        ' Layout: bytes 0-1 hold the signed base point, bytes 2 and 3 hold the right and left
        ' deltas in steps of 50 raw counts, and bytes 4-5 hold A scaled so that 256 means 100.
        ' Example: byte 2 = 4 gives CalcFormula(200), and a raw A of 128 gives 50. Any other
        ' length returns False and leaves the ByRef outputs unchanged.
        If (Buffer.Length = 6) Then

            '-----> BASE POUNT

            Dim NI As Int32 = BitConverter.ToInt16(Buffer, 0)
            BasePoint = CalcFormula(NI)

            '-----> DELTADX

            NI = Buffer(2) * 50
            DeltaDX = CalcFormula(NI)

            '-----> DELTASX

            NI = Buffer(3) * 50
            DeltaSX = CalcFormula(NI)

            '-----> A

            NI = BitConverter.ToInt16(Buffer, 4)
            ' A skips the formulas and uses the fixed scale of 256 per 100.
            A = (NI / 256) * 100
            Return True

        End If

    End Function

    '-----> Manage Input buffer

    Public Overrides Function ParseInputBuffer(ByVal Buffer() As Byte, ByRef Value As Double) As Boolean

        ' Reads two bytes as a signed 16-bit value and passes it through the direct formula; any
        ' other length returns False.
        If (Buffer.Length = 2) Then
            Value = CalcFormula(BitConverter.ToInt16(Buffer, 0))
            Return True
        End If

    End Function

    '-----> Imposta il buffer dei parametri

    Public Overrides Function CreateWriteParametersMission(ByVal BasePoint As Double, ByVal DeltaDX As Double, ByVal DeltaSX As Double, ByVal A As Double, ByVal OK As CalvoRix.Common.Network.ClientMission.OkCallBack, ByVal TimeOut As CalvoRix.Common.Network.ClientMission.TimeOutCallBack) As Client.Network.WriteBufferMission

        '-----> TRY Conversione valore address

        Dim TMP As Int32
        Dim DX, SX As Byte
        Dim A16 As Int32

        ' Reverses ParseParametersBuffer. A result that does not fit Int32 or Byte, such as a raw
        ' delta above 255 × 50 plus 49, throws inside the Try, and the method then returns Nothing
        ' instead of a mission.
        Try
            TMP = CalcInvFormula(BasePoint)
            ' The backslash is integer division, so a raw delta is cut down to a multiple of 50:
            ' raw 230 becomes 4 and reads back as 200.
            DX = CalcInvFormula(DeltaDX) \ 50
            SX = CalcInvFormula(DeltaSX) \ 50
            A16 = (A * 256) / 100
        Catch
            Return Nothing
        End Try

        '-----> Conversione in array di byte

        Dim buffer(6) As Byte

        ' Only the low two bytes of each Int32 are copied, matching the ToInt16 fields the parser
        ' reads; buffer(6) declares seven bytes, and the seventh holds the CRC.
        Array.Copy(BitConverter.GetBytes(TMP), 0, buffer, 0, 2)
        buffer(2) = DX
        buffer(3) = SX
        Array.Copy(BitConverter.GetBytes(A16), 0, buffer, 4, 2)

        '-----> Calcolo CRC8 

        buffer(6) = 0 'AZZERO ULTIMO CAMPO PER CONSENTIRE IL CALCOLO DEL CRC
        ' The first byte that BinaryConverter.CRC returns for the whole block becomes the trailer.
        buffer(6) = BinaryConverter.CRC(buffer)(0)

        '-----> Impostazione sorgente e creazione missione

        Dim Address As New CalvoRix.Common.Network.Source
        Address.Channel = Source.Channel
        Address.Header = Source.Header
        Address.FromAddress = ProgramBufferAddress
        ' Seven addresses, +0 to +6, one for each buffer byte.
        Address.ToAddress = ProgramBufferAddress + 6

        '-----> Creo missione di scrittura
        Dim Mission As New Client.Network.WriteBufferMission(Address, buffer, OK, TimeOut)
        Mission.Tag = Me
        Return Mission

    End Function

    '-----> Ritorna la polling mission di comp.ne

    Public Overrides Function GetInputMission(ByVal OK As CalvoRix.Common.Network.ClientMission.OkCallBack, ByVal TimeOut As CalvoRix.Common.Network.ClientMission.TimeOutCallBack) As Client.Network.ReadBufferMission

        ' Reads the two-byte input word at Buffer1Address, in the format ParseInputBuffer decodes.
        Dim Mission As New Client.Network.ReadBufferMission
        Dim Buffer(1) As Byte
        Dim Address As New CalvoRix.Common.Network.Source

        '-----> Inizializzazione proprietà
        Address.Channel = Source.Channel
        Address.Header = Source.Header
        Address.FromAddress = Buffer1Address
        Address.ToAddress = Buffer1Address + 1
        Mission.Source = Address.ToString

        Mission.Buffer = Buffer
        Mission.Ok = OK
        Mission.TimeOut = TimeOut
        Mission.Tag = Me
        Mission.Polling = False

        Return Mission


    End Function

    '-----> Aggiorna la UI collegata

    Public Overrides Sub UpdateLinkedUI()

        ' The base update runs only while ClientEngine.OpenSystem is set.
        If ClientEngine.OpenSystem Is Nothing Then
            Return
        End If

        MyBase.UpdateLinkedUI()

    End Sub

    ''' <summary>
    ''' Copies through the same XML round trip as DataLoggerTag, using the PICCompensatorTag
    ''' deserializer.
    ''' </summary>
    Public Overrides Function Clone() As Tag
        Dim ReturnTag As PICCompensatorTag
        Dim Doc As New Xml.XmlDocument
        Dim XMLParsed As Xml.XmlNode

        ReturnTag = New PICCompensatorTag()
        XMLParsed = Serializer.XmlSystemSerializer.SerializeTag(Doc, Me)

        Serializer.XmlSystemSerializer.DeserializePICCompensatorTag(ReturnTag, XMLParsed.OuterXml)

        Return ReturnTag
    End Function

    '-----> Creo la missione di polling di Input

    Public Overrides Function CreatePollingMission() As CalvoRix.Common.Network.ClientMission

        ' The base mission's return value is not used; this method returns its own read of the two
        ' bytes at Buffer2Address and sets no Ok or TimeOut callback.
        MyBase.CreatePollingMission()

        Dim Mission As New Client.Network.ReadBufferMission
        Dim Buffer(1) As Byte
        Dim Address As New CalvoRix.Common.Network.Source

        '-----> Inizializzazione proprietà
        Address.Channel = Source.Channel
        Address.Header = Source.Header
        Address.FromAddress = Buffer2Address
        Address.ToAddress = Buffer2Address + 1
        Mission.Source = Address.ToString

        Mission.Buffer = Buffer
        Mission.Tag = Me

        Return Mission

    End Function

    '-----> Ricezione delle missioni

    Public Overrides Sub GetMission(ByVal Mission As CalvoRix.Common.Network.ClientMission)

        ' Chooses the branch by the runtime class name; only ReadBufferMission is handled, and any
        ' other mission leaves the tag unchanged.
        Select Case TypeName(Mission)
            Case "ReadBufferMission"

                Dim Mis As Client.Network.ReadBufferMission = Mission

                '-----> Giro le proprietà base della missione al tag

                TimeResponse = Mission.TimeOfResponse
                TimeStamp = Mis.TimeStamp

                ' Value changes only on a valid read, so an invalid read keeps the old value while
                ' InvalidSource flags it. The polled word goes through the output formula, not the
                ' direct formula that ParseInputBuffer uses.
                If (Not Mis.Invalid) Then
                    Value = CalcOutFormula(BitConverter.ToInt16(Mis.Buffer, 0))
                End If

                InvalidSource = Mis.Invalid

        End Select


    End Sub

    Sub New()
        ' A new Source lets the mission builders read Channel and Header without a null reference.
        Source = New CalvoRix.Common.Network.Source()
    End Sub

    ''' <summary>
    ''' One generator is shared by every instance.
    ''' </summary>
    Private Shared ReadOnly sRandom As New Random

    ''' <summary>
    ''' Simulates a reading with an integer from 0 to 99 (the upper bound of 100 is exclusive) and
    ''' marks it valid.
    ''' </summary>
    Public Overrides Sub RandomUpdate()
        Me.Value = sRandom.Next(0, 100)
        Me.InvalidSource = False
    End Sub


End Class
End Namespace
