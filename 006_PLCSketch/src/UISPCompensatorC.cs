/*
 * Shows a dialog that edits the four X/Y calibration points of a compensator block, with each axis
 * shown in a unit the user picks. The constructor fills the two unit lists from the block's pin
 * type and selects the block's stored ranges. It then hooks the list-change handler and calls it
 * once. That handler resolves the chosen units into m_euX and m_euY and calls FillData, which
 * turns the block's raw point values into display text. btnOK_Click converts the eight texts back
 * to raw values and writes them to the block one by one, restoring the previous ranges and
 * setpoint buffer if any value falls outside the raw limits.
 */
using System;
using System.Drawing;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Windows.Forms;

using LorleLor;
using LorleLor.Math;
using RalroVio;
using RalroVio.Controls;

namespace PLCSketch
{
	/// <summary>
	/// UISPCompensatorC
	/// </summary>
	public class UISPCompensatorC : Form
	{
		/// <summary>
		/// Block whose points and unit ranges are read by FillData and written directly by
		/// btnOK_Click.
		/// </summary>
		protected CompensatorBlockC m_block;

		/// <summary>
		/// Units used to convert between raw point values and displayed text for the X and Y axes;
		/// the constructor sets them and cmbEU_SelectIndexChanged reassigns them on every list
		/// change.
		/// </summary>
		protected EU m_euX;
		protected EU m_euY;
		/// <summary>
		/// Built in the constructor only when the X pin is not integer; otherwise they stay null.
		/// </summary>
		protected EU m_euPercentual;
		protected EU m_euNumber;

		#region "parti locali" ----------------------------------------------------
		protected ToolTip tlt;

		private RalroVio.Controls.TitleBar panBottom;
		protected exButton btnOK;
		protected exButton btnCancel;
		private Label label2;
		public HelpProvider help;
		protected RalroVio.Controls.ExTextBox txtXp1;
		private RalroVio.Controls.SelectBox cmbEUX;
		protected RalroVio.Controls.ExTextBox txtYp1;
		private RalroVio.Controls.SelectBox cmbEUY;
		private Label label1;
		protected RalroVio.Controls.ExTextBox txtYp2;
		protected RalroVio.Controls.ExTextBox txtXp2;
		protected RalroVio.Controls.ExTextBox txtYp3;
		protected RalroVio.Controls.ExTextBox txtXp3;
		protected RalroVio.Controls.ExTextBox txtYp4;
		protected RalroVio.Controls.ExTextBox txtXp4;
		private Label lblXp1;
		private Label lblYp1;
		private Label lblYp2;
		private Label lblXp2;
		private Label lblYp3;
		private Label lblXp3;
		private Label lblYp4;
		private Label lblXp4;
		private System.ComponentModel.IContainer components;

		#endregion

		#region "Costruttori" -----------------------------------------------------

		/// <summary>
		/// Inizializza nuova istanza di UISPCompensatorC
		/// </summary>
		public UISPCompensatorC()
		{
			// Parameterless form with no block; the handlers that use m_block are not usable from
			// this path.
			InitializeComponent();
		}

