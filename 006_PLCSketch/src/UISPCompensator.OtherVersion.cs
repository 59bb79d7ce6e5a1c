/*
 * Edits the seven X/Y point pairs of a CompensatorBlock in units picked per axis. The constructor
 * fills the two unit combos, either with one item per distinct range in App.EUs for a digital pin
 * or with two unit objects it builds, then attaches cmbEU_SelectIndexChanged to both combos and
 * calls it once. That handler resolves m_euX and m_euY from the selections and calls FillData,
 * which turns each raw block value into text through the unit's FormulaY. btnOK_Click goes the
 * other way: SetMe parses a field, FormulaYInv turns it into a raw value, and the value is checked
 * against the pin's 16-bit range, then written.
 */
using System;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using RalroVio.Controls;
using LorleLor.Math;

namespace PLCSketch {
  /// <summary>
  /// Summary description for Compensator.
  /// </summary>
  public class UISPCompensator : System.Windows.Forms.Form {
    /// <summary>
    /// Block being edited. btnOK_Click writes the two unit ranges and the fourteen raw point values
    /// straight into it, with no copy kept.
    /// </summary>
    protected CompensatorBlock m_block;
    /// <summary>
    /// Unit for the X fields. The constructor picks one, but cmbEU_SelectIndexChanged clears it and
    /// sets it again from the combo, both at the end of construction and on every selection change.
    /// </summary>
    protected EU m_euX;
    /// <summary>
    /// Unit for the Y fields, set the same way as m_euX from cmbEUY.
    /// </summary>
    protected EU m_euY;
    /// <summary>
    /// Built in the constructor only when a pin is not digital. It stays null when both pins are
    /// digital, and the handlers only read it on a non-digital branch.
    /// </summary>
    protected EU m_euPercentual;
    /// <summary>
    /// Pass-through unit: FormulaY and FormulaYInv are both "Me", so the shown number is the raw
    /// value. It is built under the same condition as m_euPercentual.
    /// </summary>
    protected EU m_euNumber;
    protected System.Windows.Forms.ToolTip tlt;
    private RalroVio.Controls.TitleBar panBottom;
    protected RalroVio.Controls.exButton btnOK;
    protected RalroVio.Controls.exButton btnCancel;
    private System.Windows.Forms.Label label2;
    /// <summary>
    /// Public, and given the block's Help3 keyword for the whole form by the block constructor.
    /// </summary>
    public System.Windows.Forms.HelpProvider help;
    protected RalroVio.Controls.ExTextBox txtXp1;
    private RalroVio.Controls.SelectBox cmbEUX;
    protected RalroVio.Controls.ExTextBox txtYp1;
    private RalroVio.Controls.SelectBox cmbEUY;
    private System.Windows.Forms.Label label1;
    protected RalroVio.Controls.ExTextBox txtYp2;
    protected RalroVio.Controls.ExTextBox txtXp2;
    protected RalroVio.Controls.ExTextBox txtYp3;
    protected RalroVio.Controls.ExTextBox txtXp3;
    protected RalroVio.Controls.ExTextBox txtYp4;
    protected RalroVio.Controls.ExTextBox txtXp4;
    protected RalroVio.Controls.ExTextBox txtYp5;
    protected RalroVio.Controls.ExTextBox txtXp5;
    private System.Windows.Forms.Label lblXp1;
    private System.Windows.Forms.Label lblYp1;
    private System.Windows.Forms.Label lblYp2;
    private System.Windows.Forms.Label lblXp2;
    private System.Windows.Forms.Label lblYp3;
    private System.Windows.Forms.Label lblXp3;
    private System.Windows.Forms.Label lblYp4;
    private System.Windows.Forms.Label lblXp4;
    private System.Windows.Forms.Label lblYp5;
    private System.Windows.Forms.Label lblXp5;
    protected RalroVio.Controls.ExTextBox txtYp7;
    protected RalroVio.Controls.ExTextBox txtXp7;
    protected RalroVio.Controls.ExTextBox txtYp6;
    protected RalroVio.Controls.ExTextBox txtXp6;
    private System.Windows.Forms.Label lblYp7;
    private System.Windows.Forms.Label lblXp7;
    private System.Windows.Forms.Label lblYp6;
    private System.Windows.Forms.Label lblXp6;
    /// <summary>
    /// Container that owns the tooltip, which InitializeComponent creates with it; Dispose releases
    /// it.
    /// </summary>
    private System.ComponentModel.IContainer components;

    /// <summary>
    /// Builds only the controls. m_block stays null and no combo handler is attached, so FillData
    /// never runs for this instance.
    /// </summary>
    public UISPCompensator() {
      //
      // Required for Windows Form Designer support
      //
      InitializeComponent();
    }

    /// <summary>
    /// Order matters: the combos are filled and their selection set before the change handler is
    /// attached, so any event raised by those setters never reaches cmbEU_SelectIndexChanged. The
    /// handler then runs once, at the end, with both combos ready.
    /// </summary>
    public UISPCompensator(CompensatorBlock block) {
      //
      // Required for Windows Form Designer support
      //
      InitializeComponent();
      m_block = block;
      // Help3 of the block becomes the help keyword for the whole dialog.
      help.SetHelpKeyword(this, block.Help3);
      // Per-axis sets of ranges already added, keyed by EU.Ranges, so a range appears once in a
      // combo even when several EUs in App.EUs share it.
      ListDictionary hashX = new ListDictionary();
      ListDictionary hashY = new ListDictionary();
      // Clear drops any items before the lists are rebuilt from scratch.
      cmbEUX.Clear();
      cmbEUY.Clear();
      // A digital X pin offers every range found in App.EUs; any other pin type gets only the two
      // units built in the else branch.
      if (m_block.GetPin("X").Type == Pin.Types.DIGITAL)	{
        foreach (EU eu in App.EUs)	{
          // Not guarded by a null check, so when several EUs share the block's range the last one
          // wins here, while the handler later takes the first one.
          if (eu.Range == (EU.Ranges) m_block.EURangeX) m_euX = eu;
          if (!hashX.Contains(eu.Range))	{
            // The item value is the range, not the EU, so a selection maps back to an EU only by
            // searching App.EUs for that range.
            cmbEUX.AddItem(eu.Range, eu.GetRangeDescription());
            hashX.Add(eu.Range, eu);
          }
        }
        // An exception from the setter is swallowed and X falls back to the first EU in App.EUs.
        // That fallback lasts only until the handler call at the end of the constructor resets
        // m_euX from the combo.
        try	{
          cmbEUX.SelectedItem = (EU.Ranges)m_block.EURangeX;
        }
        catch	{
          m_euX = (EU) App.EUs[0];
        }
      } else {

        // FormulaY and FormulaYInv both return Me unchanged, so raw 1234 is shown as 1234.00
        // through FormatY "{0:0.00}".
        m_euNumber = new EU();
        m_euNumber.Range = EU.Ranges.VNUMBER;
        m_euNumber.ID = 10002;
        m_euNumber.FormulaY = "Me";
        m_euNumber.FormulaYInv = "Me";
        m_euNumber.Name = "";
        m_euNumber.UnitY = "";
        m_euNumber.FormatY = "{0:0.00}";
        m_euNumber.UnitX = "V";
        m_euNumber.FormatX = "{0:0.000}";
        m_euNumber.MinXValue = 0;
        m_euNumber.MaxXValue = 10;
        // Added first, so the number unit is the first of the two items in the X combo.
        cmbEUX.AddItem(m_euNumber.Range, m_euNumber.GetRangeDescription());
        if (m_euNumber.Range == (EU.Ranges) m_block.EURangeX) m_euX = m_euNumber;

        // Percentage view of the raw value: FormulaY divides by 655.35, so raw 65535 shows as
        // 100.00 and raw 32768 as 50.00. FormulaYInv multiplies back, so 50 becomes 32767.5.
        m_euPercentual = new EU();
        m_euPercentual.Range = EU.Ranges.VPERCENTUAL;
        m_euPercentual.ID = 10003;
        m_euPercentual.FormulaY = "Me/655.35";
        m_euPercentual.FormulaYInv = "Me*655.35";
        m_euPercentual.Name = "";
        m_euPercentual.UnitX = "V";
        m_euPercentual.UnitY = "%";
        m_euPercentual.FormatX = "{0:0.000}";
        m_euPercentual.FormatY = "{0:0.00}";
        m_euPercentual.MinXValue = 0;
        m_euPercentual.MaxXValue = 10;
        cmbEUX.AddItem(m_euPercentual.Range, m_euPercentual.GetRangeDescription());
				
        // The catch sets m_euY as well, before the Y branch has run; the Y branch and then the
        // handler assign it again.
        try	{
          cmbEUX.SelectedItem = (EU.Ranges)m_block.EURangeX;
        }
        catch	{
          m_euX = m_euNumber;
          m_euY = m_euNumber;
        }

        // Re-reads the combo so m_euX matches whatever the setter actually selected, including
        // when the setter threw.
        if ((EU.Ranges) cmbEUX.SelectedItem == EU.Ranges.VPERCENTUAL) m_euX = m_euPercentual;
        if ((EU.Ranges) cmbEUX.SelectedItem == EU.Ranges.VNUMBER) m_euX = m_euNumber;
      }

      // The Y side repeats the X logic with its own combo and its own set of added ranges.
      if (m_block.GetPin("Y").Type == Pin.Types.DIGITAL)	{
        foreach (EU eu in App.EUs)	{
          // Last match wins here too, the same as for X.
          if (eu.Range == (EU.Ranges) m_block.EURangeY) m_euY = eu;
          if (!hashY.Contains(eu.Range))	{
            cmbEUY.AddItem(eu.Range, eu.GetRangeDescription());
            hashY.Add(eu.Range, eu);
          }
        }
        try	{
          cmbEUY.SelectedItem = (EU.Ranges)m_block.EURangeY;
        }
        catch	{
          m_euY = (EU) App.EUs[0];
        }
      } else {
        // Creates new number and percent objects even when the X branch already made them, so both
        // fields now refer to these. The handler call at the end re-resolves m_euX against the new
        // objects.
        m_euNumber = new EU();
        m_euNumber.Range = EU.Ranges.VNUMBER;
        m_euNumber.ID = 10002;
        m_euNumber.FormulaY = "Me";
        m_euNumber.FormulaYInv = "Me";
        m_euNumber.Name = "";
        m_euNumber.UnitY = "";
        m_euNumber.FormatY = "{0:0.00}";
        m_euNumber.MinXValue = 0;
        m_euNumber.MaxXValue = 10;
        cmbEUY.AddItem(m_euNumber.Range, m_euNumber.GetRangeDescription());
        // Compared with the block's Y range, cast from the block's type to EU.Ranges.
        if (m_euNumber.Range == (EU.Ranges) m_block.EURangeY) m_euY = m_euNumber;
        m_euPercentual = new EU();
        m_euPercentual.Range = EU.Ranges.VPERCENTUAL;
        m_euPercentual.ID = 10003;
        m_euPercentual.FormulaY = "Me/655.35";
        m_euPercentual.FormulaYInv = "Me*655.35";
        m_euPercentual.Name = "";
        m_euPercentual.UnitY = "%";
        m_euPercentual.FormatY = "{0:0.00}";
        cmbEUY.AddItem(m_euPercentual.Range, m_euPercentual.GetRangeDescription());

        // A failed selection leaves the Y unit as the number unit until the handler runs.
        try	{
          cmbEUY.SelectedItem = (EU.Ranges)m_block.EURangeY;
        }
        catch	{
          m_euY = m_euNumber;
        }

        // Re-reads cmbEUY after the setter for the same reason as on the X side.
        if ((EU.Ranges) cmbEUY.SelectedItem == EU.Ranges.VPERCENTUAL) m_euY = m_euPercentual;
        if ((EU.Ranges) cmbEUY.SelectedItem == EU.Ranges.VNUMBER) m_euY = m_euNumber;
      }
			
      // Both range sets are locals and are not used after this point.
      hashX.Clear();
      // One handler serves both combos, so a change on either axis resolves both units again and
      // refreshes all fourteen fields.
      cmbEUX.SelectIndexChanged += new SelectBox.SelectIndexChangedDelegate(cmbEU_SelectIndexChanged);
      cmbEUY.SelectIndexChanged += new SelectBox.SelectIndexChangedDelegate(cmbEU_SelectIndexChanged);
      // Called directly with null sender and args; the handler reads neither. This first call
      // fills the fields and labels from the block.
      cmbEU_SelectIndexChanged(null, null);
    }

