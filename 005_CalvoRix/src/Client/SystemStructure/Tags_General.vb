' Models plant values as tags that are either read from device address ranges or, for FormulaTag,
' computed from other tags, and turns raw reply bytes into booleans, numbers or dates. A tag
' builds a ReadBufferMission or SpecialMission for the caller to send. The reply comes back
' through GetMission, which stores the times and the buffer and then sets InvalidSource. That
' setter calls UpdateLinkedUI, so NumericTag recalculates its value from BinaryValue and its
' Formula before IconsTagIsUpdated is raised; this is why the buffer must be stored before the
' flag. The time getters share the reader lock of ClientEngine.MissionsLocker, and every Clone
' copies a tag by a round trip through the XML serializer.
Imports CalvoRix.Common.Network
Imports CalvoRix.Lib
Imports CalvoRix.Client.Access.Security
Imports CalvoRix.Client.Network
Imports CalvoRix.OPC
Imports System.Threading
Imports System.Xml

Namespace Client.SystemStructure


#Region " Description TAGS "

#Region " Tag "
    ''' <summary>
    ''' Base tag holding naming, alarm, trend and report flags, the source and the request/response
    ''' times. Its mission methods return Nothing, and GetMission and RandomUpdate do nothing, so a
    ''' plain Tag produces no missions and ignores replies.
    ''' </summary>
    Public Class Tag

#Region " Varibili OPC "

        'definisce se il tag è OPC
        Public IsOPCItem As Boolean = False

        'definisce il nome del tag per l'OPC
        Public OPCItem As String = ""

        'definisce il numero del tag per l'OPC
        Public OPCItemClientHandle As Integer

#End Region

#Region " Varibili comuni "

        'Indica il nome del tag
        Public mShortName As String = ""

        'Indica il gruppo a cui appartiene il tag
        Public mGroupName As String = ""

        'Indica il livello necessario per la modifica di questo tag
        Public LoginModifyLevel As CalvoRix.Client.Access.Security.LevelOfSecurity = Access.Security.LevelOfSecurity.Level1

        'Indica se è richiesta o meno la password di accesso
        Public PasswordRequired As Boolean = True

        'Indica la descrizione del tag
        Public Description As String = ""

        'Indica il tempo di refresh in ms del tag (esempio : refresh ogni 500 ms)
        Public UpdateEvery As Integer = 500

        'Indica se deve andare un allarme senza ghirlanda
        Public Allarm As Boolean = False

        'Indica se deve andare un SMS
        Public SMSAllarm As Boolean = False

        'Indica se deve essere mandata una email
        Public EmailAllarm As Boolean = False

        'Indica se allarme è attivo o meno
        Public AlarmStatus As Boolean = False

        'Indica se il tag è un tag da trendare
        Public Trend As Boolean = False

        'Indica se deve fare parte di un report
        Public Report As Boolean = False

        'Indica se il tag è solo in scrittura
        Private mWriteTag As Boolean = False

        'Indica se deve sporcare i dati sul database in caso di anomalia
        Public CorruptsData As Boolean = False

        'Varabili per gestire le notifiche di allarmi e preallarmi sul browser dei messaggi
        Public AlarmNotify As Boolean = False
        Public WarningNotify As Boolean = False

        'Descrizione degli stati 
        Public WarningDescription As String
        Public AlarmDescription As String

        'Descrizione dello stato di modifica di un tag 
        Public ModifyString As String

#Region " Eventi "

        'Evento per il refresh di eventuali icone collegate col tag 
        Public Event IconsTagIsUpdated As UpdateDelegate

#End Region

        'Source esterna del tag (in genere una locazione fisica su device)
        Protected mSource As Common.Network.Source

        'Indcia se la source del tag è contattabile
        Protected mInvalidSource As Boolean = True

        'Valore attuale del tag
        Protected u As Object

        'Orario di risposta della source
        Protected mTimeResponse As Date = Now

        'Orario di invio della richiesta per la source
        Protected mTimeRequest As Date = Now

        'Orario di rilevamento del valore attuale
        Protected mTimeStamp As Date = Now

        'Ultimo tempo rilevato per il refresh
        Protected mUpdateTime As TimeSpan

#End Region

#Region " Varibili gestione eventi TAG "
        Public Enum TypeOfMission
            READ = 0
            WRITE = 1
        End Enum
        ''' <summary>
        ''' Handler signature for IconsTagIsUpdated; the argument is the tag that raised it, so one
        ''' handler can serve many tags.
        ''' </summary>
        Public Delegate Sub UpdateDelegate(ByVal Tag As Tag)
#End Region

#Region " Funzioni comuni "

        ''' <summary>
        ''' Builds a tab-aligned, CRLF-separated summary; Name includes the group prefix. The Source
        ''' and Time lines appear only for a tag that has a source and is not an OPC item. An OPC
        ''' item shows its item name instead, and a tag without a source shows only the first two
        ''' lines.
        ''' </summary>
        Public Overridable Function Details() As String
            Dim s As String
            s = "Tag:" & vbTab & Name & " (" & Description & ")" & vbCrLf
            s &= "Polling:" & vbTab & vbTab & UpdateEvery & " ms" & vbCrLf
            If HasSource() Then
                If IsOPCItem Then
                    s &= "Source OPC:" & vbTab & vbTab & OPCItem & _
                        vbCrLf
                Else
                    s &= "Source:" & vbTab & vbTab & Source.ToString & _
                        vbCrLf
                    s &= "Time:" & vbTab & vbTab & MillisecondsForUpdate & " ms" & _
                        vbCrLf
                End If
            End If
            Return s
        End Function

        ''' <summary>
        ''' The full name is "Group.Short" when a group is set, otherwise just the short name.
        ''' </summary>
        Public Property Name() As String
            Get
                If Not GroupName = "" Then
                    Return GroupName & "." & ShortName
                Else
                    Return ShortName
                End If
            End Get
            Set(ByVal value As String)
                ' The setter scans backward for the last dot, so everything after it becomes the
                ' short name and everything before it the group. Example "Plant.Line1.Temp": the
                ' last dot is at index 11, l becomes 12, giving short name "Temp" and group
                ' "Plant.Line1". With no dot, l ends at -1, becomes 0, and the group is cleared.
                ' With a trailing dot, as in "A.", the short name is empty.
                Dim l As Integer
                l = value.Length - 1
                While l >= 0
                    If value.Substring(l, 1) = "." Then Exit While
                    l -= 1
                End While
                l += 1
                mShortName = value.Substring(l, value.Length - l)
                If l > 0 Then
                    mGroupName = value.Substring(0, l - 1)
                Else
                    mGroupName = ""
                End If
            End Set
        End Property

        ''' <summary>
        ''' Assigned as is, with no dot splitting, so a short name containing dots is split
        ''' differently when Name is later read and written back.
        ''' </summary>
        Public Property ShortName() As String
            Get
                Return mShortName
            End Get
            Set(ByVal Value As String)
                mShortName = Value
            End Set
        End Property

        Public Property GroupName() As String
            Get
                Return mGroupName
            End Get
            Set(ByVal Value As String)
                mGroupName = Value
            End Set
        End Property

        ''' <summary>
        ''' StatusTag and BufferTag override this to fill the value with random data and mark the
        ''' source valid; here it does nothing.
        ''' </summary>
        Public Overridable Sub RandomUpdate()

        End Sub

        ''' <summary>
        ''' Reads take the shared MissionsLocker reader lock with an infinite wait (-1), while the
        ''' setter writes without taking any lock; TimeResponse and TimeStamp follow the same
        ''' pattern.
        ''' </summary>
        Public Property TimeRequest() As Date
            Get
                ClientEngine.MissionsLocker.AcquireReaderLock(-1)
                TimeRequest = mTimeRequest
                ClientEngine.MissionsLocker.ReleaseReaderLock()
            End Get
            Set(ByVal Value As Date)
                mTimeRequest = Value
            End Set
        End Property

        Public Property TimeResponse() As Date
            Get
                ClientEngine.MissionsLocker.AcquireReaderLock(-1)
                TimeResponse = mTimeResponse
                ClientEngine.MissionsLocker.ReleaseReaderLock()
            End Get
            Set(ByVal Value As Date)
                mTimeResponse = Value
            End Set
        End Property

        Public Property TimeStamp() As Date
            Get
                ClientEngine.MissionsLocker.AcquireReaderLock(-1)
                TimeStamp = mTimeStamp
                ClientEngine.MissionsLocker.ReleaseReaderLock()
            End Get
            Set(ByVal Value As Date)
                mTimeStamp = Value
            End Set
        End Property

        ''' <summary>
        ''' The duration is response minus request, and it is kept only when positive. Example: a
        ''' request at .000 and a response at .120 give 120 ms. If a new request is stamped at .500
        ''' before its reply, the difference is negative and the previous 120 ms is still returned.
        ''' Before any positive difference the result is a zero TimeSpan.
        ''' </summary>
        Public ReadOnly Property UpdateTime() As TimeSpan
            Get
                Dim d As Date
                Dim t As TimeSpan
                d = TimeResponse
                t = d.Subtract(TimeRequest)
                If t.TotalMilliseconds > 0 Then
                    mUpdateTime = t
                End If
                UpdateTime = mUpdateTime
            End Get
        End Property

        ''' <summary>
        ''' Int drops the fractional part of the positive duration, e.g. 120.7 ms reports 120.
        ''' </summary>
        Public ReadOnly Property MillisecondsForUpdate() As Long
            Get
                MillisecondsForUpdate = Int(UpdateTime.TotalMilliseconds)
            End Get
        End Property

        ''' <summary>
        ''' Reports False for any tag without a source, whatever was stored, so a FormulaTag is
        ''' never writable through this flag.
        ''' </summary>
        Public Property WriteTag() As Boolean
            Get
                Return HasSource() AndAlso mWriteTag
            End Get
            Set(ByVal value As Boolean)
                mWriteTag = value
            End Set
        End Property

        ''' <summary>
        ''' Every assignment calls UpdateLinkedUI, even one that leaves the flag unchanged. Code
        ''' inside the tags writes mInvalidSource directly when it must not trigger a recalculation
        ''' and event.
        ''' </summary>
        Public Property InvalidSource() As Boolean
            Get
                InvalidSource = mInvalidSource
            End Get
            Set(ByVal Value As Boolean)
                mInvalidSource = Value
                UpdateLinkedUI()
            End Set
        End Property

        ''' <summary>
        ''' RaiseEvent runs the handlers synchronously on the caller's thread, after any subclass
        ''' work that comes before MyBase.UpdateLinkedUI.
        ''' </summary>
        Public Overridable Sub UpdateLinkedUI()
            RaiseEvent IconsTagIsUpdated(Me)
        End Sub

        ''' <summary>
        ''' FormulaTag overrides this to return False, which also hides the source lines in Details
        ''' and disables WriteTag.
        ''' </summary>
        Public Overridable Function HasSource() As Boolean
            Return Source IsNot Nothing
        End Function

        ''' <summary>
        ''' BufferTag overrides the setter to size its byte buffer from the address range.
        ''' </summary>
        Public Overridable Property Source() As Common.Network.Source
            Get
                Return mSource
            End Get
            Set(ByVal Value As Common.Network.Source)
                mSource = Value
            End Set
        End Property

        ''' <summary>
        ''' Subclasses hide this with a Shadows Value of a specific type, so which property runs
        ''' depends on the declared type of the reference. Through a Tag reference this returns the
        ''' untyped field u.
        ''' </summary>
        Public Overridable ReadOnly Property Value() As Object
            Get
                Return u
            End Get
        End Property

        ''' <summary>
        ''' Serializes this tag to an XML node and deserializes it into a new Tag, so only what the
        ''' serializer writes reaches the copy. Subclasses override this to create and fill their
        ''' own type.
        ''' </summary>
        Public Overridable Function Clone() As Tag
            Dim x As New XmlDocument
            Dim t As New Tag
            Dim y As XmlNode = CalvoRix.Client.Serializer.XmlSystemSerializer.SerializeTag(x, Me)
            CalvoRix.Client.Serializer.XmlSystemSerializer.DeserializeTag(t, y.OuterXml)
            Return t
        End Function

        ''' <summary>
        ''' Reply handler; the base class ignores every mission.
        ''' </summary>
        Public Overridable Sub GetMission(ByVal Mission As Common.Network.ClientMission)

        End Sub

        ''' <summary>
        ''' Returns Nothing here, so callers must accept Nothing from tag types that override
        ''' neither this nor CreateReadMission.
        ''' </summary>
        Public Overridable Function CreatePollingMission() As ClientMission
            Return Nothing
        End Function

        Public Overridable Function CreateReadMission(ByVal OK As ClientMission.OkCallBack, ByVal TimeOut As ClientMission.TimeOutCallBack) As ClientMission
            Return Nothing
        End Function

#End Region

#Region " New "
        Public Sub New()
        End Sub
#End Region

    End Class

#End Region

#Region " StatusTag "
    ''' <summary>
    ''' Boolean tag whose typed Value hides the base Value and is kept in its own field.
    ''' </summary>
    Public Class StatusTag
        Inherits Tag

