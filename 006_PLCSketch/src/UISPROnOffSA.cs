/*
 * A dialog that edits an on/off block's Xp setpoint, D band (stored as Bp), auto flag,
 * engineering-unit range and per-step manual flags. The constructor fills the unit selector from
 * App.EUs plus a locally built enthalpy unit, resolves the block's current unit into m_eu and
 * calls FillData. FillData converts the block's raw Sp and Bp through the unit's FormulaY for
 * display. Changing the selected unit re-resolves m_eu and refills the fields. OK converts typed
 * values back with FormulaYInv, checks them against raw limits, and writes to the block only when
 * they pass.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Data;
using System.Windows.Forms;
using LorleLor.Math;
using App = PLCSketch.Properties;

namespace PLCSketch {
	public class UISPROnOffSA : Form {
		/// <summary>
		/// Block being edited in place; only btnOK_Click writes to it.
		/// </summary>
		protected ROnOffBlockSA m_block;
		/// <summary>
		/// Unit used by FillData to format values; FillData dereferences it, so it must be resolved
		/// before that call.
		/// </summary>
		protected EU m_eu;
		protected System.Windows.Forms.ToolTip tlt;
		
		/// <summary>
		/// Builds the controls only; with no block, m_block stays null and FillData is not run.
		/// </summary>
		public UISPROnOffSA() {
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}

		public UISPROnOffSA(ROnOffBlockSA block) {
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			m_block = block;

            help.SetHelpKeyword(this, block.Help3);

			// Keyed by range so each range is added to cmbEU once, even when several App.EUs
			// entries share it.
			System.Collections.Specialized.ListDictionary le = new System.Collections.Specialized.ListDictionary();

			chkY1Man.Visible =
			chkY3Man.Visible =
			chkY3Man.Visible =
			chkY4Man.Visible = false;
			
            cmbEU.Clear();
			foreach (EU eu in App.EUs) {
				// The null test keeps the first App.EUs entry whose range matches the block's
				// range.
				if (m_eu == null && eu.Range == m_block.EURange)
					m_eu = eu;

                if (!le.Contains(eu.Range)) {
                    cmbEU.AddItem(eu.Range, eu.GetRangeDescription());
                    le.Add(eu.Range, eu);
                }
			}

			// Enthalpy unit built here rather than taken from App.EUs: raw values are divided by
			// 100 for display, so raw 2500 shows as "25.0" kJ/kg.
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

			// Overrides any App.EUs match, so enthalpy always uses the local unit.
			if (m_block.EURange == EU.Ranges.ENTHALPY)
				m_eu = m_euenthalpy;

            cmbEU.SelectedItem = m_block.EURange;
            le.Clear();

			FillData();

			// Subscribed after the initial selection, so setting SelectedItem above does not run
			// the handler.
			cmbEU.SelectIndexChanged += new RalroVio.Controls.SelectBox.SelectIndexChangedDelegate(cmbEU_SelectIndexChanged);
        }

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing ) {
			if( disposing ) {
				if (components != null) {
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
		private void InitializeComponent() {
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UISPROnOffSA));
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
			this.panBottom.SuspendLayout();
			this.SuspendLayout();
			// 
			// txtXp
			// 
			this.txtXp.AcceptsTab = true;
			this.txtXp.BackColor = System.Drawing.SystemColors.Window;
			this.txtXp.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtXp.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtXp.Filter = 0;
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
			this.panBottom.VTextAlign = (RalroVio.Controls.VerticalAlignment)1;
			// 
			// btnOK
			// 
			resources.ApplyResources(this.btnOK, "btnOK");
			this.btnOK.BackColor = System.Drawing.SystemColors.Control;
			this.btnOK.ButtonBorderColor = System.Drawing.Color.FromArgb(112, 112, 112);
			this.btnOK.ButtonEndColor = System.Drawing.Color.FromArgb(192, 192, 255);
			this.btnOK.ButtonStartColor = System.Drawing.Color.FromArgb(0, 0, 192);
			this.btnOK.Caption = "Ok";
			this.btnOK.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnOK.ForeColor = System.Drawing.Color.White;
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
			this.btnCancel.ButtonBorderColor = System.Drawing.Color.FromArgb(112, 112, 112);
			this.btnCancel.ButtonEndColor = System.Drawing.Color.FromArgb(192, 192, 255);
			this.btnCancel.ButtonStartColor = System.Drawing.Color.FromArgb(0, 0, 192);
			this.btnCancel.Caption = "Annulla";
			this.btnCancel.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.ForeColor = System.Drawing.Color.White;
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
			this.txtBp.Filter = 0;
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
			this.chkAuto.BorderColor = System.Drawing.Color.FromArgb(224, 224, 224);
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
			this.chkY1Man.BorderColor = System.Drawing.Color.FromArgb(224, 224, 224);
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
			this.chkY2Man.BorderColor = System.Drawing.Color.FromArgb(224, 224, 224);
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
			this.chkY3Man.BorderColor = System.Drawing.Color.FromArgb(224, 224, 224);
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
			this.chkY4Man.BorderColor = System.Drawing.Color.FromArgb(224, 224, 224);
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
			// UISPROnOffSA
			// 
			resources.ApplyResources(this, "$this");
			this.BackColor = System.Drawing.SystemColors.Window;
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
			this.Name = "UISPROnOffSA";
			this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
			this.panBottom.ResumeLayout(false);
			this.ResumeLayout(false);
			this.PerformLayout();
		}
		#endregion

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
        private IContainer components;
        private EU m_euenthalpy;

		#region buttons

		private void btnOK_Click(System.Object sender, EventArgs e) {
            EU eu = null;
            EU.Ranges erange = (EU.Ranges)cmbEU.SelectedItem;
			foreach (EU eui in App.EUs) {
				if (erange == eui.Range) {
					eu = eui;
					break;
				}
			}
			// Same enthalpy override as in the constructor.
			if (erange == EU.Ranges.ENTHALPY)
				eu = m_euenthalpy;
			// With no unit for the range, returns without touching the block.
			if (eu == null)
				return;

			// "Me" holds the raw value when FormulaY is evaluated and the displayed value when
			// FormulaYInv is evaluated.
			DoubleParser parser = new DoubleParser();
			parser.AddVariable("Me", 0);

			double val;
			short sp = 0;
			string yname = "Xp";
			// Raw limits of ±32767 keep the result within Int16 for Convert.ToInt16, which rounds.
			// With enthalpy, typing 25.0 gives 2500, which is accepted.
			double minValue = -32767;
			double maxValue = 32767;
			parser.SetVariableValue("Me", Convert.ToDouble(txtXp.Value));
			val = parser.Evaluate(eu.FormulaYInv);
			if (val >= minValue && val <= maxValue) {
				sp = Convert.ToInt16(val);
			} else {
				// Raw limits are converted to display units for the message; with enthalpy they
				// read -327.67 and 327.67 kJ/kg.
				parser.SetVariableValue("Me", minValue);
				double minInfo = parser.Evaluate(eu.FormulaY);
				parser.SetVariableValue("Me", maxValue);
				double maxInfo = parser.Evaluate(eu.FormulaY);
				MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"), yname, (minInfo.ToString() + " " + eu.UnitY), (maxInfo.ToString() + " " + eu.UnitY)),
					App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), MessageBoxButtons.OK, MessageBoxIcon.Error);
				txtXp.Focus();
				return;
			}

			yname = "Bp";
			// Raw D floor of 20; with enthalpy the smallest accepted entry is 0.2.
			minValue = 20;
			maxValue = 32767;
			parser.SetVariableValue("Me", Convert.ToDouble(txtBp.Value));
			val = parser.Evaluate(eu.FormulaYInv);
			if (val >= minValue && val <= maxValue) {
				// Block fields are written only after both checks pass, so a rejected D leaves the
				// block unchanged.
				m_block.Auto = chkAuto.Checked;
				m_block.EURange = erange;
				m_block.Sp = sp;
                m_block.Bp = Convert.ToInt16(val);
			} else {
				parser.SetVariableValue("Me", minValue);
				double minInfo = parser.Evaluate(eu.FormulaY);
				parser.SetVariableValue("Me", maxValue);
				double maxInfo = parser.Evaluate(eu.FormulaY);
				MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"), yname, (minInfo.ToString() + " " + eu.UnitY), (maxInfo.ToString() + " " + eu.UnitY)),
					App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), MessageBoxButtons.OK, MessageBoxIcon.Error);
				txtBp.Focus();
				return;
			}

            m_block.Y1Man = chkY1Man.Checked;
            m_block.Y2Man = chkY2Man.Checked;
            m_block.Y3Man = chkY3Man.Checked;
            m_block.Y4Man = chkY4Man.Checked;

            DialogResult = DialogResult.OK;
		}

		private void btnCancel_Click(System.Object sender, EventArgs e) {
			DialogResult = DialogResult.Cancel; 
		}
		#endregion

		/// <summary>
		/// Pushes the block's raw values into the controls through m_eu; called again on every unit
		/// change.
		/// </summary>
		private void FillData() {
			txtXp.Filter = RalroVio.Controls.ExTextBox.Filters.REAL_NUMBER;
            txtBp.Filter = RalroVio.Controls.ExTextBox.Filters.REAL_POSITIVENUMBER;
			chkAuto.Checked = m_block.Auto;

			DoubleParser parser = new DoubleParser();
			parser.AddVariable("Me", 0);
			parser.SetVariableValue("Me", Convert.ToDouble(m_block.Sp));
			// The value is cast to float before FormatY is applied.
			txtXp.Text = string.Format(m_eu.FormatY, (float)parser.Evaluate(m_eu.FormulaY));
			lblXp.Text = "Xp (" + m_eu.UnitY + ")";
			parser.SetVariableValue("Me", Convert.ToDouble(m_block.Bp));
			txtBp.Text = string.Format(m_eu.FormatY, (float)parser.Evaluate(m_eu.FormulaY));
			lblBp.Text = "D (" + m_eu.UnitY + ")";
			// The Xp box is editable only while the block's Xp pin is hidden.
			if (!m_block.GetPin("Xp").Hide) {
				txtXp.Enabled = false;
			}

            chkY1Man.Visible = false;
            chkY2Man.Visible = false;
            chkY3Man.Visible = false;
            chkY4Man.Visible = false;
            chkY1Man.Checked = m_block.Y1Man;
            chkY2Man.Checked = m_block.Y2Man;
            chkY3Man.Checked = m_block.Y3Man;
            chkY4Man.Checked = m_block.Y4Man;
            // Steps decides how many manual boxes show: 2 shows Y1 and Y2, 0 or less shows none,
            // and anything above 4 shows all four.
            int ns = m_block.Steps;
            if (ns >= 1)
                chkY1Man.Visible = true;
            if (ns >= 2)
                chkY2Man.Visible = true;
            if (ns >= 3)
                chkY3Man.Visible = true;
            if (ns >= 4)
                chkY4Man.Visible = true;
		}

		/// <summary>
		/// Re-displays the block's stored raw values in the new unit; text typed but not saved is
		/// overwritten.
		/// </summary>
		private void cmbEU_SelectIndexChanged(System.Object sender, EventArgs e) {
            EU.Ranges erange = (EU.Ranges)cmbEU.SelectedItem;
			foreach (EU eui in App.EUs) {
				// If no entry matches and the range is not enthalpy, m_eu keeps its previous unit.
				if (eui.Range == erange) {
					m_eu = eui;
					break;
				}
			}
			if (erange == EU.Ranges.ENTHALPY)
				m_eu = m_euenthalpy;
			FillData();
		}
	}
}