		/// <summary>
		/// Inizializza nuova istanza di UISPCompensatorC per il blocco indicato
		/// </summary>
		/// <param name="block"></param>
		public UISPCompensatorC(CompensatorBlockC block)
		{
			// Controls must exist before the unit lists below are filled.
			InitializeComponent();
			m_block = block;

			//help
			help.SetHelpKeyword(this, block.Help3);

			// Tracks the ranges already added so that each range appears only once in the lists,
			// even when several entries of App.EUs share it.
			ListDictionary v = new ListDictionary();
			cmbEUX.Clear();
			cmbEUY.Clear();

			//if x is integer
			if (m_block.GetPin("X").Type == Pin.Types.Integer)
			{
				// With no null check, m_euX and m_euY end up as the last entry of App.EUs with a
				// matching range; the handler call at the end of the constructor re-resolves them
				// anyway.
				foreach (EU eu in App.EUs)
				{

					if (eu.Range == m_block.EURangeX) m_euX = eu;
					if (eu.Range == m_block.EURangeY) m_euY = eu;

					if (!v.Contains(eu.Range))
					{
						cmbEUX.AddItem(eu.Range, eu.GetRangeDescription());
						cmbEUY.AddItem(eu.Range, eu.GetRangeDescription());

						v.Add(eu.Range, eu);
					}
				}

				// Selecting a range the list does not contain is handled by the catch, which falls
				// back to the first unit of App.EUs for both axes.
				try
				{
					cmbEUX.SelectedItem = m_block.EURangeX;
				}
				catch //EU no longer exixst
				{
					m_euX = (EU) App.EUs[0];
					m_euY = (EU) App.EUs[0];
				}
				try
				{
					cmbEUY.SelectedItem = m_block.EURangeY;
				}
				catch //EU no longer exixst
				{
					m_euX = (EU) App.EUs[0];
					m_euY = (EU) App.EUs[0];
				}
			}

			//if x is floating point
			else
			{
				//EU number
				m_euNumber = new EU();
				// Identity unit: FormulaY and FormulaYInv are both "Me", so a raw value of 1234 is
				// shown as 1234.00 with FormatY.
				m_euNumber.Range = EU.Ranges.VNUMBER;
				m_euNumber.ID = 10002;
				m_euNumber.FormulaY = "Me";
				m_euNumber.FormulaYInv = "Me";
				m_euNumber.Name = "";
				m_euNumber.UnitX = "V";
				m_euNumber.UnitY = "";
				m_euNumber.FormatX = "{0:0.000}";
				m_euNumber.FormatY = "{0:0.00}";
				m_euNumber.MinXValue = 0;
				m_euNumber.MaxXValue = 10;

				// The same two ranges are offered on both axes.
				cmbEUX.AddItem(m_euNumber.Range, m_euNumber.GetRangeDescription());
				cmbEUY.AddItem(m_euNumber.Range, m_euNumber.GetRangeDescription());

				if (m_euNumber.Range == m_block.EURangeX) m_euX = m_euNumber;
				if (m_euNumber.Range == m_block.EURangeY) m_euY = m_euNumber;

				//EU Percentual
				m_euPercentual = new EU();
				m_euPercentual.Range = EU.Ranges.VPERCENTUAL;
				// Percent unit: FormulaY divides by 655.35, so raw 65535 shows as 100.00 %;
				// FormulaYInv multiplies back, so 50 % becomes 32767.5 before conversion to a
				// register value.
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
				cmbEUY.AddItem(m_euPercentual.Range, m_euPercentual.GetRangeDescription());

				// If the stored range cannot be selected, both axes fall back to the identity
				// unit.
				try
				{
					cmbEUX.SelectedItem = m_block.EURangeX;
				}
				catch //EU no longer exist
				{
					m_euX = m_euNumber;
					m_euY = m_euNumber;
				}
				try
				{
					cmbEUY.SelectedItem = m_block.EURangeY;
				}
				catch //EU no longer exist
				{
					m_euX = m_euNumber;
					m_euY = m_euNumber;
				}

				// Maps whatever each list ended up selecting to the matching synthetic unit,
				// overriding the fallback from the catch blocks when a selection did succeed.
				if ((EU.Ranges) cmbEUX.SelectedItem == EU.Ranges.VPERCENTUAL) m_euX = m_euPercentual;
				if ((EU.Ranges) cmbEUY.SelectedItem == EU.Ranges.VPERCENTUAL) m_euY = m_euPercentual;

				if ((EU.Ranges) cmbEUX.SelectedItem == EU.Ranges.VNUMBER) m_euX = m_euNumber;
				if ((EU.Ranges) cmbEUY.SelectedItem == EU.Ranges.VNUMBER) m_euY = m_euNumber;

			}
			// The dictionary was needed only for de-duplication while filling the lists.
			v.Clear();

			// Hooked only after the lists are filled and selected, so the handler does not run
			// during setup.
			cmbEUX.SelectIndexChanged += new RalroVio.Controls.SelectBox.SelectIndexChangedDelegate(cmbEU_SelectIndexChanged);
			cmbEUY.SelectIndexChanged += new RalroVio.Controls.SelectBox.SelectIndexChangedDelegate(cmbEU_SelectIndexChanged);

			// Manual call that resolves the units from the current selections and fills the text
			// boxes and labels through FillData.
			cmbEU_SelectIndexChanged(null, null);

		}
		#endregion

		#region "Dispose" -----------------------------------------------------

		/// <summary>
		/// Standard designer dispose: releases the component container, which holds the tooltip,
		/// then the form.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#endregion

		#region "Codice generato da Progettazione Win Form" -----------------------

