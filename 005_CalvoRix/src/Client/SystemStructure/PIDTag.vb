' Base for PID tags: holds the controller's configuration fields and a Double Value, and declares
' overridable parse and mission-building hooks for subclasses to replace. Every hook here does
' nothing: functions without a body return False or Nothing by default, and the mission builders
' return Nothing explicitly. Callers therefore get no mission or parsed value unless a subclass
' overrides them. RandomUpdate is the only member with behaviour; it writes a random reading into
' Value.
Imports CalvoRix.Lib
Imports CalvoRix.Client.Network

Namespace Client.SystemStructure
    Public Class PIDTag
        Inherits SpecialTag

        Public Type As PIDType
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

        ''' <summary>
        ''' Defaults to 1000, while Integral and Error start at 0.
        ''' </summary>
        Public TLoop As Double = 1000
        Public Integral As Long
        Public [Error] As Double

        Public SPSide As Boolean = False
        Public Y2Byte As Boolean = False

        Public Enum PIDType
            P
            PI
            PID
            PD
        End Enum

        ''' <summary>
        ''' Shadows hides the inherited Value with a Double. Code holding this object as the base
        ''' type reads and writes the base member instead, so the two values can differ.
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
        ''' Each parse hook returns False and leaves its ByRef outputs untouched unless overridden.
        ''' </summary>
        Public Overridable Function ParseFlagsBuffer(ByVal Buffer() As Byte, ByRef Status As Boolean, ByRef Compensator As Boolean, ByRef Manual As Boolean) As Boolean
        End Function

        Public Overridable Function ParseDIBuffer(ByVal Buffer() As Byte, ByRef Direct As Boolean) As Boolean
        End Function

        Public Overridable Function ParseParametersBuffer(ByVal Buffer() As Byte, ByRef SetPoint As Double, ByRef BP As Double, ByRef Ti As Double, ByRef Td As Double, ByRef WindUp As Double, ByRef MinOut As Double, ByRef MaxOut As Double, ByRef Tn As Integer, ByRef ManualValue As Double) As Boolean
        End Function

        Public Overridable Function ParseInputBuffer(ByVal Buffer() As Byte, ByRef Value As Double) As Boolean
        End Function

        Public Overridable Function ParseOutputBuffer(ByVal Buffer() As Byte, ByRef Value As Double) As Boolean
        End Function

        Public Overridable Function CreateWriteParametersMission(ByVal SetPoint As Double, ByVal BP As Double, ByVal Ti As Double, ByVal Td As Double, ByVal WindUp As Double, ByVal MinOut As Double, ByVal MaxOut As Double, ByVal Tn As Double, ByVal ManualValue As Double, ByVal OK As Common.Network.ClientMission.OkCallBack, ByVal TimeOut As Common.Network.ClientMission.TimeOutCallBack) As WriteBufferMission
            Return Nothing
        End Function

        Public Overridable Function CreateAutoManMission(ByVal Manual As Boolean, ByVal OK As Common.Network.ClientMission.OkCallBack, ByVal TimeOut As Common.Network.ClientMission.TimeOutCallBack) As WriteBitMission
            Return Nothing
        End Function

        ''' <summary>
        ''' Unlike EXPOnOffProgramTag.ParseProgramBuffer, this signature has no StartDays or
        ''' EndDays, and it returns False unless overridden.
        ''' </summary>
        Public Overridable Function ParseProgramBuffer(ByVal Buffer() As Byte, ByRef Bands As ArrayList, ByRef Status() As Boolean, ByRef SpecialDays() As DateTime, ByRef AutoMan As Boolean, ByRef Output As Boolean) As Boolean
        End Function

        ''' <summary>
        ''' Returns Nothing unless overridden, so a caller must check before writing the result.
        ''' </summary>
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
        ''' Shared and ReadOnly, so it is created once for the class and kept apart from
        ''' RegOnOffTag's generator.
        ''' </summary>
        Private Shared ReadOnly sRandom As New Global.System.Random()

        ''' <summary>
        ''' One Random is shared by all calls. Next(0, 100) yields 0 to 99.
        ''' </summary>
        Public Overrides Sub RandomUpdate()
            ' Value resolves to the Shadows Double property, so the reading lands in mValue, not
            ' in the inherited Value.
            Value = sRandom.Next(0, 100)

            ' Marks the reading valid after every update.
            InvalidSource = False
        End Sub

    End Class
End Namespace
