/*
 * A dialog that edits a PID block's default parameters. Setpoints Xp and Xpi and band Bp are shown
 * in a chosen engineering unit, output limits Ymin, Ymax, Yman and windup as percentages, and Ti
 * and Td in seconds. The constructor fills the unit list from App.EUs plus an enthalpy unit it
 * builds itself, sets m_eu to the block's current unit, and calls FillData to turn the block's raw
 * values into text. Picking another unit swaps m_eu and refills every field from the block, so
 * typed values that were not confirmed are lost. OK converts each field back to raw form, writes
 * it to the block, and rolls back at the first value out of range.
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
	/// Works directly on the block it is given. Values accepted by OK are assigned to the block
	/// itself, with no working copy.
	/// </summary>
	public class UISPPIDWce : Form
	{
		protected PIDBlockWce m_block;
		/// <summary>
		/// The unit FillData uses to format Xp, Xpi and Bp. The constructor and the unit-change
		/// handler reassign it.
		/// </summary>
		protected EU m_eu;
		protected ToolTip tlt;
		private RalroVio.Controls.TitleBar panBottom;
		protected RalroVio.Controls.exButton btnOK;
		protected RalroVio.Controls.exButton btnCancel;
		protected RalroVio.Controls.ExTextBox txtXp;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.Label label4;
		private System.Windows.Forms.Label label5;
		private System.Windows.Forms.Label label6;
		private System.Windows.Forms.Label label7;
		private System.Windows.Forms.Label label8;
		protected RalroVio.Controls.ExTextBox txtBp;
		protected RalroVio.Controls.ExTextBox txtYmin;
		protected RalroVio.Controls.ExTextBox txtYmax;
		protected RalroVio.Controls.ExTextBox txtTi;
		protected RalroVio.Controls.ExTextBox txtWu;
		protected RalroVio.Controls.ExTextBox txtTd;
		protected RalroVio.Controls.ExTextBox txtYman;
		private RalroVio.Controls.Checker chkAuto;
		private RalroVio.Controls.SelectBox cmbEU;
		private System.Windows.Forms.Label lblXp;
		private System.Windows.Forms.Label lblBp;
		public System.Windows.Forms.HelpProvider help;
		private System.ComponentModel.IContainer components;
		protected RalroVio.Controls.ExTextBox txtXpi;
		private System.Windows.Forms.Label lblXpi;
		/// <summary>
		/// Built in the constructor rather than taken from App.EUs. Each place that resolves a unit
		/// substitutes it whenever the range is ENTHALPY.
		/// </summary>
		private EU m_euenthalpy;

		/// <summary>
		/// Builds only the controls and leaves m_block and m_eu null. FillData is not called.
		/// </summary>
		public UISPPIDWce()
		{
			InitializeComponent();
		}

		public UISPPIDWce( PIDBlockWce block )
		{
			InitializeComponent();
			m_block = block;

			// Context help for the whole form comes from the block's own keyword.
			help.SetHelpKeyword( this, block.Help3 );
			
			// Records the ranges already offered, so each range appears once in the combo even
			// when several EUs share it. It is only needed during this loop and is cleared
			// afterwards.
			ListDictionary lstRanges = new ListDictionary();
	
			cmbEU.Clear();
			foreach ( EU eu in App.EUs )
			{
				// There is no break here, but m_eu keeps the first EU in App.EUs whose range
				// matches the block.
				if ( eu.Range == m_block.EURange && m_eu == null )
					m_eu = eu;

				if( !lstRanges.Contains( eu.Range ) )
				{
					cmbEU.AddItem( eu.Range, eu.GetRangeDescription() );
					lstRanges.Add( eu.Range, eu );
				}
			}
			
			// Crea la EU dell'Entalpia
			m_euenthalpy = new EU();
			// The display formula divides the raw value by 100 and the inverse multiplies it back.
			// A raw 2500 shows as 25.0 kJ/kg, and typing 25.0 stores 2500.
			m_euenthalpy.Range		= EU.Ranges.ENTHALPY;
			m_euenthalpy.ID			= 70;
			m_euenthalpy.FormulaY	= "Me/100";
			m_euenthalpy.FormulaYInv = "Me*100";
			m_euenthalpy.Name		= "";
			m_euenthalpy.UnitX		= "V";
			m_euenthalpy.UnitY		= "kJ/kg";
			m_euenthalpy.FormatX	= "{0:0.000}";
			m_euenthalpy.FormatY	= "{0:0.0}";
			m_euenthalpy.MinXValue	= 0;
			m_euenthalpy.MaxXValue	= 10;

			// Added after the loop, so enthalpy is the last item. The check below overrides any
			// match the loop found for ENTHALPY.
			cmbEU.AddItem( m_euenthalpy.Range, m_euenthalpy.GetRangeDescription() );
			if ( m_block.EURange == EU.Ranges.ENTHALPY )
				m_eu = m_euenthalpy;

			cmbEU.SelectedItem = m_block.EURange;

			lstRanges.Clear();

			// m_eu must already be resolved here, because FillData formats three fields through
			// it.
			FillData();

			// Attached only after the first FillData, so the handler never runs during
			// construction.
			cmbEU.SelectIndexChanged += new SelectBox.SelectIndexChangedDelegate( cmbEU_SelectIndexChanged );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Only managed disposal releases the designer container, which owns the tooltip.
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// Designer-built layout. Texts, positions and help flags come from the form's resources,
		/// and the OK and Cancel clicks are wired to the handlers below.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UISPPIDWce));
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
			this.txtWu = new RalroVio.Controls.ExTextBox();
			this.label6 = new System.Windows.Forms.Label();
			this.txtTd = new RalroVio.Controls.ExTextBox();
			this.label7 = new System.Windows.Forms.Label();
			this.txtYman = new RalroVio.Controls.ExTextBox();
			this.label8 = new System.Windows.Forms.Label();
			this.chkAuto = new RalroVio.Controls.Checker();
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
			this.panBottom.VTextAlign = RalroVio.Controls.VerticalAlignment.Bottom;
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
			// txtYmin
			// 
			this.txtYmin.AcceptsTab = true;
			this.txtYmin.BackColor = System.Drawing.SystemColors.Window;
			this.txtYmin.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtYmin.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtYmin.Filter = RalroVio.Controls.ExTextBox.Filters.None;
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
			this.txtYmax.Filter = RalroVio.Controls.ExTextBox.Filters.None;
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
			this.txtTi.Filter = RalroVio.Controls.ExTextBox.Filters.None;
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
			// txtWu
			// 
			this.txtWu.AcceptsTab = true;
			this.txtWu.BackColor = System.Drawing.SystemColors.Window;
			this.txtWu.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtWu.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtWu.Filter = RalroVio.Controls.ExTextBox.Filters.None;
			this.txtWu.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.txtWu, "txtWu");
			this.txtWu.Name = "txtWu";
			this.help.SetShowHelp(this.txtWu, ((bool)(resources.GetObject("txtWu.ShowHelp"))));
			this.txtWu.Value = "";
			// 
			// label6
			// 
			resources.ApplyResources(this.label6, "label6");
			this.label6.Name = "label6";
			this.help.SetShowHelp(this.label6, ((bool)(resources.GetObject("label6.ShowHelp"))));
			// 
			// txtTd
			// 
			this.txtTd.AcceptsTab = true;
			this.txtTd.BackColor = System.Drawing.SystemColors.Window;
			this.txtTd.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtTd.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtTd.Filter = RalroVio.Controls.ExTextBox.Filters.None;
			this.txtTd.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.txtTd, "txtTd");
			this.txtTd.Name = "txtTd";
			this.help.SetShowHelp(this.txtTd, ((bool)(resources.GetObject("txtTd.ShowHelp"))));
			this.txtTd.Value = "";
			// 
			// label7
			// 
			resources.ApplyResources(this.label7, "label7");
			this.label7.Name = "label7";
			this.help.SetShowHelp(this.label7, ((bool)(resources.GetObject("label7.ShowHelp"))));
			// 
			// txtYman
			// 
			this.txtYman.AcceptsTab = true;
			this.txtYman.BackColor = System.Drawing.SystemColors.Window;
			this.txtYman.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtYman.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtYman.Filter = RalroVio.Controls.ExTextBox.Filters.None;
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
			// UISPPIDWce
			// 
			resources.ApplyResources(this, "$this");
			this.BackColor = System.Drawing.SystemColors.Window;
			this.Controls.Add(this.txtXpi);
			this.Controls.Add(this.lblXpi);
			this.Controls.Add(this.chkAuto);
			this.Controls.Add(this.txtYman);
			this.Controls.Add(this.txtTd);
			this.Controls.Add(this.txtWu);
			this.Controls.Add(this.txtTi);
			this.Controls.Add(this.txtYmax);
			this.Controls.Add(this.txtYmin);
			this.Controls.Add(this.txtBp);
			this.Controls.Add(this.cmbEU);
			this.Controls.Add(this.txtXp);
			this.Controls.Add(this.label8);
			this.Controls.Add(this.label7);
			this.Controls.Add(this.label6);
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
			this.Name = "UISPPIDWce";
			this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
			this.panBottom.ResumeLayout(false);
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

		#region Events

		/// <summary>
		/// Fields are checked in the order Xp, Xpi, Bp, Ymin, Ymax, Yman, Windup, Ymin against
		/// Ymax, Ti, Td. Each value is written to the block as soon as it passes. On the first
		/// failure the method puts back the unit and the setpoints the block had before, and
		/// returns.
		/// </summary>
		private void btnOK_Click( object sender, EventArgs e)
		{
			EU eu = null;
			EU.Ranges range;
			LorleLor.Math.DoubleParser parser;
			double dVal, dMinVal, dMaxVal;
			string strVarName;

			// Cerca l'EU
			range = (EU.Ranges) cmbEU.SelectedItem;
			// Takes the first EU whose range matches the combo selection, the same rule the
			// unit-change handler uses.
			foreach ( EU eu1 in App.EUs )
			{
				if ( range == eu1.Range )
				{
					eu = eu1;
					break;
				}
			}
			
			// Controlla sull'entalpia
			if ( range == EU.Ranges.ENTHALPY )
				eu = m_euenthalpy;

			// If no unit resolves, nothing is written and the dialog stays open.
			if ( eu != null )
			{
				// A snapshot of the setpoint buffer taken before any assignment. Every failure
				// branch copies it back over the buffer.
				byte[] setpoints = (byte[]) m_block.PrimitiveModule.DefaultSetpointBuffer.Clone();
				EU.Ranges eurange = m_block.EURange;
				// The new range and Auto state are assigned first. Only the range is put back from
				// eurange on failure.
				m_block.EURange = range;
				m_block.Auto	= chkAuto.Checked;

				// Crea il parser
				parser = new DoubleParser();
				// One parser serves every unit conversion in this method. "Me" carries the value
				// being converted.
				parser.AddVariable( "Me", 0 );

				// Controlla sul campo Sp
				strVarName	= "Xp";
				dMinVal		= -32767;
				dMaxVal		= +32767;

				// Controllo
				parser.SetVariableValue( "Me", Convert.ToDouble( txtXp.Value ) );
				// The inverse formula turns the displayed value into a raw value, which is checked
				// against the Int16 limits and then rounded.
				dVal		= parser.Evaluate( eu.FormulaYInv );
				if ( dVal >= dMinVal && dVal <= dMaxVal )
					m_block.Sp = Convert.ToInt16( dVal );
				else
				{
					// The raw limits are converted back through FormulaY so the message shows them
					// in the user's unit. For enthalpy, -32767 and 32767 become -327.67 and 327.67
					// kJ/kg.
					parser.SetVariableValue( "Me", dMinVal );
					dMinVal		= parser.Evaluate( eu.FormulaY );
					parser.SetVariableValue( "Me", dMaxVal );
					dMaxVal		= parser.Evaluate( eu.FormulaY );
					MessageBox.Show(	String.Format(	App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"),
														strVarName, dMinVal.ToString() + " " + eu.UnitY, dMaxVal.ToString() + " " + eu.UnitY ),
						App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), 
						MessageBoxButtons.OK,
						MessageBoxIcon.Error );
					txtXp.Focus();

					m_block.EURange = eurange;
					setpoints.CopyTo( m_block.PrimitiveModule.DefaultSetpointBuffer, 0 );
					return;
				}

				// Controlla sul campo Spi
				strVarName	= "Xpi";
				dMinVal		= -32767;
				dMaxVal		= +32767;

				// Controllo
				parser.SetVariableValue( "Me", Convert.ToDouble( txtXpi.Value ) );
				dVal		= parser.Evaluate( eu.FormulaYInv );
				if ( dVal >= dMinVal && dVal <= dMaxVal )
					m_block.Spi = Convert.ToInt16( dVal );
				else
				{
					parser.SetVariableValue( "Me", dMinVal );
					dMinVal		= parser.Evaluate( eu.FormulaY );
					parser.SetVariableValue( "Me", dMaxVal );
					dMaxVal		= parser.Evaluate( eu.FormulaY );
					MessageBox.Show(	String.Format(	App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"),
														strVarName, dMinVal.ToString() + " " + eu.UnitY, dMaxVal.ToString() + " " + eu.UnitY ),
						App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), 
						MessageBoxButtons.OK,
						MessageBoxIcon.Error );
					txtXpi.Focus();

					m_block.EURange = eurange;
					setpoints.CopyTo( m_block.PrimitiveModule.DefaultSetpointBuffer, 0 );
					return;
				}

				// Controlla sul campo Bp
				strVarName	= "Bp";
				// Bp has a raw floor of 20. In the enthalpy unit that is 0.2 kJ/kg.
				dMinVal		= +20;
				dMaxVal		= +32767;
				
				// Controllo
				parser.SetVariableValue( "Me", Convert.ToDouble( txtBp.Value ) );
				dVal = parser.Evaluate( eu.FormulaYInv );
				if ( dVal >= dMinVal && dVal <= dMaxVal )
					m_block.Bp = Convert.ToInt16( dVal );
				else
				{
					parser.SetVariableValue( "Me", dMinVal );
					dMinVal		= parser.Evaluate( eu.FormulaY );
					parser.SetVariableValue( "Me", dMaxVal );
					dMaxVal		= parser.Evaluate( eu.FormulaY );
					MessageBox.Show(	String.Format(	App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"),
														strVarName, dMinVal.ToString() + " " + eu.UnitY, dMaxVal.ToString() + " " + eu.UnitY ),
						App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), 
						MessageBoxButtons.OK,
						MessageBoxIcon.Error );
					txtBp.Focus();

					m_block.EURange = eurange;
					setpoints.CopyTo( m_block.PrimitiveModule.DefaultSetpointBuffer, 0 );
					return;
				}

				// Controlla sul campo Ymin
				strVarName	= "Ymin";
				dMinVal		= 0;
				dMaxVal		= 65535;
				
				// Controllo
				dVal = Convert.ToDouble( txtYmin.Value ) * 655.35;
				// Kept unrounded for the ordering check that runs after all the percentage fields.
				double ymin = dVal;
				if ( dVal >= dMinVal && dVal <= dMaxVal )
					m_block.Ymin = Convert.ToUInt16( dVal );
				else
				{
					MessageBox.Show(	String.Format(	App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"),
														strVarName, "0%", "100%" ),
						App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), 
						MessageBoxButtons.OK,
						MessageBoxIcon.Error );
					txtYmin.Focus();

					m_block.EURange = eurange;
					setpoints.CopyTo( m_block.PrimitiveModule.DefaultSetpointBuffer, 0 );
					return;
				}

				// Controlla sul campo Ymax
				strVarName	= "Ymax";
				dMinVal		= 0;
				dMaxVal		= 65535;
				
				// Controllo
				dVal = Convert.ToDouble( txtYmax.Value ) * 655.35;
				double ymax = dVal;
				if ( dVal >= dMinVal && dVal <= dMaxVal )
					m_block.Ymax = Convert.ToUInt16( dVal );
				else
				{
					MessageBox.Show(	String.Format(	App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"),
														strVarName, "0%", "100%" ),
						App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), 
						MessageBoxButtons.OK,
						MessageBoxIcon.Error );
					txtYmax.Focus();

					m_block.EURange = eurange;
					setpoints.CopyTo( m_block.PrimitiveModule.DefaultSetpointBuffer, 0 );
					return;
				}

				// Controlla sul campo Yman
				strVarName	= "Yman";
				dMinVal		= 0;
				dMaxVal		= 65535;
				
				// Controllo
				dVal = Convert.ToDouble( txtYman.Value ) * 655.35;
				if ( dVal >= dMinVal && dVal <= dMaxVal )
					m_block.Yman = Convert.ToUInt16( dVal );
				else
				{
					MessageBox.Show(	String.Format(	App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"),
														strVarName, "0%", "100%" ),
						App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), 
						MessageBoxButtons.OK,
						MessageBoxIcon.Error );
					txtYman.Focus();

					m_block.EURange = eurange;
					setpoints.CopyTo( m_block.PrimitiveModule.DefaultSetpointBuffer, 0 );
					return;
				}

				// Controlla sul campo Windup
				strVarName	= "Windup";
				dMinVal		= 0;
				dMaxVal		= 65535;
				
				// Controllo
				dVal = Convert.ToDouble( txtWu.Value ) * 655.35;
				if ( dVal >= dMinVal && dVal <= dMaxVal )
					m_block.Windup = Convert.ToUInt16( dVal );
				else
				{
					MessageBox.Show(	String.Format(	App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"),
						strVarName, "0%", "100%" ),
						App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), 
						MessageBoxButtons.OK,
						MessageBoxIcon.Error );
					txtWu.Focus();

					m_block.EURange = eurange;
					setpoints.CopyTo( m_block.PrimitiveModule.DefaultSetpointBuffer, 0 );
					return;
				}

				// Controlla che Ymax sia maggiore di Ymin
				if ( ymin >= ymax )
				{
					MessageBox.Show(	App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_PIDYMINMAX"),
						App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), 
						MessageBoxButtons.OK,
						MessageBoxIcon.Error );
					txtYmin.Focus();
					m_block.EURange = eurange;
					setpoints.CopyTo( m_block.PrimitiveModule.DefaultSetpointBuffer, 0 );
					return;
				}

				// Controlla sul campo Ti
				if ( (float)txtTi.Value == 0 )
					m_block.Ti = 0;
				else
				{
					strVarName	= "Ti";
					dMinVal		= 20;
					dMaxVal		= 32767;
				
					// Controllo
					dVal = Convert.ToDouble( txtTi.Value ) / m_block.PIDLoopMilliseconds() * 1000;
					if ( dVal >= dMinVal && dVal <= dMaxVal )
						m_block.Ti = Convert.ToInt16( dVal );
					else
					{
						// Limits are turned back into seconds for the message, the reverse of the
						// conversion above.
						dMinVal		= dMinVal * m_block.PIDLoopMilliseconds() / 1000;
						dMaxVal		= dMaxVal * m_block.PIDLoopMilliseconds() / 1000;
						MessageBox.Show(	String.Format(	App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"),
							strVarName, dMinVal.ToString() + " s", dMaxVal.ToString() + " s" ),
							App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), 
							MessageBoxButtons.OK,
							MessageBoxIcon.Error );
						txtTi.Focus();

						m_block.EURange = eurange;
						setpoints.CopyTo( m_block.PrimitiveModule.DefaultSetpointBuffer, 0 );
						return;
					}
				}

				// Controlla sul campo Td
				strVarName	= "Td";
				dMinVal		= 0;
				dMaxVal		= 32767;
				
				// Controllo
				dVal = Convert.ToDouble( txtTd.Value ) / m_block.PIDLoopMilliseconds() / (m_block.DerivateLoop + 1) * 1000;
				if ( dVal >= dMinVal && dVal <= dMaxVal )
					m_block.Td = Convert.ToInt16( dVal );
				else
				{
					dMinVal		= dMinVal * m_block.PIDLoopMilliseconds() * (m_block.DerivateLoop + 1) / 1000;
					dMaxVal		= dMaxVal * m_block.PIDLoopMilliseconds() * (m_block.DerivateLoop + 1) / 1000;
					MessageBox.Show(	String.Format(	App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"),
						strVarName, dMinVal.ToString() + " s", dMaxVal.ToString() + " s" ),
						App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), 
						MessageBoxButtons.OK,
						MessageBoxIcon.Error );
					txtTd.Focus();

					m_block.EURange = eurange;
					setpoints.CopyTo( m_block.PrimitiveModule.DefaultSetpointBuffer, 0 );
					return;
				}
				
				// Chiude la finestra
				DialogResult = DialogResult.OK;
			}
		}

		/// <summary>
		/// Writes nothing to the block itself.
		/// </summary>
		private void btnCancel_Click( object sender, EventArgs e)
		{
			DialogResult = DialogResult.Cancel;
		}

		#endregion
		
		#region Private functions

		/// <summary>
		/// Turns the block's stored raw values into display text. It runs from the constructor and
		/// after each unit change, and needs m_eu set.
		/// </summary>
		private void FillData()
		{
			// Imposta i filtri
			txtXp.Filter	= ExTextBox.Filters.Integer | ExTextBox.Filters.IntegerNegative | ExTextBox.Filters.AllowDecimalPoint;
			txtXpi.Filter	= ExTextBox.Filters.Integer | ExTextBox.Filters.IntegerNegative | ExTextBox.Filters.AllowDecimalPoint;
			txtBp.Filter	= ExTextBox.Filters.Integer | ExTextBox.Filters.AllowDecimalPoint|ExTextBox.Filters.AllowSign;
			txtTi.Filter	= ExTextBox.Filters.Integer | ExTextBox.Filters.AllowDecimalPoint|ExTextBox.Filters.AllowSign;
			txtTd.Filter	= ExTextBox.Filters.Integer | ExTextBox.Filters.AllowDecimalPoint|ExTextBox.Filters.AllowSign;
			txtYmin.Filter	= ExTextBox.Filters.Integer | ExTextBox.Filters.AllowDecimalPoint|ExTextBox.Filters.AllowSign;
			txtYmax.Filter	= ExTextBox.Filters.Integer | ExTextBox.Filters.AllowDecimalPoint|ExTextBox.Filters.AllowSign;
			txtYman.Filter	= ExTextBox.Filters.Integer | ExTextBox.Filters.AllowDecimalPoint|ExTextBox.Filters.AllowSign;

			// Imposta lo stato Auto
			chkAuto.Checked = m_block.Auto;
			
			// The forward formula turns raw into displayed values, and FormatY sets the digits.
			// For enthalpy, a raw 2500 shows as "25.0".
			DoubleParser parser = new DoubleParser();
			parser.AddVariable( "Me", 0 );
			parser.SetVariableValue( "Me", Convert.ToDouble( m_block.Sp ) );

			txtXp.Text	= String.Format( m_eu.FormatY, (float) parser.Evaluate( m_eu.FormulaY ) );
			lblXp.Text	= "Xp (" + m_eu.UnitY + ")";

			parser.SetVariableValue( "Me", Convert.ToDouble( m_block.Spi ) );

			txtXpi.Text	= String.Format( m_eu.FormatY, (float) parser.Evaluate( m_eu.FormulaY ) );
			lblXpi.Text	= "Xpi (" + m_eu.UnitY + ")";

			parser.SetVariableValue( "Me", Convert.ToDouble( m_block.Bp ) );

			txtBp.Text	= String.Format( m_eu.FormatY, (float) parser.Evaluate( m_eu.FormulaY ) );
			lblBp.Text	= "Bp (" + m_eu.UnitY + ")";

			// The reverse of the 655.35 scaling used at OK. A stored 32768 shows as 50.00.
			txtYmin.Text	= String.Format( "{0:#0.00}", m_block.Ymin / 655.35 );
			txtYmax.Text	= String.Format( "{0:#0.00}", m_block.Ymax / 655.35 );
			txtYman.Text	= String.Format( "{0:#0.00}", m_block.Yman / 655.35 );
			txtWu.Text		= String.Format( "{0:#0.00}", m_block.Windup / 655.35 );
			// Loop counts back to seconds. 50 counts on a 100 ms loop show as 5.00.
			txtTi.Text		= String.Format( "{0:#0.00}", m_block.PIDLoopMilliseconds() * m_block.Ti / 1000 );
			txtTd.Text		= String.Format( "{0:#0.00}", m_block.PIDLoopMilliseconds() * m_block.Td * (m_block.DerivateLoop + 1) / 1000 );

			// Xp is locked here whenever the block's Xp pin is not hidden.
			if ( !m_block.GetPin("Xp").Hide )
				txtXp.Enabled = false;
		}

		#endregion

		private void cmbEU_SelectIndexChanged(object sender, EventArgs e)
		{
			EU.Ranges range;

			// Cerca l'EU
			range = (EU.Ranges) cmbEU.SelectedItem;
			// If nothing matches and the range is not ENTHALPY, m_eu keeps the unit it had before.
			foreach ( EU eu in App.EUs )
			{
				if ( eu.Range == range )
				{
					m_eu = eu;
					break;
				}
			}

			if ( range == EU.Ranges.ENTHALPY )
				m_eu = m_euenthalpy;

			// Refills from the block's stored values, so text typed since the last fill is
			// replaced. The raw values themselves do not change until OK.
			FillData();
		}
	}
}
