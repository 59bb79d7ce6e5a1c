/*
 * Edits an on/off block's settings in a modal dialog. The constructor fills a unit combo from
 * App.EUs plus a built-in enthalpy unit and picks the unit that matches the block's range.
 * FillData then shows the block's raw Sp, Spinv and Bp converted through that unit's FormulaY, and
 * changing the unit runs FillData again from the block's stored values. On OK, each text is
 * converted back to a raw short through FormulaYInv and range-checked; the first failure shows an
 * error, focuses that box and returns. The block is changed only once all three values pass.
 */
using System;
using System.Collections.Specialized;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data;
using LorleLor;
using RalroVio;
using RalroVio.Controls;

namespace PLCSketch
{
	public class UISPROnOffWce : System.Windows.Forms.Form
	{
		/// <summary>
		/// The block being edited; FillData reads it, and only btnOK_Click writes it.
		/// </summary>
		protected ROnOffBlockWce m_block;
		/// <summary>
		/// Unit that converts between the block's raw integers and the shown values; set by the
		/// constructor and by the unit combo handler, and needed before FillData runs.
		/// </summary>
		protected EU m_eu;
		protected System.Windows.Forms.ToolTip tlt;
		private RalroVio.Controls.TitleBar panBottom;
		protected RalroVio.Controls.exButton btnOK;
		protected RalroVio.Controls.exButton btnCancel; 
		protected RalroVio.Controls.ExTextBox txtXp;                                                         
		private System.Windows.Forms.Label label2;
		protected RalroVio.Controls.ExTextBox txtBp; 
		private RalroVio.Controls.Checker chkAuto;
		private RalroVio.Controls.SelectBox cmbEU;
		private System.Windows.Forms.Label lblXp;
		private System.Windows.Forms.Label lblBp;
		private RalroVio.Controls.Checker chkY1Man;
		private RalroVio.Controls.Checker chkY2Man;
		private RalroVio.Controls.Checker chkY3Man;
		private RalroVio.Controls.Checker chkY4Man;
		public System.Windows.Forms.HelpProvider help;
		private System.ComponentModel.IContainer components;

        protected RalroVio.Controls.ExTextBox txtXpi;
        private System.Windows.Forms.Label lblXpi;
        /// <summary>
        /// Enthalpy unit built in the constructor and absent from App.EUs; both unit lookups switch
        /// to it when the enthalpy range is chosen.
        /// </summary>
        EU m_euenthalpy;

		public UISPROnOffWce()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}