#Region " Variabili di tag "

        Public ThrowAllarm As Integer = 1

        'Indica il valore attuale del tag 
        Private mValue As Boolean

#End Region

#Region "  Funzioni per la gestione dei geockets "

        Public Shadows Property Value() As Boolean
            Get
                Return mValue
            End Get
            Set(ByVal Value As Boolean)
                mValue = Value
            End Set
        End Property

#End Region

#Region " Funzioni tag "

        ''' <summary>
        ''' One Random is shared by all instances of the class, so tags updated in the same instant
        ''' do not repeat a sequence, as separate time-seeded generators could.
        ''' </summary>
        Private Shared ReadOnly sRandom As New Random

        Public Overrides Sub RandomUpdate()
            ' Next(0, 9) yields 0 to 8, so the value is True for 5 to 8, four outcomes out of
            ' nine. Setting InvalidSource afterwards raises the update event.
            Value = sRandom.Next(0, 9) > 4
            InvalidSource = False
        End Sub

#End Region

    End Class

#End Region

#Region " BufferTag "
    ''' <summary>
    ''' Tag whose value is a raw byte buffer covering the source's address range.
    ''' </summary>
    Public Class BufferTag
        Inherits Tag


#Region " Varibili del tag "

        'Indica il source esterno del tag (in genere un indirizzo di un device collegato)
        Protected mSourceArray As Byte()

#End Region

#Region "  Funzioni per la gestione dei geockets "

        Public Property SourceArray() As Byte()
            Get
                Return mSourceArray
            End Get
            Set(ByVal Value As Byte())
                mSourceArray = Value
            End Set
        End Property

#End Region

#Region " Funzioni tag "

        Private Shared ReadOnly sRandom As New Random

        ''' <summary>
        ''' SourceArray must already be sized, normally by the Source setter; a new array of the
        ''' same length is filled and swapped in.
        ''' </summary>
        Public Overrides Sub RandomUpdate()
            Dim b As Byte()
            ReDim b(SourceArray.Length - 1)
            sRandom.NextBytes(b)
            SourceArray = b
            InvalidSource = False
        End Sub

        Public Overrides Property Source() As Common.Network.Source
            Get
                Return MyBase.Source
            End Get
            Set(ByVal Value As Common.Network.Source)
                If Value IsNot Nothing Then
                    ' ReDim takes an upper bound, so the buffer has ToAddress - FromAddress + 1
                    ' bytes; FromAddress 16 and ToAddress 19 give 4 bytes. Assigning Nothing
                    ' leaves the previous buffer in place.
                    ReDim mSourceArray(Value.ToAddress - Value.FromAddress)
                End If
                MyBase.Source = Value
            End Set
        End Property

#End Region

    End Class

#End Region

#Region " Tag speciali "
    ''' <summary>
    ''' Holds two named buffer addresses, ten numbered buffer addresses and ten bit numbers as
    ''' public fields; nothing in this class reads or validates them.
    ''' </summary>
    Public Class SpecialTag
        Inherits Tag

#Region " Varibili dei buffer di rete "

        Public WorkBufferAddress As Long
        Public ProgramBufferAddress As Long
        Public Buffer1Address As Long
        Public Buffer2Address As Long
        Public Buffer3Address As Long
        Public Buffer4Address As Long
        Public Buffer5Address As Long
        Public Buffer6Address As Long
        Public Buffer7Address As Long
        Public Buffer8Address As Long
        Public Buffer9Address As Long
        Public Buffer10Address As Long

#End Region

#Region " Varibili dei bitnumbers "

        Public BitNumber1 As Byte
        Public BitNumber2 As Byte
        Public BitNumber3 As Byte
        Public BitNumber4 As Byte
        Public BitNumber5 As Byte
        Public BitNumber6 As Byte
        Public BitNumber7 As Byte
        Public BitNumber8 As Byte
        Public BitNumber9 As Byte
        Public BitNumber10 As Byte

#End Region

    End Class

#End Region

#Region " NumericTag "
    ''' <summary>
    ''' Numeric tag: reply bytes become an Int64 through BinaryValue, and an optional Formula, which
    ''' may reference other tags, turns that into the Double Value. MinValue and MaxValue bound the
    ''' range check. OPC items get their value from GetOPC instead of the buffer.
    ''' </summary>
    Public Class NumericTag
        Inherits BufferTag

