/*
 * A Windows Forms dialog that edits a PIDBlockSA: its engineering unit range, auto flag, Xp, Bp,
 * output limits Ymin, Ymax and Yman, and Ti. The constructor picks an EU whose range matches the
 * block and lists one combo entry per range, plus an enthalpy EU it builds itself. FillData then
 * turns the block's raw values into display text. Changing the combo picks a new m_eu and calls
 * FillData again. OK reverses each conversion and writes values straight into the block; at the
 * first rejected value it puts back the old range and a snapshot of the setpoint buffer, and the
 * dialog stays open.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Collections.Specialized;

using LorleLor.Math;
using RalroVio.Controls;

namespace PLCSketch
{
	/// <summary>
	/// Descrizione di riepilogo per UISPPIDSA.
	/// </summary>
	public class UISPPIDSA : System.Windows.Forms.Form
	{
		/// <summary>
		/// Block being edited; only the constructor that takes a block sets it, and FillData and OK
		/// both dereference it.
		/// </summary>
		protected PIDBlockSA m_block = null;
		/// <summary>
		/// EU used by FillData to convert raw Sp and Bp to display text; OK looks up its own EU
		/// from the combo instead of reading this.
		/// </summary>
		protected EU m_eu = null;
		protected ToolTip tlt;
		private TitleBar panBottom;
		protected RalroVio.Controls.exButton btnOK;
		protected RalroVio.Controls.exButton btnCancel;
		protected ExTextBox txtXp;
		private Label label2;
		private Label label3;
		private Label label4;
		private Label label5;
		private Label label8;
		protected ExTextBox txtBp;
		protected ExTextBox txtYmin;
		protected ExTextBox txtYmax;
		protected ExTextBox txtTi;
		protected ExTextBox txtYman;
		private Checker chkAuto;
		private SelectBox cmbEU;
		private Label lblXp;
		private Label lblBp;
		public System.Windows.Forms.HelpProvider help;
		/// <summary>
		/// Variabile di progettazione richiesta.
		/// </summary>
		private System.ComponentModel.IContainer components = null;
		/// <summary>
		/// Enthalpy unit built locally rather than taken from App.EUs; whenever the ENTHALPY range
		/// is chosen it replaces any App.EUs entry of that range.
		/// </summary>
		private EU m_euenthalpy;

		public UISPPIDSA()
		{
			//
			// Necessario per il supporto della finestra di progettazione
			//
			InitializeComponent();
		}

		public UISPPIDSA(PIDBlockSA block)
		{
			//
			// Necessario per il supporto della finestra di progettazione
			//
			InitializeComponent();

			m_block = block;
			help.SetHelpKeyword(this, block.Help3);

			ListDictionary eusadded = new ListDictionary();
			cmbEU.Clear();
			// m_eu keeps the first EU with the block's range, as OK does. Each range is listed
			// only once in the combo.
			foreach(EU eu in App.EUs)
			{
				if(eu.Range == m_block.EURange && m_eu == null)
				{
					m_eu = eu;
				}
				if(!eusadded.Contains(eu.Range))
				{
					cmbEU.AddItem(eu.Range, eu.GetRangeDescription());
					eusadded.Add(eu.Range, eu);
				}
			}

			// FormulaY divides the raw value by 100 and FormulaYInv multiplies by 100, so raw 2500
			// shows as 25.0 kJ/kg and 25.0 typed back becomes 2500.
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

			// Added after the loop; if the block uses the enthalpy range, this unit overrides
			// whatever the loop picked for m_eu.
			cmbEU.AddItem(m_euenthalpy.Range, m_euenthalpy.GetRangeDescription());
			if(m_block.EURange == EU.Ranges.ENTHALPY)
			{
				m_eu = m_euenthalpy;
			}

			// Set before the handler is attached below, so this selection does not trigger
			// cmbEU_SelectIndexChanged; FillData runs once, explicitly.
			cmbEU.SelectedItem = m_block.EURange;
			eusadded.Clear();

			// FillData dereferences m_eu, so a matching EU must have been found above.
			FillData();
			cmbEU.SelectIndexChanged += new SelectBox.SelectIndexChangedDelegate(cmbEU_SelectIndexChanged);
		}

		/// <summary>
		/// Pulire le risorse in uso.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Codice generato da Progettazione Windows Form

		/// <summary>
		/// Metodo necessario per il supporto della finestra di progettazione.
		/// Non modificare il contenuto del metodo con l'editor di codice.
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
			this.txtXp.Filter = ((RalroVio.Controls.ExTextBox.Filters)(0));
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
			this.panBottom.VTextAlign = RalroVio.Controls.VerticalAlignment.Center;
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
			this.txtBp.Filter = ((RalroVio.Controls.ExTextBox.Filters)(0));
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
			this.txtYmin.Filter = ((RalroVio.Controls.ExTextBox.Filters)(0));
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
			this.txtYmax.Filter = ((RalroVio.Controls.ExTextBox.Filters)(0));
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
			this.txtTi.Filter = ((RalroVio.Controls.ExTextBox.Filters)(0));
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
			this.txtYman.Filter = ((RalroVio.Controls.ExTextBox.Filters)(0));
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
			// UISPPIDSA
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
		#endregion

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			EU eu = null;
			// Same lookup as cmbEU_SelectIndexChanged: the first App.EUs entry with the selected
			// range, with enthalpy overriding it. If nothing matches, the method returns before
			// touching the block.
			EU.Ranges eutype = (EU.Ranges)cmbEU.SelectedItem;
			foreach(EU eut in App.EUs)
			{
				if(eutype == eut.Range)
				{
					eu = eut;
					break;
				}
			}

			if(eutype == EU.Ranges.ENTHALPY)
			{
				eu = m_euenthalpy;
			}

			if(eu == null)
			{
				return;
			}
			// Values are written to the block one by one as they pass. A later failure puts back
			// the unit and the setpoints the block had before, and returns.
			byte[] setpoints = (byte[])m_block.PrimitiveModule.DefaultSetpointBuffer.Clone();
			EU.Ranges range = m_block.EURange;
			m_block.EURange = eutype;
			m_block.Auto = chkAuto.Checked;

			DoubleParser dp = new DoubleParser();
			dp.AddVariable("Me", 0);

			string parname = "Xp";
			// Xp is bounded in raw units to ±Int16.MaxValue. The error message converts those
			// bounds with FormulaY; for enthalpy that is -327.67 to 327.67 kJ/kg.
			double minrange = -(double)Int16.MaxValue;
			double maxrange = Int16.MaxValue;

			dp.SetVariableValue("Me", Convert.ToDouble(txtXp.Value));
			double xpvalue = dp.Evaluate(eu.FormulaYInv);

			if( (xpvalue >= minrange) && (xpvalue <= maxrange))
			{
				// The value entered as Xp is stored in the block's Sp.
				m_block.Sp = Convert.ToInt16(xpvalue);
			}
			else
			{
				dp.SetVariableValue("Me", minrange);
				double min = dp.Evaluate(eu.FormulaY);
				dp.SetVariableValue("Me", maxrange);
				double max = dp.Evaluate(eu.FormulaY);
				MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"), parname, min.ToString() + " " + eu.UnitY, max.ToString() + " " + eu.UnitY), App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), MessageBoxButtons.OK, MessageBoxIcon.Error);
				txtXp.Focus();
				m_block.EURange = range;
				setpoints.CopyTo(m_block.PrimitiveModule.DefaultSetpointBuffer, 0);
				return;
			}

			parname = "Bp";
			// Bp needs at least 20 raw. With enthalpy, 0.1 kJ/kg gives raw 10 and is rejected, and
			// the message reports a minimum of 0.2.
			minrange = 20d;
			maxrange = Int16.MaxValue;

			dp.SetVariableValue("Me", Convert.ToDouble(txtBp.Value));
			double bpvalue = dp.Evaluate(eu.FormulaYInv);

			if( (bpvalue >= minrange) && (bpvalue <= maxrange))
			{
				m_block.Bp = Convert.ToInt16(bpvalue);
			}
			else
			{
				dp.SetVariableValue("Me", minrange);
				double min = dp.Evaluate(eu.FormulaY);
				dp.SetVariableValue("Me", maxrange);
				double max = dp.Evaluate(eu.FormulaY);
				MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"), parname, min.ToString() + " " + eu.UnitY, max.ToString() + " " + eu.UnitY), App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), MessageBoxButtons.OK, MessageBoxIcon.Error);
				txtBp.Focus();
				m_block.EURange = range;
				setpoints.CopyTo(m_block.PrimitiveModule.DefaultSetpointBuffer, 0);
				return;
			}

			parname = "Ymin";
			minrange = 0d;
			maxrange = UInt16.MaxValue;

			// Percent to raw 0..65535 at 655.35 per percent: 100 gives 65535, and 50 gives
			// 32767.5, which Convert.ToUInt16 rounds to the even 32768. Anything above 100% fails
			// the range test.
			double pidymin = Convert.ToDouble(txtYmin.Value) * 655.35d;
			double ymin = pidymin;

			if( (pidymin >= minrange) && (pidymin <= maxrange))
			{
				m_block.Ymin = Convert.ToUInt16(pidymin);
			}
			else
			{
				MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"), parname, "0%", "100%"), App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), MessageBoxButtons.OK, MessageBoxIcon.Error);
				txtYmin.Focus();
				m_block.EURange = range;
				setpoints.CopyTo(m_block.PrimitiveModule.DefaultSetpointBuffer, 0);
				return;
			}

			parname = "Ymax";
			minrange = 0d;
			maxrange = UInt16.MaxValue;
			double pidymax = Convert.ToDouble(txtYmax.Value) * 655.35d;
			double ymax = pidymax;

			if( (pidymax >= minrange) && (pidymax <= maxrange))
			{
				m_block.Ymax = Convert.ToUInt16(pidymax);
			}
			else
			{
				MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"), parname, "0%", "100%"), App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), MessageBoxButtons.OK, MessageBoxIcon.Error);
				txtYmax.Focus();
				m_block.EURange = range;
				setpoints.CopyTo(m_block.PrimitiveModule.DefaultSetpointBuffer, 0);
				return;
			}

			parname = "Yman";
			minrange = 0d;
			maxrange = UInt16.MaxValue;

			double pidyman = Convert.ToDouble(txtYman.Value) * 655.35d;
	
			if( (pidyman >= minrange) && (pidyman <= maxrange))
			{
				m_block.Yman = Convert.ToUInt16(pidyman);
			}
			else
			{
				MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"), parname, "0%", "100%"), App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), MessageBoxButtons.OK, MessageBoxIcon.Error);
				txtYman.Focus();
				m_block.EURange = range;
				setpoints.CopyTo(m_block.PrimitiveModule.DefaultSetpointBuffer, 0);
				return;
			}

			// Compared on the unrounded doubles, so equal limits are rejected too; Ymin and Ymax
			// are already written by now and are undone by the buffer restore.
			if(ymin >= ymax)
			{
				MessageBox.Show(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_PIDYMINMAX"), App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), MessageBoxButtons.OK, MessageBoxIcon.Error);
				txtYmin.Focus();
				m_block.EURange = range;
				setpoints.CopyTo(m_block.PrimitiveModule.DefaultSetpointBuffer, 0);
				return;
			}

			// A Ti of zero skips the range check and stores 0.
			if((float)txtTi.Value == 0)
			{
				m_block.Ti = 0;
			}
			else
			{
				parname = "Ti";
				minrange = 20d;
				maxrange = Int16.MaxValue;

				// Seconds to loop counts. With a 100 ms loop, 5 s gives 50 counts; the accepted
				// range of 20 to 32767 counts is 2 s to 3276.7 s.
				double result = Convert.ToDouble(txtTi.Value) / m_block.PIDLoopMilliseconds() * 1000d;

				if( (result >= minrange) && (result <= maxrange))
				{
					m_block.Ti = Convert.ToInt16(result);
				}
				else
				{
					double min = minrange * m_block.PIDLoopMilliseconds() / 1000d;
					double max = (double)maxrange * m_block.PIDLoopMilliseconds() / 1000d;
					MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"), parname, min.ToString() + " s", max.ToString() + " s"), App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), MessageBoxButtons.OK, MessageBoxIcon.Error);
					txtTi.Focus();
					m_block.EURange = range;
					setpoints.CopyTo(m_block.PrimitiveModule.DefaultSetpointBuffer, 0);
					return;
				}
			}

			// Reached only when every value passed.
			DialogResult = DialogResult.OK;
		}

		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			DialogResult = DialogResult.Cancel;
		}

		/// <summary>
		/// Sets the input filters, then shows the block's raw values: Sp and Bp go through
		/// m_eu.FormulaY and FormatY, the outputs are divided by 655.35 to get percent, and Ti
		/// counts are multiplied by the loop period in seconds. Each call rewrites every field from
		/// the block, so text typed before a unit change is replaced.
		/// </summary>
		private void FillData()
		{
			txtXp.Filter = RalroVio.Controls.ExTextBox.Filters.INT | RalroVio.Controls.ExTextBox.Filters.DECIMAL | RalroVio.Controls.ExTextBox.Filters.NEGATIVE;
			txtBp.Filter = RalroVio.Controls.ExTextBox.Filters.INT | RalroVio.Controls.ExTextBox.Filters.DECIMAL | RalroVio.Controls.ExTextBox.Filters.POSITIVE;
			txtTi.Filter = RalroVio.Controls.ExTextBox.Filters.INT | RalroVio.Controls.ExTextBox.Filters.DECIMAL | RalroVio.Controls.ExTextBox.Filters.POSITIVE;
			txtYmin.Filter = RalroVio.Controls.ExTextBox.Filters.INT | RalroVio.Controls.ExTextBox.Filters.DECIMAL | RalroVio.Controls.ExTextBox.Filters.POSITIVE;
			txtYmax.Filter = RalroVio.Controls.ExTextBox.Filters.INT | RalroVio.Controls.ExTextBox.Filters.DECIMAL | RalroVio.Controls.ExTextBox.Filters.POSITIVE;
			txtYman.Filter = RalroVio.Controls.ExTextBox.Filters.INT | RalroVio.Controls.ExTextBox.Filters.DECIMAL | RalroVio.Controls.ExTextBox.Filters.POSITIVE;

			chkAuto.Checked = m_block.Auto;

			DoubleParser parser = new DoubleParser();
			parser.AddVariable("Me", 0.0d);

			parser.SetVariableValue("Me", Convert.ToDouble(m_block.Sp));
			// Evaluated in double and converted to float before FormatY is applied.
			txtXp.Text = string.Format(m_eu.FormatY, Convert.ToSingle(parser.Evaluate(m_eu.FormulaY)));
			lblXp.Text = "Xp (" + m_eu.UnitY + ")";

			parser.SetVariableValue("Me", Convert.ToDouble(m_block.Bp));
			txtBp.Text = string.Format(m_eu.FormatY, Convert.ToSingle(parser.Evaluate(m_eu.FormulaY)));
			lblBp.Text = "Bp (" + m_eu.UnitY + ")" ;

			txtYmin.Text = string.Format("{0:#0.00}", m_block.Ymin / 655.35d);
			txtYmax.Text = string.Format("{0:#0.00}", m_block.Ymax / 655.35);
			txtYman.Text = string.Format("{0:#0.00}", m_block.Yman / 655.35);
			txtTi.Text = string.Format("{0:#0.00}", (m_block.PIDLoopMilliseconds() * m_block.Ti) / 1000d);

			// Xp is editable only while the block's "Xp" pin is hidden.
			if(!m_block.GetPin("Xp").Hide)
			{
				txtXp.Enabled = false;
			}
		}

		/// <summary>
		/// Keeps m_eu in step with the combo and redraws the fields in the new unit from the
		/// block's stored raw values.
		/// </summary>
		private void cmbEU_SelectIndexChanged(object sender, System.EventArgs e)
		{
			EU.Ranges eutype = (EU.Ranges)cmbEU.SelectedItem;
			foreach(EU eut in App.EUs)
			{
				if(eutype == eut.Range)
				{
					m_eu = eut;
					break;
				}
			}

			if(eutype == EU.Ranges.ENTHALPY)
			{
				m_eu = m_euenthalpy;
			}

			FillData();
		}
	
	}
}
