/*
 * A modal dialog that edits a PID block's default setpoints, showing raw block values in a
 * user-chosen engineering unit. The constructor fills the unit combo from App.EUs plus an enthalpy
 * unit built here, picks the unit matching the block's range into m_eu, and calls FillData to turn
 * raw values into text. Changing the unit swaps m_eu and calls FillData again. OK converts each
 * field back to raw, range-checks it and stores it in a fixed order, and stops at the first
 * failure with a message and focus on that field, leaving the dialog open.
 */
using System;
using System.Text;

namespace PLCSketch
{
    using System.ComponentModel;
    using System.Drawing;
    using System.Drawing.Drawing2D;
    using System.Windows.Forms;
    using LorleLor.Math;


    /// <summary>
    /// Xp and Bp pass through the selected unit's formulas. Ymin, Ymax and Yman are percentages,
    /// and Ti is in seconds.
    /// </summary>
    public class UISPPIDC : System.Windows.Forms.Form
    {
        /// <summary>
        /// The block being edited: FillData reads from it, and btnOK_Click writes into it.
        /// </summary>
        protected PIDBlockC m_block;
        /// <summary>
        /// The unit used to format Xp and Bp. The constructor sets it, and cmbEU_SelectIndexChanged
        /// replaces it.
        /// </summary>
        protected EU m_eu;
        /// <summary>
        /// The enthalpy unit built in the constructor. The constructor, the combo handler and
        /// btnOK_Click each pick it in place of any App.EUs entry for the ENTHALPY range.
        /// </summary>
        private EU m_euenthalpy;

        protected System.Windows.Forms.ToolTip tlt;

        /// <summary>
        /// Builds the controls only: m_block and m_eu stay null and FillData is not called.
        /// </summary>
        public UISPPIDC()
        {
            InitializeComponent();
        }



        /// <summary>
        /// The block must be non-null, because the constructor reads its Help3 and EURange right
        /// away.
        /// </summary>
        public UISPPIDC(PIDBlockC block)
        {
            
            InitializeComponent();
            m_block = block;
            help.SetHelpKeyword(this, block.Help3);

            System.Collections.Specialized.ListDictionary map = new System.Collections.Specialized.ListDictionary();
            cmbEU.Clear();
            foreach (EU eu in App.EUs)
            {
                if (eu.Range == m_block.EURange && m_eu == null)  m_eu = eu;
                // The map keeps one combo entry per range. m_eu keeps the first EU in the list
                // with the block's range, as OK and the combo handler do.
                if (!map.Contains(eu.Range))
                {
                    this.cmbEU.AddItem(eu.Range, eu.GetRangeDescription());
                    map.Add(eu.Range, eu);
                }

            }
            // Its formulas divide by 100 for display and multiply by 100 for storage. A raw 2500
            // shows as 25.0 kJ/kg, and typing 25 stores 2500.
            m_euenthalpy = new EU();
            m_euenthalpy.Range = EU.Ranges.ENTHALPY;
            m_euenthalpy.ID = 70;
            m_euenthalpy.FormulaY = "Me/100";
            m_euenthalpy.FormulaYInv = "Me*100";
            m_euenthalpy.Name = "";
            m_euenthalpy.UnitX = "V";
            m_euenthalpy.UnitY = "kJ/kg";
            m_euenthalpy.FormatX = "{0:0.000}";
            m_euenthalpy.FormatY = "{0:0.0}";
            m_euenthalpy.MinXValue = 0;
            m_euenthalpy.MaxXValue = 10;
            cmbEU.AddItem(m_euenthalpy.Range, m_euenthalpy.GetRangeDescription());
            
            // The local enthalpy unit takes the place of whatever the loop picked.
            if (m_block.EURange == EU.Ranges.ENTHALPY) m_eu = m_euenthalpy;
            cmbEU.SelectedItem = m_block.EURange;

            map.Clear();
            FillData();
            // The handler is attached only after the first selection and fill, so setting
            // SelectedItem above cannot reach cmbEU_SelectIndexChanged during construction.
            cmbEU.SelectIndexChanged += new RalroVio.Controls.SelectBox.SelectIndexChangedDelegate(cmbEU_SelectIndexChanged);
            
        }


        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private RalroVio.Controls.TitleBar panBottom;
        protected RalroVio.Controls.exButton btnOK;
        protected RalroVio.Controls.exButton btnCancel;
        protected RalroVio.Controls.ExTextBox txtXp;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.Label label8;
        protected RalroVio.Controls.ExTextBox txtBp;
        protected RalroVio.Controls.ExTextBox txtYmin;
        protected RalroVio.Controls.ExTextBox txtYmax;
        protected RalroVio.Controls.ExTextBox txtTi;
        protected RalroVio.Controls.ExTextBox txtYman;
        private RalroVio.Controls.Checker chkAuto;
        private RalroVio.Controls.SelectBox cmbEU;
        private System.Windows.Forms.Label lblXp;
        private System.Windows.Forms.Label lblBp;
        public System.Windows.Forms.HelpProvider help;
        private System.ComponentModel.IContainer components;