#Region " Varibili comuni "

        'Valori massimi di allarme e warning del tag
        Public WarningThresholdMinValue As Double = -65536
        Public WarningThresholdMaxValue As Double = 65536
        Public AllarmThresholdMinValue As Double = -65536
        Public AllarmThresholdMaxValue As Double = 65536

        'Valore minimo e massimo settabile dal tag (setpoint)
        Public MinValue As Double = -32000
        ''' <summary>
        ''' IsOutOfRange compares against these bounds, not against the warning or alarm thresholds.
        ''' </summary>
        Public MaxValue As Double = 32000

        'Valore attuale del tag
        Private mValue As Double = 0

        'Formula per il calcolo dalla source esterna e vicevesa
        Public Formula As CalvoRix.Lib.Formula
        Public InvFormula As CalvoRix.Lib.Formula

#End Region

#Region "  Varibili ed Funzioni comuni per la gestione del tag analogico "

        'Indica se il tag è signed o unsigned
        Public Signed As Boolean = False

        'Indica se la source esterna lavora LittleEndian o BigEndian
        Public LH As Boolean = True

#End Region

#Region "  Funzioni per la gestione dei geockets "

        ''' <summary>
        ''' An invalid source or a NaN value counts as in range, and both bounds are inclusive; with
        ''' the defaults, 32000 is in range and 32000.5 is not.
        ''' </summary>
        Public Function IsOutOfRange() As Boolean
            If InvalidSource Then
                Return False
            End If
            Dim ms As Double = Value
            If Double.IsNaN(ms) Then Return False
            If ms >= MinValue And ms <= MaxValue Then
                Return False
            End If
            Return True
        End Function

        Public Shadows Property Value() As Double
            Get
                Return mValue
            End Get
            Set(ByVal Value As Double)
                mValue = Value
            End Set
        End Property

        ''' <summary>
        ''' Appends the formula expressions. For a valid sourced tag it then adds the raw value in
        ''' decimal, hexadecimal and binary plus the time stamp; an invalid source adds the
        ''' communication error string instead.
        ''' </summary>
        Public Overrides Function Details() As String
            Dim s As String
            Dim area As Integer
            Dim mask As Long
            Dim i As Integer
            Dim dec As Long
            s = MyBase.Details
            If Formula IsNot Nothing Then
                s &= "Formula:" & vbTab & vbTab & Formula.Expression & vbCrLf
            End If
            If InvFormula IsNot Nothing Then
                s &= "Inv Formula:" & vbTab & vbTab & InvFormula.Expression & vbCrLf
            End If
            If HasSource() Then
                If Not InvalidSource Then
                    area = CInt(Source.Length)
                    For i = 0 To area - 1
                        ' Builds one 0xFF byte per source byte; a 2-byte source gives 255 +
                        ' 255*256 = 0xFFFF. Masking shows the device bytes of a negative signed
                        ' value: a 2-byte -1 prints Dec -1 but Hex FFFF and sixteen ones in
                        ' binary, with the hex padded to area*2 digits.
                        mask = mask Or CLng(255 * 256 ^ i)
                    Next
                    dec = BinaryValue
                    s &= "Dec:" & vbTab & vbTab & dec & vbCrLf
                    s &= "Hex:" & vbTab & vbTab & "0x" & CalvoRix.Lib.BinaryConverter.DecToHex((dec And mask), area * 2).ToUpper & vbCrLf
                    s &= "Bin:" & vbTab & vbTab & Convert.ToString((dec And mask), 2) & vbCrLf
                    s &= "Stamp: " & vbTab & vbTab & TimeStamp.ToLongTimeString
                Else
                    s &= CalvoRix.Common.Resources.StringResources.StringName(CalvoRix.Common.Resources.StringResources.StringNames.ComunicationError)
                End If
            End If
            Return s
        End Function

        ''' <summary>
        ''' Copies the buffer into a zeroed 8-byte array and reverses only the copied bytes when LH
        ''' is False. When Signed is set and the top bit of the last byte is on, it sign-extends
        ''' with 0xFF. BitConverter.ToInt64 then reads the result in machine byte order. Example:
        ''' bytes FE FF with LH True give 65534 unsigned and -2 signed. More than 8 bytes makes
        ''' Array.Copy throw.
        ''' </summary>
        Public ReadOnly Property BinaryValue() As Long
            Get
                Dim i As Integer
                Dim b As Byte()
                Dim s As Long
                ReDim b(7)
                Array.Copy(SourceArray, b, SourceArray.Length)
                If Not LH Then
                    Array.Reverse(b, 0, SourceArray.Length)
                End If
                If Signed Then
                    If b(SourceArray.Length - 1) And &H80 Then
                        For i = SourceArray.Length To 7
                            b(i) = 255
                        Next
                        s = BitConverter.ToInt64(b, 0)
                    Else
                        s = BitConverter.ToInt64(b, 0)
                    End If
                Else
                    s = BitConverter.ToInt64(b, 0)
                End If
                BinaryValue = s
            End Get
        End Property

        ''' <summary>
        ''' OPC path: the value arrives already numeric and is stored before InvalidSource is set.
        ''' That setter triggers UpdateLinkedUI, which feeds mValue into CalcOPCFormula as ME.
        ''' Quality is tested bitwise against OPCQualityGood.
        ''' </summary>
        Public Sub GetOPC(ByVal Value As Double, ByVal Quality As ClientX.OPCQuality, ByVal TimeStamp As Date)
            Me.TimeStamp = TimeStamp
            mValue = Value
            InvalidSource = IIf(Quality And ClientX.OPCQuality.OPCQualityGood, False, True)
        End Sub

        ''' <summary>
        ''' Binds each formula variable: ME (any case) takes the current mValue, and other names are
        ''' looked up in the open system's tags. A NumericTag supplies its Value and a DigitalTag
        ''' supplies 1 or 0. An unknown name marks the source invalid and returns without
        ''' evaluating. An invalid referenced tag marks it invalid and leaves the loop, after which
        ''' Evaluate still runs with the variables bound so far. The flag is written to the field,
        ''' so no event is raised, and it reflects the last variable handled.
        ''' </summary>
        Private Sub CalcOPCFormula()
            Dim f As CalvoRix.Lib.Formula.Variable
            Dim t As Tag
            If Formula IsNot Nothing Then
                For Each f In Formula.Variables
                    If f.Name.ToUpper = "ME" Then
                        f.Value = mValue
                    Else
                        t = ClientEngine.OpenSystem.Tags.Item(f.Name)
                        If t Is Nothing Then
                            mInvalidSource = True
                            Exit Sub
                        End If
                        If Not t.InvalidSource Then
                            If TypeOf (t) Is CalvoRix.Client.SystemStructure.NumericTag Then
                                f.Value = CType(t, CalvoRix.Client.SystemStructure.NumericTag).Value
                                mInvalidSource = False
                            ElseIf TypeOf (t) Is CalvoRix.Client.SystemStructure.DigitalTag Then
                                f.Value = IIf(CType(t, CalvoRix.Client.SystemStructure.DigitalTag).Value, 1, 0)
                                mInvalidSource = False
                            Else
                                mInvalidSource = True
                            End If
                        Else
                            mInvalidSource = True
                            Exit For
                        End If
                    End If
                Next
                mValue = Formula.Evaluate
            End If
        End Sub

        ''' <summary>
        ''' Non-OPC path: ME is bound to the raw BinaryValue, not the previous Value, so the formula
        ''' always starts from the device reading. Without a formula, or with a blank expression,
        ''' the raw value is used directly. Example: bytes E8 03, little-endian and unsigned, give
        ''' 1000, and a formula dividing ME by 10 yields 100. Missing and invalid referenced tags
        ''' are handled as in CalcOPCFormula.
        ''' </summary>
        Public Sub CalcFormula()
            Dim f As CalvoRix.Lib.Formula.Variable
            Dim t As Tag
            If Me.IsOPCItem Then
                CalcOPCFormula()
            Else
                If Formula IsNot Nothing AndAlso Formula.Expression.Trim <> "" Then
                    For Each f In Formula.Variables
                        If f.Name.ToUpper = "ME" Then
                            f.Value = BinaryValue
                        Else
                            t = ClientEngine.OpenSystem.Tags.Item(f.Name)
                            If t Is Nothing Then
                                mInvalidSource = True
                                Exit Sub
                            End If
                            If Not t.InvalidSource Then
                                If TypeOf (t) Is CalvoRix.Client.SystemStructure.NumericTag Then
                                    f.Value = CType(t, CalvoRix.Client.SystemStructure.NumericTag).Value
                                    mInvalidSource = False
                                ElseIf TypeOf (t) Is CalvoRix.Client.SystemStructure.DigitalTag Then
                                    f.Value = IIf(CType(t, CalvoRix.Client.SystemStructure.DigitalTag).Value, 1, 0)
                                    mInvalidSource = False
                                Else
                                    mInvalidSource = True
                                End If
                            Else
                                mInvalidSource = True
                                Exit For
                            End If
                        End If
                    Next
                    mValue = Formula.Evaluate
                Else
                    mValue = BinaryValue
                End If
            End If
        End Sub

        ''' <summary>
        ''' Without an open system, neither the recalculation nor the event happens. A FormulaTag is
        ''' always recalculated; other numeric tags only while their source is valid, so an invalid
        ''' tag keeps its last value. FormulaTag's own override calls CalcFormula and then this
        ''' method, so it is calculated twice per update.
        ''' </summary>
        Public Overrides Sub UpdateLinkedUI()
            If ClientEngine.OpenSystem Is Nothing Then Exit Sub
            If TypeOf Me Is FormulaTag Then
                CalcFormula()
            Else
                If Not InvalidSource Then
                    CalcFormula()
                End If
            End If
            MyBase.UpdateLinkedUI()
        End Sub

        ''' <summary>
        ''' The same XML is read twice, once for the base Tag fields and once for the numeric
        ''' fields.
        ''' </summary>
        Public Overrides Function Clone() As Tag
            Dim x As New XmlDocument
            Dim t As New NumericTag
            Dim y As XmlNode = CalvoRix.Client.Serializer.XmlSystemSerializer.SerializeTag(x, Me)
            CalvoRix.Client.Serializer.XmlSystemSerializer.DeserializeTag(CType(t, Tag), y.OuterXml)
            CalvoRix.Client.Serializer.XmlSystemSerializer.DeserializeNumericTag(t, y.OuterXml)
            Return t
        End Function

        ''' <summary>
        ''' TypeName compares the runtime class name, so other mission types are ignored. Times are
        ''' stored even for a failed reply, but the buffer only for a good one. The buffer is stored
        ''' before InvalidSource because that setter recalculates Value from it, and SourceArray
        ''' takes the reply's own buffer, so its length follows the reply.
        ''' </summary>
        Public Overrides Sub GetMission(ByVal Mission As Common.Network.ClientMission)
            Dim m As ReadBufferMission
            Select Case TypeName(Mission)
                Case "ReadBufferMission"
                    m = Mission
                    TimeResponse = Mission.TimeOfResponse
                    TimeStamp = m.TimeStamp
                    If Not m.Invalid Then
                        TimeStamp = m.TimeStamp
                        SourceArray = m.Buffer
                        InvalidSource = False
                    Else
                        InvalidSource = True
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' Source.ToString runs before the HasSource check, so a source is required. The cloned
        ''' buffer is then replaced by a zeroed array of Source.Length bytes, so the mission always
        ''' carries an empty buffer of that size.
        ''' </summary>
        Public Overrides Function CreatePollingMission() As Common.Network.ClientMission
            MyBase.CreatePollingMission()
            Dim m As New ReadBufferMission
            m.Source = Source.ToString
            If HasSource() Then
                m.Buffer = mSourceArray.Clone
            End If
            Dim b(Source.Length - 1) As Byte
            m.Buffer = b
            m.Tag = Me
            Return m
        End Function

        ''' <summary>
        ''' Without a source, the returned mission is left unfilled. Unlike CreatePollingMission, it
        ''' sets Polling to False and attaches the OK and TimeOut callbacks.
        ''' </summary>
        Public Overrides Function CreateReadMission(ByVal OK As Common.Network.ClientMission.OkCallBack, ByVal [TimeOut] As Common.Network.ClientMission.TimeOutCallBack) As Common.Network.ClientMission
            Dim m As New ReadBufferMission
            If HasSource() Then
                m.Source = Source.ToString
                Dim b(Source.Length - 1) As Byte
                m.Buffer = b
                m.Tag = Me
                m.Ok = OK
                m.TimeOut = [TimeOut]
                m.Polling = False
            End If
            Return m
        End Function

