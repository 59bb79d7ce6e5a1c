' UISerialDeviceProperties: the device dialog for a serial device (Device.GetConfigurationForm):
' the common device fields plus port and speed, kept in
' Device.Configuration as "COMn,baud,n,8,1" (the form SerialDevice.Configure reads).
Namespace IO.UserInterfaces
Public Class UISerialDeviceProperties
    Inherits UIDevicesProperties

    Friend cmbPort As New ComboBox
    Friend cmbBaudRate As New ComboBox

    Public Sub New()
        MyBase.New()
        Dim lblPort As New Label, lblBaudRate As New Label
        lblPort.Text = "Porta" : lblPort.SetBounds(4, 148, 120, 16)
        lblBaudRate.Text = "Velocità" : lblBaudRate.SetBounds(4, 176, 120, 16)
        cmbPort.SetBounds(272, 144, 120, 21) : cmbPort.DropDownStyle = ComboBoxStyle.DropDownList
        cmbBaudRate.SetBounds(272, 172, 120, 21) : cmbBaudRate.DropDownStyle = ComboBoxStyle.DropDownList
        For i As Integer = 1 To 16
            cmbPort.Items.Add("COM" & i)
        Next
        cmbBaudRate.Items.AddRange(New Object() {"1200", "2400", "4800", "9600", "19200", "38400", "57600", "115200"})
        Controls.AddRange(New Control() {lblPort, cmbPort, lblBaudRate, cmbBaudRate})
    End Sub

    Public Overrides Property Device() As Device
        Get
            Return MyBase.Device
        End Get
        Set(ByVal value As Device)
            MyBase.Device = value
            Dim Setting As String() = (value.Configuration & ",,").Split(","c)
            cmbPort.SelectedItem = IIf(Setting(0) = "", "COM1", Setting(0).ToUpper)
            cmbBaudRate.SelectedItem = IIf(Setting(1) = "", "9600", Setting(1))
        End Set
    End Property

    Protected Overrides Sub btnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If GetDeviceProperties() Then
            mDevice.Configuration = cmbPort.Text & "," & cmbBaudRate.Text & ",n,8,1"
            DialogResult = Windows.Forms.DialogResult.OK
        End If
    End Sub
End Class
End Namespace