        /// <summary>
        /// Layout, texts and help flags come from the resource manager. OK and Cancel sit inside
        /// panBottom.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UISPPIDSA));
            this.txtXp = new RalroVio.Controls.ExTextBox();
            this.lblXp = new System.Windows.Forms.Label();
            this.tlt = new System.Windows.Forms.ToolTip(this.components);
            this.panBottom = new RalroVio.Controls.TitleBar();
            this.btnOK = new RalroVio.Controls.exButton();
            this.btnCancel = new RalroVio.Controls.exButton();
            this.label2 = new System.Windows.Forms.Label();
            this.cmbEU = new RalroVio.Controls.SelectBox();
            this.txtBp = new RalroVio.Controls.ExTextBox();
            this.lblBp = new System.Windows.Forms.Label();
            this.txtYmin = new RalroVio.Controls.ExTextBox();
            this.label3 = new System.Windows.Forms.Label();
            this.txtYmax = new RalroVio.Controls.ExTextBox();
            this.label4 = new System.Windows.Forms.Label();
            this.txtTi = new RalroVio.Controls.ExTextBox();
            this.label5 = new System.Windows.Forms.Label();
            this.txtYman = new RalroVio.Controls.ExTextBox();
            this.label8 = new System.Windows.Forms.Label();
            this.chkAuto = new RalroVio.Controls.Checker();
            this.help = new System.Windows.Forms.HelpProvider();
            this.panBottom.SuspendLayout();
            this.SuspendLayout();
            // 
            // txtXp
            // 
            this.txtXp.AcceptsTab = true;
            this.txtXp.BackColor = System.Drawing.SystemColors.Window;
            this.txtXp.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtXp.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtXp.Filter = RalroVio.Controls.ExTextBox.Filters.Floating;
            this.txtXp.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtXp, "txtXp");
            this.txtXp.Name = "txtXp";
            this.help.SetShowHelp(this.txtXp, ((bool)(resources.GetObject("txtXp.ShowHelp"))));
            this.txtXp.Value = "";
            // 
            // lblXp
            // 
            resources.ApplyResources(this.lblXp, "lblXp");
            this.lblXp.Name = "lblXp";
            this.help.SetShowHelp(this.lblXp, ((bool)(resources.GetObject("lblXp.ShowHelp"))));
            // 
            // panBottom
            // 
            this.panBottom.Angle = 45F;
            this.panBottom.Border = true;
            this.panBottom.BorderColor = System.Drawing.SystemColors.ControlDarkDark;
            this.panBottom.Controls.Add(this.btnOK);
            this.panBottom.Controls.Add(this.btnCancel);
            resources.ApplyResources(this.panBottom, "panBottom");
            this.panBottom.EndColor = System.Drawing.SystemColors.ControlLightLight;
            this.panBottom.ForeColor = System.Drawing.Color.White;
            this.panBottom.HTextAlign = System.Windows.Forms.HorizontalAlignment.Left;
            this.panBottom.Name = "panBottom";
            this.help.SetShowHelp(this.panBottom, ((bool)(resources.GetObject("panBottom.ShowHelp"))));
            this.panBottom.StartColor = System.Drawing.SystemColors.ActiveBorder;
            this.panBottom.Title = null;
            this.panBottom.VTextAlign = RalroVio.Controls.VerticalAlignment.Middle;
            // 
            // btnOK
            // 
            resources.ApplyResources(this.btnOK, "btnOK");
            this.btnOK.BackColor = System.Drawing.SystemColors.Control;
            this.btnOK.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnOK.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnOK.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnOK.Caption = "OK";
            this.btnOK.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOK.ForeColor = System.Drawing.Color.White;
            this.btnOK.Image = ((System.Drawing.Image)(resources.GetObject("btnOK.Image")));
            this.btnOK.Name = "btnOK";
            this.btnOK.Radius = 9;
            this.help.SetShowHelp(this.btnOK, ((bool)(resources.GetObject("btnOK.ShowHelp"))));
            this.btnOK.TrasparentColor = System.Drawing.Color.Purple;
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            resources.ApplyResources(this.btnCancel, "btnCancel");
            this.btnCancel.BackColor = System.Drawing.SystemColors.Control;
            this.btnCancel.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnCancel.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnCancel.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnCancel.Caption = "Annulla";
            this.btnCancel.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.ForeColor = System.Drawing.Color.White;
            this.btnCancel.Image = ((System.Drawing.Image)(resources.GetObject("btnCancel.Image")));
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Radius = 8;
            this.help.SetShowHelp(this.btnCancel, ((bool)(resources.GetObject("btnCancel.ShowHelp"))));
            this.btnCancel.TrasparentColor = System.Drawing.Color.Purple;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            this.help.SetShowHelp(this.label2, ((bool)(resources.GetObject("label2.ShowHelp"))));
            // 
            // cmbEU
            // 
            this.cmbEU.BackBorderColor = System.Drawing.Color.Black;
            this.cmbEU.BackColor = System.Drawing.SystemColors.Window;
            this.cmbEU.BackEndColor = System.Drawing.Color.White;
            this.cmbEU.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbEU.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbEU.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbEU.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbEU.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbEU.DrawBorder = true;
            this.cmbEU.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbEU, "cmbEU");
            this.cmbEU.MaxItems = 8;
            this.cmbEU.Name = "cmbEU";
            this.cmbEU.Radius = 0;
            this.cmbEU.SelectedIndex = -1;
            this.cmbEU.SelectedItem = null;
            this.help.SetShowHelp(this.cmbEU, ((bool)(resources.GetObject("cmbEU.ShowHelp"))));
            // 
            // txtBp
            // 
            this.txtBp.AcceptsTab = true;
            this.txtBp.BackColor = System.Drawing.SystemColors.Window;
            this.txtBp.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtBp.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtBp.Filter = RalroVio.Controls.ExTextBox.Filters.Floating;
            this.txtBp.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtBp, "txtBp");
            this.txtBp.Name = "txtBp";
            this.help.SetShowHelp(this.txtBp, ((bool)(resources.GetObject("txtBp.ShowHelp"))));
            this.txtBp.Value = "";
            // 
            // lblBp
            // 
            resources.ApplyResources(this.lblBp, "lblBp");
            this.lblBp.Name = "lblBp";
            this.help.SetShowHelp(this.lblBp, ((bool)(resources.GetObject("lblBp.ShowHelp"))));
            // 
            // txtYmin
            // 
            this.txtYmin.AcceptsTab = true;
            this.txtYmin.BackColor = System.Drawing.SystemColors.Window;
            this.txtYmin.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtYmin.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtYmin.Filter = RalroVio.Controls.ExTextBox.Filters.Floating;
            this.txtYmin.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtYmin, "txtYmin");
            this.txtYmin.Name = "txtYmin";
            this.help.SetShowHelp(this.txtYmin, ((bool)(resources.GetObject("txtYmin.ShowHelp"))));
            this.txtYmin.Value = "";
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            this.help.SetShowHelp(this.label3, ((bool)(resources.GetObject("label3.ShowHelp"))));
            // 
            // txtYmax
            // 
            this.txtYmax.AcceptsTab = true;
            this.txtYmax.BackColor = System.Drawing.SystemColors.Window;
            this.txtYmax.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtYmax.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtYmax.Filter = RalroVio.Controls.ExTextBox.Filters.Floating;
            this.txtYmax.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtYmax, "txtYmax");
            this.txtYmax.Name = "txtYmax";
            this.help.SetShowHelp(this.txtYmax, ((bool)(resources.GetObject("txtYmax.ShowHelp"))));
            this.txtYmax.Value = "";
            // 
            // label4
            // 
            resources.ApplyResources(this.label4, "label4");
            this.label4.Name = "label4";
            this.help.SetShowHelp(this.label4, ((bool)(resources.GetObject("label4.ShowHelp"))));
            // 
            // txtTi
            // 
            this.txtTi.AcceptsTab = true;
            this.txtTi.BackColor = System.Drawing.SystemColors.Window;
            this.txtTi.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtTi.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtTi.Filter = RalroVio.Controls.ExTextBox.Filters.Floating;
            this.txtTi.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtTi, "txtTi");
            this.txtTi.Name = "txtTi";
            this.help.SetShowHelp(this.txtTi, ((bool)(resources.GetObject("txtTi.ShowHelp"))));
            this.txtTi.Value = "";
            // 
            // label5
            // 
            resources.ApplyResources(this.label5, "label5");
            this.label5.Name = "label5";
            this.help.SetShowHelp(this.label5, ((bool)(resources.GetObject("label5.ShowHelp"))));
            // 
            // txtYman
            // 
            this.txtYman.AcceptsTab = true;
            this.txtYman.BackColor = System.Drawing.SystemColors.Window;
            this.txtYman.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtYman.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtYman.Filter = RalroVio.Controls.ExTextBox.Filters.Floating;
            this.txtYman.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtYman, "txtYman");
            this.txtYman.Name = "txtYman";
            this.help.SetShowHelp(this.txtYman, ((bool)(resources.GetObject("txtYman.ShowHelp"))));
            this.txtYman.Value = "";
            // 
            // label8
            // 
            resources.ApplyResources(this.label8, "label8");
            this.label8.Name = "label8";
            this.help.SetShowHelp(this.label8, ((bool)(resources.GetObject("label8.ShowHelp"))));
            // 
            // chkAuto
            // 
            this.chkAuto.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chkAuto.Caption = "Automatico";
            this.chkAuto.Checked = false;
            this.chkAuto.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkAuto.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkAuto, "chkAuto");
            this.chkAuto.Name = "chkAuto";
            this.help.SetShowHelp(this.chkAuto, ((bool)(resources.GetObject("chkAuto.ShowHelp"))));
            this.chkAuto.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // $this
            // 
            resources.ApplyResources(this.help, "help");
            resources.ApplyResources(this, "$this");
            this.BackColor = System.Drawing.SystemColors.Window;
            this.Controls.Add(this.chkAuto);
            this.Controls.Add(this.txtYman);
            this.Controls.Add(this.txtTi);
            this.Controls.Add(this.txtYmax);
            this.Controls.Add(this.txtYmin);
            this.Controls.Add(this.txtBp);
            this.Controls.Add(this.cmbEU);
            this.Controls.Add(this.txtXp);
            this.Controls.Add(this.label8);
            this.Controls.Add(this.label5);
            this.Controls.Add(this.label4);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.lblBp);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.panBottom);
            this.Controls.Add(this.lblXp);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
            this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "UISPPIDSA";
            this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
            this.panBottom.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        /// <summary>
        /// If no unit matches the selected range, the handler returns before writing anything and
        /// leaves DialogResult unset.
        /// </summary>
        private void btnOK_Click(object sender, System.EventArgs e)
        {            
            EU selEU = null;
            EU.Ranges selRange = (EU.Ranges)cmbEU.SelectedItem;
            
            foreach (EU ieu in App.EUs)
            {
                if (selRange == ieu.Range)
                {
                    selEU = ieu;
                    break;
                }
            }

            if (selRange == EU.Ranges.ENTHALPY)
                selEU = m_euenthalpy;

            if (selEU == null) return;
            
            // The unit and the auto flag are written before any check. Each field is stored as
            // soon as it passes. A later failure puts back the unit and the setpoints the block
            // had before, and returns.
            byte[] setpoints = (byte[])m_block.PrimitiveModule.DefaultSetpointBuffer.Clone();
            // The previous range is kept so that every failure branch can put it back.
            EU.Ranges range = m_block.EURange;
            m_block.EURange = selRange;
            m_block.Auto = chkAuto.Checked;
            
            // "Me" is the parser variable for the value being converted. FormulaYInv maps display
            // units to raw, and FormulaY maps raw back.
            DoubleParser parser = new DoubleParser();
            parser.AddVariable("Me", 0);
            double param;
            string  str = "Xp";
            // The accepted raw range is -32767 to 32767, not down to Int16.MinValue.
            double  minValue = -Int16.MaxValue, maxValue = Int16.MaxValue;

            parser.SetVariableValue("Me", System.Convert.ToDouble(txtXp.Value));
            param = parser.Evaluate(selEU.FormulaYInv);

            if (param >= minValue && param <= maxValue)
            {
                // Convert.ToInt16 rounds to the nearest integer, so 12.6 stores 13.
                m_block.Sp = System.Convert.ToInt16(param);
            }
            else
            {
                // The message limits are the raw bounds passed through FormulaY. For the enthalpy
                // unit they show as -327.67 and 327.67 kJ/kg.
                parser.SetVariableValue("Me", minValue);
                double minY = parser.Evaluate(selEU.FormulaY);
                parser.SetVariableValue("Me", maxValue);
                double maxY = parser.Evaluate(selEU.FormulaY);

                MessageBox.Show(string.Format
                (
                    App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"), str, minY.ToString() + " " + selEU.UnitY, maxY.ToString() + " " + selEU.UnitY),
                    App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"),
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Stop
                );

                txtXp.Focus();
                m_block.EURange = range;
                setpoints.CopyTo(m_block.PrimitiveModule.DefaultSetpointBuffer, 0);
                return;
            }

            str = "Bp";
            // Bp has a raw floor of 20. With the enthalpy unit, typing 0.1 gives 10 and is
            // rejected, and the message gives 0.2 as the minimum.
            minValue = 20;
            maxValue = Int16.MaxValue;
            parser.SetVariableValue("Me", System.Convert.ToDouble(txtBp.Value));
            param = parser.Evaluate(selEU.FormulaYInv);

            if (param >= minValue && param <= maxValue)
                m_block.Bp = System.Convert.ToInt16(param);
            else
            {
                parser.SetVariableValue("Me", minValue);
                double minY = parser.Evaluate(selEU.FormulaY);
                parser.SetVariableValue("Me", maxValue);
                double maxY = parser.Evaluate(selEU.FormulaY);

                MessageBox.Show(string.Format
                (
                    App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"), str, minY.ToString() + " " + selEU.UnitY, maxY.ToString() + " " + selEU.UnitY),
                    App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"),
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Stop
                );

                txtBp.Focus();
                m_block.EURange = range;
                setpoints.CopyTo(m_block.PrimitiveModule.DefaultSetpointBuffer, 0);
                return;
            }

            str = "Ymin";
            minValue = 0;
            maxValue = UInt16.MaxValue;
            // 655.35 is 65535/100, so a percentage maps onto 0 to 65535. 50 gives 32767.5, which
            // Convert.ToUInt16 rounds to 32768, and 101 gives 66190.35, which is rejected.
            param = System.Convert.ToDouble(txtYmin.Value) * 655.35;
            // The unrounded value is kept for the later Ymin/Ymax comparison.
            double min = param;

            if (param >= minValue && param <= maxValue)
                m_block.Ymin = System.Convert.ToUInt16(param);
            else
            {
                MessageBox.Show(string.Format
                (
                    App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"), str, "0%", "100%"),
                    App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"),
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Stop
                );

                txtYmin.Focus();
                m_block.EURange = range;
                setpoints.CopyTo(m_block.PrimitiveModule.DefaultSetpointBuffer, 0);
                return;
            }

            str = "Ymax";
            minValue = 0;
            maxValue = UInt16.MaxValue;
            param = System.Convert.ToDouble(txtYmax.Value) * 655.35;

            double max = param;

            if (param >= minValue && param <= maxValue)
                m_block.Ymax = System.Convert.ToUInt16(param);
            else
            {
                MessageBox.Show(string.Format
                (
                    App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"), str, "0%", "100%"),
                    App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"),
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Stop
                );

                txtYmax.Focus();
                m_block.EURange = range;
                setpoints.CopyTo(m_block.PrimitiveModule.DefaultSetpointBuffer, 0);
                return;
            }

            str = "Yman";
            minValue = 0;
            maxValue = UInt16.MaxValue;
            param = System.Convert.ToDouble(txtYman.Value) * 655.35;

            if (param >= minValue && param <= maxValue)
                m_block.Yman = System.Convert.ToUInt16(param);
            else
            {
                MessageBox.Show(string.Format
                (
                    App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"), str, "0%", "100%"),
                    App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"),
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Stop
                );

                txtYman.Focus();
                m_block.EURange = range;
                setpoints.CopyTo(m_block.PrimitiveModule.DefaultSetpointBuffer, 0);
                return;
            }

            // The comparison uses the unscaled-back doubles, after both Ymin and Ymax have already
            // been written to the block. Equal values are rejected as well.
            if (min >= max)
            {
                MessageBox.Show(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_PIDYMINMAX"),
                    App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"),
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Stop
                );

                txtYmin.Focus();
                m_block.EURange = range;
                setpoints.CopyTo(m_block.PrimitiveModule.DefaultSetpointBuffer, 0);
                return;
            }

            // A Ti of 0 stores 0 directly and skips the floor of 20 loop periods.
            if ((float)txtTi.Value == 0)
            {
                m_block.Ti = 0;
            }
            else
            {
                str = "Ti";
                minValue = 20;
                maxValue = Int16.MaxValue;

                // Converts seconds into a count of PID loop periods. With a 100 ms loop, 5 s gives
                // 5 / 100 * 1000 = 50.
                param = System.Convert.ToDouble(txtTi.Value) / m_block.PIDLoopMilliseconds() * 1000;

                if (param >= minValue && param <= maxValue)
                    m_block.Ti = System.Convert.ToInt16(param);
                else
                {
                    // The limits go back into seconds. With a 100 ms loop, 20 periods is 2 s and
                    // 32767 periods is 3276.7 s.
                    double loopms = minValue * m_block.PIDLoopMilliseconds() / 1000;
                    double minY = loopms;
                    loopms = maxValue * m_block.PIDLoopMilliseconds() / 1000;
                    double maxY = loopms;

                    MessageBox.Show(string.Format
                    (
                        App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"), str, minY.ToString() + " s", maxY.ToString() + " s"),
                        App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"),
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Stop
                    );

                    txtTi.Focus();
                    m_block.EURange = range;
                    setpoints.CopyTo(m_block.PrimitiveModule.DefaultSetpointBuffer, 0);
                    return;
                }
            }

            // This is reached only when every field has passed, and setting DialogResult closes
            // the modal dialog with OK.
            this.DialogResult = DialogResult.OK;
        }

        private void btnCancel_Click(object sender, System.EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
        }

        /// <summary>
        /// Overwrites every box from the block's stored values, so any text typed earlier is
        /// discarded. m_eu must be non-null.
        /// </summary>
        private void FillData()
        {
            // Only Xp accepts negative input, which matches the signed range checked in
            // btnOK_Click.
            txtXp.Filter = RalroVio.Controls.ExTextBox.Filters.Floating | RalroVio.Controls.ExTextBox.Filters.Negative | RalroVio.Controls.ExTextBox.Filters.Integer;
            txtBp.Filter = RalroVio.Controls.ExTextBox.Filters.UFloating | RalroVio.Controls.ExTextBox.Filters.Float | RalroVio.Controls.ExTextBox.Filters.Integer;
            txtTi.Filter = RalroVio.Controls.ExTextBox.Filters.UFloating | RalroVio.Controls.ExTextBox.Filters.Float | RalroVio.Controls.ExTextBox.Filters.Integer;
            txtYmin.Filter = RalroVio.Controls.ExTextBox.Filters.UFloating | RalroVio.Controls.ExTextBox.Filters.Float | RalroVio.Controls.ExTextBox.Filters.Integer;
            txtYmax.Filter = RalroVio.Controls.ExTextBox.Filters.UFloating | RalroVio.Controls.ExTextBox.Filters.Float | RalroVio.Controls.ExTextBox.Filters.Integer;
            txtYman.Filter = RalroVio.Controls.ExTextBox.Filters.UFloating | RalroVio.Controls.ExTextBox.Filters.Float | RalroVio.Controls.ExTextBox.Filters.Integer;
            chkAuto.Checked = m_block.Auto;

            DoubleParser parser = new DoubleParser();
            parser.AddVariable("Me", 0);
            parser.SetVariableValue("Me", System.Convert.ToDouble(m_block.Sp));
            // The raw Sp goes through FormulaY and is then formatted with the unit's FormatY. With
            // the enthalpy unit, 2500 becomes "25.0".
            txtXp.Text = string.Format(m_eu.FormatY, Convert.ToSingle(parser.Evaluate(m_eu.FormulaY)));
            lblXp.Text = "Xp (" + m_eu.UnitY + ")";
            
            parser.SetVariableValue("Me", System.Convert.ToDouble(m_block.Bp));
            txtBp.Text = string.Format(m_eu.FormatY, Convert.ToSingle(parser.Evaluate(m_eu.FormulaY)));
            lblBp.Text = "Bp (" + m_eu.UnitY + ")";

            // This is the inverse of the ×655.35 scaling: a raw 32768 shows as 50.00.
            txtYmin.Text = string.Format("{0:#0.00}", m_block.Ymin / 655.35);
            txtYmax.Text = string.Format("{0:#0.00}", m_block.Ymax / 655.35);
            txtYman.Text = string.Format("{0:#0.00}", m_block.Yman / 655.35);
            // Ti is stored as loop periods and shown in seconds. 50 periods at 100 ms shows as
            // 5.00.
            txtTi.Text = string.Format("{0:#0.00}", m_block.PIDLoopMilliseconds() * m_block.Ti / 1000.0);

            // When the block's Xp pin is not hidden, the Xp box is disabled.
            if (!m_block.GetPin("Xp").Hide) txtXp.Enabled = false;

        }

        
        /// <summary>
        /// After the unit changes, FillData re-expresses the block's stored Sp and Bp in the new
        /// unit and relabels them. Nothing is written to the block until OK.
        /// </summary>
        private void cmbEU_SelectIndexChanged(object sender, System.EventArgs e)
        {
            EU.Ranges selRange = (EU.Ranges)cmbEU.SelectedItem;
            
            foreach (EU ieu in App.EUs)
            {
                if (ieu.Range == selRange)
                {
                    m_eu = ieu;
                    break;
                }
            }

            // This mirrors the enthalpy override in the constructor and in btnOK_Click, so that
            // all three pick the same unit.
            if (selRange == EU.Ranges.ENTHALPY)
                m_eu = m_euenthalpy;

            FillData();
        }

    }
    
}