    /// <summary>
    /// components holds only the tooltip; the child controls are disposed by base.Dispose through
    /// the form's Controls collection.
    /// </summary>
    protected override void Dispose(bool disposing) {
      if (disposing && components != null) {
        components.Dispose();
      }
      base.Dispose(disposing);
    }

    /// <summary>
    /// Designer layout. Each text box starts with Filter Nothing and an empty Value; FillData sets
    /// the filters once the pin types are known. The Click handlers of btnOK and btnCancel are
    /// attached here, before any block is assigned.
    /// </summary>
    private void InitializeComponent() {
      this.components = new System.ComponentModel.Container();
      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UISPCompensator));
      this.txtXp1 = new RalroVio.Controls.ExTextBox();
      this.lblXp1 = new System.Windows.Forms.Label();
      this.tlt = new System.Windows.Forms.ToolTip(this.components);
      this.panBottom = new RalroVio.Controls.TitleBar();
      this.btnOK = new RalroVio.Controls.exButton();
      this.btnCancel = new RalroVio.Controls.exButton();
      this.label2 = new System.Windows.Forms.Label();
      this.cmbEUX = new RalroVio.Controls.SelectBox();
      this.txtYp1 = new RalroVio.Controls.ExTextBox();
      this.lblYp1 = new System.Windows.Forms.Label();
      this.cmbEUY = new RalroVio.Controls.SelectBox();
      this.label1 = new System.Windows.Forms.Label();
      this.txtYp2 = new RalroVio.Controls.ExTextBox();
      this.txtXp2 = new RalroVio.Controls.ExTextBox();
      this.lblYp2 = new System.Windows.Forms.Label();
      this.lblXp2 = new System.Windows.Forms.Label();
      this.txtYp3 = new RalroVio.Controls.ExTextBox();
      this.txtXp3 = new RalroVio.Controls.ExTextBox();
      this.lblYp3 = new System.Windows.Forms.Label();
      this.lblXp3 = new System.Windows.Forms.Label();
      this.txtYp4 = new RalroVio.Controls.ExTextBox();
      this.txtXp4 = new RalroVio.Controls.ExTextBox();
      this.lblYp4 = new System.Windows.Forms.Label();
      this.lblXp4 = new System.Windows.Forms.Label();
      this.txtYp5 = new RalroVio.Controls.ExTextBox();
      this.txtXp5 = new RalroVio.Controls.ExTextBox();
      this.lblYp5 = new System.Windows.Forms.Label();
      this.lblXp5 = new System.Windows.Forms.Label();
      this.help = new System.Windows.Forms.HelpProvider();
      this.txtYp7 = new RalroVio.Controls.ExTextBox();
      this.txtXp7 = new RalroVio.Controls.ExTextBox();
      this.txtYp6 = new RalroVio.Controls.ExTextBox();
      this.txtXp6 = new RalroVio.Controls.ExTextBox();
      this.lblYp7 = new System.Windows.Forms.Label();
      this.lblXp7 = new System.Windows.Forms.Label();
      this.lblYp6 = new System.Windows.Forms.Label();
      this.lblXp6 = new System.Windows.Forms.Label();
      this.panBottom.SuspendLayout();
      this.SuspendLayout();
      // 
      // txtXp1
      // 
      this.txtXp1.AcceptsTab = true;
      resources.ApplyResources(this.txtXp1, "txtXp1");
      this.txtXp1.BackColor = System.Drawing.SystemColors.Window;
      this.txtXp1.BorderColor = System.Drawing.SystemColors.AppWorkspace;
      this.txtXp1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
      this.txtXp1.Filter = RalroVio.Controls.ExTextBox.Filters.Nothing;
      this.txtXp1.ForeColor = System.Drawing.SystemColors.WindowText;
      this.help.SetHelpKeyword(this.txtXp1, resources.GetString("txtXp1.HelpKeyword"));
      this.help.SetHelpNavigator(this.txtXp1, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("txtXp1.HelpNavigator"))));
      this.help.SetHelpString(this.txtXp1, resources.GetString("txtXp1.HelpString"));
      this.txtXp1.Value = "";
      // 
      // lblXp1
      // 
      resources.ApplyResources(this.lblXp1, "lblXp1");
      this.help.SetHelpKeyword(this.lblXp1, resources.GetString("lblXp1.HelpKeyword"));
      this.help.SetHelpNavigator(this.lblXp1, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("lblXp1.HelpNavigator"))));
      this.help.SetHelpString(this.lblXp1, resources.GetString("lblXp1.HelpString"));
      this.lblXp1.Name = "lblXp1";
      // 
      // tlt
      // 
      this.tlt.AutomaticDelay = 200;
      this.tlt.AutoPopDelay = 3000;
      this.tlt.InitialDelay = 200;
      this.tlt.ReshowDelay = 40;
      // 
      // panBottom
      // 
      resources.ApplyResources(this.panBottom, "panBottom");
      this.panBottom.Border = true;
      this.panBottom.BorderColor = System.Drawing.SystemColors.ControlDarkDark;
      this.panBottom.Controls.Add(this.btnOK);
      this.panBottom.Controls.Add(this.btnCancel);
      this.panBottom.EndColor = System.Drawing.SystemColors.ControlLightLight;
      this.panBottom.ForeColor = System.Drawing.Color.White;
      this.help.SetHelpKeyword(this.panBottom, resources.GetString("panBottom.HelpKeyword"));
      this.help.SetHelpNavigator(this.panBottom, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("panBottom.HelpNavigator"))));
      this.help.SetHelpString(this.panBottom, resources.GetString("panBottom.HelpString"));
      this.panBottom.HTextAlign = System.Windows.Forms.HorizontalAlignment.Left;
      this.panBottom.Name = "panBottom";
      this.panBottom.StartColor = System.Drawing.SystemColors.ActiveBorder;
      this.panBottom.Title = null;
      this.panBottom.VTextAlign = RalroVio.Controls.VerticalAlignment.Center;
      // 
      // btnOK
      // 
      this.btnOK.BackColor = System.Drawing.SystemColors.Control;
      this.btnOK.ButtonBorderColor = System.Drawing.Color.Black;
      this.btnOK.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
      this.btnOK.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
      this.btnOK.Caption = "OK";
      this.btnOK.Cursor = System.Windows.Forms.Cursors.Hand;
      this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
      resources.ApplyResources(this.btnOK, "btnOK");
      this.btnOK.ForeColor = System.Drawing.Color.White;
      this.help.SetHelpKeyword(this.btnOK, resources.GetString("btnOK.HelpKeyword"));
      this.help.SetHelpNavigator(this.btnOK, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("btnOK.HelpNavigator"))));
      this.help.SetHelpString(this.btnOK, resources.GetString("btnOK.HelpString"));
      this.btnOK.Image = ((System.Drawing.Image)(resources.GetObject("btnOK.Image")));
      this.btnOK.Name = "btnOK";
      this.btnOK.Radius = 9;
      this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
      this.btnOK.TrasparentColor = System.Drawing.Color.Purple;
      // 
      // btnCancel
      // 
      this.btnCancel.BackColor = System.Drawing.SystemColors.Control;
      this.btnCancel.ButtonBorderColor = System.Drawing.Color.Black;
      this.btnCancel.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
      this.btnCancel.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
      this.btnCancel.Caption = "Annulla";
      this.btnCancel.Cursor = System.Windows.Forms.Cursors.Hand;
      this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
      resources.ApplyResources(this.btnCancel, "btnCancel");
      this.btnCancel.ForeColor = System.Drawing.Color.White;
      this.help.SetHelpKeyword(this.btnCancel, resources.GetString("btnCancel.HelpKeyword"));
      this.help.SetHelpNavigator(this.btnCancel, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("btnCancel.HelpNavigator"))));
      this.help.SetHelpString(this.btnCancel, resources.GetString("btnCancel.HelpString"));
      this.btnCancel.Image = ((System.Drawing.Image)(resources.GetObject("btnCancel.Image")));
      this.btnCancel.Name = "btnCancel";
      this.btnCancel.Radius = 8;
      this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
      this.btnCancel.TrasparentColor = System.Drawing.Color.Purple;
      // 
      // label2
      // 
      resources.ApplyResources(this.label2, "label2");
      this.help.SetHelpKeyword(this.label2, resources.GetString("label2.HelpKeyword"));
      this.help.SetHelpNavigator(this.label2, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("label2.HelpNavigator"))));
      this.help.SetHelpString(this.label2, resources.GetString("label2.HelpString"));
      this.label2.Name = "label2";
      // 
      // cmbEUX
      // 
      this.cmbEUX.BackBorderColor = System.Drawing.Color.Black;
      this.cmbEUX.BackColor = System.Drawing.SystemColors.Window;
      this.cmbEUX.BackEndColor = System.Drawing.Color.White;
      this.cmbEUX.BackStartColor = System.Drawing.Color.CornflowerBlue;
      this.cmbEUX.BorderColor = System.Drawing.SystemColors.AppWorkspace;
      this.cmbEUX.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
      this.cmbEUX.ButtonEndColor = System.Drawing.Color.LightBlue;
      this.cmbEUX.ButtonStartColor = System.Drawing.Color.Navy;
      this.cmbEUX.DrawBorder = true;
      this.cmbEUX.ForeColor = System.Drawing.SystemColors.WindowText;
      this.cmbEUX.MaxItems = 8;
      this.cmbEUX.Radius = 0;
      this.cmbEUX.SelectedIndex = -1;
      this.cmbEUX.SelectedItem = null;
      resources.ApplyResources(this.cmbEUX, "cmbEUX");
      this.help.SetHelpKeyword(this.cmbEUX, resources.GetString("cmbEUX.HelpKeyword"));
      this.help.SetHelpNavigator(this.cmbEUX, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("cmbEUX.HelpNavigator"))));
      this.help.SetHelpString(this.cmbEUX, resources.GetString("cmbEUX.HelpString"));
      // 
      // txtYp1
      // 
      this.txtYp1.AcceptsTab = true;
      resources.ApplyResources(this.txtYp1, "txtYp1");
      this.txtYp1.BackColor = System.Drawing.SystemColors.Window;
      this.txtYp1.BorderColor = System.Drawing.SystemColors.AppWorkspace;
      this.txtYp1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
      this.txtYp1.Filter = RalroVio.Controls.ExTextBox.Filters.Nothing;
      this.txtYp1.ForeColor = System.Drawing.SystemColors.WindowText;
      this.help.SetHelpKeyword(this.txtYp1, resources.GetString("txtYp1.HelpKeyword"));
      this.help.SetHelpNavigator(this.txtYp1, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("txtYp1.HelpNavigator"))));
      this.help.SetHelpString(this.txtYp1, resources.GetString("txtYp1.HelpString"));
      this.txtYp1.Value = "";
      // 
      // lblYp1
      // 
      resources.ApplyResources(this.lblYp1, "lblYp1");
      this.help.SetHelpKeyword(this.lblYp1, resources.GetString("lblYp1.HelpKeyword"));
      this.help.SetHelpNavigator(this.lblYp1, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("lblYp1.HelpNavigator"))));
      this.help.SetHelpString(this.lblYp1, resources.GetString("lblYp1.HelpString"));
      this.lblYp1.Name = "lblYp1";
      // 
      // cmbEUY
      // 
      this.cmbEUY.BackBorderColor = System.Drawing.Color.Black;
      this.cmbEUY.BackColor = System.Drawing.SystemColors.Window;
      this.cmbEUY.BackEndColor = System.Drawing.Color.White;
      this.cmbEUY.BackStartColor = System.Drawing.Color.CornflowerBlue;
      this.cmbEUY.BorderColor = System.Drawing.SystemColors.AppWorkspace;
      this.cmbEUY.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
      this.cmbEUY.ButtonEndColor = System.Drawing.Color.LightBlue;
      this.cmbEUY.ButtonStartColor = System.Drawing.Color.Navy;
      this.cmbEUY.DrawBorder = true;
      this.cmbEUY.ForeColor = System.Drawing.SystemColors.WindowText;
      this.cmbEUY.MaxItems = 8;
      this.cmbEUY.Radius = 0;
      this.cmbEUY.SelectedIndex = -1;
      this.cmbEUY.SelectedItem = null;
      resources.ApplyResources(this.cmbEUY, "cmbEUY");
      this.help.SetHelpKeyword(this.cmbEUY, resources.GetString("cmbEUY.HelpKeyword"));
      this.help.SetHelpNavigator(this.cmbEUY, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("cmbEUY.HelpNavigator"))));
      this.help.SetHelpString(this.cmbEUY, resources.GetString("cmbEUY.HelpString"));
      // 
      // label1
      // 
      resources.ApplyResources(this.label1, "label1");
      this.help.SetHelpKeyword(this.label1, resources.GetString("label1.HelpKeyword"));
      this.help.SetHelpNavigator(this.label1, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("label1.HelpNavigator"))));
      this.help.SetHelpString(this.label1, resources.GetString("label1.HelpString"));
      this.label1.Name = "label1";
      // 
      // txtYp2
      // 
      this.txtYp2.AcceptsTab = true;
      resources.ApplyResources(this.txtYp2, "txtYp2");
      this.txtYp2.BackColor = System.Drawing.SystemColors.Window;
      this.txtYp2.BorderColor = System.Drawing.SystemColors.AppWorkspace;
      this.txtYp2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
      this.txtYp2.Filter = RalroVio.Controls.ExTextBox.Filters.Nothing;
      this.txtYp2.ForeColor = System.Drawing.SystemColors.WindowText;
      this.help.SetHelpKeyword(this.txtYp2, resources.GetString("txtYp2.HelpKeyword"));
      this.help.SetHelpNavigator(this.txtYp2, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("txtYp2.HelpNavigator"))));
      this.help.SetHelpString(this.txtYp2, resources.GetString("txtYp2.HelpString"));
      this.txtYp2.Value = "";
      // 
      // txtXp2
      // 
      this.txtXp2.AcceptsTab = true;
      resources.ApplyResources(this.txtXp2, "txtXp2");
      this.txtXp2.BackColor = System.Drawing.SystemColors.Window;
      this.txtXp2.BorderColor = System.Drawing.SystemColors.AppWorkspace;
      this.txtXp2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
      this.txtXp2.Filter = RalroVio.Controls.ExTextBox.Filters.Nothing;
      this.txtXp2.ForeColor = System.Drawing.SystemColors.WindowText;
      this.help.SetHelpKeyword(this.txtXp2, resources.GetString("txtXp2.HelpKeyword"));
      this.help.SetHelpNavigator(this.txtXp2, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("txtXp2.HelpNavigator"))));
      this.help.SetHelpString(this.txtXp2, resources.GetString("txtXp2.HelpString"));
      this.txtXp2.Value = "";
      // 
      // lblYp2
      // 
      resources.ApplyResources(this.lblYp2, "lblYp2");
      this.help.SetHelpKeyword(this.lblYp2, resources.GetString("lblYp2.HelpKeyword"));
      this.help.SetHelpNavigator(this.lblYp2, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("lblYp2.HelpNavigator"))));
      this.help.SetHelpString(this.lblYp2, resources.GetString("lblYp2.HelpString"));
      this.lblYp2.Name = "lblYp2";
      // 
      // lblXp2
      // 
      resources.ApplyResources(this.lblXp2, "lblXp2");
      this.help.SetHelpKeyword(this.lblXp2, resources.GetString("lblXp2.HelpKeyword"));
      this.help.SetHelpNavigator(this.lblXp2, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("lblXp2.HelpNavigator"))));
      this.help.SetHelpString(this.lblXp2, resources.GetString("lblXp2.HelpString"));
      this.lblXp2.Name = "lblXp2";
      // 
      // txtYp3
      // 
      this.txtYp3.AcceptsTab = true;
      resources.ApplyResources(this.txtYp3, "txtYp3");
      this.txtYp3.BackColor = System.Drawing.SystemColors.Window;
      this.txtYp3.BorderColor = System.Drawing.SystemColors.AppWorkspace;
      this.txtYp3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
      this.txtYp3.Filter = RalroVio.Controls.ExTextBox.Filters.Nothing;
      this.txtYp3.ForeColor = System.Drawing.SystemColors.WindowText;
      this.help.SetHelpKeyword(this.txtYp3, resources.GetString("txtYp3.HelpKeyword"));
      this.help.SetHelpNavigator(this.txtYp3, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("txtYp3.HelpNavigator"))));
      this.help.SetHelpString(this.txtYp3, resources.GetString("txtYp3.HelpString"));
      this.txtYp3.Value = "";
      // 
      // txtXp3
      // 
      this.txtXp3.AcceptsTab = true;
      resources.ApplyResources(this.txtXp3, "txtXp3");
      this.txtXp3.BackColor = System.Drawing.SystemColors.Window;
      this.txtXp3.BorderColor = System.Drawing.SystemColors.AppWorkspace;
      this.txtXp3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
      this.txtXp3.Filter = RalroVio.Controls.ExTextBox.Filters.Nothing;
      this.txtXp3.ForeColor = System.Drawing.SystemColors.WindowText;
      this.help.SetHelpKeyword(this.txtXp3, resources.GetString("txtXp3.HelpKeyword"));
      this.help.SetHelpNavigator(this.txtXp3, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("txtXp3.HelpNavigator"))));
      this.help.SetHelpString(this.txtXp3, resources.GetString("txtXp3.HelpString"));
      this.txtXp3.Value = "";
      // 
      // lblYp3
      // 
      resources.ApplyResources(this.lblYp3, "lblYp3");
      this.help.SetHelpKeyword(this.lblYp3, resources.GetString("lblYp3.HelpKeyword"));
      this.help.SetHelpNavigator(this.lblYp3, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("lblYp3.HelpNavigator"))));
      this.help.SetHelpString(this.lblYp3, resources.GetString("lblYp3.HelpString"));
      this.lblYp3.Name = "lblYp3";
      // 
      // lblXp3
      // 
      resources.ApplyResources(this.lblXp3, "lblXp3");
      this.help.SetHelpKeyword(this.lblXp3, resources.GetString("lblXp3.HelpKeyword"));
      this.help.SetHelpNavigator(this.lblXp3, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("lblXp3.HelpNavigator"))));
      this.help.SetHelpString(this.lblXp3, resources.GetString("lblXp3.HelpString"));
      this.lblXp3.Name = "lblXp3";
      // 
      // txtYp4
      // 
      this.txtYp4.AcceptsTab = true;
      resources.ApplyResources(this.txtYp4, "txtYp4");
      this.txtYp4.BackColor = System.Drawing.SystemColors.Window;
      this.txtYp4.BorderColor = System.Drawing.SystemColors.AppWorkspace;
      this.txtYp4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
      this.txtYp4.Filter = RalroVio.Controls.ExTextBox.Filters.Nothing;
      this.txtYp4.ForeColor = System.Drawing.SystemColors.WindowText;
      this.help.SetHelpKeyword(this.txtYp4, resources.GetString("txtYp4.HelpKeyword"));
      this.help.SetHelpNavigator(this.txtYp4, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("txtYp4.HelpNavigator"))));
      this.help.SetHelpString(this.txtYp4, resources.GetString("txtYp4.HelpString"));
      this.txtYp4.Value = "";
      // 
      // txtXp4
      // 
      this.txtXp4.AcceptsTab = true;
      resources.ApplyResources(this.txtXp4, "txtXp4");
      this.txtXp4.BackColor = System.Drawing.SystemColors.Window;
      this.txtXp4.BorderColor = System.Drawing.SystemColors.AppWorkspace;
      this.txtXp4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
      this.txtXp4.Filter = RalroVio.Controls.ExTextBox.Filters.Nothing;
      this.txtXp4.ForeColor = System.Drawing.SystemColors.WindowText;
      this.help.SetHelpKeyword(this.txtXp4, resources.GetString("txtXp4.HelpKeyword"));
      this.help.SetHelpNavigator(this.txtXp4, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("txtXp4.HelpNavigator"))));
      this.help.SetHelpString(this.txtXp4, resources.GetString("txtXp4.HelpString"));
      this.txtXp4.Value = "";
      // 
      // lblYp4
      // 
      resources.ApplyResources(this.lblYp4, "lblYp4");
      this.help.SetHelpKeyword(this.lblYp4, resources.GetString("lblYp4.HelpKeyword"));
      this.help.SetHelpNavigator(this.lblYp4, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("lblYp4.HelpNavigator"))));
      this.help.SetHelpString(this.lblYp4, resources.GetString("lblYp4.HelpString"));
      this.lblYp4.Name = "lblYp4";
      // 
      // lblXp4
      // 
      resources.ApplyResources(this.lblXp4, "lblXp4");
      this.help.SetHelpKeyword(this.lblXp4, resources.GetString("lblXp4.HelpKeyword"));
      this.help.SetHelpNavigator(this.lblXp4, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("lblXp4.HelpNavigator"))));
      this.help.SetHelpString(this.lblXp4, resources.GetString("lblXp4.HelpString"));
      this.lblXp4.Name = "lblXp4";
      // 
      // txtYp5
      // 
      this.txtYp5.AcceptsTab = true;
      resources.ApplyResources(this.txtYp5, "txtYp5");
      this.txtYp5.BackColor = System.Drawing.SystemColors.Window;
      this.txtYp5.BorderColor = System.Drawing.SystemColors.AppWorkspace;
      this.txtYp5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
      this.txtYp5.Filter = RalroVio.Controls.ExTextBox.Filters.Nothing;
      this.txtYp5.ForeColor = System.Drawing.SystemColors.WindowText;
      this.help.SetHelpKeyword(this.txtYp5, resources.GetString("txtYp5.HelpKeyword"));
      this.help.SetHelpNavigator(this.txtYp5, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("txtYp5.HelpNavigator"))));
      this.help.SetHelpString(this.txtYp5, resources.GetString("txtYp5.HelpString"));
      this.txtYp5.Value = "";
      // 
      // txtXp5
      // 
      this.txtXp5.AcceptsTab = true;
      resources.ApplyResources(this.txtXp5, "txtXp5");
      this.txtXp5.BackColor = System.Drawing.SystemColors.Window;
      this.txtXp5.BorderColor = System.Drawing.SystemColors.AppWorkspace;
      this.txtXp5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
      this.txtXp5.Filter = RalroVio.Controls.ExTextBox.Filters.Nothing;
      this.txtXp5.ForeColor = System.Drawing.SystemColors.WindowText;
      this.help.SetHelpKeyword(this.txtXp5, resources.GetString("txtXp5.HelpKeyword"));
      this.help.SetHelpNavigator(this.txtXp5, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("txtXp5.HelpNavigator"))));
      this.help.SetHelpString(this.txtXp5, resources.GetString("txtXp5.HelpString"));
      this.txtXp5.Value = "";
      // 
      // lblYp5
      // 
      resources.ApplyResources(this.lblYp5, "lblYp5");
      this.help.SetHelpKeyword(this.lblYp5, resources.GetString("lblYp5.HelpKeyword"));
      this.help.SetHelpNavigator(this.lblYp5, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("lblYp5.HelpNavigator"))));
      this.help.SetHelpString(this.lblYp5, resources.GetString("lblYp5.HelpString"));
      this.lblYp5.Name = "lblYp5";
      // 
      // lblXp5
      // 
      resources.ApplyResources(this.lblXp5, "lblXp5");
      this.help.SetHelpKeyword(this.lblXp5, resources.GetString("lblXp5.HelpKeyword"));
      this.help.SetHelpNavigator(this.lblXp5, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("lblXp5.HelpNavigator"))));
      this.help.SetHelpString(this.lblXp5, resources.GetString("lblXp5.HelpString"));
      this.lblXp5.Name = "lblXp5";
      // 
      // help
      // 
      resources.ApplyResources(this.help, "help");
      // 
      // txtYp7
      // 
      this.txtYp7.AcceptsTab = true;
      resources.ApplyResources(this.txtYp7, "txtYp7");
      this.txtYp7.BackColor = System.Drawing.SystemColors.Window;
      this.txtYp7.BorderColor = System.Drawing.SystemColors.AppWorkspace;
      this.txtYp7.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
      this.txtYp7.Filter = RalroVio.Controls.ExTextBox.Filters.Nothing;
      this.txtYp7.ForeColor = System.Drawing.SystemColors.WindowText;
      this.help.SetHelpKeyword(this.txtYp7, resources.GetString("txtYp7.HelpKeyword"));
      this.help.SetHelpNavigator(this.txtYp7, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("txtYp7.HelpNavigator"))));
      this.help.SetHelpString(this.txtYp7, resources.GetString("txtYp7.HelpString"));
      this.txtYp7.Value = "";
      // 
      // txtXp7
      // 
      this.txtXp7.AcceptsTab = true;
      resources.ApplyResources(this.txtXp7, "txtXp7");
      this.txtXp7.BackColor = System.Drawing.SystemColors.Window;
      this.txtXp7.BorderColor = System.Drawing.SystemColors.AppWorkspace;
      this.txtXp7.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
      this.txtXp7.Filter = RalroVio.Controls.ExTextBox.Filters.Nothing;
      this.txtXp7.ForeColor = System.Drawing.SystemColors.WindowText;
      this.help.SetHelpKeyword(this.txtXp7, resources.GetString("txtXp7.HelpKeyword"));
      this.help.SetHelpNavigator(this.txtXp7, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("txtXp7.HelpNavigator"))));
      this.help.SetHelpString(this.txtXp7, resources.GetString("txtXp7.HelpString"));
      this.txtXp7.Value = "";
      // 
      // txtYp6
      // 
      this.txtYp6.AcceptsTab = true;
      resources.ApplyResources(this.txtYp6, "txtYp6");
      this.txtYp6.BackColor = System.Drawing.SystemColors.Window;
      this.txtYp6.BorderColor = System.Drawing.SystemColors.AppWorkspace;
      this.txtYp6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
      this.txtYp6.Filter = RalroVio.Controls.ExTextBox.Filters.Nothing;
      this.txtYp6.ForeColor = System.Drawing.SystemColors.WindowText;
      this.help.SetHelpKeyword(this.txtYp6, resources.GetString("txtYp6.HelpKeyword"));
      this.help.SetHelpNavigator(this.txtYp6, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("txtYp6.HelpNavigator"))));
      this.help.SetHelpString(this.txtYp6, resources.GetString("txtYp6.HelpString"));
      this.txtYp6.Value = "";
      // 
      // txtXp6
      // 
      this.txtXp6.AcceptsTab = true;
      resources.ApplyResources(this.txtXp6, "txtXp6");
      this.txtXp6.BackColor = System.Drawing.SystemColors.Window;
      this.txtXp6.BorderColor = System.Drawing.SystemColors.AppWorkspace;
      this.txtXp6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
      this.txtXp6.Filter = RalroVio.Controls.ExTextBox.Filters.Nothing;
      this.txtXp6.ForeColor = System.Drawing.SystemColors.WindowText;
      this.help.SetHelpKeyword(this.txtXp6, resources.GetString("txtXp6.HelpKeyword"));
      this.help.SetHelpNavigator(this.txtXp6, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("txtXp6.HelpNavigator"))));
      this.help.SetHelpString(this.txtXp6, resources.GetString("txtXp6.HelpString"));
      this.txtXp6.Value = "";
      // 
      // lblYp7
      // 
      resources.ApplyResources(this.lblYp7, "lblYp7");
      this.help.SetHelpKeyword(this.lblYp7, resources.GetString("lblYp7.HelpKeyword"));
      this.help.SetHelpNavigator(this.lblYp7, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("lblYp7.HelpNavigator"))));
      this.help.SetHelpString(this.lblYp7, resources.GetString("lblYp7.HelpString"));
      this.lblYp7.Name = "lblYp7";
      // 
      // lblXp7
      // 
      resources.ApplyResources(this.lblXp7, "lblXp7");
      this.help.SetHelpKeyword(this.lblXp7, resources.GetString("lblXp7.HelpKeyword"));
      this.help.SetHelpNavigator(this.lblXp7, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("lblXp7.HelpNavigator"))));
      this.help.SetHelpString(this.lblXp7, resources.GetString("lblXp7.HelpString"));
      this.lblXp7.Name = "lblXp7";
      // 
      // lblYp6
      // 
      resources.ApplyResources(this.lblYp6, "lblYp6");
      this.help.SetHelpKeyword(this.lblYp6, resources.GetString("lblYp6.HelpKeyword"));
      this.help.SetHelpNavigator(this.lblYp6, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("lblYp6.HelpNavigator"))));
      this.help.SetHelpString(this.lblYp6, resources.GetString("lblYp6.HelpString"));
      this.lblYp6.Name = "lblYp6";
      // 
      // lblXp6
      // 
      resources.ApplyResources(this.lblXp6, "lblXp6");
      this.help.SetHelpKeyword(this.lblXp6, resources.GetString("lblXp6.HelpKeyword"));
      this.help.SetHelpNavigator(this.lblXp6, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("lblXp6.HelpNavigator"))));
      this.help.SetHelpString(this.lblXp6, resources.GetString("lblXp6.HelpString"));
      this.lblXp6.Name = "lblXp6";
      // 
      // UISPCompensator
      // 
      resources.ApplyResources(this, "$this");
      this.BackColor = System.Drawing.SystemColors.Window;
      this.Controls.Add(this.txtYp7);
      this.Controls.Add(this.txtXp7);
      this.Controls.Add(this.txtYp6);
      this.Controls.Add(this.txtXp6);
      this.Controls.Add(this.lblYp7);
      this.Controls.Add(this.lblXp7);
      this.Controls.Add(this.lblYp6);
      this.Controls.Add(this.lblXp6);
      this.Controls.Add(this.txtYp5);
      this.Controls.Add(this.txtXp5);
      this.Controls.Add(this.txtYp4);
      this.Controls.Add(this.txtXp4);
      this.Controls.Add(this.txtYp3);
      this.Controls.Add(this.txtXp3);
      this.Controls.Add(this.txtYp2);
      this.Controls.Add(this.txtXp2);
      this.Controls.Add(this.cmbEUY);
      this.Controls.Add(this.txtYp1);
      this.Controls.Add(this.cmbEUX);
      this.Controls.Add(this.txtXp1);
      this.Controls.Add(this.lblYp5);
      this.Controls.Add(this.lblXp5);
      this.Controls.Add(this.lblYp4);
      this.Controls.Add(this.lblXp4);
      this.Controls.Add(this.lblYp3);
      this.Controls.Add(this.lblXp3);
      this.Controls.Add(this.lblYp2);
      this.Controls.Add(this.lblXp2);
      this.Controls.Add(this.label1);
      this.Controls.Add(this.lblYp1);
      this.Controls.Add(this.label2);
      this.Controls.Add(this.panBottom);
      this.Controls.Add(this.lblXp1);
      this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
      this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
      this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
      this.help.SetHelpString(this, resources.GetString("$this.HelpString"));
      this.MaximizeBox = false;
      this.MinimizeBox = false;
      this.Name = "UISPCompensator";
      this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
      this.tlt.SetToolTip(this, resources.GetString("$this.ToolTip"));
      this.panBottom.ResumeLayout(false);
      this.ResumeLayout(false);

    }

    /// <summary>
    /// Saves in field order Xp1, Yp1, Xp2 and so on to Yp7. The first field that fails SetMe or the
    /// range check stops the method. Ranges and points written before that stay in the block, and
    /// DialogResult is set only when all fourteen pass.
    /// </summary>
    private void btnOK_Click(object sender, System.EventArgs e) {
      // dMin and dMax are the raw limits for X, dMinPI and dMaxPI those for Y. A failing branch
      // reuses the other pair as scratch for the message limits, which is harmless only because
      // that branch returns straight after.
      double v, dMin, dMax, dMinPI, dMaxPI;
      string str;
      bool dinx, diny;

      EU euX = null;
      EU euY = null;
      EU.Ranges rngX = (EU.Ranges)cmbEUX.SelectedItem;
      // Unboxing SelectedItem to EU.Ranges needs both combos to hold a selection.
      EU.Ranges rngY = (EU.Ranges)cmbEUY.SelectedItem;

      // A digital pin holds a signed 16-bit raw value, -32768 to 32767; any other pin holds an
      // unsigned one, 0 to 65535. The same flag later picks between the Xp and UXp properties.
      if (m_block.XType == Pin.Types.DIGITAL) {
        dMin  = short.MinValue;
        dMax  = short.MaxValue;
        dinx = true;
      } else {
        dMin  = ushort.MinValue;
        dMax  = ushort.MaxValue;
        dinx = false;
      }
      // The Y limits come from the Y pin type, on their own.
      if (m_block.YType == Pin.Types.DIGITAL) {
        dMinPI  = short.MinValue;
        dMaxPI = short.MaxValue;
        diny = true;
      } else {
        dMinPI  = ushort.MinValue;
        dMaxPI = ushort.MaxValue;
        diny = false;
      }

      if (dinx) {
        // With several EUs on one range the first one is used, as in
        // cmbEU_SelectIndexChanged.
        foreach (EU eu in App.EUs) if (euX == null && rngX == eu.Range) euX = eu;
      } else {
        // Non-digital axis: only the two local units can match, and any other range leaves euX
        // null.
        if (rngX == m_euNumber.Range) euX = m_euNumber;
        if (rngX == m_euPercentual.Range) euX = m_euPercentual;
      }
      if (diny) {
        foreach (EU eu in App.EUs) if (euY == null && rngY == eu.Range) euY = eu;
      } else {
        // Same match for Y against the two local units.
        if (rngY == m_euNumber.Range) euY = m_euNumber;
        if (rngY == m_euPercentual.Range) euY = m_euPercentual;
      }
      // Without a unit for either axis the method returns before writing anything and without
      // showing a message.
      if(euX == null || euY == null) return;
		
      // The ranges are stored before any point is checked, so a later rejection leaves the new
      // ranges in the block next to the old point values.
      m_block.EURangeX = euX.Range;
      m_block.EURangeY = euY.Range;

      // One parser for all fourteen fields; SetMe and the limit calculations only change the value
      // of Me.
      DoubleParser dp = new DoubleParser();
      dp.AddVariable("Me", 0);

      str = "Xp1";
      if (!SetMe(dp, txtXp1)) return;
      // FormulaYInv turns the typed value into a raw value; for percent, 12.3 gives 12.3 × 655.35
      // = 8060.805.
      v = dp.Evaluate(euX.FormulaYInv);
      // Out of range: the raw limits are passed through FormulaY so the message shows them in the
      // field's unit, for percent on an unsigned pin 0/655.35 = 0 and 65535/655.35 = 100, shown as
      // "0 %" and "100 %".
      if (v < dMin || v > dMax) {
        dp.SetVariableValue("Me", dMin);
        dMinPI = dp.Evaluate(euX.FormulaY);

        dp.SetVariableValue("Me", dMax);
        dMaxPI = dp.Evaluate(euX.FormulaY);

        MessageBox.Show(String.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"),
          str,
          dMinPI.ToString() + " " + euX.UnitY,
          dMaxPI.ToString() + " " + euX.UnitY),
          App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), MessageBoxButtons.OK, MessageBoxIcon.Error);
        // Focus returns to the rejected field, and its text is left as typed.
        txtXp1.Focus();
        return;
      } else {
        if (dinx) {
          // The cast truncates toward zero, so 8060.805 is stored as 8060 and -12.9 as -12.
          m_block.Xp1 = (short)v;
        } else {
          // Same truncation into the unsigned property; the range check already kept v within 0 to
          // 65535.
          m_block.UXp1 = (ushort) v;
        }
      }

      // Y fields are checked against the Y limits in dMinPI and dMaxPI, not against the X limits.
      str = "Yp1";
      if (!SetMe(dp, txtYp1)) return;
      v = dp.Evaluate(euY.FormulaYInv);
      if (v < dMinPI || v > dMaxPI) {
        dp.SetVariableValue("Me", dMinPI);
        // In this branch dMin and dMax hold the Y message limits in euY's unit.
        dMin = dp.Evaluate(euY.FormulaY);

        dp.SetVariableValue("Me", dMaxPI);
        dMax = dp.Evaluate(euY.FormulaY);

        MessageBox.Show(String.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"),
          str,
          dMin.ToString() + " " + euY.UnitY,
          dMax.ToString() + " " + euY.UnitY),
          App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), MessageBoxButtons.OK, MessageBoxIcon.Error);
        // Focus returns to the rejected Y field.
        txtYp1.Focus();
        return;
      } else {
        if (diny) {
          m_block.Yp1 = (short)v;
        } else {
          m_block.UYp1 = (ushort) v;
        }
      }

      // Points 2 to 7 repeat the same pair of steps. dMin, dMax, dMinPI and dMaxPI still hold the
      // raw limits here, because every branch that overwrote them has returned.
      str = "Xp2";
      if (!SetMe(dp, txtXp2)) return;
      v = dp.Evaluate(euX.FormulaYInv);
      if (v < dMin || v > dMax) {
        dp.SetVariableValue("Me", dMin);
        dMinPI = dp.Evaluate(euX.FormulaY);

        dp.SetVariableValue("Me", dMax);
        dMaxPI = dp.Evaluate(euX.FormulaY);

        MessageBox.Show(String.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"),
          str,
          dMinPI.ToString() + " " + euX.UnitY,
          dMaxPI.ToString() + " " + euX.UnitY),
          App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), MessageBoxButtons.OK, MessageBoxIcon.Error);
        txtXp2.Focus();
        return;
      } else {
        if (dinx) {
          m_block.Xp2 = (short)v;
        } else {
          m_block.UXp2 = (ushort) v;
        }
      }

      str = "Yp2";
      if (!SetMe(dp, txtYp2)) return;
      v = dp.Evaluate(euY.FormulaYInv);
      if (v < dMinPI || v > dMaxPI) {
        dp.SetVariableValue("Me", dMinPI);
        dMin = dp.Evaluate(euY.FormulaY);

        dp.SetVariableValue("Me", dMaxPI);
        dMax = dp.Evaluate(euY.FormulaY);

        MessageBox.Show(String.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"),
          str,
          dMin.ToString() + " " + euY.UnitY,
          dMax.ToString() + " " + euY.UnitY),
          App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), MessageBoxButtons.OK, MessageBoxIcon.Error);
        txtYp2.Focus();
        return;
      } else {
        if (diny) {
          m_block.Yp2 = (short)v;
        } else {
          m_block.UYp2 = (ushort) v;
        }
      }

      str = "Xp3";
      if (!SetMe(dp, txtXp3)) return;
      v = dp.Evaluate(euX.FormulaYInv);
      if (v < dMin || v > dMax) {
        dp.SetVariableValue("Me", dMin);
        dMinPI = dp.Evaluate(euX.FormulaY);

        dp.SetVariableValue("Me", dMax);
        dMaxPI = dp.Evaluate(euX.FormulaY);

        MessageBox.Show(String.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"),
          str,
          dMinPI.ToString() + " " + euX.UnitY,
          dMaxPI.ToString() + " " + euX.UnitY),
          App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), MessageBoxButtons.OK, MessageBoxIcon.Error);
        txtXp3.Focus();
        return;
      } else {
        if (dinx) {
          m_block.Xp3 = (short)v;
        } else {
          m_block.UXp3 = (ushort) v;
        }
      }

      str = "Yp3";
      if (!SetMe(dp, txtYp3)) return;
      v = dp.Evaluate(euY.FormulaYInv);
      if (v < dMinPI || v > dMaxPI) {
        dp.SetVariableValue("Me", dMinPI);
        dMin = dp.Evaluate(euY.FormulaY);

        dp.SetVariableValue("Me", dMaxPI);
        dMax = dp.Evaluate(euY.FormulaY);

        MessageBox.Show(String.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"),
          str,
          dMin.ToString() + " " + euY.UnitY,
          dMax.ToString() + " " + euY.UnitY),
          App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), MessageBoxButtons.OK, MessageBoxIcon.Error);
        txtYp3.Focus();
        return;
      } else {
        if (diny) {
          m_block.Yp3 = (short)v;
        } else {
          m_block.UYp3 = (ushort) v;
        }
      }

      str = "Xp4";
      if (!SetMe(dp, txtXp4)) return;
      v = dp.Evaluate(euX.FormulaYInv);
      if (v < dMin || v > dMax) {
        dp.SetVariableValue("Me", dMin);
        dMinPI = dp.Evaluate(euX.FormulaY);

        dp.SetVariableValue("Me", dMax);
        dMaxPI = dp.Evaluate(euX.FormulaY);

        MessageBox.Show(String.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"),
          str,
          dMinPI.ToString() + " " + euX.UnitY,
          dMaxPI.ToString() + " " + euX.UnitY),
          App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), MessageBoxButtons.OK, MessageBoxIcon.Error);
        txtXp4.Focus();
        return;
      } else {
        if (dinx) {
          m_block.Xp4 = (short)v;
        } else {
          m_block.UXp4 = (ushort) v;
        }
      }

      str = "Yp4";
      if (!SetMe(dp, txtYp4)) return;
      v = dp.Evaluate(euY.FormulaYInv);
      if (v < dMinPI || v > dMaxPI) {
        dp.SetVariableValue("Me", dMinPI);
        dMin = dp.Evaluate(euY.FormulaY);

        dp.SetVariableValue("Me", dMaxPI);
        dMax = dp.Evaluate(euY.FormulaY);

        MessageBox.Show(String.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"),
          str,
          dMin.ToString() + " " + euY.UnitY,
          dMax.ToString() + " " + euY.UnitY),
          App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), MessageBoxButtons.OK, MessageBoxIcon.Error);
        txtYp4.Focus();
        return;
      } else {
        if (diny) {
          m_block.Yp4 = (short)v;
        } else {
          m_block.UYp4 = (ushort) v;
        }
      }

      str = "Xp5";
      if (!SetMe(dp, txtXp5)) return;
      v = dp.Evaluate(euX.FormulaYInv);
      if (v < dMin || v > dMax) {
        dp.SetVariableValue("Me", dMin);
        dMinPI = dp.Evaluate(euX.FormulaY);

        dp.SetVariableValue("Me", dMax);
        dMaxPI = dp.Evaluate(euX.FormulaY);

        MessageBox.Show(String.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"),
          str,
          dMinPI.ToString() + " " + euX.UnitY,
          dMaxPI.ToString() + " " + euX.UnitY),
          App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), MessageBoxButtons.OK, MessageBoxIcon.Error);
        txtXp5.Focus();
        return;
      } else {
        if (dinx) {
          m_block.Xp5 = (short)v;
        } else {
          m_block.UXp5 = (ushort) v;
        }
      }

      str = "Yp5";
      if (!SetMe(dp, txtYp5)) return;
      v = dp.Evaluate(euY.FormulaYInv);
      if (v < dMinPI || v > dMaxPI) {
        dp.SetVariableValue("Me", dMinPI);
        dMin = dp.Evaluate(euY.FormulaY);

        dp.SetVariableValue("Me", dMaxPI);
        dMax = dp.Evaluate(euY.FormulaY);

        MessageBox.Show(String.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"),
          str,
          dMin.ToString() + " " + euY.UnitY,
          dMax.ToString() + " " + euY.UnitY),
          App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), MessageBoxButtons.OK, MessageBoxIcon.Error);
        txtYp5.Focus();
        return;
      } else {
        if (diny) {
          m_block.Yp5 = (short)v;
        } else {
          m_block.UYp5 = (ushort) v;
        }
      }

      str = "Xp6";
      if (!SetMe(dp, txtXp6)) return;
      v = dp.Evaluate(euX.FormulaYInv);
      if (v < dMin || v > dMax) {
        dp.SetVariableValue("Me", dMin);
        dMinPI = dp.Evaluate(euX.FormulaY);

        dp.SetVariableValue("Me", dMax);
        dMaxPI = dp.Evaluate(euX.FormulaY);

        MessageBox.Show(String.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"),
          str,
          dMinPI.ToString() + " " + euX.UnitY,
          dMaxPI.ToString() + " " + euX.UnitY),
          App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), MessageBoxButtons.OK, MessageBoxIcon.Error);
        txtXp6.Focus();
        return;
      } else {
        if (dinx) {
          m_block.Xp6 = (short)v;
        } else {
          m_block.UXp6 = (ushort) v;
        }
      }

      str = "Yp6";
      if (!SetMe(dp, txtYp6)) return;
      v = dp.Evaluate(euY.FormulaYInv);
      if (v < dMinPI || v > dMaxPI) {
        dp.SetVariableValue("Me", dMinPI);
        dMin = dp.Evaluate(euY.FormulaY);

        dp.SetVariableValue("Me", dMaxPI);
        dMax = dp.Evaluate(euY.FormulaY);

        MessageBox.Show(String.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"),
          str,
          dMin.ToString() + " " + euY.UnitY,
          dMax.ToString() + " " + euY.UnitY),
          App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), MessageBoxButtons.OK, MessageBoxIcon.Error);
        txtYp6.Focus();
        return;
      } else {
        if (diny) {
          m_block.Yp6 = (short)v;
        } else {
          m_block.UYp6 = (ushort) v;
        }
      }

      str = "Xp7";
      if (!SetMe(dp, txtXp7)) return;
      v = dp.Evaluate(euX.FormulaYInv);
      if (v < dMin || v > dMax) {
        dp.SetVariableValue("Me", dMin);
        dMinPI = dp.Evaluate(euX.FormulaY);

        dp.SetVariableValue("Me", dMax);
        dMaxPI = dp.Evaluate(euX.FormulaY);

        MessageBox.Show(String.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"),
          str,
          dMinPI.ToString() + " " + euX.UnitY,
          dMaxPI.ToString() + " " + euX.UnitY),
          App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), MessageBoxButtons.OK, MessageBoxIcon.Error);
        txtXp7.Focus();
        return;
      } else {
        if (dinx) {
          m_block.Xp7 = (short)v;
        } else {
          m_block.UXp7 = (ushort) v;
        }
      }

      str = "Yp7";
      if (!SetMe(dp, txtYp7)) return;
      v = dp.Evaluate(euY.FormulaYInv);
      if (v < dMinPI || v > dMaxPI) {
        dp.SetVariableValue("Me", dMinPI);
        dMin = dp.Evaluate(euY.FormulaY);

        dp.SetVariableValue("Me", dMaxPI);
        dMax = dp.Evaluate(euY.FormulaY);

        MessageBox.Show(String.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"),
          str,
          dMin.ToString() + " " + euY.UnitY,
          dMax.ToString() + " " + euY.UnitY),
          App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), MessageBoxButtons.OK, MessageBoxIcon.Error);
        txtYp7.Focus();
        return;
      } else {
        if (diny) {
          m_block.Yp7 = (short)v;
        } else {
          m_block.UYp7 = (ushort) v;
        }
      }
			
      // Reached only when all fourteen values passed. Setting DialogResult closes the form when it
      // was shown with ShowDialog.
      DialogResult = DialogResult.OK;
    }

    private void btnCancel_Click(object sender, System.EventArgs e) {
      // Nothing is written on cancel; only btnOK_Click changes the block.
      DialogResult = DialogResult.Cancel;
    }

    /// <summary>
    /// Sets "Me" from the field. Text that is not a number focuses the field and returns false.
    /// </summary>
    private bool SetMe(DoubleParser dp, RalroVio.Controls.ExTextBox txt) {
      double d = 0;
      // When s is null the parse is skipped and Me is set to 0.
      string s = Convert.ToString(txt.Value);
      // double.TryParse follows the current culture, so the decimal separator must match it; empty
      // text fails the parse and returns false.
      if (s != null && !double.TryParse(s, out d)) {
        txt.Focus();
        return false;
      }
      // Reached after a successful parse or with a null string, in which case d is still 0.
      dp.SetVariableValue("Me", d);
      return true;
    }

    /// <summary>
    /// Refreshes every field and label from the block's raw values, so text typed but not saved is
    /// replaced whenever either combo changes. Filters follow the pin types read through GetPin.
    /// </summary>
    private void FillData()	{
      bool dinx, diny;
			
      // Digital X accepts signed integers and any other type unsigned ones, matching the short and
      // ushort properties read below.
      if (m_block.GetPin("X").Type == Pin.Types.DIGITAL) {
        dinx = true;
        txtXp1.Filter = RalroVio.Controls.ExTextBox.Filters.Integer | RalroVio.Controls.ExTextBox.Filters.Sign;
        txtXp2.Filter = RalroVio.Controls.ExTextBox.Filters.Integer | RalroVio.Controls.ExTextBox.Filters.Sign;
        txtXp3.Filter = RalroVio.Controls.ExTextBox.Filters.Integer | RalroVio.Controls.ExTextBox.Filters.Sign;
        txtXp4.Filter = RalroVio.Controls.ExTextBox.Filters.Integer | RalroVio.Controls.ExTextBox.Filters.Sign;
        txtXp5.Filter = RalroVio.Controls.ExTextBox.Filters.Integer | RalroVio.Controls.ExTextBox.Filters.Sign;
        txtXp6.Filter = RalroVio.Controls.ExTextBox.Filters.Integer | RalroVio.Controls.ExTextBox.Filters.Sign;
        txtXp7.Filter = RalroVio.Controls.ExTextBox.Filters.Integer | RalroVio.Controls.ExTextBox.Filters.Sign;
      } else {
        dinx = false;
        txtXp1.Filter = RalroVio.Controls.ExTextBox.Filters.Integer | RalroVio.Controls.ExTextBox.Filters.Unsigned;
        txtXp2.Filter = RalroVio.Controls.ExTextBox.Filters.Integer | RalroVio.Controls.ExTextBox.Filters.Unsigned;
        txtXp3.Filter = RalroVio.Controls.ExTextBox.Filters.Integer | RalroVio.Controls.ExTextBox.Filters.Unsigned;
        txtXp4.Filter = RalroVio.Controls.ExTextBox.Filters.Integer | RalroVio.Controls.ExTextBox.Filters.Unsigned;
        txtXp5.Filter = RalroVio.Controls.ExTextBox.Filters.Integer | RalroVio.Controls.ExTextBox.Filters.Unsigned;
        txtXp6.Filter = RalroVio.Controls.ExTextBox.Filters.Integer | RalroVio.Controls.ExTextBox.Filters.Unsigned;
        txtXp7.Filter = RalroVio.Controls.ExTextBox.Filters.Integer | RalroVio.Controls.ExTextBox.Filters.Unsigned;
      }
      // The Y filters follow the Y pin type on their own.
      if (m_block.GetPin("Y").Type == Pin.Types.DIGITAL) {
        diny = true;
        txtYp1.Filter = RalroVio.Controls.ExTextBox.Filters.Integer | RalroVio.Controls.ExTextBox.Filters.Sign;
        txtYp2.Filter = RalroVio.Controls.ExTextBox.Filters.Integer | RalroVio.Controls.ExTextBox.Filters.Sign;
        txtYp3.Filter = RalroVio.Controls.ExTextBox.Filters.Integer | RalroVio.Controls.ExTextBox.Filters.Sign;
        txtYp4.Filter = RalroVio.Controls.ExTextBox.Filters.Integer | RalroVio.Controls.ExTextBox.Filters.Sign;
        txtYp5.Filter = RalroVio.Controls.ExTextBox.Filters.Integer | RalroVio.Controls.ExTextBox.Filters.Sign;
        txtYp6.Filter = RalroVio.Controls.ExTextBox.Filters.Integer | RalroVio.Controls.ExTextBox.Filters.Sign;
        txtYp7.Filter = RalroVio.Controls.ExTextBox.Filters.Integer | RalroVio.Controls.ExTextBox.Filters.Sign;
      } else {
        diny = false;
        txtYp1.Filter = RalroVio.Controls.ExTextBox.Filters.Integer | RalroVio.Controls.ExTextBox.Filters.Unsigned;
        txtYp2.Filter = RalroVio.Controls.ExTextBox.Filters.Integer | RalroVio.Controls.ExTextBox.Filters.Unsigned;
        txtYp3.Filter = RalroVio.Controls.ExTextBox.Filters.Integer | RalroVio.Controls.ExTextBox.Filters.Unsigned;
        txtYp4.Filter = RalroVio.Controls.ExTextBox.Filters.Integer | RalroVio.Controls.ExTextBox.Filters.Unsigned;
        txtYp5.Filter = RalroVio.Controls.ExTextBox.Filters.Integer | RalroVio.Controls.ExTextBox.Filters.Unsigned;
        txtYp6.Filter = RalroVio.Controls.ExTextBox.Filters.Integer | RalroVio.Controls.ExTextBox.Filters.Unsigned;
        txtYp7.Filter = RalroVio.Controls.ExTextBox.Filters.Integer | RalroVio.Controls.ExTextBox.Filters.Unsigned;
      }

      // The same parser serves all fourteen conversions; only Me changes between them.
      DoubleParser dp = new DoubleParser();
      dp.AddVariable("Me", 0);

      // A digital axis reads the signed property and any other axis the unsigned one, the same
      // split btnOK_Click uses when writing.
      if (dinx) dp.SetVariableValue("Me", Convert.ToDouble(m_block.Xp1));
      else dp.SetVariableValue("Me", Convert.ToDouble(m_block.UXp1));
      // The result is cast to float before formatting; unsigned raw 32768 in percent gives 50.0008
      // and shows as 50.00.
      txtXp1.Text = String.Format(m_euX.FormatY, (float)(dp.Evaluate(m_euX.FormulaY)));
      // The label carries the unit, for example "Xp1 (%)"; the number unit has an empty UnitY,
      // which gives "Xp1 ()".
      lblXp1.Text = "Xp1 (" + m_euX.UnitY + ")";
			
      if (diny) dp.SetVariableValue("Me", Convert.ToDouble(m_block.Yp1));
      else dp.SetVariableValue("Me", Convert.ToDouble(m_block.UYp1));
      // Y values use m_euY and the Y pin flag.
      txtYp1.Text = String.Format(m_euY.FormatY, (float)(dp.Evaluate(m_euY.FormulaY)));
      lblYp1.Text = "Yp1 (" + m_euY.UnitY + ")";
			
      if (dinx) dp.SetVariableValue("Me", Convert.ToDouble(m_block.Xp2));
      else dp.SetVariableValue("Me", Convert.ToDouble(m_block.UXp2));
      txtXp2.Text = String.Format(m_euX.FormatY, (float)(dp.Evaluate(m_euX.FormulaY)));
      lblXp2.Text = "Xp2 (" + m_euX.UnitY + ")";
			
      if (diny) dp.SetVariableValue("Me", Convert.ToDouble(m_block.Yp2));
      else dp.SetVariableValue("Me", Convert.ToDouble(m_block.UYp2));
      txtYp2.Text = String.Format(m_euY.FormatY, (float)(dp.Evaluate(m_euY.FormulaY)));
      lblYp2.Text = "Yp2 (" + m_euY.UnitY + ")";
			
      if (dinx) dp.SetVariableValue("Me", Convert.ToDouble(m_block.Xp3));
      else dp.SetVariableValue("Me", Convert.ToDouble(m_block.UXp3));
      txtXp3.Text = String.Format(m_euX.FormatY, (float)(dp.Evaluate(m_euX.FormulaY)));
      lblXp3.Text = "Xp3 (" + m_euX.UnitY + ")";
			
      if (diny) dp.SetVariableValue("Me", Convert.ToDouble(m_block.Yp3));
      else dp.SetVariableValue("Me", Convert.ToDouble(m_block.UYp3));
      txtYp3.Text = String.Format(m_euY.FormatY, (float)(dp.Evaluate(m_euY.FormulaY)));
      lblYp3.Text = "Yp3 (" + m_euY.UnitY + ")";
			
      if (dinx) dp.SetVariableValue("Me", Convert.ToDouble(m_block.Xp4));
      else dp.SetVariableValue("Me", Convert.ToDouble(m_block.UXp4));
      txtXp4.Text = String.Format(m_euX.FormatY, (float)(dp.Evaluate(m_euX.FormulaY)));
      lblXp4.Text = "Xp4 (" + m_euX.UnitY + ")";

      if (diny) dp.SetVariableValue("Me", Convert.ToDouble(m_block.Yp4));
      else dp.SetVariableValue("Me", Convert.ToDouble(m_block.UYp4));
      txtYp4.Text = String.Format(m_euY.FormatY, (float)(dp.Evaluate(m_euY.FormulaY)));
      lblYp4.Text = "Yp4 (" + m_euY.UnitY + ")";
			
      if (dinx) dp.SetVariableValue("Me", Convert.ToDouble(m_block.Xp5));
      else dp.SetVariableValue("Me", Convert.ToDouble(m_block.UXp5));
      txtXp5.Text = String.Format(m_euX.FormatY, (float)(dp.Evaluate(m_euX.FormulaY)));
      lblXp5.Text = "Xp5 (" + m_euX.UnitY + ")";
			
      if (diny) dp.SetVariableValue("Me", Convert.ToDouble(m_block.Yp5));
      else dp.SetVariableValue("Me", Convert.ToDouble(m_block.UYp5));
      txtYp5.Text = String.Format(m_euY.FormatY, (float)(dp.Evaluate(m_euY.FormulaY)));
      lblYp5.Text = "Yp5 (" + m_euY.UnitY + ")";
			
      if (dinx) dp.SetVariableValue("Me", Convert.ToDouble(m_block.Xp6));
      else dp.SetVariableValue("Me", Convert.ToDouble(m_block.UXp6));
      txtXp6.Text = String.Format(m_euX.FormatY, (float)(dp.Evaluate(m_euX.FormulaY)));
      lblXp6.Text = "Xp6 (" + m_euX.UnitY + ")";
			
      if (diny) dp.SetVariableValue("Me", Convert.ToDouble(m_block.Yp6));
      else dp.SetVariableValue("Me", Convert.ToDouble(m_block.UYp6));
      txtYp6.Text = String.Format(m_euY.FormatY, (float)(dp.Evaluate(m_euY.FormulaY)));
      lblYp6.Text = "Yp6 (" + m_euY.UnitY + ")";
			
      if (dinx) dp.SetVariableValue("Me", Convert.ToDouble(m_block.Xp7));
      else dp.SetVariableValue("Me", Convert.ToDouble(m_block.UXp7));
      txtXp7.Text = String.Format(m_euX.FormatY, (float)(dp.Evaluate(m_euX.FormulaY)));
      lblXp7.Text = "Xp7 (" + m_euX.UnitY + ")";
			
      if (diny) dp.SetVariableValue("Me", Convert.ToDouble(m_block.Yp7));
      else dp.SetVariableValue("Me", Convert.ToDouble(m_block.UYp7));
      txtYp7.Text = String.Format(m_euY.FormatY, (float)(dp.Evaluate(m_euY.FormulaY)));
      lblYp7.Text = "Yp7 (" + m_euY.UnitY + ")";
    }

    /// <summary>
    /// Rebuilds both units from the current combo selections, then refreshes all fields. A digital
    /// axis takes the first EU in App.EUs with the selected range; any other axis compares the
    /// range with the two local units.
    /// </summary>
    private void cmbEU_SelectIndexChanged(object sender, System.EventArgs e) {
      EU.Ranges rngX = (EU.Ranges)cmbEUX.SelectedItem;
      EU.Ranges rngY = (EU.Ranges)cmbEUY.SelectedItem;
      // Both are cleared first, so a unit from the previous selection is never kept when nothing
      // matches.
      m_euX = null;
      m_euY = null;
      if (m_block.XType == Pin.Types.DIGITAL) {
        foreach (EU eu in App.EUs) {
          if (eu.Range == rngX) m_euX = eu;
          // The break after the first match gives first-wins, unlike the constructor loop, where
          // the last match wins.
          if (m_euX != null) break;
        }
      } else {
        // Only the two local units can match on a non-digital axis.
        if (rngX == m_euPercentual.Range) m_euX = m_euPercentual;
        if (rngX == m_euNumber.Range) m_euX = m_euNumber;
      }
      if (m_block.YType == Pin.Types.DIGITAL) {
        foreach (EU eu in App.EUs) {
          if (eu.Range == rngY) m_euY = eu;
          if (m_euY != null) break;				
        }
      } else {
        if (rngY == m_euPercentual.Range) m_euY = m_euPercentual;
        if (rngY == m_euNumber.Range) m_euY = m_euNumber;
      }
      // Runs on every change of either combo, so the shown values always follow the current units.
      FillData();
    }
  }
}
