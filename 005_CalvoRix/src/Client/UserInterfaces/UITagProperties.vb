' Declares the fields of a partial Windows Forms dialog for editing tag properties. The fields are
' the tag being edited, a public Tags collection, and references to the controls on each tab:
' general, source, extended source, PID, compensator, data logger, access and alarms. A set of
' private parallel arrays holds per-track values for the data logger, with an integer for the
' selected track. No field has an initializer, so every control reference and array is Nothing
' until it is assigned. Because the controls are declared WithEvents, any Handles clause on them
' binds to whichever instance is currently stored in the field.
Imports CalvoRix.Client.SystemStructure
Imports CalvoRix.Lib
Imports CalvoRix.Client.UserInterfaces
Imports CalvoRix.Configurations

Namespace Client.UserInterfaces
Partial Public Class UITagProperties
    Inherits System.Windows.Forms.Form

    'tags
    Private mTag As Tag
    ''' <summary>
    ''' Public, unlike the Private mTag above it, so any code holding the form can read or replace
    ''' the collection. It is Nothing until something assigns it.
    ''' </summary>
    Public Tags As Tags
    ''' <summary>
    ''' Protected rather than Friend, so classes derived from this form can reach the button
    ''' directly. Assigning a new Button to a WithEvents field detaches Handles-clause handlers from
    ''' the old instance and attaches them to the new one.
    ''' </summary>
    Protected WithEvents btnKeyboard As System.Windows.Forms.Button
    Friend WithEvents chkEmailNotify As System.Windows.Forms.CheckBox

    'component
    Friend WithEvents tabDataLogger As System.Windows.Forms.TabPage
    ''' <summary>
    ''' Controls from here through txtDLChannel belong with the data logger tab declared just above.
    ''' They are Friend, so code elsewhere in the same assembly can read or change them.
    ''' </summary>
    Friend WithEvents grpTrack As System.Windows.Forms.GroupBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtTrackPointer As CalvoRix.Lib.CalvoRixNumericLinkBox
    Friend WithEvents txtTrackFormula As CalvoRix.Lib.CalvoRixTextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtTrackEU As CalvoRix.Lib.CalvoRixTextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtTrackFormat As CalvoRix.Lib.CalvoRixTextBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents txtTrackRemark As CalvoRix.Lib.CalvoRixTextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txtTrackName As CalvoRix.Lib.CalvoRixTextBox
    Friend WithEvents cmbTrackType As System.Windows.Forms.ComboBox
    Friend WithEvents lstTracks As System.Windows.Forms.ListBox
    Friend WithEvents btnAddTrack As System.Windows.Forms.Button
    Friend WithEvents btnRemoveTrack As System.Windows.Forms.Button
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents txtDLData As CalvoRix.Lib.CalvoRixNumericLinkBox
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents txtDLChannel As CalvoRix.Lib.CalvoRixNumericLinkBox


    'component tracks
    Private TrackName(), TrackRemark(), TrackFormula(), TrackFormat(), TrackType(), TrackEU() As String
    ''' <summary>
    ''' These arrays, with the string arrays declared just above, are parallel: one position across
    ''' all of them describes one track. Any insert, removal or resize must touch every array at the
    ''' same position, or values shift onto the wrong track. They are declared without bounds, so
    ''' each stays Nothing until it is dimensioned, and indexing one before that throws.
    ''' </summary>
    Private TrackPointer() As Long
    Private TrackIsPointer() As Boolean
    ''' <summary>
    ''' An Integer field defaults to 0, which is also the first position of a zero-based array.
    ''' Before any assignment, the value alone cannot tell "no track chosen" from "first track
    ''' chosen".
    ''' </summary>
    Private SelectTrack As Integer


    ''' <summary>
    ''' These are further data logger controls, declared after the track arrays rather than grouped
    ''' with the earlier ones.
    ''' </summary>
    Friend WithEvents txtDLHeader As CalvoRix.Lib.CalvoRixNumericLinkBox
    Friend WithEvents txtDLWKBBuffer As CalvoRix.Lib.CalvoRixNumericLinkBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents chkIsPointer As System.Windows.Forms.CheckBox
    Friend WithEvents Label25 As System.Windows.Forms.Label
    ''' <summary>
    ''' txtDLSamplingTime and txtDLSize use the CalvoRixDigitalNumber type, while the data logger
    ''' address fields use CalvoRixNumericLinkBox. Code reading them must use each type's own
    ''' members.
    ''' </summary>
    Friend WithEvents txtDLSamplingTime As CalvoRix.Lib.CalvoRixDigitalNumber
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents txtDLSize As CalvoRix.Lib.CalvoRixDigitalNumber
    Friend WithEvents chkIsDateTime As System.Windows.Forms.CheckBox
    Friend WithEvents cmbDLResetBit As System.Windows.Forms.ComboBox
    Friend WithEvents txtDLReset As CalvoRix.Lib.CalvoRixNumericLinkBox
    Friend WithEvents Label6 As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' The tab control and its general-tab controls start here. Each tab page field is only a
    ''' reference, so which pages appear depends on what is added to this control's TabPages
    ''' collection.
    ''' </summary>
    Friend WithEvents tab As System.Windows.Forms.TabControl
    Friend WithEvents tabGeneral As System.Windows.Forms.TabPage
    Friend WithEvents txtDescription As System.Windows.Forms.TextBox
    Friend WithEvents txtName As CalvoRix.Lib.CalvoRixTextBox
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnApply As System.Windows.Forms.Button
    Friend WithEvents lblHeader As System.Windows.Forms.Label
    Friend WithEvents lblFromAddress As System.Windows.Forms.Label
    Friend WithEvents lblFormula As System.Windows.Forms.Label
    Friend WithEvents txtFormula As CalvoRix.Lib.CalvoRixTextBox
    Friend WithEvents txtInvFormula As CalvoRix.Lib.CalvoRixTextBox
    Friend WithEvents lblInvFormula As System.Windows.Forms.Label
    Friend WithEvents lblChannel As System.Windows.Forms.Label
    ''' <summary>
    ''' A single ToolTip component stores separate text for each control it is given. One instance
    ''' serves the whole form.
    ''' </summary>
    Friend WithEvents tlt As System.Windows.Forms.ToolTip
    Friend WithEvents cmbNumberOfBit As System.Windows.Forms.ComboBox
    Friend WithEvents lblBytesNumber As System.Windows.Forms.Label
    Friend WithEvents cmbBytesNumber As System.Windows.Forms.ComboBox
    Friend WithEvents txtHeader As CalvoRix.Lib.CalvoRixNumericLinkBox
    Friend WithEvents txtFromAddress As CalvoRix.Lib.CalvoRixNumericLinkBox
    Friend WithEvents lblOutputAddress As System.Windows.Forms.Label
    Friend WithEvents txtProgramBuffer As CalvoRix.Lib.CalvoRixNumericLinkBox
    Friend WithEvents lblProgramBuffer As System.Windows.Forms.Label
    Friend WithEvents cmbOutputBit As System.Windows.Forms.ComboBox
    Friend WithEvents lblOutputBit As System.Windows.Forms.Label
    Friend WithEvents txtOutputAddress As CalvoRix.Lib.CalvoRixNumericLinkBox
    ''' <summary>
    ''' cmbMode and the source-tab fields around it are plain references; none carry a default
    ''' selection or value here.
    ''' </summary>
    Friend WithEvents cmbMode As System.Windows.Forms.ComboBox
    Friend WithEvents lblMode As System.Windows.Forms.Label
    Friend WithEvents TabSource As System.Windows.Forms.TabPage
    Friend WithEvents TabExtendedSource As System.Windows.Forms.TabPage
    Friend WithEvents lblNumberOfBit As System.Windows.Forms.Label
    Friend WithEvents txtChannel As CalvoRix.Lib.CalvoRixNumericLinkBox
    ''' <summary>
    ''' The access tab page field; the checkboxes and combo box that follow hold its settings.
    ''' </summary>
    Friend WithEvents tabAccess As System.Windows.Forms.TabPage

    'tab access
    Friend WithEvents chkPasswordRequired As System.Windows.Forms.CheckBox
    Friend WithEvents cmbAccessType As System.Windows.Forms.ComboBox
    Friend WithEvents lblBackgroundImage As System.Windows.Forms.Label
    Friend WithEvents chkReadOnly As System.Windows.Forms.CheckBox
    Friend WithEvents chkAllarm As System.Windows.Forms.CheckBox
    Friend WithEvents chkTrend As System.Windows.Forms.CheckBox
    Friend WithEvents chkReport As System.Windows.Forms.CheckBox


    'tab allarms
    Friend WithEvents tabAllarms As System.Windows.Forms.TabPage
    ''' <summary>
    ''' Fields from here are for the alarm tab declared just above. They include threshold labels, a
    ''' throw-alarm checkbox and an update interval field.
    ''' </summary>
    Friend WithEvents lblAllarmThresholdMaxValue As System.Windows.Forms.Label
    Friend WithEvents lblAllarmThresholdMinValue As System.Windows.Forms.Label
    Friend WithEvents lblWarningThresholdMaxValue As System.Windows.Forms.Label
    Friend WithEvents lblWarningThresholdMinValue As System.Windows.Forms.Label
    Friend WithEvents chkThrowAllarm As System.Windows.Forms.CheckBox
    Friend WithEvents lblUpdateEvery As System.Windows.Forms.Label
    Friend WithEvents txtUpdateEvery As CalvoRix.Lib.CalvoRixDigitalNumber
    ''' <summary>
    ''' A HelpProvider keeps help strings per control and shows them when help is requested. Like
    ''' the ToolTip, one instance covers all controls on the form.
    ''' </summary>
    Friend WithEvents Hlp As System.Windows.Forms.HelpProvider
    Friend WithEvents chkSMSNotify As System.Windows.Forms.CheckBox
    Friend WithEvents chkSigned As System.Windows.Forms.CheckBox
    Friend WithEvents chkLH As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' The PID source tab page. The address boxes and bit combo boxes below it are declared in no
    ''' particular order relative to their labels.
    ''' </summary>
    Friend WithEvents TabPIDSource As System.Windows.Forms.TabPage
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtPIDWorkBufferAddress As CalvoRix.Lib.CalvoRixNumericLinkBox
    Friend WithEvents cmbPIDCorrectBit As System.Windows.Forms.ComboBox
    Friend WithEvents cmbPIDEBit As System.Windows.Forms.ComboBox
    Friend WithEvents cmbPIDAMBit As System.Windows.Forms.ComboBox
    Friend WithEvents cmbPIDDIBit As System.Windows.Forms.ComboBox
    Friend WithEvents txtPIDDIAddress As CalvoRix.Lib.CalvoRixNumericLinkBox
    Friend WithEvents txtPIDAMECorrectAddress As CalvoRix.Lib.CalvoRixNumericLinkBox
    Friend WithEvents cmbPIDType As System.Windows.Forms.ComboBox
    Friend WithEvents txtPIDOutputAddress As CalvoRix.Lib.CalvoRixNumericLinkBox
    Friend WithEvents txtPIDInputAddress As CalvoRix.Lib.CalvoRixNumericLinkBox
    Friend WithEvents chkPIDCorrect As System.Windows.Forms.CheckBox
    Friend WithEvents txtPIDSetPointAddress As CalvoRix.Lib.CalvoRixNumericLinkBox
    Friend WithEvents lblPIDSetPointAddress As System.Windows.Forms.Label
    Friend WithEvents txtPIDAMAddress As CalvoRix.Lib.CalvoRixNumericLinkBox
    Friend WithEvents cmbPIDLoop As System.Windows.Forms.ComboBox
    ''' <summary>
    ''' The compensator source tab holds input, output and set-point address boxes, each with its
    ''' own label field declared beside it.
    ''' </summary>
    Friend WithEvents tabCompensatorSource As System.Windows.Forms.TabPage
    Friend WithEvents txtCompensatorSetPointAddress As CalvoRix.Lib.CalvoRixNumericLinkBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents txtCompensatorOutputAddress As CalvoRix.Lib.CalvoRixNumericLinkBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents txtCompensatorInputAddress As CalvoRix.Lib.CalvoRixNumericLinkBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
End Class
End Namespace
