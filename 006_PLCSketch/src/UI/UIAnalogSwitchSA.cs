/*
 * A settings dialog for an analog switch block. The user picks one of two layouts, with labels
 * taken from resource strings, and a data width and sign variant; the chosen Types value is
 * written back to the block on OK. The constructor first picks the layout from the block's current
 * Type. It then runs the layout handler with a null sender, so the type list is filled and its
 * selection starts from the block's value. Both selectors are locked once any of pins A, B or C is
 * connected.
 */
namespace PLCSketch.UI;

using LorleLor;
using RalroVio;
using RalroVio.Controls;
using System;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;

public class UIAnalogSwitchSA : UICodeBlockBase
{
  /// <summary>
  /// The block being edited; read while the dialog is set up and written only in btnOK_Click.
  /// </summary>
  private AnalogSwitchBlockSA m_block;
  private Label label4;
  private SelectBox cmbType;
  private Label label2;
  private SelectBox cmbDevType;
  private IContainer components;

  public UIAnalogSwitchSA() => this.InitializeComponent();

  public UIAnalogSwitchSA(AnalogSwitchBlockSA block, FBDProgram program)
    : base(block, program)
  {
    this.m_block = block;
    this.InitializeComponent();
    this.cmbDevType.AddItem(0, App.Resources.GetString("STRING_ANALOHSWITCH_21"));
    this.cmbDevType.AddItem(1, App.Resources.GetString("STRING_ANALOHSWITCH_12"));
    // Layout index 0 is picked only when every bit of R_8s is set in the block's Type; any other
    // value picks index 1.
    if ((this.m_block.Type & AnalogSwitchBlockSA.Types.R_8s) == AnalogSwitchBlockSA.Types.R_8s)
      this.cmbDevType.SelectedItem = 0;
    else
      this.cmbDevType.SelectedItem = 1;
    this.cmbDevType.SelectIndexChanged += new SelectBox.SelectIndexChangedDelegate(this.cmbDevType_SelectIndexChanged);
    // A null sender tells the handler to start from m_block.Type, because cmbType has no items yet
    // to read a selection from.
    this.cmbDevType_SelectIndexChanged(null, null);
    Pin pin1 = this.m_block.GetPin("A");
    Pin pin2 = this.m_block.GetPin("B");
    Pin pin3 = this.m_block.GetPin("C");
    // Changing the type is refused while any of the three pins has a connection, and the layout
    // selector follows the same rule.
    this.cmbType.Enabled = !pin1.Connected && !pin2.Connected && !pin3.Connected;
    this.cmbDevType.Enabled = this.cmbType.Enabled;
  }

  protected override void Dispose(bool disposing)
  {
    if (disposing && this.components != null)
      this.components.Dispose();
    base.Dispose(disposing);
  }

  private void InitializeComponent()
  {
    ComponentResourceManager componentResourceManager = new ComponentResourceManager(typeof (UIAnalogSwitch));
    this.label4 = new Label();
    this.cmbType = new SelectBox();
    this.label2 = new Label();
    this.cmbDevType = new SelectBox();
    this.SuspendLayout();
    this.help.SetShowHelp((Control) this.txtName, (bool) componentResourceManager.GetObject("txtName.ShowHelp"));
    this.help.SetShowHelp((Control) this.txtRemark, (bool) componentResourceManager.GetObject("txtRemark.ShowHelp"));
    this.help.SetShowHelp((Control) this.btnOK, (bool) componentResourceManager.GetObject("btnOK.ShowHelp"));
    componentResourceManager.ApplyResources((object) this.btnOK, "btnOK");
    this.btnOK.Click += new EventHandler(this.btnOK_Click);
    this.help.SetShowHelp((Control) this.btnCancel, (bool) componentResourceManager.GetObject("btnCancel.ShowHelp"));
    componentResourceManager.ApplyResources((object) this.btnCancel, "btnCancel");
    this.help.SetShowHelp((Control) this.chkShowRemark, (bool) componentResourceManager.GetObject("chkShowRemark.ShowHelp"));
    this.help.SetShowHelp((Control) this.btnSetpoints, (bool) componentResourceManager.GetObject("btnSetpoints.ShowHelp"));
    componentResourceManager.ApplyResources((object) this.label4, "label4");
    this.label4.Name = nameof (label4);
    this.help.SetShowHelp((Control) this.label4, (bool) componentResourceManager.GetObject("label4.ShowHelp"));
    this.cmbType.BackBorderColor = Color.Black;
    this.cmbType.BackColor = SystemColors.Window;
    this.cmbType.BackEndColor = Color.White;
    this.cmbType.BackStartColor = Color.CornflowerBlue;
    this.cmbType.BorderColor = SystemColors.AppWorkspace;
    this.cmbType.ButtonBorderColor = SystemColors.AppWorkspace;
    this.cmbType.ButtonEndColor = Color.LightBlue;
    this.cmbType.ButtonStartColor = Color.Navy;
    this.cmbType.DrawBorder = true;
    this.cmbType.ForeColor = SystemColors.WindowText;
    componentResourceManager.ApplyResources((object) this.cmbType, "cmbType");
    this.cmbType.MaxItems = 8;
    this.cmbType.Name = "cmbType";
    this.cmbType.Radius = 0;
    this.cmbType.SelectedIndex = -1;
    this.cmbType.SelectedItem = (object) null;
    this.help.SetShowHelp((Control) this.cmbType, (bool) componentResourceManager.GetObject("cmbType.ShowHelp"));
    componentResourceManager.ApplyResources((object) this.label2, "label2");
    this.label2.Name = nameof (label2);
    this.help.SetShowHelp((Control) this.label2, (bool) componentResourceManager.GetObject("label2.ShowHelp"));
    this.cmbDevType.BackBorderColor = Color.Black;
    this.cmbDevType.BackColor = SystemColors.Window;
    this.cmbDevType.BackEndColor = Color.White;
    this.cmbDevType.BackStartColor = Color.CornflowerBlue;
    this.cmbDevType.BorderColor = SystemColors.AppWorkspace;
    this.cmbDevType.ButtonBorderColor = SystemColors.AppWorkspace;
    this.cmbDevType.ButtonEndColor = Color.LightBlue;
    this.cmbDevType.ButtonStartColor = Color.Navy;
    this.cmbDevType.DrawBorder = true;
    this.cmbDevType.ForeColor = SystemColors.WindowText;
    componentResourceManager.ApplyResources((object) this.cmbDevType, "cmbDevType");
    this.cmbDevType.MaxItems = 8;
    this.cmbDevType.Name = "cmbDevType";
    this.cmbDevType.Radius = 0;
    this.cmbDevType.SelectedIndex = -1;
    this.cmbDevType.SelectedItem = (object) null;
    this.help.SetShowHelp((Control) this.cmbDevType, (bool) componentResourceManager.GetObject("cmbDevType.ShowHelp"));
    componentResourceManager.ApplyResources((object) this, "$this");
    this.Controls.Add((Control) this.label2);
    this.Controls.Add((Control) this.cmbDevType);
    this.Controls.Add((Control) this.label4);
    this.Controls.Add((Control) this.cmbType);
    this.help.SetHelpKeyword((Control) this, componentResourceManager.GetString("$this.HelpKeyword"));
    this.help.SetHelpNavigator((Control) this, (HelpNavigator) componentResourceManager.GetObject("$this.HelpNavigator"));
    this.Name = nameof (UIAnalogSwitch);
    this.help.SetShowHelp((Control) this, (bool) componentResourceManager.GetObject("$this.ShowHelp"));
    this.Controls.SetChildIndex((Control) this.chkShowRemark, 0);
    this.Controls.SetChildIndex((Control) this.txtRemark, 0);
    this.Controls.SetChildIndex((Control) this.txtName, 0);
    this.Controls.SetChildIndex((Control) this.cmbType, 0);
    this.Controls.SetChildIndex((Control) this.label4, 0);
    this.Controls.SetChildIndex((Control) this.cmbDevType, 0);
    this.Controls.SetChildIndex((Control) this.label2, 0);
    this.ResumeLayout(false);
  }