        /// <summary>
        /// Opens with the block's own help keyword, current unit and values.
        /// </summary>
        public UISPROnOffWce(ROnOffBlockWce block) {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();

            m_block = block;
            help.SetHelpKeyword(this, block.Help3);

            // Keyed by range so the combo lists each range once, even when App.EUs holds several
            // units for it.
            System.Collections.Specialized.ListDictionary hash = new System.Collections.Specialized.ListDictionary();

            chkY1Man.Visible = false;
            chkY3Man.Visible = false;
            chkY3Man.Visible = false;
            chkY4Man.Visible = false;

            cmbEU.Clear();
            foreach (EU eu in App.EUs) {
                if (eu.Range == m_block.EURange && m_eu == null) {
                    // When several EUs share the block's range, the first one wins, as in OK.
                    m_eu = eu;
                }
                if (hash.Contains(eu.Range) == false) {
                    cmbEU.AddItem(eu.Range, eu.GetRangeDescription());
                    hash.Add(eu.Range, eu);
                }
            }

            // Appended after the loop with Y = raw/100 kJ/kg; for example, a stored 1250 shows as
            // 12.5, and typing 12.5 stores 1250.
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

            if (m_block.EURange == EU.Ranges.ENTHALPY) {
                m_eu = m_euenthalpy;
            }

            // Selects by range value, which matches the keys passed to AddItem above.
            cmbEU.SelectedItem = m_block.EURange;
            hash.Clear();

            FillData();

            // Subscribed only after the initial selection and FillData, so setting SelectedItem
            // above does not run the handler.
            cmbEU.SelectIndexChanged += new RalroVio.Controls.SelectBox.SelectIndexChangedDelegate(cmbEU_SelectIndexChanged);
        }

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				// components owns the tooltip created with it in InitializeComponent.
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UISPROnOffWce));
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
            this.chkAuto = new RalroVio.Controls.Checker();
            this.chkY1Man = new RalroVio.Controls.Checker();
            this.chkY2Man = new RalroVio.Controls.Checker();
            this.chkY3Man = new RalroVio.Controls.Checker();
            this.chkY4Man = new RalroVio.Controls.Checker();
            this.help = new System.Windows.Forms.HelpProvider();
            this.txtXpi = new RalroVio.Controls.ExTextBox();
            this.lblXpi = new System.Windows.Forms.Label();
            this.panBottom.SuspendLayout();
            this.SuspendLayout();
            // 
            // txtXp
            // 
            this.txtXp.AcceptsTab = true;
            this.txtXp.BackColor = System.Drawing.SystemColors.Window;
            this.txtXp.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtXp.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtXp.Filter = RalroVio.Controls.ExTextBox.Filters.None;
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
            this.btnOK.Caption = "Ok";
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
            this.txtBp.Filter = RalroVio.Controls.ExTextBox.Filters.None;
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
            // chkY1Man
            // 
            this.chkY1Man.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chkY1Man.Caption = "Manuale Y1";
            this.chkY1Man.Checked = false;
            this.chkY1Man.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkY1Man.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkY1Man, "chkY1Man");
            this.chkY1Man.Name = "chkY1Man";
            this.help.SetShowHelp(this.chkY1Man, ((bool)(resources.GetObject("chkY1Man.ShowHelp"))));
            this.chkY1Man.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // chkY2Man
            // 
            this.chkY2Man.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chkY2Man.Caption = "Manuale Y2";
            this.chkY2Man.Checked = false;
            this.chkY2Man.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkY2Man.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkY2Man, "chkY2Man");
            this.chkY2Man.Name = "chkY2Man";
            this.help.SetShowHelp(this.chkY2Man, ((bool)(resources.GetObject("chkY2Man.ShowHelp"))));
            this.chkY2Man.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // chkY3Man
            // 
            this.chkY3Man.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chkY3Man.Caption = "Manuale Y3";
            this.chkY3Man.Checked = false;
            this.chkY3Man.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkY3Man.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkY3Man, "chkY3Man");
            this.chkY3Man.Name = "chkY3Man";
            this.help.SetShowHelp(this.chkY3Man, ((bool)(resources.GetObject("chkY3Man.ShowHelp"))));
            this.chkY3Man.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // chkY4Man
            // 
            this.chkY4Man.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chkY4Man.Caption = "Manuale Y4";
            this.chkY4Man.Checked = false;
            this.chkY4Man.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkY4Man.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkY4Man, "chkY4Man");
            this.chkY4Man.Name = "chkY4Man";
            this.help.SetShowHelp(this.chkY4Man, ((bool)(resources.GetObject("chkY4Man.ShowHelp"))));
            this.chkY4Man.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // help
            // 
            resources.ApplyResources(this.help, "help");
            // 
            // txtXpi
            // 
            this.txtXpi.AcceptsTab = true;
            this.txtXpi.BackColor = System.Drawing.SystemColors.Window;
            this.txtXpi.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtXpi.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtXpi.Filter = RalroVio.Controls.ExTextBox.Filters.None;
            this.txtXpi.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtXpi, "txtXpi");
            this.txtXpi.Name = "txtXpi";
            this.help.SetShowHelp(this.txtXpi, ((bool)(resources.GetObject("txtXpi.ShowHelp"))));
            this.txtXpi.Value = "";
            // 
            // lblXpi
            // 
            resources.ApplyResources(this.lblXpi, "lblXpi");
            this.lblXpi.Name = "lblXpi";
            this.help.SetShowHelp(this.lblXpi, ((bool)(resources.GetObject("lblXpi.ShowHelp"))));
            // 
            // UISPROnOffWce
            // 
            resources.ApplyResources(this, "$this");
            this.BackColor = System.Drawing.SystemColors.Window;
            this.Controls.Add(this.txtXpi);
            this.Controls.Add(this.lblXpi);
            this.Controls.Add(this.chkY4Man);
            this.Controls.Add(this.chkY3Man);
            this.Controls.Add(this.chkY2Man);
            this.Controls.Add(this.chkY1Man);
            this.Controls.Add(this.chkAuto);
            this.Controls.Add(this.txtBp);
            this.Controls.Add(this.cmbEU);
            this.Controls.Add(this.txtXp);
            this.Controls.Add(this.lblBp);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.panBottom);
            this.Controls.Add(this.lblXp);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
            this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "UISPROnOffWce";
            this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
            this.panBottom.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
		#endregion

		/// <summary>
		/// Converts each typed value to raw units, checks it against its limits and writes the
		/// block only when all checks pass.
		/// </summary>
		private void btnOK_Click(object sender, System.EventArgs e) {
            EU eu = null;
            // Takes the first EU in App.EUs with this range, the same way the constructor picks
            // one; the enthalpy range always uses m_euenthalpy instead.
            EU.Ranges range = (EU.Ranges)cmbEU.SelectedItem;

            foreach (EU enu in App.EUs) {
                if (range == enu.Range) {
                    eu = enu;
                    break;
                }
            }
            if (range == EU.Ranges.ENTHALPY) {
                eu = m_euenthalpy;
            }
            // With no unit for the range, the method returns without a message and stores nothing.
            if (eu == null) {
                return;
            }

            double value;
            short sp, spinv;
            string info;
            double min;
            double max;
            double outLow;
            double outHigh;
            // Every formula is written in terms of the variable Me, which the parser sets before
            // each Evaluate.
            LorleLor.Math.DoubleParser parser = new LorleLor.Math.DoubleParser();

            parser.AddVariable("Me", 0);

            info = "Xp";
            // Raw limits that keep the result inside a short.
            min = -32767;
            max = 32767;
            parser.SetVariableValue("Me", Convert.ToDouble(txtXp.Value));
            // Display to raw: with enthalpy, 12.5 gives 1250, which passes; 400 gives 40000, which
            // fails.
            value = parser.Evaluate(eu.FormulaYInv);
            if (value >= min && value <= max) {
                // Convert.ToInt16 rounds to the nearest whole number, so 1250.4 is stored as 1250.
                sp = Convert.ToInt16(value);
            }
            else {
                // Shows the raw limits in the display unit; for enthalpy they read -327.67 and
                // 327.67 kJ/kg.
                parser.SetVariableValue("Me", min);
                outLow = parser.Evaluate(eu.FormulaY);
                parser.SetVariableValue("Me", max);
                outHigh = parser.Evaluate(eu.FormulaY);

                MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"), info, (outLow.ToString() + " " + eu.UnitY), (outHigh.ToString() + " " + eu.UnitY)), App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                txtXp.Focus();
                return;
            }

            info = "Xpi";
            min = -32767;
            max = 32767;
            // Same conversion and limits as Xp, applied to the Xpi box.
            parser.SetVariableValue("Me", Convert.ToDouble(txtXpi.Value));
            value = parser.Evaluate(eu.FormulaYInv);
            if (value >= min && value <= max) {
                spinv = Convert.ToInt16(value);
            }
            else {
                parser.SetVariableValue("Me", min);
                outLow = parser.Evaluate(eu.FormulaY);
                parser.SetVariableValue("Me", max);
                outHigh = parser.Evaluate(eu.FormulaY);

                MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"), info, (outLow.ToString() + " " + eu.UnitY), (outHigh.ToString() + " " + eu.UnitY)), App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                txtXpi.Focus();
                return;
            }

            info = "Bp";
            // Bp has a raw floor of 20, so with enthalpy the smallest accepted D is 0.2 kJ/kg.
            min = 20;
            max = 32767;
            // txtBp's Integer filter keeps the text, so an empty or bad entry gives NaN, which the
            // range check refuses.
            double bp;
            parser.SetVariableValue("Me", double.TryParse(Convert.ToString(txtBp.Value), out bp) ? bp : double.NaN);
            value = parser.Evaluate(eu.FormulaYInv);
            if (value >= min && value <= max) {
                m_block.Bp = Convert.ToInt16(value);
            }
            else {
                parser.SetVariableValue("Me", min);
                outLow = parser.Evaluate(eu.FormulaY);
                parser.SetVariableValue("Me", max);
                outHigh = parser.Evaluate(eu.FormulaY);

                MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"), info, (outLow.ToString() + " " + eu.UnitY), (outHigh.ToString() + " " + eu.UnitY)), App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                txtBp.Focus();
                return;
            }

			// Nothing is stored until every check has passed.
			m_block.Auto = chkAuto.Checked;
			// Saves the range and not the unit object, so the next dialog looks the unit up again
			// by range.
			m_block.EURange = range;
			m_block.Sp = sp;
			m_block.Spinv = spinv;
			// All four manual flags are saved, including those whose boxes FillData hid.
			m_block.Y1Man = chkY1Man.Checked;
			m_block.Y2Man = chkY2Man.Checked;
			m_block.Y3Man = chkY3Man.Checked;
			m_block.Y4Man = chkY4Man.Checked;

			this.DialogResult = DialogResult.OK;
		}

		private void btnCancel_Click(object sender, System.EventArgs e) {
			this.DialogResult = DialogResult.Cancel;
		}

        /// <summary>
        /// Loads the block's stored values into the controls through m_eu. Text already typed in
        /// the boxes is overwritten.
        /// </summary>
        private void FillData() {
            // Set Filters
            txtXp.Filter = ExTextBox.Filters.Float;
            txtXpi.Filter = ExTextBox.Filters.Float;
            txtBp.Filter = ExTextBox.Filters.Integer;

            chkAuto.Checked = m_block.Auto;

            LorleLor.Math.DoubleParser parser = new LorleLor.Math.DoubleParser();

            parser.AddVariable("Me", 0);
            parser.SetVariableValue("Me", Convert.ToDouble(m_block.Sp));
            // FormatY sets the decimals shown; with "{0:0.0}", a raw 1250 reads 12.5.
            txtXp.Text = string.Format(m_eu.FormatY, Convert.ToSingle(parser.Evaluate(m_eu.FormulaY)));
            lblXp.Text = "Xp (" + m_eu.UnitY + ")";

            parser.SetVariableValue("Me", Convert.ToDouble(m_block.Spinv));
            txtXpi.Text = string.Format(m_eu.FormatY, Convert.ToSingle(parser.Evaluate(m_eu.FormulaY)));
            lblXpi.Text = "Xpi (" + m_eu.UnitY + ")";

            parser.SetVariableValue("Me", Convert.ToDouble(m_block.Bp));
            txtBp.Text = string.Format(m_eu.FormatY, Convert.ToSingle(parser.Evaluate(m_eu.FormulaY)));
            // Bp is shown under the label D.
            lblBp.Text = "D (" + m_eu.UnitY + ")";

            // Xp stays editable only when the block's Xp pin is hidden.
            if (m_block.GetPin("Xp").Hide == false) {
                txtXp.Enabled = false;
            }

            // Hides all four boxes, then shows them again by Steps; Steps 2 shows only Y1 and Y2.
            // Their checked states load from the block whether shown or not.
            chkY1Man.Visible = false;
            chkY2Man.Visible = false;
            chkY3Man.Visible = false;
            chkY4Man.Visible = false;

            chkY1Man.Checked = m_block.Y1Man;
            chkY2Man.Checked = m_block.Y2Man;
            chkY3Man.Checked = m_block.Y3Man;
            chkY4Man.Checked = m_block.Y4Man;

            int steps = m_block.Steps;

            if (steps >= 1) {
                chkY1Man.Visible = true;
            }

            if (steps >= 2) {
                chkY2Man.Visible = true;
            }

            if (steps >= 3) {
                chkY3Man.Visible = true;
            }

            if (steps >= 4) {
                chkY4Man.Visible = true;
            }

        }

        /// <summary>
        /// Switching the unit shows the block's stored values again in the new unit, so any text
        /// typed before the switch is lost.
        /// </summary>
        private void cmbEU_SelectIndexChanged(object sender, EventArgs e) {
            EU.Ranges range = (EU.Ranges)cmbEU.SelectedItem;

            // First match wins, the same rule the constructor and OK use.
            foreach (EU enu in App.EUs) {
                if (enu.Range == range) {
                    m_eu = enu;
                    break;
                }
            }

            if (range == EU.Ranges.ENTHALPY) {
                m_eu = m_euenthalpy;
            }

            FillData();
        }
	}
}
