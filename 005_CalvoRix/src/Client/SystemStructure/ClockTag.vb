' Holds a device clock reading for a buffer tag and refreshes the linked UI on every write. It
' also converts between the device's day numbering (0 = Monday through 6 = Sunday) and DayOfWeek.
' RandomUpdate fills it with a simulated future time.
Imports CalvoRix.Common.Network

Namespace Client.SystemStructure
    Public Class ClockTag
        Inherits BufferTag
        Private mValue As DateTime
        Public DayOfWeek As DayOfWeek

        Public Sub New()
            MyBase.New()
        End Sub
        ''' <summary>
        ''' Shadows the base Value, so code that holds the tag as a BufferTag reaches the base
        ''' member, not this DateTime.
        ''' </summary>
        Public Shadows Property Value() As DateTime
            Get
                Return mValue
            End Get
            Set(ByVal Value As DateTime)
                mValue = Value
                UpdateLinkedUI()
            End Set
        End Property

        ''' <summary>
        ''' Device days 0 to 5 become Monday to Saturday by adding one, and 6 or more becomes Sunday
        ''' (0). PCToDay undoes it: Sunday gives 6, Monday gives 0.
        ''' </summary>
        Protected Overridable Function DayToPC(ByVal d As Integer) As DayOfWeek
            If d < 6 Then
                d += 1
            Else
                d = 0
            End If
            Return CType(d, Global.System.DayOfWeek)
        End Function

        Protected Overridable Function PCToDay(ByVal d As DayOfWeek) As Integer
            If d = Global.System.DayOfWeek.Sunday Then
                Return 6
            Else
                Return d - 1
            End If
        End Function

        ''' <summary>
        ''' Returns Nothing here, so a caller gets a mission only from a derived class that
        ''' overrides this.
        ''' </summary>
        Public Overridable Function GetWriteMission(ByVal d As DateTime, ByVal ok As ClientMission.OkCallBack, ByVal timeout As ClientMission.TimeOutCallBack) As ClientMission
            Return Nothing
        End Function

        Private Shared ReadOnly sRandom As New Random

        Public Overrides Sub RandomUpdate()
            Dim d As DateTime = Now
            ' Random.Next excludes its upper bound, so the offset is 1 to 999 minutes after the
            ' current time.
            d = d.AddMinutes(sRandom.Next(1, 1000))
            Value = d
            InvalidSource = False
        End Sub
    End Class
End Namespace