  private void btnOK_Click(object sender, EventArgs e)
  {
    // Casts the current selection directly, so a selection must exist when OK is pressed.
    this.m_block.Type = (AnalogSwitchBlockSA.Types) this.cmbType.SelectedItem;
  }

  private void cmbDevType_SelectIndexChanged(object sender, EventArgs e)
  {
    // Fallback used only when the handler is raised by the control and cmbType has no selection.
    AnalogSwitchBlockSA.Types selectedItem = AnalogSwitchBlockSA.Types.SW_AB_C_16s;
    if (sender == null)
      selectedItem = this.m_block.Type;
    else if (this.cmbType.SelectedItem != null)
      selectedItem = (AnalogSwitchBlockSA.Types) this.cmbType.SelectedItem;
    // Each layout rebuilds the list with its own four Types values, and carries the previous
    // choice across with a bit rewrite.
    if ((int) this.cmbDevType.SelectedItem == 0)
    {
      this.cmbType.Clear();
      this.cmbDevType.SelectedItem = 0;
      this.cmbType.AddItem(AnalogSwitchBlockSA.Types.SW_AB_C_8u, "Byte");
      this.cmbType.AddItem(AnalogSwitchBlockSA.Types.SW_AB_C_8s, "Signed Byte");
      this.cmbType.AddItem(AnalogSwitchBlockSA.Types.SW_AB_C_16u, "Unsigned Short");
      this.cmbType.AddItem(AnalogSwitchBlockSA.Types.SW_AB_C_16s, "Short");
      // A value with all R_1s bits set keeps only its TYPE_Mask bits and gains R_8s, so it can
      // match one of the SW_AB_C items just added.
      if ((selectedItem & AnalogSwitchBlockSA.Types.R_1s) == AnalogSwitchBlockSA.Types.R_1s)
        this.cmbType.SelectedItem = (selectedItem & AnalogSwitchBlockSA.Types.TYPE_Mask) | AnalogSwitchBlockSA.Types.R_8s;
      else
        this.cmbType.SelectedItem = selectedItem;
    }
    else
    {
      this.cmbType.Clear();
      this.cmbDevType.SelectedItem = 1;
      this.cmbType.AddItem(AnalogSwitchBlockSA.Types.SW_A_BC_8u, "Byte");
      this.cmbType.AddItem(AnalogSwitchBlockSA.Types.SW_A_BC_8s, "Signed Byte");
      this.cmbType.AddItem(AnalogSwitchBlockSA.Types.SW_A_BC_16u, "Unsigned Short");
      this.cmbType.AddItem(AnalogSwitchBlockSA.Types.SW_A_BC_16s, "Short");
      // In the reverse direction, a value with all R_8s bits set keeps its TYPE_Mask bits and
      // gains R_1s_BC to match the SW_A_BC items.
      if ((selectedItem & AnalogSwitchBlockSA.Types.R_8s) == AnalogSwitchBlockSA.Types.R_8s)
        this.cmbType.SelectedItem = (selectedItem & AnalogSwitchBlockSA.Types.TYPE_Mask) | AnalogSwitchBlockSA.Types.R_1s_BC;
      else
        this.cmbType.SelectedItem = selectedItem;
    }
  }
}
