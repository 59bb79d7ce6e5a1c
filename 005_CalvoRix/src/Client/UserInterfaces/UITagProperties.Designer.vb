Namespace Client.UserInterfaces
Partial Class UITagProperties
    Inherits System.Windows.Forms.Form

    Friend WithEvents txtOutFormula As CalvoRix.Lib.CalvoRixTextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents lblMaxValue As System.Windows.Forms.Label
    Friend WithEvents lblMinValue As System.Windows.Forms.Label
    Friend WithEvents txtMaxValue As CalvoRix.Lib.CalvoRixDigitalNumber
    Friend WithEvents txtMinValue As CalvoRix.Lib.CalvoRixDigitalNumber
    Friend WithEvents txtWarningThresholdMaxValue As CalvoRix.Lib.CalvoRixDigitalNumber
    Friend WithEvents txtWarningThresholdMinValue As CalvoRix.Lib.CalvoRixDigitalNumber
    Friend WithEvents txtAllarmThresholdMaxValue As CalvoRix.Lib.CalvoRixDigitalNumber
    Friend WithEvents txtAllarmThresholdMinValue As CalvoRix.Lib.CalvoRixDigitalNumber
    Friend WithEvents tabOPC As System.Windows.Forms.TabPage
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents txtOPCItem As CalvoRix.Lib.CalvoRixTextBox
    Friend WithEvents btnOPCBrowser As System.Windows.Forms.Button
    Friend WithEvents lblPIDLoop As System.Windows.Forms.Label
    Friend WithEvents lblPIDType As System.Windows.Forms.Label
    Friend WithEvents cmbRegOnOffType As System.Windows.Forms.ComboBox
    Friend WithEvents lblAMECorrect As System.Windows.Forms.Label
    Friend WithEvents lblBitAM As System.Windows.Forms.Label
    Friend WithEvents lblPIDAMWriteBit As System.Windows.Forms.Label
    Friend WithEvents lblPIDAMAddress As System.Windows.Forms.Label
    Friend WithEvents cmbBitOut1 As System.Windows.Forms.ComboBox
    Friend WithEvents lblBitOut As System.Windows.Forms.Label
    Friend WithEvents cmbBitOut2 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbBitOut3 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbBitOut4 As System.Windows.Forms.ComboBox
    Friend WithEvents txtOutput2 As CalvoRix.Lib.CalvoRixNumericLinkBox
    Friend WithEvents txtOutput3 As CalvoRix.Lib.CalvoRixNumericLinkBox
    Friend WithEvents txtOutput4 As CalvoRix.Lib.CalvoRixNumericLinkBox

End Class
End Namespace
