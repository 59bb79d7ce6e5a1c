' Defines a compensator tag that holds a Double value, an output reading, formulas and two flags,
' with overridable hooks for parsing device buffers and building read and write missions.
' Subclasses provide those hooks. RandomUpdate gives a working value without a device by storing a
' random whole number and clearing InvalidSource.
Imports CalvoRix.Common.Network

Namespace Client.SystemStructure
    ''' <summary>
    ''' Base for compensator tags. The overridable members return Nothing or False until a subclass
    ''' overrides them.
    ''' </summary>
    Public Class CompensatorTag
        Inherits SpecialTag

        ''' <summary>
        ''' Backing field for the shadowing Value, so code that holds this object as SpecialTag
        ''' reads the base Value and not this field.
        ''' </summary>
        Protected mValue As Double
        Public Output As Double
        ''' <summary>
        ''' All three start as Nothing, and nothing here assigns them.
        ''' </summary>
        Public Formula, OutFormula, InvFormula As [Lib].Formula
        Public Signed As Boolean = False
        Public LH As Boolean = True
        ''' <summary>
        ''' Shadows the base Value. Unlike ClockTag, setting it does not refresh the UI.
        ''' </summary>
        Public Shadows Property Value() As Double
            Get
                Return mValue
            End Get
            Set(ByVal Value As Double)
                mValue = Value
            End Set
        End Property

        ''' <summary>
        ''' An empty body returns False and leaves every ByRef argument unchanged.
        ''' </summary>
        Public Overridable Function ParseParametersBuffer(ByVal Buffer As Byte(), ByRef BasePoint As Double, ByRef DeltaDX As Double, ByRef DeltaSX As Double, ByRef A As Double) As Boolean
        End Function
        ''' <summary>
        ''' Inside this method the ByRef Value parameter hides the Value property, so assigning it
        ''' does not change mValue.
        ''' </summary>
        Public Overridable Function ParseInputBuffer(ByVal Buffer As Byte(), ByRef Value As Double) As Boolean
        End Function
        Public Overridable Function ParseOutputBuffer(ByVal Buffer As Byte(), ByRef Value As Double) As Boolean
        End Function

        ''' <summary>
        ''' Callers get Nothing from the base and must check for it before sending a mission.
        ''' </summary>
        Public Overridable Function CreateWriteParametersMission(ByVal BasePoint As Double, ByVal DeltaDX As Double, ByVal DeltaSX As Double, ByVal A As Double, ByVal OK As ClientMission.OkCallBack, ByVal TimeOut As ClientMission.TimeOutCallBack) As Network.WriteBufferMission
            Return Nothing
        End Function

        ''' <summary>
        ''' Within this method and ParseProgram, the Output parameter hides the Output field.
        ''' </summary>
        Public Overridable Function ParseProgramBuffer(ByVal Buffer As Byte(), ByRef Bands As ArrayList, ByRef Status() As Boolean, ByRef SpecialDays() As Date, ByRef AutoMan As Boolean, ByRef Output As Boolean) As Boolean
            Return False
        End Function
        ''' <summary>
        ''' Takes the same values ParseProgramBuffer fills in, so a subclass can pair the two.
        ''' </summary>
        Public Overridable Function ParseProgram(ByVal Bands As ArrayList, ByVal Status() As Boolean, ByVal SpecialDays() As Date, ByVal AutoMan As Boolean, ByVal Output As Boolean) As Byte()
            Return Nothing

        End Function

        ''' <summary>
        ''' Returning Nothing means the OK and TimeOut callbacks passed here are never called.
        ''' </summary>
        Public Overridable Function GetReadMission(ByVal OK As ClientMission.OkCallBack, ByVal TimeOut As ClientMission.TimeOutCallBack) As Network.ReadBufferMission
            Return Nothing
        End Function
        Public Overridable Function GetParametersMission(ByVal OK As ClientMission.OkCallBack, ByVal TimeOut As ClientMission.TimeOutCallBack) As Network.ReadBufferMission
            Return Nothing
        End Function
        Public Overridable Function GetInputMission(ByVal OK As ClientMission.OkCallBack, ByVal TimeOut As ClientMission.TimeOutCallBack) As Network.ReadBufferMission
            Return Nothing
        End Function
        ''' <summary>
        ''' Shared, so all instances draw from one sequence instead of each seeding its own.
        ''' </summary>
        Private Shared ReadOnly sRandom As New Random

        Public Overrides Sub RandomUpdate()
            ' Next's upper bound is exclusive, so the value is 0 to 99.
            Value = sRandom.Next(0, 100)
            InvalidSource = False
        End Sub
    End Class
End Namespace
