' Dialog that edits the properties of one Device and keeps the drivers pointing at it in step.
' Setting Device fills the controls from the device. GetDeviceProperties checks the edited name
' against the Devices collection, renames matching driver references, then writes the controls
' back into the device. Devices and Drivers must be set before GetDeviceProperties runs, because
' it reads both. A keyboard button opens the system on-screen keyboard.
Imports CalvoRix.Common.Resources
Imports CalvoRix.Lib

Namespace IO.UserInterfaces
Public Class UIDevicesProperties


#Region "Proprietà"
    Protected mDevice As Device
    Protected mDevices As Devices
    Protected mDrivers As IO.Drivers.Drivers
    Public WriteOnly Property Devices() As Devices
        Set(ByVal value As Devices)
            mDevices = value
        End Set
    End Property
    Public WriteOnly Property Drivers() As IO.Drivers.Drivers
        Set(ByVal value As IO.Drivers.Drivers)
            mDrivers = value
        End Set
    End Property
    Public Overridable Property Device() As Device
        Get
            Return mDevice
        End Get
        Set(ByVal value As Device)
            ' The name is shown trimmed. The remaining controls are loaded as stored.
            mDevice = value
            txtName.Text = mDevice.Name.Trim
            txtModemString.Text = mDevice.RemoteConfiguration
            chkModem.Checked = mDevice.RemoteConnection
            txtReceiveTimeout.Value = mDevice.ReceiveTimeout
            txtReceiveDelayTimeout.Value = mDevice.ReceiveDelayTimeout
            txtSendDelayTimeout.Value = mDevice.SendDelayTimeout
        End Set
    End Property
#End Region

#Region "Overridables"
    Protected Overridable Sub btnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApply.Click

    End Sub
#End Region
    ''' <summary>
    ''' Returns False after showing a message and leaves the device untouched if the name is blank
    ''' or taken. Otherwise it returns True after updating the device and its drivers.
    ''' </summary>
    Protected Overridable Function GetDeviceProperties() As Boolean
        If txtName.Text.Trim = "" Then
            Messages.ShowMessageDialog(Me, Messages.MessageNames.MissingDeviceName)
            Return False
        End If
        ' The duplicate check runs only when the name changes, so keeping the current name never
        ' clashes with the device itself.
        If txtName.Text.Trim <> mDevice.Name Then
            If mDevices.Contains(txtName.Text.Trim) Then
                Messages.ShowMessageDialog(Me, Messages.MessageNames.DeviceAlreadyExists)
                Return False
            End If
        End If
        If mDevice.Name <> txtName.Text.Trim Then
            'crossreferenza con drivers
            For Each driver As IO.Drivers.Driver In mDrivers
                If driver.IODeviceName = mDevice.Name Then
                    driver.IODeviceName = txtName.Text.Trim
                End If
            Next
        End If

        mDevice.Name = txtName.Text.Trim
        mDevice.RemoteConfiguration = txtModemString.Text
        mDevice.RemoteConnection = chkModem.Checked
        ' Integer.Parse throws if the text is not an integer. By then the name and driver
        ' references have already been changed.
        mDevice.ReceiveTimeout = Integer.Parse(txtReceiveTimeout.Text)
        mDevice.ReceiveDelayTimeout = Integer.Parse(txtReceiveDelayTimeout.Text)
        mDevice.SendDelayTimeout = Integer.Parse(txtSendDelayTimeout.Text)
        Return True
    End Function

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click

    End Sub

    Private Sub chkModem_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkModem.CheckedChanged
        ' The modem string can be edited only while a remote connection is selected.
        If chkModem.Checked Then
            txtModemString.Enabled = True
        Else
            txtModemString.Enabled = False
        End If

    End Sub

    Private Sub btnKeyboard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnKeyboard.Click
        Dim aApplications() As Process
        aApplications = Process.GetProcessesByName("osk")
        ' GetProcessesByName returns an empty array when osk is not running, and UBound of an
        ' empty array is -1. So a new minimized instance starts only if none exists.
        If UBound(aApplications) = -1 Then
            Dim myProcess As New Process
            With myProcess
                .StartInfo.FileName = "osk.exe"
                .StartInfo.WorkingDirectory = Application.StartupPath
                .StartInfo.WindowStyle = ProcessWindowStyle.Minimized
                .Start()
            End With
        End If
    End Sub
End Class
End Namespace
