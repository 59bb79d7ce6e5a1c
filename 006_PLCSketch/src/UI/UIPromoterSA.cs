/*
 * A settings dialog shared by several one-input blocks. The constructor tests the block's runtime
 * subclass to choose which Types values the list offers and which resource string becomes the
 * window title. It then selects the block's current Type. The list is disabled while pin X or pin
 * Y is connected. OK writes the selected value back to the block.
 */
namespace PLCSketch.UI;

using LorleLor;
using RalroVio;
using RalroVio.Controls;
using System;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Resources;
using System.Windows.Forms;

public class UIPromoterSA : UICodeBlockBase
{
  /// <summary>
  /// The block being edited; written only by btnOK_Click.
  /// </summary>
  private PromoterBlockSA m_block;
  private Label label4;
  private SelectBox cmbType;
  private IContainer components;

  public UIPromoterSA() => this.InitializeComponent();

  public UIPromoterSA(PromoterBlockSA block, FBDProgram program)
    : base(block, program)
  {
    this.m_block = block;
    this.InitializeComponent();
    // The first subclass that matches decides the items and the title; a block that matches none
    // leaves the list empty and keeps the title loaded in InitializeComponent.
    if (block is MoveBlockSA)
    {
      this.cmbType.AddItem(PromoterBlockSA.Types.MOVE_8u_8u, "Byte");
      this.cmbType.AddItem(PromoterBlockSA.Types.MOVE_8s_8s, "Signed Byte");
      this.cmbType.AddItem(PromoterBlockSA.Types.MOVE_16u_16u, "Unsigned Short");
      this.cmbType.AddItem(PromoterBlockSA.Types.MOVE_16s_16s, "Short");
      this.Text = App.Resources.GetString("STRING_MOVE");
    }
    else if (block is ChangeBlockSA)
    {
      // Change sign and absolute value offer only the two signed widths.
      this.cmbType.AddItem(PromoterBlockSA.Types.CHANGE_8s_8s, "Signed Byte");
      this.cmbType.AddItem(PromoterBlockSA.Types.CHANGE_16s_16s, "Short");
      this.Text = App.Resources.GetString("STRING_CHANGESIGN");
    }
    else if (block is ABSBlockSA)
    {
      this.cmbType.AddItem(PromoterBlockSA.Types.ABS_8s_8s, "Signed Byte");
      this.cmbType.AddItem(PromoterBlockSA.Types.ABS_16s_16s, "Short");
      this.Text = App.Resources.GetString("STRING_ABSVALUE");
    }
    else if (block is InvertBlockSA)
    {
      this.cmbType.AddItem(PromoterBlockSA.Types.INVERT_8u_8u, "Byte");
      this.cmbType.AddItem(PromoterBlockSA.Types.INVERT_8s_8s, "Signed Byte");
      this.cmbType.AddItem(PromoterBlockSA.Types.INVERT_16u_16u, "Unsigned Short");
      this.cmbType.AddItem(PromoterBlockSA.Types.INVERT_16s_16s, "Short");
      this.Text = App.Resources.GetString("STRING_INVERT");
    }
    else if (block is PromoBlockSA)
    {
      // The first four entries convert signedness at the same width, and the last four change
      // width; each label reads source -> target.
      this.cmbType.AddItem(PromoterBlock.Types.MOVE_8s_8u, "Signed Byte -> Byte");
      this.cmbType.AddItem(PromoterBlock.Types.MOVE_8u_8s, "Byte -> Signed Byte");
      this.cmbType.AddItem(PromoterBlock.Types.MOVE_16s_16u, "Short -> Unsigned Short");
      this.cmbType.AddItem(PromoterBlock.Types.MOVE_16u_16s, "Unsigned Short -> Short");
      this.cmbType.AddItem(PromoterBlockSA.Types.PROMOTE_8u_16u, "Byte -> Unsigned Short");
      this.cmbType.AddItem(PromoterBlockSA.Types.PROMOTE_8s_16s, "Signed Byte -> Short");
      this.cmbType.AddItem(PromoterBlockSA.Types.PROMOTE_16s_8s, "Short -> Signed Byte");
      this.cmbType.AddItem(PromoterBlockSA.Types.PROMOTE_16u_8u, "Unsigned Short -> Byte");
      this.Text = App.Resources.GetString("STRING_CHANGETYPE");
    }
    Pin pin1 = this.m_block.GetPin("X");
    Pin pin2 = this.m_block.GetPin("Y");
    this.cmbType.Enabled = !pin1.Connected && !pin2.Connected;
    // Set after the list is filled so that the block's Type can match one of the items.
    this.cmbType.SelectedItem = this.m_block.Type;
  }

  protected override void Dispose(bool disposing)
  {
    if (disposing && this.components != null)
      this.components.Dispose();
    base.Dispose(disposing);
  }