#End Region

#Region " New "
        Public Sub New()
        End Sub
#End Region

    End Class

#End Region

#Region " FormulaTag "
    ''' <summary>
    ''' Numeric tag computed only from its Formula. HasSource is False, so it hides source details
    ''' in Details and is never writable.
    ''' </summary>
    Public Class FormulaTag
        Inherits NumericTag

        Public Overrides Function HasSource() As Boolean
            Return False
        End Function

        ''' <summary>
        ''' Always recalculates before the base chain runs, whatever InvalidSource holds.
        ''' </summary>
        Public Overrides Sub UpdateLinkedUI()
            If ClientEngine.OpenSystem Is Nothing Then Exit Sub
            CalcFormula()
            MyBase.UpdateLinkedUI()
        End Sub

        Public Overrides Function Clone() As Tag
            Dim x As New XmlDocument
            Dim t As New FormulaTag
            Dim y As XmlNode = CalvoRix.Client.Serializer.XmlSystemSerializer.SerializeTag(x, Me)
            CalvoRix.Client.Serializer.XmlSystemSerializer.DeserializeTag(CType(t, Tag), y.OuterXml)
            CalvoRix.Client.Serializer.XmlSystemSerializer.DeserializeNumericTag(CType(t, NumericTag), y.OuterXml)
            Return t
        End Function

        ''' <summary>
        ''' Starts valid; the flag is set on the field, so construction raises no update. After that
        ''' it changes only as CalcFormula binds referenced tags.
        ''' </summary>
        Public Sub New()
            mInvalidSource = False
        End Sub
    End Class

#End Region

#Region " PICClockTag "
    ''' <summary>
    ''' Clock tag for a device that keeps time in BCD, with the year and weekday packed into spare
    ''' bits. It reads through ReadBufferMission and writes through a SpecialMission.
    ''' </summary>
    Public Class PICClockTag
        Inherits ClockTag

        ''' <summary>
        ''' Skips the update event while no system is open.
        ''' </summary>
        Public Overrides Sub UpdateLinkedUI()
            If ClientEngine.OpenSystem Is Nothing Then Exit Sub
            MyBase.UpdateLinkedUI()
        End Sub

        ''' <summary>
        ''' Six-byte payload: minute and hour in BCD; day in BCD with year mod 4 in bits 6-7; month
        ''' in BCD with the PCToDay weekday code shifted into bits 5-7 (x32); year mod 100 as a
        ''' plain binary byte; year mod 4 again in bits 6-7 of the last byte. Example for minute 7,
        ''' hour 14, day 15, month 3 and a year ending in 23: 07, 14, 15 Or C0 = D5, 03 Or
        ''' weekday*32, 17 hex (23), C0.
        ''' </summary>
        Public Overrides Function GetWriteMission(ByVal d As Date, ByVal OK As ClientMission.OkCallBack, ByVal [TimeOut] As ClientMission.TimeOutCallBack) As ClientMission
            Dim op As Integer
            Dim b As Byte()
            Dim m As SpecialMission
            op = 13
            ReDim b(5)
            b(0) = CalvoRix.Lib.BinaryConverter.Bin2BCD(d.Minute)
            b(1) = CalvoRix.Lib.BinaryConverter.Bin2BCD(d.Hour)
            b(3) = CalvoRix.Lib.BinaryConverter.Bin2BCD(d.Month)
            b(3) = b(3) Or (PCToDay(d.DayOfWeek) * 32)
            b(2) = CalvoRix.Lib.BinaryConverter.Bin2BCD(d.Day)
            b(2) = b(2) Or ((d.Year Mod 4) * 64)
            b(4) = d.Year Mod 100
            b(5) = (d.Year Mod 4) * 64
            m = New SpecialMission(Source, op, b, OK, [TimeOut])
            m.Tag = Me
            m.Source = Source.ToString
            Return m
        End Function

        Public Overrides Function Clone() As Tag
            Dim x As New XmlDocument
            Dim t As New PICClockTag
            Dim y As XmlNode = CalvoRix.Client.Serializer.XmlSystemSerializer.SerializeTag(x, Me)
            ' Only the PIC clock deserializer is applied, to the new instance viewed as a
            ' ClockTag.
            CalvoRix.Client.Serializer.XmlSystemSerializer.DeserializePICClockTag(CType(t, ClockTag), y.OuterXml)
            Return t
        End Function

        ''' <summary>
        ''' The buffer length follows Source.Length; without a source an empty mission is returned.
        ''' </summary>
        Public Overrides Function CreatePollingMission() As Common.Network.ClientMission
            MyBase.CreatePollingMission()
            Dim m As New ReadBufferMission
            If HasSource() Then
                Dim b(Source.Length - 1) As Byte
                m.Source = Source.ToString
                m.Buffer = b
                m.Tag = Me
            End If
            Return m
        End Function

        Public Overrides Sub GetMission(ByVal Mission As Common.Network.ClientMission)
            Dim m As ReadBufferMission
            Dim h, mi, d, mo, y As Integer
            Dim nd As Date
            Select Case TypeName(Mission)
                Case "ReadBufferMission"
                    m = Mission
                    TimeResponse = Mission.TimeOfResponse
                    TimeStamp = m.TimeStamp
                    If Not m.Invalid Then
                        Try
                            ' Hex followed by Integer.Parse reads each BCD byte as decimal digits,
                            ' so 0x59 becomes "59" and then 59. A non-BCD byte such as 0x5A fails
                            ' to parse and lands in the Catch. An impossible date in New Date does
                            ' the same, leaving Value unchanged and CorruptsData True.
                            mi = Integer.Parse(Hex(m.Buffer(0)).PadLeft(2, "0"c))
                            h = Integer.Parse(Hex(m.Buffer(1)).PadLeft(2, "0"c))
                            ' Bits 6-7 of the day byte carry the year mod 4, as GetWriteMission packs them.
                            d = Integer.Parse(Hex(m.Buffer(2) And &H3F).PadLeft(2, "0"c))
                            ' DayOfWeek is assigned before the month and the date are parsed, so
                            ' it can change even when the rest of the reply is rejected.
                            ' Bits 5-7 of the month byte carry the weekday, as GetWriteMission packs them.
                            DayOfWeek = DayToPC(m.Buffer(3) >> 5)
                            mo = Integer.Parse(Hex(m.Buffer(3) And &H1F).PadLeft(2, "0"c))
                            ' The year byte is plain binary with the century fixed at 2000, so
                            ' 2000 to 2255 can result; byte 5 is not read back.
                            y = m.Buffer(4) + 2000
                            ' Seconds are always zero for this device.
                            nd = New Date(y, mo, d, h, mi, 0, 0)
                            CorruptsData = False
                            Value = nd
                        Catch
                            CorruptsData = True
                        End Try
                    End If
                    ' Set even after a parse failure, so a corrupt but delivered reply still
                    ' counts as a valid source; this setter also raises the update event.
                    InvalidSource = m.Invalid
            End Select
        End Sub

        ''' <summary>
        ''' Every instance starts with this fixed address range, so HasSource is True from
        ''' construction.
        ''' </summary>
        Public Sub New()
            Source = New CalvoRix.Common.Network.Source
            Source.FromAddress = &H43
            Source.ToAddress = &H48
        End Sub

    End Class

