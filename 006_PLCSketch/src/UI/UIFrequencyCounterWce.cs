/*
 * Lets the user edit a frequency counter block's enable pin and setpoint. The constructor copies
 * the block's state into the checkbox and text box, btnOK_Click writes it back to the block, and a
 * paint handler draws an extra border around the enable checkbox.
 */
#region

using System;
using System.Drawing;
using System.Windows.Forms;
using RalroVio.Controls;

#endregion

namespace PLCSketch.UI
{
  public class UIFrequencyCounterWce : UICodeBlockBase
  {
    #region private memver

    private FrequencyCounterBlockWce m_block;
    private Label label2;
    private Label label3;
    protected ExTextBox txtTimeout;
    private Checker chk5;
    private System.ComponentModel.IContainer components;

    #endregion

    public UIFrequencyCounterWce()
    {
      InitializeComponent();
    }

    public UIFrequencyCounterWce(FrequencyCounterBlockWce block, FBDProgram program)
      : base(block, program)
    {
      InitializeComponent();

      m_block = block;
      chk5.Checked = !m_block.GetPin("E").Hide;
      // While pin E is connected the checkbox is disabled, so a wired pin cannot be hidden from
      // this dialog.
      chk5.Enabled = !m_block.GetPin("E").Connected;


      // Nine characters keep any nine-digit entry below the UInt32 limit of 4294967295 used when
      // OK is clicked.
      txtTimeout.MaxLength = 9;
      // This runs after InitializeComponent and replaces the NONE filter set there.
      txtTimeout.Filter = ExTextBox.Filters.HZ;
      txtTimeout.Value = m_block.Setpoint;

      // Place one more border around the outter controls
      Paint += new PaintEventHandler(UIFrequencyCounterWce_Paint);
    }

    #region Control Overrides
    /// <summary>
    /// Clean up any resources being used.
    /// </summary>
    protected override void Dispose(bool disposing)
    {
      if (disposing && (components != null))
      {
        components.Dispose();
      }
      base.Dispose(disposing);
    }
    #endregion

    #region Windows Form Designer generated code
    /// <summary>
    /// Required method for Designer support - do not modify
    /// the contents of this method with the code editor.
    /// </summary>
    private void InitializeComponent()
    {
      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIFrequencyCounterWce));
      this.label2 = new System.Windows.Forms.Label();
      this.label3 = new System.Windows.Forms.Label();
      this.txtTimeout = new RalroVio.Controls.ExTextBox();
      this.chk5 = new RalroVio.Controls.Checker();
      this.SuspendLayout();
      // 
      // txtName
      // 
      this.help.SetShowHelp(this.txtName, ((bool)(resources.GetObject("txtName.ShowHelp"))));
      // 
      // txtRemark
      // 
      this.help.SetShowHelp(this.txtRemark, ((bool)(resources.GetObject("txtRemark.ShowHelp"))));
      // 
      // btnOK
      // 
      resources.ApplyResources(this.btnOK, "btnOK");
      this.help.SetShowHelp(this.btnOK, ((bool)(resources.GetObject("btnOK.ShowHelp"))));
      this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
      // 
      // btnCancel
      // 
      resources.ApplyResources(this.btnCancel, "btnCancel");
      this.help.SetShowHelp(this.btnCancel, ((bool)(resources.GetObject("btnCancel.ShowHelp"))));
      // 
      // chkShowRemark
      // 
      this.help.SetShowHelp(this.chkShowRemark, ((bool)(resources.GetObject("chkShowRemark.ShowHelp"))));
      // 
      // btnSetpoints
      // 
      this.help.SetShowHelp(this.btnSetpoints, ((bool)(resources.GetObject("btnSetpoints.ShowHelp"))));
      // 
      // label2
      // 
      resources.ApplyResources(this.label2, "label2");
      this.label2.Name = "label2";
      this.help.SetShowHelp(this.label2, ((bool)(resources.GetObject("label2.ShowHelp"))));
      // 
      // label3
      // 
      resources.ApplyResources(this.label3, "label3");
      this.label3.Name = "label3";
      this.help.SetShowHelp(this.label3, ((bool)(resources.GetObject("label3.ShowHelp"))));
      // 
      // txtTimeout
      // 
      this.txtTimeout.AcceptsTab = true;
      this.txtTimeout.BackColor = System.Drawing.SystemColors.Window;
      this.txtTimeout.BorderColor = System.Drawing.SystemColors.AppWorkspace;
      this.txtTimeout.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
      this.txtTimeout.Filter = RalroVio.Controls.ExTextBox.Filters.NONE;
      this.txtTimeout.ForeColor = System.Drawing.SystemColors.WindowText;
      resources.ApplyResources(this.txtTimeout, "txtTimeout");
      this.txtTimeout.Name = "txtTimeout";
      this.help.SetShowHelp(this.txtTimeout, ((bool)(resources.GetObject("txtTimeout.ShowHelp"))));
      this.txtTimeout.Value = "";
      // 
      // chk5
      // 
      this.chk5.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
      this.chk5.Caption = "Utilizza Enable";
      this.chk5.Checked = false;
      this.chk5.CheckerColor = System.Drawing.SystemColors.WindowText;
      this.chk5.ForeColor = System.Drawing.SystemColors.WindowText;
      resources.ApplyResources(this.chk5, "chk5");
      this.chk5.Name = "chk5";
      this.help.SetShowHelp(this.chk5, ((bool)(resources.GetObject("chk5.ShowHelp"))));
      this.chk5.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
      // 
      // UIFrequencyCounterWce
      // 
      resources.ApplyResources(this, "$this");
      this.Controls.Add(this.chk5);
      this.Controls.Add(this.txtTimeout);
      this.Controls.Add(this.label3);
      this.Controls.Add(this.label2);
      this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
      this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
      this.help.SetHelpString(this, resources.GetString("$this.HelpString"));
      this.Name = "UIFrequencyCounterWce";
      this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
      this.Controls.SetChildIndex(this.chkShowRemark, 0);
      this.Controls.SetChildIndex(this.txtRemark, 0);
      this.Controls.SetChildIndex(this.txtName, 0);
      this.Controls.SetChildIndex(this.label2, 0);
      this.Controls.SetChildIndex(this.label3, 0);
      this.Controls.SetChildIndex(this.txtTimeout, 0);
      this.Controls.SetChildIndex(this.chk5, 0);
      this.ResumeLayout(false);
      this.PerformLayout();

    }
    #endregion

    #region private handlers
    private void UIFrequencyCounterWce_Paint(object sender, PaintEventArgs e)
    {
      // The box spans txtName's width and runs from 5 pixels above chk5 to 4 pixels below its
      // bottom.
      Rectangle rc = new Rectangle(
        txtName.Left,
        chk5.Top - 5,
        txtName.Width,
        chk5.Bottom - chk5.Top + 9);
      using (Pen pen = new Pen(txtName.BorderColor))
      {
        e.Graphics.DrawRectangle(pen, rc);
      }
    }

    private void btnOK_Click(object sender, EventArgs e)
    {
      // Mirrors the constructor: a checked box shows the pin.
      m_block.GetPin("E").Hide = ! chk5.Checked;
      m_block.Setpoint = Convert.ToUInt32(txtTimeout.Value);
    }
    #endregion
  }
}
