' Base for regulator tags whose hooks handle up to four outputs: fields hold formulas and flags,
' Value is a Double of its own, and the overridable parse and mission methods are placeholders for
' subclasses. Unless overridden, they return False or Nothing and set no ByRef output.
' RandomUpdate writes a random reading into Value.
Imports CalvoRix.Lib
Imports CalvoRix.Client.Network

Namespace Client.SystemStructure
    Public Class RegOnOffTag
        Inherits SpecialTag

        Public OutputBit As Byte

        ''' <summary>
        ''' Backing store for the shadowing Value property below.
        ''' </summary>
        Protected mValue As Double

        Public Formula As Formula
        Public InvFormula As Formula
        Public Signed As Boolean = False
        Public LH As Boolean = True

        Public Compensation As Boolean

        Public [Error] As Double

        ''' <summary>
        ''' YON and YOFF are set explicitly to 1 and 0, so casting a 0 or 1 bit gives the matching
        ''' member.
        ''' </summary>
        Public Enum YStatus
            YON = 1
            YOFF = 0
        End Enum

        ''' <summary>
        ''' STEP1 to STEP4 take 0 to 3, and each TYPE_ name is an alias with the same value as its
        ''' STEP. Stored values are therefore identical whichever name wrote them, and Enum.ToString
        ''' on such a value may return either name.
        ''' </summary>
        Public Enum RegType
            STEP1
            STEP2
            STEP3
            STEP4
            ' 006's names (HMI export): the number of setpoints, H to LL
            TYPE_H = STEP1
            TYPE_L = STEP2
            TYPE_HH = STEP3
            TYPE_LL = STEP4
        End Enum
        ''' <summary>
        ''' Defaults to STEP1 (0), the same value as TYPE_H.
        ''' </summary>
        Public Type As RegType

        ''' <summary>
        ''' Shadows hides the inherited Value. Through a base-type reference, the inherited member
        ''' is used, not this Double.
        ''' </summary>
        Public Shadows Property Value() As Double
            Get
                Return mValue
            End Get
            Set(ByVal v As Double)
                mValue = v
            End Set
        End Property

        ''' <summary>
        ''' Unlike PIDTag's ParseFlagsBuffer, there is no Manual output. It returns False unless
        ''' overridden.
        ''' </summary>
        Public Overridable Function ParseFlagsBuffer(ByVal Buffer() As Byte, ByRef Status As Boolean, ByRef Compensator As Boolean) As Boolean
        End Function

        Public Overridable Function ParseDIBuffer(ByVal Buffer() As Byte, ByRef Direct As Boolean) As Boolean
        End Function

        ''' <summary>
        ''' Buffer is ByRef here, unlike in the other parse hooks, so an override can replace the
        ''' caller's array. SetPoint comes first, then four groups of Manual, OutStatus, Xdz and Dx
        ''' numbered 1 to 4.
        ''' </summary>
        Public Overridable Function ParseParametersBuffer(ByRef Buffer() As Byte, ByRef SetPoint As Double, ByRef Manual1 As Boolean, ByRef OutStatus1 As Boolean, ByRef Xdz1 As Double, ByRef Dx1 As Double, ByRef Manual2 As Boolean, ByRef OutStatus2 As Boolean, ByRef Xdz2 As Double, ByRef Dx2 As Double, ByRef Manual3 As Boolean, ByRef OutStatus3 As Boolean, ByRef Xdz3 As Double, ByRef Dx3 As Double, ByRef Manual4 As Boolean, ByRef OutStatus4 As Boolean, ByRef Xdz4 As Double, ByRef Dx4 As Double) As Boolean
        End Function

        Public Overridable Function ParseInputBuffer(ByVal Buffer() As Byte, ByRef Value As Double) As Boolean
        End Function

        ''' <summary>
        ''' Outputs are four separate Booleans rather than the single Double of PIDTag's
        ''' ParseOutputBuffer.
        ''' </summary>
        Public Overridable Function ParseOutputBuffer(ByVal Buffer() As Byte, ByRef Out1 As Boolean, ByRef Out2 As Boolean, ByRef Out3 As Boolean, ByRef Out4 As Boolean) As Boolean
        End Function

        ''' <summary>
        ''' Takes the same SetPoint and four groups as ParseParametersBuffer, plus the callbacks. It
        ''' returns Nothing unless overridden.
        ''' </summary>
        Public Overridable Function CreateWriteParametersMission(ByVal SetPoint As Double, ByVal Manual1 As Boolean, ByVal OutStatus1 As Boolean, ByVal Xdz1 As Double, ByVal Dx1 As Double, ByVal Manual2 As Boolean, ByVal OutStatus2 As Boolean, ByVal Xdz2 As Double, ByVal Dx2 As Double, ByVal Manual3 As Boolean, ByVal OutStatus3 As Boolean, ByVal Xdz3 As Double, ByVal Dx3 As Double, ByVal Manual4 As Boolean, ByVal OutStatus4 As Boolean, ByVal Xdz4 As Double, ByVal Dx4 As Double, ByVal OK As Common.Network.ClientMission.OkCallBack, ByVal TimeOut As Common.Network.ClientMission.TimeOutCallBack) As WriteBufferMission
            Return Nothing
        End Function

        Public Overridable Function CreateAutoManMission(ByVal Manual As Boolean, ByVal OK As Common.Network.ClientMission.OkCallBack, ByVal TimeOut As Common.Network.ClientMission.TimeOutCallBack) As WriteBitMission
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns False explicitly, the same result an empty body would give.
        ''' </summary>
        Public Overridable Function ParseProgramBuffer(ByVal Buffer() As Byte, ByRef Bands As ArrayList, ByRef Status() As Boolean, ByRef SpecialDays() As DateTime, ByRef AutoMan As Boolean, ByRef Output As Boolean) As Boolean
            Return False
        End Function

        Public Overridable Function ParseProgram(ByVal Bands As ArrayList, ByVal Status() As Boolean, ByVal SpecialDays() As DateTime, ByVal AutoMan As Boolean, ByVal Output As Boolean) As Byte()
            Return Nothing
        End Function

        Public Overridable Function GetWriteMission(ByRef Buffer() As Byte, ByVal OK As Common.Network.ClientMission.OkCallBack, ByVal TimeOut As Common.Network.ClientMission.TimeOutCallBack) As WriteBufferMission
            Return Nothing
        End Function

        Public Overridable Function GetReadMission(ByVal OK As Common.Network.ClientMission.OkCallBack, ByVal TimeOut As Common.Network.ClientMission.TimeOutCallBack) As ReadBufferMission
            Return Nothing
        End Function

        Public Overridable Function GetParametersMission(ByVal OK As Common.Network.ClientMission.OkCallBack, ByVal TimeOut As Common.Network.ClientMission.TimeOutCallBack) As ReadBufferMission
            Return Nothing
        End Function

        Public Overridable Function GetInputMission(ByVal OK As Common.Network.ClientMission.OkCallBack, ByVal TimeOut As Common.Network.ClientMission.TimeOutCallBack) As ReadBufferMission
            Return Nothing
        End Function

        Public Overridable Function GetOutputMission(ByVal OK As Common.Network.ClientMission.OkCallBack, ByVal TimeOut As Common.Network.ClientMission.TimeOutCallBack) As ReadBufferMission
            Return Nothing
        End Function

        Public Overridable Function GetFlagsMission(ByVal OK As Common.Network.ClientMission.OkCallBack, ByVal TimeOut As Common.Network.ClientMission.TimeOutCallBack) As ReadBufferMission
            Return Nothing
        End Function

        Public Overridable Function GetDIMission(ByVal OK As Common.Network.ClientMission.OkCallBack, ByVal TimeOut As Common.Network.ClientMission.TimeOutCallBack) As ReadBufferMission
            Return Nothing
        End Function

        ''' <summary>
        ''' Shared and ReadOnly, so it is created once for the class and kept apart from PIDTag's
        ''' generator.
        ''' </summary>
        Private Shared ReadOnly sRandom As New Global.System.Random()

        ''' <summary>
        ''' One Random is shared by all calls. Next(0, 100) gives 0 to 99, and the reading is then
        ''' marked valid.
        ''' </summary>
        Public Overrides Sub RandomUpdate()
            ' Value binds to the Shadows Double property, so mValue takes the integer converted to
            ' Double.
            Value = sRandom.Next(0, 100)

            InvalidSource = False
        End Sub
    End Class
End Namespace