		/// <summary>
		/// Designer layout: builds the eight point text boxes, their labels, the two unit lists and
		/// the OK/Cancel buttons, reading positions, texts and help flags from the resources of
		/// UISPCompensatorSA.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UISPCompensatorSA));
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
			this.help = new System.Windows.Forms.HelpProvider();
			this.panBottom.SuspendLayout();
			this.SuspendLayout();
			//
			// txtXp1
			//
			this.txtXp1.AcceptsTab = true;
			this.txtXp1.BackColor = System.Drawing.SystemColors.Window;
			this.txtXp1.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtXp1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtXp1.Filter = RalroVio.Controls.ExTextBox.Filters.None;
			this.txtXp1.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.txtXp1, "txtXp1");
			this.txtXp1.Name = "txtXp1";
			this.help.SetShowHelp(this.txtXp1, ((bool) (resources.GetObject("txtXp1.ShowHelp"))));
			this.txtXp1.Value = "";
			//
			// lblXp1
			//
			resources.ApplyResources(this.lblXp1, "lblXp1");
			this.lblXp1.Name = "lblXp1";
			this.help.SetShowHelp(this.lblXp1, ((bool) (resources.GetObject("lblXp1.ShowHelp"))));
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
			this.help.SetShowHelp(this.panBottom, ((bool) (resources.GetObject("panBottom.ShowHelp"))));
			this.panBottom.StartColor = System.Drawing.SystemColors.ActiveBorder;
			this.panBottom.Title = null;
			this.panBottom.VTextAlign = RalroVio.Controls.VerticalAlignment.Middle;
			//
			// btnOK
			//
			resources.ApplyResources(this.btnOK, "btnOK");
			this.btnOK.BackColor = System.Drawing.SystemColors.Control;
			this.btnOK.ButtonBorderColor = System.Drawing.Color.FromArgb(112, 112, 112);
			this.btnOK.ButtonEndColor = System.Drawing.Color.FromArgb(192, 192, 255);
			this.btnOK.ButtonStartColor = System.Drawing.Color.FromArgb(0, 0, 192);
			this.btnOK.Caption = "OK";
			this.btnOK.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnOK.ForeColor = System.Drawing.Color.White;
			this.btnOK.Image = ((System.Drawing.Image) (resources.GetObject("btnOK.Image")));
			this.btnOK.Name = "btnOK";
			this.btnOK.Radius = 9;
			this.help.SetShowHelp(this.btnOK, ((bool) (resources.GetObject("btnOK.ShowHelp"))));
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
			this.btnCancel.Image = ((System.Drawing.Image) (resources.GetObject("btnCancel.Image")));
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Radius = 8;
			this.help.SetShowHelp(this.btnCancel, ((bool) (resources.GetObject("btnCancel.ShowHelp"))));
			this.btnCancel.TrasparentColor = System.Drawing.Color.Purple;
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			//
			// label2
			//
			resources.ApplyResources(this.label2, "label2");
			this.label2.Name = "label2";
			this.help.SetShowHelp(this.label2, ((bool) (resources.GetObject("label2.ShowHelp"))));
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
			resources.ApplyResources(this.cmbEUX, "cmbEUX");
			this.cmbEUX.MaxItems = 8;
			this.cmbEUX.Name = "cmbEUX";
			this.cmbEUX.Radius = 0;
			this.cmbEUX.SelectedIndex = -1;
			this.cmbEUX.SelectedItem = null;
			this.help.SetShowHelp(this.cmbEUX, ((bool) (resources.GetObject("cmbEUX.ShowHelp"))));
			//
			// txtYp1
			//
			this.txtYp1.AcceptsTab = true;
			this.txtYp1.BackColor = System.Drawing.SystemColors.Window;
			this.txtYp1.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtYp1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtYp1.Filter = RalroVio.Controls.ExTextBox.Filters.None;
			this.txtYp1.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.txtYp1, "txtYp1");
			this.txtYp1.Name = "txtYp1";
			this.help.SetShowHelp(this.txtYp1, ((bool) (resources.GetObject("txtYp1.ShowHelp"))));
			this.txtYp1.Value = "";
			//
			// lblYp1
			//
			resources.ApplyResources(this.lblYp1, "lblYp1");
			this.lblYp1.Name = "lblYp1";
			this.help.SetShowHelp(this.lblYp1, ((bool) (resources.GetObject("lblYp1.ShowHelp"))));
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
			resources.ApplyResources(this.cmbEUY, "cmbEUY");
			this.cmbEUY.MaxItems = 8;
			this.cmbEUY.Name = "cmbEUY";
			this.cmbEUY.Radius = 0;
			this.cmbEUY.SelectedIndex = -1;
			this.cmbEUY.SelectedItem = null;
			this.help.SetShowHelp(this.cmbEUY, ((bool) (resources.GetObject("cmbEUY.ShowHelp"))));
			//
			// label1
			//
			resources.ApplyResources(this.label1, "label1");
			this.label1.Name = "label1";
			this.help.SetShowHelp(this.label1, ((bool) (resources.GetObject("label1.ShowHelp"))));
			//
			// txtYp2
			//
			this.txtYp2.AcceptsTab = true;
			this.txtYp2.BackColor = System.Drawing.SystemColors.Window;
			this.txtYp2.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtYp2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtYp2.Filter = RalroVio.Controls.ExTextBox.Filters.None;
			this.txtYp2.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.txtYp2, "txtYp2");
			this.txtYp2.Name = "txtYp2";
			this.help.SetShowHelp(this.txtYp2, ((bool) (resources.GetObject("txtYp2.ShowHelp"))));
			this.txtYp2.Value = "";
			//
			// txtXp2
			//
			this.txtXp2.AcceptsTab = true;
			this.txtXp2.BackColor = System.Drawing.SystemColors.Window;
			this.txtXp2.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtXp2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtXp2.Filter = RalroVio.Controls.ExTextBox.Filters.None;
			this.txtXp2.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.txtXp2, "txtXp2");
			this.txtXp2.Name = "txtXp2";
			this.help.SetShowHelp(this.txtXp2, ((bool) (resources.GetObject("txtXp2.ShowHelp"))));
			this.txtXp2.Value = "";
			//
			// lblYp2
			//
			resources.ApplyResources(this.lblYp2, "lblYp2");
			this.lblYp2.Name = "lblYp2";
			this.help.SetShowHelp(this.lblYp2, ((bool) (resources.GetObject("lblYp2.ShowHelp"))));
			//
			// lblXp2
			//
			resources.ApplyResources(this.lblXp2, "lblXp2");
			this.lblXp2.Name = "lblXp2";
			this.help.SetShowHelp(this.lblXp2, ((bool) (resources.GetObject("lblXp2.ShowHelp"))));
			//
			// txtYp3
			//
			this.txtYp3.AcceptsTab = true;
			this.txtYp3.BackColor = System.Drawing.SystemColors.Window;
			this.txtYp3.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtYp3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtYp3.Filter = RalroVio.Controls.ExTextBox.Filters.None;
			this.txtYp3.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.txtYp3, "txtYp3");
			this.txtYp3.Name = "txtYp3";
			this.help.SetShowHelp(this.txtYp3, ((bool) (resources.GetObject("txtYp3.ShowHelp"))));
			this.txtYp3.Value = "";
			//
			// txtXp3
			//
			this.txtXp3.AcceptsTab = true;
			this.txtXp3.BackColor = System.Drawing.SystemColors.Window;
			this.txtXp3.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtXp3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtXp3.Filter = RalroVio.Controls.ExTextBox.Filters.None;
			this.txtXp3.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.txtXp3, "txtXp3");
			this.txtXp3.Name = "txtXp3";
			this.help.SetShowHelp(this.txtXp3, ((bool) (resources.GetObject("txtXp3.ShowHelp"))));
			this.txtXp3.Value = "";
			//
			// lblYp3
			//
			resources.ApplyResources(this.lblYp3, "lblYp3");
			this.lblYp3.Name = "lblYp3";
			this.help.SetShowHelp(this.lblYp3, ((bool) (resources.GetObject("lblYp3.ShowHelp"))));
			//
			// lblXp3
			//
			resources.ApplyResources(this.lblXp3, "lblXp3");
			this.lblXp3.Name = "lblXp3";
			this.help.SetShowHelp(this.lblXp3, ((bool) (resources.GetObject("lblXp3.ShowHelp"))));
			//
			// txtYp4
			//
			this.txtYp4.AcceptsTab = true;
			this.txtYp4.BackColor = System.Drawing.SystemColors.Window;
			this.txtYp4.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtYp4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtYp4.Filter = RalroVio.Controls.ExTextBox.Filters.None;
			this.txtYp4.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.txtYp4, "txtYp4");
			this.txtYp4.Name = "txtYp4";
			this.help.SetShowHelp(this.txtYp4, ((bool) (resources.GetObject("txtYp4.ShowHelp"))));
			this.txtYp4.Value = "";
			//
			// txtXp4
			//
			this.txtXp4.AcceptsTab = true;
			this.txtXp4.BackColor = System.Drawing.SystemColors.Window;
			this.txtXp4.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtXp4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtXp4.Filter = RalroVio.Controls.ExTextBox.Filters.None;
			this.txtXp4.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.txtXp4, "txtXp4");
			this.txtXp4.Name = "txtXp4";
			this.help.SetShowHelp(this.txtXp4, ((bool) (resources.GetObject("txtXp4.ShowHelp"))));
			this.txtXp4.Value = "";
			//
			// lblYp4
			//
			resources.ApplyResources(this.lblYp4, "lblYp4");
			this.lblYp4.Name = "lblYp4";
			this.help.SetShowHelp(this.lblYp4, ((bool) (resources.GetObject("lblYp4.ShowHelp"))));
			//
			// lblXp4
			//
			resources.ApplyResources(this.lblXp4, "lblXp4");
			this.lblXp4.Name = "lblXp4";
			this.help.SetShowHelp(this.lblXp4, ((bool) (resources.GetObject("lblXp4.ShowHelp"))));
			//
			// help
			//
			resources.ApplyResources(this.help, "help");
			//
			// $this
			//
			resources.ApplyResources(this, "$this");
			this.BackColor = System.Drawing.SystemColors.Window;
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
			this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator) (resources.GetObject("$this.HelpNavigator"))));
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "UISPCompensatorSA";
			this.help.SetShowHelp(this, ((bool) (resources.GetObject("$this.ShowHelp"))));
			this.panBottom.ResumeLayout(false);
			this.ResumeLayout(false);

		}

		#endregion
		#region "Gestione Eventi" -------------------------------------------------
		/// <summary>
		/// Validates and stores all eight point values; it sets DialogResult.OK only when every
		/// value converts into the raw range.
		/// </summary>
		private void btnOK_Click(object sender, EventArgs e)
		{
			// v holds the converted raw value; y1 and y2 hold the displayed limits used in the
			// error message.
			double v, y1, y2;
			string text;

			EU euX = null;
			EU euY = null;

			//----------- insert value on block
			EU.Ranges rx = (EU.Ranges) cmbEUX.SelectedItem;
			EU.Ranges ry = (EU.Ranges) cmbEUY.SelectedItem;


			//x limits
			double iMin, iMax;
			bool isRegister;
			// Integer blocks accept signed raw values from -32767 to 32767; otherwise raw values
			// run from 0 to 65535.
			if (m_block.XYType == Pin.Types.Integer)
			{
				iMin = -32767;
				iMax = 32767;
				isRegister = true;
			}
			else
			{
				iMin = 0;
				iMax = 65535;
				isRegister = false;
			}

			if (isRegister)
			{

				// Takes the first unit in App.EUs whose range matches each selection.
				foreach (EU eu in App.EUs)
				{
					if (rx == eu.Range && euX == null)
						euX = eu;

					if (ry == eu.Range && euY == null)
						euY = eu;
				}
			}
			else
			{
				// The later percent check wins if both synthetic units somehow shared a range.
				if (rx == m_euNumber.Range) euX = m_euNumber;

				if (ry == m_euNumber.Range) euY = m_euNumber;

				if (rx == m_euPercentual.Range) euX = m_euPercentual;

				if (ry == m_euPercentual.Range) euY = m_euPercentual;

			}

			//check
			if (euX == null || euY == null) return;
			// The unit ranges are written here, and each point is written as soon as it passes. If
			// a later point is rejected, the ranges and the points the block had before are put
			// back.
			byte[] setpoints = (byte[])m_block.PrimitiveModule.DefaultSetpointBuffer.Clone();
			// The previous ranges are saved for the rollback; the new ones are written before the
			// points are checked.
			EU.Ranges oldX = m_block.EURangeX, oldY = m_block.EURangeY;
			m_block.EURangeX = euX.Range;
			m_block.EURangeY = euY.Range;

			//----- check eu convertion

			DoubleParser par = new DoubleParser();
			// Every unit formula is written in terms of the single variable Me, which is set to
			// the input before each evaluation.
			par.AddVariable("Me", 0);

			//point 1
			text = "Xp1";
			par.SetVariableValue("Me", Convert.ToDouble(txtXp1.Value));
			// Displayed value to raw value: with the percent unit, 50 gives 32767.5, inside
			// 0..65535, and Convert.ToUInt16 rounds it to 32768.
			v = par.Evaluate(euX.FormulaYInv);
			// A value outside the limits stops the loop; points already written in this click are
			// undone by the buffer restore below.
			if (v >= iMin && v <= iMax)
			{
				//set value
				if (isRegister)
					m_block.Xp1 = Convert.ToInt16(v);
				else
					m_block.UXp1 = Convert.ToUInt16(v);

			}
			else
			{
				// Limits are converted back to display units for the message: with the percent
				// unit, 0 and 65535 give 0 % and 100 %.
				par.SetVariableValue("Me", iMin);
				y1 = par.Evaluate(euX.FormulaY);
				par.SetVariableValue("Me", iMax);
				y2 = par.Evaluate(euX.FormulaY);
				MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"), text, y1 + " " + euX.UnitY, y2 + " " + euX.UnitY), App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), MessageBoxButtons.OK, MessageBoxIcon.Error);
				txtXp1.Focus();
				m_block.EURangeX = oldX;
				m_block.EURangeY = oldY;
				// Copies the snapshot back over the block's buffer and undoes every point already
				// written in this click.
				setpoints.CopyTo(m_block.PrimitiveModule.DefaultSetpointBuffer, 0);
				return;
			}
			
			//Yp1
			text = "Yp1";
			par.SetVariableValue("Me", Convert.ToDouble(txtYp1.Value));
			// Y values use the Y unit's formulas but share the X raw limits, since both come from
			// the same block type.
			v = par.Evaluate(euY.FormulaYInv);
			if (v >= iMin && v <= iMax)
			{
				//set value
				if (isRegister)
					m_block.Yp1 = Convert.ToInt16(v);
				else
					m_block.UYp1 = Convert.ToUInt16(v);

			}
			else
			{
				par.SetVariableValue("Me", iMin);
				y1 = par.Evaluate(euY.FormulaY);
				par.SetVariableValue("Me", iMax);
				y2 = par.Evaluate(euY.FormulaY);
				MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"), text, y1 + " " + euY.UnitY, y2 + " " + euY.UnitY), App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), MessageBoxButtons.OK, MessageBoxIcon.Error);
				txtYp1.Focus();
				m_block.EURangeX = oldX;
				m_block.EURangeY = oldY;
				setpoints.CopyTo(m_block.PrimitiveModule.DefaultSetpointBuffer, 0);
				return;
			}

			//point 2
			text = "Xp2";
			// Second point follows the same convert, check and rollback steps as the first.
			par.SetVariableValue("Me", Convert.ToDouble(txtXp2.Value));
			v = par.Evaluate(euX.FormulaYInv);
			if (v >= iMin && v <= iMax)
			{
				//set value
				if (isRegister)
					m_block.Xp2 = Convert.ToInt16(v);
				else
					m_block.UXp2 = Convert.ToUInt16(v);

			}
			else
			{
				par.SetVariableValue("Me", iMin);
				y1 = par.Evaluate(euX.FormulaY);
				par.SetVariableValue("Me", iMax);
				y2 = par.Evaluate(euX.FormulaY);
				MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"), text, y1 + " " + euX.UnitY, y2 + " " + euX.UnitY), App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), MessageBoxButtons.OK, MessageBoxIcon.Error);
				txtXp2.Focus();
				m_block.EURangeX = oldX;
				m_block.EURangeY = oldY;
				setpoints.CopyTo(m_block.PrimitiveModule.DefaultSetpointBuffer, 0);
				return;
			}
			
			//Yp2
			text = "Yp2";
			// Y of the second point, checked against the Y unit.
			par.SetVariableValue("Me", Convert.ToDouble(txtYp2.Value));
			v = par.Evaluate(euY.FormulaYInv);
			if (v >= iMin && v <= iMax)
			{
				//set value
				if (isRegister)
					m_block.Yp2 = Convert.ToInt16(v);
				else
					m_block.UYp2 = Convert.ToUInt16(v);

			}
			else
			{
				par.SetVariableValue("Me", iMin);
				y1 = par.Evaluate(euY.FormulaY);
				par.SetVariableValue("Me", iMax);
				y2 = par.Evaluate(euY.FormulaY);
				MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"), text, y1 + " " + euY.UnitY, y2 + " " + euY.UnitY), App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), MessageBoxButtons.OK, MessageBoxIcon.Error);
				txtYp2.Focus();
				m_block.EURangeX = oldX;
				m_block.EURangeY = oldY;
				setpoints.CopyTo(m_block.PrimitiveModule.DefaultSetpointBuffer, 0);
				return;
			}

			//point 3
			text = "Xp3";
			// Third point, same steps with the X unit.
			par.SetVariableValue("Me", Convert.ToDouble(txtXp3.Value));
			v = par.Evaluate(euX.FormulaYInv);
			if (v >= iMin && v <= iMax)
			{
				//set value
				if (isRegister)
					m_block.Xp3 = Convert.ToInt16(v);
				else
					m_block.UXp3 = Convert.ToUInt16(v);

			}
			else
			{
				par.SetVariableValue("Me", iMin);
				y1 = par.Evaluate(euX.FormulaY);
				par.SetVariableValue("Me", iMax);
				y2 = par.Evaluate(euX.FormulaY);
				MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"), text, y1 + " " + euX.UnitY, y2 + " " + euX.UnitY), App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), MessageBoxButtons.OK, MessageBoxIcon.Error);
				txtXp3.Focus();
				m_block.EURangeX = oldX;
				m_block.EURangeY = oldY;
				setpoints.CopyTo(m_block.PrimitiveModule.DefaultSetpointBuffer, 0);
				return;
			}
			
			//Yp3
			text = "Yp3";
			// Y of the third point; a failure here also undoes points one and two.
			par.SetVariableValue("Me", Convert.ToDouble(txtYp3.Value));
			v = par.Evaluate(euY.FormulaYInv);
			if (v >= iMin && v <= iMax)
			{
				//set value
				if (isRegister)
					m_block.Yp3 = Convert.ToInt16(v);
				else
					m_block.UYp3 = Convert.ToUInt16(v);

			}
			else
			{
				par.SetVariableValue("Me", iMin);
				y1 = par.Evaluate(euY.FormulaY);
				par.SetVariableValue("Me", iMax);
				y2 = par.Evaluate(euY.FormulaY);
				MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"), text, y1 + " " + euY.UnitY, y2 + " " + euY.UnitY), App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), MessageBoxButtons.OK, MessageBoxIcon.Error);
				txtYp3.Focus();
				m_block.EURangeX = oldX;
				m_block.EURangeY = oldY;
				setpoints.CopyTo(m_block.PrimitiveModule.DefaultSetpointBuffer, 0);
				return;
			}

			//point 4
			text = "Xp4";
			// Fourth point, same steps with the X unit.
			par.SetVariableValue("Me", Convert.ToDouble(txtXp4.Value));
			v = par.Evaluate(euX.FormulaYInv);
			if (v >= iMin && v <= iMax)
			{
				//set value
				if (isRegister)
					m_block.Xp4 = Convert.ToInt16(v);
				else
					m_block.UXp4 = Convert.ToUInt16(v);

			}
			else
			{
				par.SetVariableValue("Me", iMin);
				y1 = par.Evaluate(euX.FormulaY);
				par.SetVariableValue("Me", iMax);
				y2 = par.Evaluate(euX.FormulaY);
				MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"), text, y1 + " " + euX.UnitY, y2 + " " + euX.UnitY), App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), MessageBoxButtons.OK, MessageBoxIcon.Error);
				txtXp4.Focus();
				m_block.EURangeX = oldX;
				m_block.EURangeY = oldY;
				setpoints.CopyTo(m_block.PrimitiveModule.DefaultSetpointBuffer, 0);
				return;
			}
			
			//Yp4
			text = "Yp4";
			// Last value; only when it passes does control reach the DialogResult assignment.
			par.SetVariableValue("Me", Convert.ToDouble(txtYp4.Value));
			v = par.Evaluate(euY.FormulaYInv);
			if (v >= iMin && v <= iMax)
			{
				//set value
				if (isRegister)
					m_block.Yp4 = Convert.ToInt16(v);
				else
					m_block.UYp4 = Convert.ToUInt16(v);

			}
			else
			{
				par.SetVariableValue("Me", iMin);
				y1 = par.Evaluate(euY.FormulaY);
				par.SetVariableValue("Me", iMax);
				y2 = par.Evaluate(euY.FormulaY);
				MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"), text, y1 + " " + euY.UnitY, y2 + " " + euY.UnitY), App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), MessageBoxButtons.OK, MessageBoxIcon.Error);
				txtYp4.Focus();
				m_block.EURangeX = oldX;
				m_block.EURangeY = oldY;
				setpoints.CopyTo(m_block.PrimitiveModule.DefaultSetpointBuffer, 0);
				return;
			}

			// Reached only when all eight values are within limits, so the block keeps the new
			// ranges and points.
			DialogResult = DialogResult.OK;
		}

		private void btnCancel_Click(object sender, EventArgs e)
		{
			// Nothing has been written to the block before this, so cancelling leaves it
			// unchanged.
			DialogResult = DialogResult.Cancel;
		}
		#endregion

		#region "Funzioni Private 1" ----------------------------------------------
		/// <summary>
		/// Refreshes the eight text boxes and labels from the block's raw values using m_euX and
		/// m_euY, so it must run after those are resolved.
		/// </summary>
		private void FillData()
		{
			bool isRegister;
			// Integer blocks allow a sign in the input; other blocks allow only unsigned numbers
			// with a decimal point.
			if (m_block.GetPin("X").Type == Pin.Types.Integer)
			{
				//x switch to integer
				isRegister = true;
				txtXp1.Filter = ExTextBox.Filters.SignedNumeric | ExTextBox.Filters.Dot;
				txtXp2.Filter = ExTextBox.Filters.SignedNumeric | ExTextBox.Filters.Dot;
				txtXp3.Filter = ExTextBox.Filters.SignedNumeric | ExTextBox.Filters.Dot;
				txtXp4.Filter = ExTextBox.Filters.SignedNumeric | ExTextBox.Filters.Dot;
				txtYp1.Filter = ExTextBox.Filters.SignedNumeric | ExTextBox.Filters.Dot;
				txtYp2.Filter = ExTextBox.Filters.SignedNumeric | ExTextBox.Filters.Dot;
				txtYp3.Filter = ExTextBox.Filters.SignedNumeric | ExTextBox.Filters.Dot;
				txtYp4.Filter = ExTextBox.Filters.SignedNumeric | ExTextBox.Filters.Dot;
			}
			else
			{
				//x switch to real
				isRegister = false;
				txtXp1.Filter = ExTextBox.Filters.UnsignedNumeric | ExTextBox.Filters.Dot;
				txtXp2.Filter = ExTextBox.Filters.UnsignedNumeric | ExTextBox.Filters.Dot;
				txtXp3.Filter = ExTextBox.Filters.UnsignedNumeric | ExTextBox.Filters.Dot;
				txtXp4.Filter = ExTextBox.Filters.UnsignedNumeric | ExTextBox.Filters.Dot;
				txtYp1.Filter = ExTextBox.Filters.UnsignedNumeric | ExTextBox.Filters.Dot;
				txtYp2.Filter = ExTextBox.Filters.UnsignedNumeric | ExTextBox.Filters.Dot;
				txtYp3.Filter = ExTextBox.Filters.UnsignedNumeric | ExTextBox.Filters.Dot;
				txtYp4.Filter = ExTextBox.Filters.UnsignedNumeric | ExTextBox.Filters.Dot;
			}

			// Converts raw values to display values with each unit's FormulaY.
			DoubleParser pars = new DoubleParser();
			pars.AddVariable("Me", 0f);

			//point 1
			if (isRegister)
				pars.SetVariableValue("Me", Convert.ToDouble(m_block.Xp1));
			else
				pars.SetVariableValue("Me", Convert.ToDouble(m_block.UXp1));
			// Result is cast to float before formatting; with the percent unit raw 32768 gives
			// about 50.0008, shown as "50.00" by FormatY.
			txtXp1.Text = String.Format(m_euX.FormatY,(float)pars.Evaluate(m_euX.FormulaY));
			// The label shows the unit so the user knows what the number in the box means.
			lblXp1.Text = "Xp1" + " (" + m_euX.UnitY + ")";
			if (isRegister)
				pars.SetVariableValue("Me", Convert.ToDouble(m_block.Yp1));
			else
				pars.SetVariableValue("Me", Convert.ToDouble(m_block.UYp1));
			// Y values are read from the Yp fields and converted with the Y unit.
			txtYp1.Text = String.Format(m_euY.FormatY, (float)pars.Evaluate(m_euY.FormulaY));
			lblYp1.Text = "Yp1" + " (" + m_euY.UnitY + ")";
			
			//point 2
			if (isRegister)
				pars.SetVariableValue("Me", Convert.ToDouble(m_block.Xp2));
			else
				pars.SetVariableValue("Me", Convert.ToDouble(m_block.UXp2));
			// Second point, converted the same way as the first.
			txtXp2.Text = String.Format(m_euX.FormatY, (float)pars.Evaluate(m_euX.FormulaY));
			lblXp2.Text = "Xp2" + " (" + m_euX.UnitY + ")";
			if (isRegister)
				pars.SetVariableValue("Me", Convert.ToDouble(m_block.Yp2));
			else
				pars.SetVariableValue("Me", Convert.ToDouble(m_block.UYp2));
			txtYp2.Text = String.Format(m_euY.FormatY, (float)pars.Evaluate(m_euY.FormulaY));
			lblYp2.Text = "Yp2" + " (" + m_euY.UnitY + ")";
									
			//point 3
			if (isRegister)
				pars.SetVariableValue("Me", Convert.ToDouble(m_block.Xp3));
			else
				pars.SetVariableValue("Me", Convert.ToDouble(m_block.UXp3));
			// Third point, same conversion.
			txtXp3.Text = String.Format(m_euX.FormatY, (float)pars.Evaluate(m_euX.FormulaY));
			lblXp3.Text = "Xp3" + " (" + m_euX.UnitY + ")";
			if (isRegister)
				pars.SetVariableValue("Me", Convert.ToDouble(m_block.Yp3));
			else
				pars.SetVariableValue("Me", Convert.ToDouble(m_block.UYp3));
			txtYp3.Text = String.Format(m_euY.FormatY, (float)pars.Evaluate(m_euY.FormulaY));
			lblYp3.Text = "Yp3" + " (" + m_euY.UnitY + ")";
			
			//point 4
			if (isRegister)
				pars.SetVariableValue("Me", Convert.ToDouble(m_block.Xp4));
			else
				pars.SetVariableValue("Me", Convert.ToDouble(m_block.UXp4));
			// Fourth point, same conversion.
			txtXp4.Text = String.Format(m_euX.FormatY, (float)pars.Evaluate(m_euX.FormulaY));
			lblXp4.Text = "Xp4" + " (" + m_euX.UnitY + ")";
			if (isRegister)
				pars.SetVariableValue("Me", Convert.ToDouble(m_block.Yp4));
			else
				pars.SetVariableValue("Me", Convert.ToDouble(m_block.UYp4));
			// After this every text box matches the currently selected units, so a unit change
			// reformats the stored values without changing them.
			txtYp4.Text = String.Format(m_euY.FormatY, (float)pars.Evaluate(m_euY.FormulaY));
			lblYp4.Text = "Yp4" + " (" + m_euY.UnitY + ")";
		}
		#endregion

		#region "Funzioni Private 2" ----------------------------------------------

		/// <summary>
		/// Runs on either list's change and once from the constructor with null arguments; the
		/// arguments are not used.
		/// </summary>
		private void cmbEU_SelectIndexChanged(object sender, EventArgs e)
		{
			//----------- get sel r and y unis
			//get eu
			EU.Ranges rx = (EU.Ranges) cmbEUX.SelectedItem;
			EU.Ranges ry = (EU.Ranges) cmbEUY.SelectedItem;


			// Cleared first, so a range with no matching unit leaves the field null.
			m_euX = null;
			m_euY = null;

			// Branches on XYType, as btnOK_Click does, to pick between App.EUs and the two
			// synthetic units.
			if (m_block.XYType == Pin.Types.Integer)
			{
				foreach (EU eu in App.EUs)
				{
					if (m_euX == null && eu.Range == rx) m_euX = eu;

					if (m_euY == null && eu.Range == ry) m_euY = eu;

					// Stops at the first match for both axes, so earlier entries of App.EUs win
					// when ranges repeat.
					if (m_euX != null && m_euY != null) break;
				}
			}
			else
			{
				// Only the two synthetic units are candidates on non-integer blocks.
				if (rx == m_euPercentual.Range) m_euX = m_euPercentual;

				if (ry == m_euPercentual.Range) m_euY = m_euPercentual;

				if (rx == m_euNumber.Range) m_euX = m_euNumber;

				if (ry == m_euNumber.Range) m_euY = m_euNumber;
			}

			//simula update
			FillData();

		}
		#endregion
	}
}