#End Region

#Region " EXPClockTag "
    ''' <summary>
    ''' Clock tag for a device that keeps each date field as a plain binary byte in an 8-byte block.
    ''' </summary>
    Public Class EXPClockTag
        Inherits ClockTag

        Public Overrides Sub UpdateLinkedUI()
            If ClientEngine.OpenSystem Is Nothing Then Exit Sub
            MyBase.UpdateLinkedUI()
        End Sub

        ''' <summary>
        ''' Layout: byte 0 is zero, followed by minute, hour, .NET DayOfWeek (Sunday = 0), day,
        ''' month, the last two year digits and the first two year digits. The year splits by
        ''' integer division, so 1987 gives 19 in b(7) and 87 in b(6).
        ''' </summary>
        Public Overrides Function GetWriteMission(ByVal d As Date, ByVal OK As ClientMission.OkCallBack, ByVal [TimeOut] As ClientMission.TimeOutCallBack) As ClientMission
            Dim b(7) As Byte
            Dim y1 As Byte = d.Year \ 100
            Dim y2 As Byte = d.Year - y1 * 100
            b(0) = 0
            b(1) = d.Minute
            b(2) = d.Hour
            b(3) = d.DayOfWeek
            b(4) = d.Day
            b(5) = d.Month
            b(6) = y2
            b(7) = y1
            Dim m As New SpecialMission(Source, 1, b, OK, [TimeOut])
            m.Tag = Me
            m.Source = Source.ToString
            Return m
        End Function

        Public Overrides Function Clone() As Tag
            Dim x As New XmlDocument
            Dim t As New EXPClockTag
            Dim y As XmlNode = CalvoRix.Client.Serializer.XmlSystemSerializer.SerializeTag(x, Me)
            CalvoRix.Client.Serializer.XmlSystemSerializer.DeserializeEXPClockTag(CType(t, ClockTag), y.OuterXml)
            Return t
        End Function

        ''' <summary>
        ''' Always an 8-byte buffer, regardless of Source.Length, matching indexes 1 to 7 read by
        ''' GetMission.
        ''' </summary>
        Public Overrides Function CreatePollingMission() As Common.Network.ClientMission
            MyBase.CreatePollingMission()
            Dim m As New ReadBufferMission
            If HasSource() Then
                Dim b(7) As Byte
                m.Source = Source.ToString
                m.Buffer = b
                m.Tag = Me
            End If
            Return m
        End Function

        ''' <summary>
        ''' Bytes are used directly without BCD decoding, byte 0 is skipped, and the year is rebuilt
        ''' as b(6) + b(7)*100. DayOfWeek is assigned before New Date validates the rest, so it
        ''' changes even when the reply is rejected into the Catch.
        ''' </summary>
        Public Overrides Sub GetMission(ByVal Mission As Common.Network.ClientMission)
            Dim m As ReadBufferMission
            Dim h, mi, d, mo, y As Integer
            Dim nd As Date
            Select Case TypeName(Mission)
                Case "ReadBufferMission"
                    m = Mission
                    TimeResponse = Mission.TimeOfResponse
                    TimeStamp = m.TimeStamp
                    If Not m.Invalid Then
                        Try
                            mi = m.Buffer(1)
                            h = m.Buffer(2)
                            DayOfWeek = m.Buffer(3)
                            d = m.Buffer(4)
                            mo = m.Buffer(5)
                            y = m.Buffer(6) + (m.Buffer(7) * 100)
                            nd = New Date(y, mo, d, h, mi, 0, 0)
                            CorruptsData = False
                            Value = nd
                        Catch
                            CorruptsData = True
                        End Try
                    End If
                    InvalidSource = m.Invalid
            End Select
        End Sub

        Public Sub New()
            Source = New CalvoRix.Common.Network.Source
            Source.FromAddress = &H1000ED
            Source.ToAddress = &H1000E7
        End Sub

    End Class

#End Region

#Region " PICTimeTag "
    ''' <summary>
    ''' Clock tag whose reply starts with BCD seconds, minutes and hours. Day, month and year come
    ''' from the reply only when the source is long enough; otherwise they come from the local
    ''' clock.
    ''' </summary>
    Public Class PICTimeTag
        Inherits ClockTag

        Public Overrides Sub UpdateLinkedUI()
            If ClientEngine.OpenSystem Is Nothing Then Exit Sub
            MyBase.UpdateLinkedUI()
        End Sub

        Public Overrides Function Clone() As Tag
            Dim x As New XmlDocument
            Dim t As New PICTimeTag
            Dim y As XmlNode = CalvoRix.Client.Serializer.XmlSystemSerializer.SerializeTag(x, Me)
            CalvoRix.Client.Serializer.XmlSystemSerializer.DeserializePICTimeTag(CType(t, ClockTag), y.OuterXml)
            Return t
        End Function

        Public Overrides Function CreatePollingMission() As Common.Network.ClientMission
            MyBase.CreatePollingMission()
            Dim m As New ReadBufferMission
            If HasSource() Then
                Dim b(Source.Length - 1) As Byte
                m.Source = Source.ToString
                m.Buffer = b
                m.Tag = Me
            End If
            Return m
        End Function

        Public Overrides Sub GetMission(ByVal Mission As Common.Network.ClientMission)
            Dim m As ReadBufferMission
            Dim h, mi, d, mo, y, ds As Integer
            Dim nd As Date
            Select Case TypeName(Mission)
                Case "ReadBufferMission"
                    m = Mission
                    TimeResponse = Mission.TimeOfResponse
                    TimeStamp = m.TimeStamp
                    If Not m.Invalid Then
                        Try
                            ' Same BCD decoding as PICClockTag, but byte 0 here holds seconds.
                            ds = Integer.Parse(Hex(m.Buffer(0)).PadLeft(2, "0"c))
                            mi = Integer.Parse(Hex(m.Buffer(1)).PadLeft(2, "0"c))
                            h = Integer.Parse(Hex(m.Buffer(2)).PadLeft(2, "0"c))
                            ' Source.Length decides which date bytes are read: at least 4 gives
                            ' the day, at least 5 the month, and exactly 6 the year; a longer
                            ' source takes the year from Now. Example: a 5-byte source reads day
                            ' and month and uses the current year.
                            If (Source.Length >= 4) Then
                                d = Integer.Parse(Hex(m.Buffer(3)).PadLeft(2, "0"c))
                            Else
                                d = Now.Day
                            End If
                            If (Source.Length >= 5) Then
                                mo = Integer.Parse(Hex(m.Buffer(4)).PadLeft(2, "0"c))
                            Else
                                mo = Now.Month
                            End If
                            If (Source.Length = 6) Then
                                y = m.Buffer(5) + 2000
                            Else
                                y = Now.Year
                            End If
                            ' Mixing device fields with the current date can produce an impossible
                            ' date, for example a 4-byte source reporting day 31 while the current
                            ' month has 30 days. New Date rejects it into the Catch.
                            nd = New Date(y, mo, d, h, mi, ds, 0)
                            CorruptsData = False
                            Value = nd
                        Catch
                            CorruptsData = True
                        End Try
                    End If
                    InvalidSource = m.Invalid
            End Select
        End Sub

        ''' <summary>
        ''' Same fixed address range as PICClockTag; WriteTag is cleared explicitly.
        ''' </summary>
        Public Sub New()
            Source = New CalvoRix.Common.Network.Source
            Source.FromAddress = &H43
            Source.ToAddress = &H48
            WriteTag = False
        End Sub

    End Class

#End Region

#End Region


End Namespace
