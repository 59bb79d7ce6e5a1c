' eZ80IODriver: the driver of the eZ80 controllers (the
' configuration loader names it). They speak the frame of IPICIODriver.
Namespace IO.Drivers
Public Class eZ80IODriver
    Inherits IPICIODriver

    Public Overrides Function Name() As String
        Return "eZ80IODriver"
    End Function

    Public Overrides Function Description() As String
        Return "eZ80"
    End Function
End Class
End Namespace
