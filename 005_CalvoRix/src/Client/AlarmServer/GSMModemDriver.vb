' GSMModemDriver: the GSM modem the alarm server sends its SMS through: text-mode SMS by the standard GSM AT commands.
Namespace Client
Public Class GSMModemDriver
    Inherits IO.ModemDriver

    Public Function Initialize() As Boolean
        Return SendATCommand("AT") AndAlso SendATCommand("ATE0") AndAlso SendATCommand("AT+CMGF=1")
    End Function

    Public Function SendSMS(ByVal Number As String, ByVal Text As String) As Boolean
        IODevice.Send("AT+CMGS=""" & Number & """" & vbCr)
        Dim Prompt As String = ""
        Dim Limit As Date = Now.AddSeconds(5)
        While Not Prompt.Contains(">") AndAlso Now < Limit
            Prompt &= ReadText()
        End While
        If Not Prompt.Contains(">") Then Return False
        IODevice.Send(Text & Chr(26))
        Return Wait(30000).TypeOfResponse = TypeOfResponse.OK
    End Function
End Class
End Namespace