  /// <summary>
  /// Every control property is read from resources keyed by control name. The repeated
  /// SetChildIndex calls to 0 at the end leave the last control named, label4, at index 0.
  /// </summary>
  private void InitializeComponent()
  {
    ResourceManager resourceManager = new ResourceManager(typeof (UIPromoter));
    this.label4 = new Label();
    this.cmbType = new SelectBox();
    this.SuspendLayout();
    this.txtName.Name = "txtName";
    this.help.SetShowHelp((Control) this.txtName, (bool) resourceManager.GetObject("txtName.ShowHelp"));
    this.txtRemark.Name = "txtRemark";
    this.help.SetShowHelp((Control) this.txtRemark, (bool) resourceManager.GetObject("txtRemark.ShowHelp"));
    this.btnOK.Name = "btnOK";
    this.help.SetShowHelp((Control) this.btnOK, (bool) resourceManager.GetObject("btnOK.ShowHelp"));
    this.btnOK.TabIndex = (int) resourceManager.GetObject("btnOK.TabIndex");
    this.btnOK.Click += new EventHandler(this.btnOK_Click);
    this.btnCancel.Name = "btnCancel";
    this.help.SetShowHelp((Control) this.btnCancel, (bool) resourceManager.GetObject("btnCancel.ShowHelp"));
    this.btnCancel.TabIndex = (int) resourceManager.GetObject("btnCancel.TabIndex");
    this.chkShowRemark.Name = "chkShowRemark";
    this.help.SetShowHelp((Control) this.chkShowRemark, (bool) resourceManager.GetObject("chkShowRemark.ShowHelp"));
    this.btnSetpoints.Name = "btnSetpoints";
    this.help.SetShowHelp((Control) this.btnSetpoints, (bool) resourceManager.GetObject("btnSetpoints.ShowHelp"));
    this.label4.AccessibleDescription = resourceManager.GetString("label4.AccessibleDescription");
    this.label4.AccessibleName = resourceManager.GetString("label4.AccessibleName");
    this.label4.Anchor = (AnchorStyles) resourceManager.GetObject("label4.Anchor");
    this.label4.AutoSize = (bool) resourceManager.GetObject("label4.AutoSize");
    this.label4.Dock = (DockStyle) resourceManager.GetObject("label4.Dock");
    this.label4.Enabled = (bool) resourceManager.GetObject("label4.Enabled");
    this.label4.Font = (Font) resourceManager.GetObject("label4.Font");
    this.help.SetHelpKeyword((Control) this.label4, resourceManager.GetString("label4.HelpKeyword"));
    this.help.SetHelpNavigator((Control) this.label4, (HelpNavigator) resourceManager.GetObject("label4.HelpNavigator"));
    this.help.SetHelpString((Control) this.label4, resourceManager.GetString("label4.HelpString"));
    this.label4.Image = (Image) resourceManager.GetObject("label4.Image");
    this.label4.ImageAlign = (ContentAlignment) resourceManager.GetObject("label4.ImageAlign");
    this.label4.ImageIndex = (int) resourceManager.GetObject("label4.ImageIndex");
    this.label4.ImeMode = (ImeMode) resourceManager.GetObject("label4.ImeMode");
    this.label4.Location = (Point) resourceManager.GetObject("label4.Location");
    this.label4.Name = "label4";
    this.label4.RightToLeft = (RightToLeft) resourceManager.GetObject("label4.RightToLeft");
    this.help.SetShowHelp((Control) this.label4, (bool) resourceManager.GetObject("label4.ShowHelp"));
    this.label4.Size = (Size) resourceManager.GetObject("label4.Size");
    this.label4.TabIndex = (int) resourceManager.GetObject("label4.TabIndex");
    this.label4.Text = resourceManager.GetString("label4.Text");
    this.label4.TextAlign = (ContentAlignment) resourceManager.GetObject("label4.TextAlign");
    this.tlt.SetToolTip((Control) this.label4, resourceManager.GetString("label4.ToolTip"));
    this.label4.Visible = (bool) resourceManager.GetObject("label4.Visible");
    this.cmbType.AccessibleDescription = resourceManager.GetString("cmbType.AccessibleDescription");
    this.cmbType.AccessibleName = resourceManager.GetString("cmbType.AccessibleName");
    this.cmbType.Anchor = (AnchorStyles) resourceManager.GetObject("cmbType.Anchor");
    this.cmbType.AutoScroll = (bool) resourceManager.GetObject("cmbType.AutoScroll");
    this.cmbType.AutoScrollMargin = (Size) resourceManager.GetObject("cmbType.AutoScrollMargin");
    this.cmbType.AutoScrollMinSize = (Size) resourceManager.GetObject("cmbType.AutoScrollMinSize");
    this.cmbType.BackBorderColor = Color.Black;
    this.cmbType.BackColor = SystemColors.Window;
    this.cmbType.BackEndColor = Color.White;
    this.cmbType.BackgroundImage = (Image) resourceManager.GetObject("cmbType.BackgroundImage");
    this.cmbType.BackStartColor = Color.CornflowerBlue;
    this.cmbType.BorderColor = SystemColors.AppWorkspace;
    this.cmbType.ButtonBorderColor = SystemColors.AppWorkspace;
    this.cmbType.ButtonEndColor = Color.LightBlue;
    this.cmbType.ButtonStartColor = Color.Navy;
    this.cmbType.Dock = (DockStyle) resourceManager.GetObject("cmbType.Dock");
    this.cmbType.DrawBorder = true;
    this.cmbType.Enabled = (bool) resourceManager.GetObject("cmbType.Enabled");
    this.cmbType.Font = (Font) resourceManager.GetObject("cmbType.Font");
    this.cmbType.ForeColor = SystemColors.WindowText;
    this.help.SetHelpKeyword((Control) this.cmbType, resourceManager.GetString("cmbType.HelpKeyword"));
    this.help.SetHelpNavigator((Control) this.cmbType, (HelpNavigator) resourceManager.GetObject("cmbType.HelpNavigator"));
    this.help.SetHelpString((Control) this.cmbType, resourceManager.GetString("cmbType.HelpString"));
    this.cmbType.ImeMode = (ImeMode) resourceManager.GetObject("cmbType.ImeMode");
    this.cmbType.Location = (Point) resourceManager.GetObject("cmbType.Location");
    this.cmbType.MaxItems = 8;
    this.cmbType.Name = "cmbType";
    this.cmbType.Radius = 0;
    this.cmbType.RightToLeft = (RightToLeft) resourceManager.GetObject("cmbType.RightToLeft");
    this.cmbType.SelectedIndex = -1;
    this.cmbType.SelectedItem = (object) null;
    this.help.SetShowHelp((Control) this.cmbType, (bool) resourceManager.GetObject("cmbType.ShowHelp"));
    this.cmbType.Size = (Size) resourceManager.GetObject("cmbType.Size");
    this.cmbType.TabIndex = (int) resourceManager.GetObject("cmbType.TabIndex");
    this.tlt.SetToolTip((Control) this.cmbType, resourceManager.GetString("cmbType.ToolTip"));
    this.cmbType.Visible = (bool) resourceManager.GetObject("cmbType.Visible");
    this.AccessibleDescription = resourceManager.GetString("$this.AccessibleDescription");
    this.AccessibleName = resourceManager.GetString("$this.AccessibleName");
    this.AutoScaleBaseSize = (Size) resourceManager.GetObject("$this.AutoScaleBaseSize");
    this.AutoScroll = (bool) resourceManager.GetObject("$this.AutoScroll");
    this.AutoScrollMargin = (Size) resourceManager.GetObject("$this.AutoScrollMargin");
    this.AutoScrollMinSize = (Size) resourceManager.GetObject("$this.AutoScrollMinSize");
    this.BackgroundImage = (Image) resourceManager.GetObject("$this.BackgroundImage");
    this.ClientSize = (Size) resourceManager.GetObject("$this.ClientSize");
    this.Controls.Add((Control) this.label4);
    this.Controls.Add((Control) this.cmbType);
    this.Enabled = (bool) resourceManager.GetObject("$this.Enabled");
    this.Font = (Font) resourceManager.GetObject("$this.Font");
    this.help.SetHelpKeyword((Control) this, resourceManager.GetString("$this.HelpKeyword"));
    this.help.SetHelpNavigator((Control) this, (HelpNavigator) resourceManager.GetObject("$this.HelpNavigator"));
    this.help.SetHelpString((Control) this, resourceManager.GetString("$this.HelpString"));
    this.Icon = (Icon) resourceManager.GetObject("$this.Icon");
    this.ImeMode = (ImeMode) resourceManager.GetObject("$this.ImeMode");
    this.Location = (Point) resourceManager.GetObject("$this.Location");
    this.MaximumSize = (Size) resourceManager.GetObject("$this.MaximumSize");
    this.MinimumSize = (Size) resourceManager.GetObject("$this.MinimumSize");
    this.Name = nameof (UIPromoter);
    this.RightToLeft = (RightToLeft) resourceManager.GetObject("$this.RightToLeft");
    this.help.SetShowHelp((Control) this, (bool) resourceManager.GetObject("$this.ShowHelp"));
    this.StartPosition = (FormStartPosition) resourceManager.GetObject("$this.StartPosition");
    this.Text = resourceManager.GetString("$this.Text");
    this.tlt.SetToolTip((Control) this, resourceManager.GetString("$this.ToolTip"));
    this.Controls.SetChildIndex((Control) this.chkShowRemark, 0);
    this.Controls.SetChildIndex((Control) this.txtRemark, 0);
    this.Controls.SetChildIndex((Control) this.txtName, 0);
    this.Controls.SetChildIndex((Control) this.cmbType, 0);
    this.Controls.SetChildIndex((Control) this.label4, 0);
    this.ResumeLayout(false);
  }

  private void btnOK_Click(object sender, EventArgs e)
  {
    // Casts the current selection directly, so a selection must exist when OK is pressed.
    this.m_block.Type = (PromoterBlockSA.Types) this.cmbType.SelectedItem;
  }
}
