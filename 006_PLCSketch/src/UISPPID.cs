/*
 * Edits the tuning values of a PIDBlock in a modal dialog. The constructor picks the block's unit
 * from App.EUs or a locally built enthalpy unit, fills the unit selector and calls FillData, which
 * turns the block's raw integers into display text. Choosing another unit reruns FillData with
 * that unit. OK reads each field back, converts it to the block's raw scale through FormulaYInv or
 * fixed factors, checks its range and writes it to the block. On the first failed check it shows
 * an error, restores the previous unit and the setpoint buffer, and returns before setting
 * DialogResult to OK.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace PLCSketch
{
	public class UISPPID : System.Windows.Forms.Form
	{
		/// <summary>
		/// The block being edited; btnOK_Click writes each accepted field straight into it, before
		/// all fields have been checked.
		/// </summary>
		protected PIDBlock m_block;
		/// <summary>
		/// Unit FillData uses to format Xp and Bp; it is replaced whenever the selection changes,
		/// and stays null if no unit matches the block's range and it is not enthalpy.
		/// </summary>
		protected EU m_eu;
		protected System.Windows.Forms.ToolTip tlt;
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

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components;

		/// <summary>
		/// Enthalpy unit built here rather than taken from App.EUs; every lookup in this form
		/// substitutes it whenever ENTHALPY is the chosen range.
		/// </summary>
		EU m_euenthalpy;

		public UISPPID()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}

		/// <summary>
		/// Order matters: m_block must be set before the unit search, and m_eu before FillData,
		/// which reads it. The handler is attached last, so setting SelectedItem here does not run
		/// it.
		/// </summary>
		public UISPPID(PIDBlock block)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			m_block = block;

			//impostazione Help Context
			help.SetHelpKeyword(this,block.Help3);

			// Records ranges already added, so the selector lists each range once even when
			// several units in App.EUs share a Range.
			System.Collections.Specialized.ListDictionary existing = new System.Collections.Specialized.ListDictionary();
			cmbEU.Clear();
			foreach(EU unit in App.EUs)
			{
				// The m_eu==null test keeps the first matching unit, the same one the selector
				// entry stands for.
				if (unit.Range==m_block.EURange && m_eu==null) m_eu=unit;
				if (!existing.Contains(unit.Range))
				{
					cmbEU.AddItem(unit.Range,unit.GetRangeDescription());
					existing.Add(unit.Range,unit);
				}
			}
			
			
			// Creo un range entalpico
			m_euenthalpy=new EU();
			// FormulaY divides the raw value by 100 and FormulaYInv multiplies by 100: raw 2500
			// shows as 25.0 kJ/kg, and entering 25 stores 2500.
			m_euenthalpy.Range=EU.Ranges.ENTHALPY;
			m_euenthalpy.ID=70;
			m_euenthalpy.FormulaY="Me/100";
			m_euenthalpy.FormulaYInv="Me*100";
			m_euenthalpy.Name="";
			m_euenthalpy.UnitX="V";
			m_euenthalpy.UnitY="kJ/kg";
			m_euenthalpy.FormatX="{0:0.000}";
			m_euenthalpy.FormatY="{0:0.0}";
			m_euenthalpy.MinXValue=0.0;
			m_euenthalpy.MaxXValue=10.0;
			cmbEU.AddItem(m_euenthalpy.Range,m_euenthalpy.GetRangeDescription());
			// Takes precedence over any ENTHALPY unit found in App.EUs.
			if (m_block.EURange==EU.Ranges.ENTHALPY) m_eu=m_euenthalpy;


			cmbEU.SelectedItem=m_block.EURange;
			existing.Clear();

			

			FillData();

			cmbEU.SelectIndexChanged+=new RalroVio.Controls.SelectBox.SelectIndexChangedDelegate(cmbEU_SelectIndexChanged);
		}


		/// <summary>
		/// Clean up any resources being used.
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

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(UISPPID));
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
			this.panBottom.SuspendLayout();
			this.SuspendLayout();
			// 
			// txtXp
			// 
			this.txtXp.AcceptsTab = true;
			this.txtXp.AccessibleDescription = resources.GetString("txtXp.AccessibleDescription");
			this.txtXp.AccessibleName = resources.GetString("txtXp.AccessibleName");
			this.txtXp.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("txtXp.Anchor")));
			this.txtXp.AutoSize = ((bool)(resources.GetObject("txtXp.AutoSize")));
			this.txtXp.BackColor = System.Drawing.SystemColors.Window;
			this.txtXp.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("txtXp.BackgroundImage")));
			this.txtXp.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtXp.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtXp.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("txtXp.Dock")));
			this.txtXp.Enabled = ((bool)(resources.GetObject("txtXp.Enabled")));
			this.txtXp.Filter = RalroVio.Controls.ExTextBox.Filters.NUMERIC;
			this.txtXp.Font = ((System.Drawing.Font)(resources.GetObject("txtXp.Font")));
			this.txtXp.ForeColor = System.Drawing.SystemColors.WindowText;
			this.help.SetHelpKeyword(this.txtXp, resources.GetString("txtXp.HelpKeyword"));
			this.help.SetHelpNavigator(this.txtXp, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("txtXp.HelpNavigator"))));
			this.help.SetHelpString(this.txtXp, resources.GetString("txtXp.HelpString"));
			this.txtXp.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("txtXp.ImeMode")));
			this.txtXp.Location = ((System.Drawing.Point)(resources.GetObject("txtXp.Location")));
			this.txtXp.MaxLength = ((int)(resources.GetObject("txtXp.MaxLength")));
			this.txtXp.Multiline = ((bool)(resources.GetObject("txtXp.Multiline")));
			this.txtXp.Name = "txtXp";
			this.txtXp.PasswordChar = ((char)(resources.GetObject("txtXp.PasswordChar")));
			this.txtXp.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("txtXp.RightToLeft")));
			this.txtXp.ScrollBars = ((System.Windows.Forms.ScrollBars)(resources.GetObject("txtXp.ScrollBars")));
			this.help.SetShowHelp(this.txtXp, ((bool)(resources.GetObject("txtXp.ShowHelp"))));
			this.txtXp.Size = ((System.Drawing.Size)(resources.GetObject("txtXp.Size")));
			this.txtXp.TabIndex = ((int)(resources.GetObject("txtXp.TabIndex")));
			this.txtXp.Text = resources.GetString("txtXp.Text");
			this.txtXp.TextAlign = ((System.Windows.Forms.HorizontalAlignment)(resources.GetObject("txtXp.TextAlign")));
			this.tlt.SetToolTip(this.txtXp, resources.GetString("txtXp.ToolTip"));
			this.txtXp.Value = "";
			this.txtXp.Visible = ((bool)(resources.GetObject("txtXp.Visible")));
			this.txtXp.WordWrap = ((bool)(resources.GetObject("txtXp.WordWrap")));
			// 
			// lblXp
			// 
			this.lblXp.AccessibleDescription = resources.GetString("lblXp.AccessibleDescription");
			this.lblXp.AccessibleName = resources.GetString("lblXp.AccessibleName");
			this.lblXp.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("lblXp.Anchor")));
			this.lblXp.AutoSize = ((bool)(resources.GetObject("lblXp.AutoSize")));
			this.lblXp.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("lblXp.Dock")));
			this.lblXp.Enabled = ((bool)(resources.GetObject("lblXp.Enabled")));
			this.lblXp.Font = ((System.Drawing.Font)(resources.GetObject("lblXp.Font")));
			this.help.SetHelpKeyword(this.lblXp, resources.GetString("lblXp.HelpKeyword"));
			this.help.SetHelpNavigator(this.lblXp, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("lblXp.HelpNavigator"))));
			this.help.SetHelpString(this.lblXp, resources.GetString("lblXp.HelpString"));
			this.lblXp.Image = ((System.Drawing.Image)(resources.GetObject("lblXp.Image")));
			this.lblXp.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblXp.ImageAlign")));
			this.lblXp.ImageIndex = ((int)(resources.GetObject("lblXp.ImageIndex")));
			this.lblXp.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("lblXp.ImeMode")));
			this.lblXp.Location = ((System.Drawing.Point)(resources.GetObject("lblXp.Location")));
			this.lblXp.Name = "lblXp";
			this.lblXp.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("lblXp.RightToLeft")));
			this.help.SetShowHelp(this.lblXp, ((bool)(resources.GetObject("lblXp.ShowHelp"))));
			this.lblXp.Size = ((System.Drawing.Size)(resources.GetObject("lblXp.Size")));
			this.lblXp.TabIndex = ((int)(resources.GetObject("lblXp.TabIndex")));
			this.lblXp.Text = resources.GetString("lblXp.Text");
			this.lblXp.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblXp.TextAlign")));
			this.tlt.SetToolTip(this.lblXp, resources.GetString("lblXp.ToolTip"));
			this.lblXp.Visible = ((bool)(resources.GetObject("lblXp.Visible")));
			// 
			// panBottom
			// 
			this.panBottom.AccessibleDescription = resources.GetString("panBottom.AccessibleDescription");
			this.panBottom.AccessibleName = resources.GetString("panBottom.AccessibleName");
			this.panBottom.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("panBottom.Anchor")));
			this.panBottom.AutoScroll = ((bool)(resources.GetObject("panBottom.AutoScroll")));
			this.panBottom.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("panBottom.AutoScrollMargin")));
			this.panBottom.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("panBottom.AutoScrollMinSize")));
			this.panBottom.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("panBottom.BackgroundImage")));
			this.panBottom.Border = true;
			this.panBottom.BorderColor = System.Drawing.SystemColors.ControlDarkDark;
			this.panBottom.Controls.Add(this.btnOK);
			this.panBottom.Controls.Add(this.btnCancel);
			this.panBottom.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("panBottom.Dock")));
			this.panBottom.Enabled = ((bool)(resources.GetObject("panBottom.Enabled")));
			this.panBottom.EndColor = System.Drawing.SystemColors.ControlLightLight;
			this.panBottom.Font = ((System.Drawing.Font)(resources.GetObject("panBottom.Font")));
			this.panBottom.ForeColor = System.Drawing.Color.White;
			this.help.SetHelpKeyword(this.panBottom, resources.GetString("panBottom.HelpKeyword"));
			this.help.SetHelpNavigator(this.panBottom, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("panBottom.HelpNavigator"))));
			this.help.SetHelpString(this.panBottom, resources.GetString("panBottom.HelpString"));
			this.panBottom.HTextAlign = System.Windows.Forms.HorizontalAlignment.Left;
			this.panBottom.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("panBottom.ImeMode")));
			this.panBottom.Location = ((System.Drawing.Point)(resources.GetObject("panBottom.Location")));
			this.panBottom.Name = "panBottom";
			this.panBottom.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("panBottom.RightToLeft")));
			this.help.SetShowHelp(this.panBottom, ((bool)(resources.GetObject("panBottom.ShowHelp"))));
			this.panBottom.Size = ((System.Drawing.Size)(resources.GetObject("panBottom.Size")));
			this.panBottom.StartColor = System.Drawing.SystemColors.ActiveBorder;
			this.panBottom.TabIndex = ((int)(resources.GetObject("panBottom.TabIndex")));
			this.panBottom.Title = null;
			this.tlt.SetToolTip(this.panBottom, resources.GetString("panBottom.ToolTip"));
			this.panBottom.Visible = ((bool)(resources.GetObject("panBottom.Visible")));
			this.panBottom.VTextAlign = RalroVio.Controls.VerticalAlignment.MIDDLE;
			// 
			// btnOK
			// 
			this.btnOK.AccessibleDescription = resources.GetString("btnOK.AccessibleDescription");
			this.btnOK.AccessibleName = resources.GetString("btnOK.AccessibleName");
			this.btnOK.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("btnOK.Anchor")));
			this.btnOK.AutoScroll = ((bool)(resources.GetObject("btnOK.AutoScroll")));
			this.btnOK.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("btnOK.AutoScrollMargin")));
			this.btnOK.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("btnOK.AutoScrollMinSize")));
			this.btnOK.BackColor = System.Drawing.SystemColors.Control;
			this.btnOK.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("btnOK.BackgroundImage")));
			this.btnOK.ButtonBorderColor = System.Drawing.Color.Black;
			this.btnOK.ButtonEndColor = System.Drawing.Color.FromArgb(((System.Byte)(192)), ((System.Byte)(192)), ((System.Byte)(255)));
			this.btnOK.ButtonStartColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(0)), ((System.Byte)(192)));
			this.btnOK.Caption = "OK";
			this.btnOK.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnOK.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("btnOK.Dock")));
			this.btnOK.Enabled = ((bool)(resources.GetObject("btnOK.Enabled")));
			this.btnOK.Font = ((System.Drawing.Font)(resources.GetObject("btnOK.Font")));
			this.btnOK.ForeColor = System.Drawing.Color.White;
			this.help.SetHelpKeyword(this.btnOK, resources.GetString("btnOK.HelpKeyword"));
			this.help.SetHelpNavigator(this.btnOK, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("btnOK.HelpNavigator"))));
			this.help.SetHelpString(this.btnOK, resources.GetString("btnOK.HelpString"));
			this.btnOK.Image = ((System.Drawing.Image)(resources.GetObject("btnOK.Image")));
			this.btnOK.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("btnOK.ImeMode")));
			this.btnOK.Location = ((System.Drawing.Point)(resources.GetObject("btnOK.Location")));
			this.btnOK.Name = "btnOK";
			this.btnOK.Radius = 9;
			this.btnOK.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("btnOK.RightToLeft")));
			this.help.SetShowHelp(this.btnOK, ((bool)(resources.GetObject("btnOK.ShowHelp"))));
			this.btnOK.Size = ((System.Drawing.Size)(resources.GetObject("btnOK.Size")));
			this.btnOK.TabIndex = ((int)(resources.GetObject("btnOK.TabIndex")));
			this.tlt.SetToolTip(this.btnOK, resources.GetString("btnOK.ToolTip"));
			this.btnOK.TrasparentColor = System.Drawing.Color.Purple;
			this.btnOK.Visible = ((bool)(resources.GetObject("btnOK.Visible")));
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.AccessibleDescription = resources.GetString("btnCancel.AccessibleDescription");
			this.btnCancel.AccessibleName = resources.GetString("btnCancel.AccessibleName");
			this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("btnCancel.Anchor")));
			this.btnCancel.AutoScroll = ((bool)(resources.GetObject("btnCancel.AutoScroll")));
			this.btnCancel.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("btnCancel.AutoScrollMargin")));
			this.btnCancel.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("btnCancel.AutoScrollMinSize")));
			this.btnCancel.BackColor = System.Drawing.SystemColors.Control;
			this.btnCancel.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("btnCancel.BackgroundImage")));
			this.btnCancel.ButtonBorderColor = System.Drawing.Color.Black;
			this.btnCancel.ButtonEndColor = System.Drawing.Color.FromArgb(((System.Byte)(192)), ((System.Byte)(192)), ((System.Byte)(255)));
			this.btnCancel.ButtonStartColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(0)), ((System.Byte)(192)));
			this.btnCancel.Caption = "Annulla";
			this.btnCancel.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("btnCancel.Dock")));
			this.btnCancel.Enabled = ((bool)(resources.GetObject("btnCancel.Enabled")));
			this.btnCancel.Font = ((System.Drawing.Font)(resources.GetObject("btnCancel.Font")));
			this.btnCancel.ForeColor = System.Drawing.Color.White;
			this.help.SetHelpKeyword(this.btnCancel, resources.GetString("btnCancel.HelpKeyword"));
			this.help.SetHelpNavigator(this.btnCancel, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("btnCancel.HelpNavigator"))));
			this.help.SetHelpString(this.btnCancel, resources.GetString("btnCancel.HelpString"));
			this.btnCancel.Image = ((System.Drawing.Image)(resources.GetObject("btnCancel.Image")));
			this.btnCancel.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("btnCancel.ImeMode")));
			this.btnCancel.Location = ((System.Drawing.Point)(resources.GetObject("btnCancel.Location")));
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Radius = 8;
			this.btnCancel.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("btnCancel.RightToLeft")));
			this.help.SetShowHelp(this.btnCancel, ((bool)(resources.GetObject("btnCancel.ShowHelp"))));
			this.btnCancel.Size = ((System.Drawing.Size)(resources.GetObject("btnCancel.Size")));
			this.btnCancel.TabIndex = ((int)(resources.GetObject("btnCancel.TabIndex")));
			this.tlt.SetToolTip(this.btnCancel, resources.GetString("btnCancel.ToolTip"));
			this.btnCancel.TrasparentColor = System.Drawing.Color.Purple;
			this.btnCancel.Visible = ((bool)(resources.GetObject("btnCancel.Visible")));
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// label2
			// 
			this.label2.AccessibleDescription = resources.GetString("label2.AccessibleDescription");
			this.label2.AccessibleName = resources.GetString("label2.AccessibleName");
			this.label2.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("label2.Anchor")));
			this.label2.AutoSize = ((bool)(resources.GetObject("label2.AutoSize")));
			this.label2.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("label2.Dock")));
			this.label2.Enabled = ((bool)(resources.GetObject("label2.Enabled")));
			this.label2.Font = ((System.Drawing.Font)(resources.GetObject("label2.Font")));
			this.help.SetHelpKeyword(this.label2, resources.GetString("label2.HelpKeyword"));
			this.help.SetHelpNavigator(this.label2, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("label2.HelpNavigator"))));
			this.help.SetHelpString(this.label2, resources.GetString("label2.HelpString"));
			this.label2.Image = ((System.Drawing.Image)(resources.GetObject("label2.Image")));
			this.label2.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("label2.ImageAlign")));
			this.label2.ImageIndex = ((int)(resources.GetObject("label2.ImageIndex")));
			this.label2.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("label2.ImeMode")));
			this.label2.Location = ((System.Drawing.Point)(resources.GetObject("label2.Location")));
			this.label2.Name = "label2";
			this.label2.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("label2.RightToLeft")));
			this.help.SetShowHelp(this.label2, ((bool)(resources.GetObject("label2.ShowHelp"))));
			this.label2.Size = ((System.Drawing.Size)(resources.GetObject("label2.Size")));
			this.label2.TabIndex = ((int)(resources.GetObject("label2.TabIndex")));
			this.label2.Text = resources.GetString("label2.Text");
			this.label2.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("label2.TextAlign")));
			this.tlt.SetToolTip(this.label2, resources.GetString("label2.ToolTip"));
			this.label2.Visible = ((bool)(resources.GetObject("label2.Visible")));
			// 
			// cmbEU
			// 
			this.cmbEU.AccessibleDescription = resources.GetString("cmbEU.AccessibleDescription");
			this.cmbEU.AccessibleName = resources.GetString("cmbEU.AccessibleName");
			this.cmbEU.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("cmbEU.Anchor")));
			this.cmbEU.AutoScroll = ((bool)(resources.GetObject("cmbEU.AutoScroll")));
			this.cmbEU.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("cmbEU.AutoScrollMargin")));
			this.cmbEU.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("cmbEU.AutoScrollMinSize")));
			this.cmbEU.BackBorderColor = System.Drawing.Color.Black;
			this.cmbEU.BackColor = System.Drawing.SystemColors.Window;
			this.cmbEU.BackEndColor = System.Drawing.Color.White;
			this.cmbEU.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("cmbEU.BackgroundImage")));
			this.cmbEU.BackStartColor = System.Drawing.Color.CornflowerBlue;
			this.cmbEU.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbEU.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbEU.ButtonEndColor = System.Drawing.Color.LightBlue;
			this.cmbEU.ButtonStartColor = System.Drawing.Color.Navy;
			this.cmbEU.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("cmbEU.Dock")));
			this.cmbEU.DrawBorder = true;
			this.cmbEU.Enabled = ((bool)(resources.GetObject("cmbEU.Enabled")));
			this.cmbEU.Font = ((System.Drawing.Font)(resources.GetObject("cmbEU.Font")));
			this.cmbEU.ForeColor = System.Drawing.SystemColors.WindowText;
			this.help.SetHelpKeyword(this.cmbEU, resources.GetString("cmbEU.HelpKeyword"));
			this.help.SetHelpNavigator(this.cmbEU, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("cmbEU.HelpNavigator"))));
			this.help.SetHelpString(this.cmbEU, resources.GetString("cmbEU.HelpString"));
			this.cmbEU.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("cmbEU.ImeMode")));
			this.cmbEU.Location = ((System.Drawing.Point)(resources.GetObject("cmbEU.Location")));
			this.cmbEU.MaxItems = 8;
			this.cmbEU.Name = "cmbEU";
			this.cmbEU.Radius = 0;
			this.cmbEU.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("cmbEU.RightToLeft")));
			this.cmbEU.SelectedIndex = -1;
			this.cmbEU.SelectedItem = null;
			this.help.SetShowHelp(this.cmbEU, ((bool)(resources.GetObject("cmbEU.ShowHelp"))));
			this.cmbEU.Size = ((System.Drawing.Size)(resources.GetObject("cmbEU.Size")));
			this.cmbEU.TabIndex = ((int)(resources.GetObject("cmbEU.TabIndex")));
			this.tlt.SetToolTip(this.cmbEU, resources.GetString("cmbEU.ToolTip"));
			this.cmbEU.Visible = ((bool)(resources.GetObject("cmbEU.Visible")));
			// 
			// txtBp
			// 
			this.txtBp.AcceptsTab = true;
			this.txtBp.AccessibleDescription = resources.GetString("txtBp.AccessibleDescription");
			this.txtBp.AccessibleName = resources.GetString("txtBp.AccessibleName");
			this.txtBp.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("txtBp.Anchor")));
			this.txtBp.AutoSize = ((bool)(resources.GetObject("txtBp.AutoSize")));
			this.txtBp.BackColor = System.Drawing.SystemColors.Window;
			this.txtBp.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("txtBp.BackgroundImage")));
			this.txtBp.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtBp.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtBp.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("txtBp.Dock")));
			this.txtBp.Enabled = ((bool)(resources.GetObject("txtBp.Enabled")));
			this.txtBp.Filter = RalroVio.Controls.ExTextBox.Filters.NUMERIC;
			this.txtBp.Font = ((System.Drawing.Font)(resources.GetObject("txtBp.Font")));
			this.txtBp.ForeColor = System.Drawing.SystemColors.WindowText;
			this.help.SetHelpKeyword(this.txtBp, resources.GetString("txtBp.HelpKeyword"));
			this.help.SetHelpNavigator(this.txtBp, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("txtBp.HelpNavigator"))));
			this.help.SetHelpString(this.txtBp, resources.GetString("txtBp.HelpString"));
			this.txtBp.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("txtBp.ImeMode")));
			this.txtBp.Location = ((System.Drawing.Point)(resources.GetObject("txtBp.Location")));
			this.txtBp.MaxLength = ((int)(resources.GetObject("txtBp.MaxLength")));
			this.txtBp.Multiline = ((bool)(resources.GetObject("txtBp.Multiline")));
			this.txtBp.Name = "txtBp";
			this.txtBp.PasswordChar = ((char)(resources.GetObject("txtBp.PasswordChar")));
			this.txtBp.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("txtBp.RightToLeft")));
			this.txtBp.ScrollBars = ((System.Windows.Forms.ScrollBars)(resources.GetObject("txtBp.ScrollBars")));
			this.help.SetShowHelp(this.txtBp, ((bool)(resources.GetObject("txtBp.ShowHelp"))));
			this.txtBp.Size = ((System.Drawing.Size)(resources.GetObject("txtBp.Size")));
			this.txtBp.TabIndex = ((int)(resources.GetObject("txtBp.TabIndex")));
			this.txtBp.Text = resources.GetString("txtBp.Text");
			this.txtBp.TextAlign = ((System.Windows.Forms.HorizontalAlignment)(resources.GetObject("txtBp.TextAlign")));
			this.tlt.SetToolTip(this.txtBp, resources.GetString("txtBp.ToolTip"));
			this.txtBp.Value = "";
			this.txtBp.Visible = ((bool)(resources.GetObject("txtBp.Visible")));
			this.txtBp.WordWrap = ((bool)(resources.GetObject("txtBp.WordWrap")));
			// 
			// lblBp
			// 
			this.lblBp.AccessibleDescription = resources.GetString("lblBp.AccessibleDescription");
			this.lblBp.AccessibleName = resources.GetString("lblBp.AccessibleName");
			this.lblBp.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("lblBp.Anchor")));
			this.lblBp.AutoSize = ((bool)(resources.GetObject("lblBp.AutoSize")));
			this.lblBp.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("lblBp.Dock")));
			this.lblBp.Enabled = ((bool)(resources.GetObject("lblBp.Enabled")));
			this.lblBp.Font = ((System.Drawing.Font)(resources.GetObject("lblBp.Font")));
			this.help.SetHelpKeyword(this.lblBp, resources.GetString("lblBp.HelpKeyword"));
			this.help.SetHelpNavigator(this.lblBp, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("lblBp.HelpNavigator"))));
			this.help.SetHelpString(this.lblBp, resources.GetString("lblBp.HelpString"));
			this.lblBp.Image = ((System.Drawing.Image)(resources.GetObject("lblBp.Image")));
			this.lblBp.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblBp.ImageAlign")));
			this.lblBp.ImageIndex = ((int)(resources.GetObject("lblBp.ImageIndex")));
			this.lblBp.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("lblBp.ImeMode")));
			this.lblBp.Location = ((System.Drawing.Point)(resources.GetObject("lblBp.Location")));
			this.lblBp.Name = "lblBp";
			this.lblBp.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("lblBp.RightToLeft")));
			this.help.SetShowHelp(this.lblBp, ((bool)(resources.GetObject("lblBp.ShowHelp"))));
			this.lblBp.Size = ((System.Drawing.Size)(resources.GetObject("lblBp.Size")));
			this.lblBp.TabIndex = ((int)(resources.GetObject("lblBp.TabIndex")));
			this.lblBp.Text = resources.GetString("lblBp.Text");
			this.lblBp.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblBp.TextAlign")));
			this.tlt.SetToolTip(this.lblBp, resources.GetString("lblBp.ToolTip"));
			this.lblBp.Visible = ((bool)(resources.GetObject("lblBp.Visible")));
			// 
			// txtYmin
			// 
			this.txtYmin.AcceptsTab = true;
			this.txtYmin.AccessibleDescription = resources.GetString("txtYmin.AccessibleDescription");
			this.txtYmin.AccessibleName = resources.GetString("txtYmin.AccessibleName");
			this.txtYmin.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("txtYmin.Anchor")));
			this.txtYmin.AutoSize = ((bool)(resources.GetObject("txtYmin.AutoSize")));
			this.txtYmin.BackColor = System.Drawing.SystemColors.Window;
			this.txtYmin.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("txtYmin.BackgroundImage")));
			this.txtYmin.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtYmin.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtYmin.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("txtYmin.Dock")));
			this.txtYmin.Enabled = ((bool)(resources.GetObject("txtYmin.Enabled")));
			this.txtYmin.Filter = RalroVio.Controls.ExTextBox.Filters.NUMERIC;
			this.txtYmin.Font = ((System.Drawing.Font)(resources.GetObject("txtYmin.Font")));
			this.txtYmin.ForeColor = System.Drawing.SystemColors.WindowText;
			this.help.SetHelpKeyword(this.txtYmin, resources.GetString("txtYmin.HelpKeyword"));
			this.help.SetHelpNavigator(this.txtYmin, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("txtYmin.HelpNavigator"))));
			this.help.SetHelpString(this.txtYmin, resources.GetString("txtYmin.HelpString"));
			this.txtYmin.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("txtYmin.ImeMode")));
			this.txtYmin.Location = ((System.Drawing.Point)(resources.GetObject("txtYmin.Location")));
			this.txtYmin.MaxLength = ((int)(resources.GetObject("txtYmin.MaxLength")));
			this.txtYmin.Multiline = ((bool)(resources.GetObject("txtYmin.Multiline")));
			this.txtYmin.Name = "txtYmin";
			this.txtYmin.PasswordChar = ((char)(resources.GetObject("txtYmin.PasswordChar")));
			this.txtYmin.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("txtYmin.RightToLeft")));
			this.txtYmin.ScrollBars = ((System.Windows.Forms.ScrollBars)(resources.GetObject("txtYmin.ScrollBars")));
			this.help.SetShowHelp(this.txtYmin, ((bool)(resources.GetObject("txtYmin.ShowHelp"))));
			this.txtYmin.Size = ((System.Drawing.Size)(resources.GetObject("txtYmin.Size")));
			this.txtYmin.TabIndex = ((int)(resources.GetObject("txtYmin.TabIndex")));
			this.txtYmin.Text = resources.GetString("txtYmin.Text");
			this.txtYmin.TextAlign = ((System.Windows.Forms.HorizontalAlignment)(resources.GetObject("txtYmin.TextAlign")));
			this.tlt.SetToolTip(this.txtYmin, resources.GetString("txtYmin.ToolTip"));
			this.txtYmin.Value = "";
			this.txtYmin.Visible = ((bool)(resources.GetObject("txtYmin.Visible")));
			this.txtYmin.WordWrap = ((bool)(resources.GetObject("txtYmin.WordWrap")));
			// 
			// label3
			// 
			this.label3.AccessibleDescription = resources.GetString("label3.AccessibleDescription");
			this.label3.AccessibleName = resources.GetString("label3.AccessibleName");
			this.label3.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("label3.Anchor")));
			this.label3.AutoSize = ((bool)(resources.GetObject("label3.AutoSize")));
			this.label3.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("label3.Dock")));
			this.label3.Enabled = ((bool)(resources.GetObject("label3.Enabled")));
			this.label3.Font = ((System.Drawing.Font)(resources.GetObject("label3.Font")));
			this.help.SetHelpKeyword(this.label3, resources.GetString("label3.HelpKeyword"));
			this.help.SetHelpNavigator(this.label3, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("label3.HelpNavigator"))));
			this.help.SetHelpString(this.label3, resources.GetString("label3.HelpString"));
			this.label3.Image = ((System.Drawing.Image)(resources.GetObject("label3.Image")));
			this.label3.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("label3.ImageAlign")));
			this.label3.ImageIndex = ((int)(resources.GetObject("label3.ImageIndex")));
			this.label3.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("label3.ImeMode")));
			this.label3.Location = ((System.Drawing.Point)(resources.GetObject("label3.Location")));
			this.label3.Name = "label3";
			this.label3.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("label3.RightToLeft")));
			this.help.SetShowHelp(this.label3, ((bool)(resources.GetObject("label3.ShowHelp"))));
			this.label3.Size = ((System.Drawing.Size)(resources.GetObject("label3.Size")));
			this.label3.TabIndex = ((int)(resources.GetObject("label3.TabIndex")));
			this.label3.Text = resources.GetString("label3.Text");
			this.label3.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("label3.TextAlign")));
			this.tlt.SetToolTip(this.label3, resources.GetString("label3.ToolTip"));
			this.label3.Visible = ((bool)(resources.GetObject("label3.Visible")));
			// 
			// txtYmax
			// 
			this.txtYmax.AcceptsTab = true;
			this.txtYmax.AccessibleDescription = resources.GetString("txtYmax.AccessibleDescription");
			this.txtYmax.AccessibleName = resources.GetString("txtYmax.AccessibleName");
			this.txtYmax.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("txtYmax.Anchor")));
			this.txtYmax.AutoSize = ((bool)(resources.GetObject("txtYmax.AutoSize")));
			this.txtYmax.BackColor = System.Drawing.SystemColors.Window;
			this.txtYmax.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("txtYmax.BackgroundImage")));
			this.txtYmax.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtYmax.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtYmax.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("txtYmax.Dock")));
			this.txtYmax.Enabled = ((bool)(resources.GetObject("txtYmax.Enabled")));
			this.txtYmax.Filter = RalroVio.Controls.ExTextBox.Filters.NUMERIC;
			this.txtYmax.Font = ((System.Drawing.Font)(resources.GetObject("txtYmax.Font")));
			this.txtYmax.ForeColor = System.Drawing.SystemColors.WindowText;
			this.help.SetHelpKeyword(this.txtYmax, resources.GetString("txtYmax.HelpKeyword"));
			this.help.SetHelpNavigator(this.txtYmax, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("txtYmax.HelpNavigator"))));
			this.help.SetHelpString(this.txtYmax, resources.GetString("txtYmax.HelpString"));
			this.txtYmax.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("txtYmax.ImeMode")));
			this.txtYmax.Location = ((System.Drawing.Point)(resources.GetObject("txtYmax.Location")));
			this.txtYmax.MaxLength = ((int)(resources.GetObject("txtYmax.MaxLength")));
			this.txtYmax.Multiline = ((bool)(resources.GetObject("txtYmax.Multiline")));
			this.txtYmax.Name = "txtYmax";
			this.txtYmax.PasswordChar = ((char)(resources.GetObject("txtYmax.PasswordChar")));
			this.txtYmax.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("txtYmax.RightToLeft")));
			this.txtYmax.ScrollBars = ((System.Windows.Forms.ScrollBars)(resources.GetObject("txtYmax.ScrollBars")));
			this.help.SetShowHelp(this.txtYmax, ((bool)(resources.GetObject("txtYmax.ShowHelp"))));
			this.txtYmax.Size = ((System.Drawing.Size)(resources.GetObject("txtYmax.Size")));
			this.txtYmax.TabIndex = ((int)(resources.GetObject("txtYmax.TabIndex")));
			this.txtYmax.Text = resources.GetString("txtYmax.Text");
			this.txtYmax.TextAlign = ((System.Windows.Forms.HorizontalAlignment)(resources.GetObject("txtYmax.TextAlign")));
			this.tlt.SetToolTip(this.txtYmax, resources.GetString("txtYmax.ToolTip"));
			this.txtYmax.Value = "";
			this.txtYmax.Visible = ((bool)(resources.GetObject("txtYmax.Visible")));
			this.txtYmax.WordWrap = ((bool)(resources.GetObject("txtYmax.WordWrap")));
			// 
			// label4
			// 
			this.label4.AccessibleDescription = resources.GetString("label4.AccessibleDescription");
			this.label4.AccessibleName = resources.GetString("label4.AccessibleName");
			this.label4.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("label4.Anchor")));
			this.label4.AutoSize = ((bool)(resources.GetObject("label4.AutoSize")));
			this.label4.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("label4.Dock")));
			this.label4.Enabled = ((bool)(resources.GetObject("label4.Enabled")));
			this.label4.Font = ((System.Drawing.Font)(resources.GetObject("label4.Font")));
			this.help.SetHelpKeyword(this.label4, resources.GetString("label4.HelpKeyword"));
			this.help.SetHelpNavigator(this.label4, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("label4.HelpNavigator"))));
			this.help.SetHelpString(this.label4, resources.GetString("label4.HelpString"));
			this.label4.Image = ((System.Drawing.Image)(resources.GetObject("label4.Image")));
			this.label4.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("label4.ImageAlign")));
			this.label4.ImageIndex = ((int)(resources.GetObject("label4.ImageIndex")));
			this.label4.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("label4.ImeMode")));
			this.label4.Location = ((System.Drawing.Point)(resources.GetObject("label4.Location")));
			this.label4.Name = "label4";
			this.label4.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("label4.RightToLeft")));
			this.help.SetShowHelp(this.label4, ((bool)(resources.GetObject("label4.ShowHelp"))));
			this.label4.Size = ((System.Drawing.Size)(resources.GetObject("label4.Size")));
			this.label4.TabIndex = ((int)(resources.GetObject("label4.TabIndex")));
			this.label4.Text = resources.GetString("label4.Text");
			this.label4.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("label4.TextAlign")));
			this.tlt.SetToolTip(this.label4, resources.GetString("label4.ToolTip"));
			this.label4.Visible = ((bool)(resources.GetObject("label4.Visible")));
			// 
			// txtTi
			// 
			this.txtTi.AcceptsTab = true;
			this.txtTi.AccessibleDescription = resources.GetString("txtTi.AccessibleDescription");
			this.txtTi.AccessibleName = resources.GetString("txtTi.AccessibleName");
			this.txtTi.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("txtTi.Anchor")));
			this.txtTi.AutoSize = ((bool)(resources.GetObject("txtTi.AutoSize")));
			this.txtTi.BackColor = System.Drawing.SystemColors.Window;
			this.txtTi.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("txtTi.BackgroundImage")));
			this.txtTi.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtTi.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtTi.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("txtTi.Dock")));
			this.txtTi.Enabled = ((bool)(resources.GetObject("txtTi.Enabled")));
			this.txtTi.Filter = RalroVio.Controls.ExTextBox.Filters.NUMERIC;
			this.txtTi.Font = ((System.Drawing.Font)(resources.GetObject("txtTi.Font")));
			this.txtTi.ForeColor = System.Drawing.SystemColors.WindowText;
			this.help.SetHelpKeyword(this.txtTi, resources.GetString("txtTi.HelpKeyword"));
			this.help.SetHelpNavigator(this.txtTi, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("txtTi.HelpNavigator"))));
			this.help.SetHelpString(this.txtTi, resources.GetString("txtTi.HelpString"));
			this.txtTi.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("txtTi.ImeMode")));
			this.txtTi.Location = ((System.Drawing.Point)(resources.GetObject("txtTi.Location")));
			this.txtTi.MaxLength = ((int)(resources.GetObject("txtTi.MaxLength")));
			this.txtTi.Multiline = ((bool)(resources.GetObject("txtTi.Multiline")));
			this.txtTi.Name = "txtTi";
			this.txtTi.PasswordChar = ((char)(resources.GetObject("txtTi.PasswordChar")));
			this.txtTi.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("txtTi.RightToLeft")));
			this.txtTi.ScrollBars = ((System.Windows.Forms.ScrollBars)(resources.GetObject("txtTi.ScrollBars")));
			this.help.SetShowHelp(this.txtTi, ((bool)(resources.GetObject("txtTi.ShowHelp"))));
			this.txtTi.Size = ((System.Drawing.Size)(resources.GetObject("txtTi.Size")));
			this.txtTi.TabIndex = ((int)(resources.GetObject("txtTi.TabIndex")));
			this.txtTi.Text = resources.GetString("txtTi.Text");
			this.txtTi.TextAlign = ((System.Windows.Forms.HorizontalAlignment)(resources.GetObject("txtTi.TextAlign")));
			this.tlt.SetToolTip(this.txtTi, resources.GetString("txtTi.ToolTip"));
			this.txtTi.Value = "";
			this.txtTi.Visible = ((bool)(resources.GetObject("txtTi.Visible")));
			this.txtTi.WordWrap = ((bool)(resources.GetObject("txtTi.WordWrap")));
			// 
			// label5
			// 
			this.label5.AccessibleDescription = resources.GetString("label5.AccessibleDescription");
			this.label5.AccessibleName = resources.GetString("label5.AccessibleName");
			this.label5.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("label5.Anchor")));
			this.label5.AutoSize = ((bool)(resources.GetObject("label5.AutoSize")));
			this.label5.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("label5.Dock")));
			this.label5.Enabled = ((bool)(resources.GetObject("label5.Enabled")));
			this.label5.Font = ((System.Drawing.Font)(resources.GetObject("label5.Font")));
			this.help.SetHelpKeyword(this.label5, resources.GetString("label5.HelpKeyword"));
			this.help.SetHelpNavigator(this.label5, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("label5.HelpNavigator"))));
			this.help.SetHelpString(this.label5, resources.GetString("label5.HelpString"));
			this.label5.Image = ((System.Drawing.Image)(resources.GetObject("label5.Image")));
			this.label5.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("label5.ImageAlign")));
			this.label5.ImageIndex = ((int)(resources.GetObject("label5.ImageIndex")));
			this.label5.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("label5.ImeMode")));
			this.label5.Location = ((System.Drawing.Point)(resources.GetObject("label5.Location")));
			this.label5.Name = "label5";
			this.label5.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("label5.RightToLeft")));
			this.help.SetShowHelp(this.label5, ((bool)(resources.GetObject("label5.ShowHelp"))));
			this.label5.Size = ((System.Drawing.Size)(resources.GetObject("label5.Size")));
			this.label5.TabIndex = ((int)(resources.GetObject("label5.TabIndex")));
			this.label5.Text = resources.GetString("label5.Text");
			this.label5.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("label5.TextAlign")));
			this.tlt.SetToolTip(this.label5, resources.GetString("label5.ToolTip"));
			this.label5.Visible = ((bool)(resources.GetObject("label5.Visible")));
			// 
			// txtWu
			// 
			this.txtWu.AcceptsTab = true;
			this.txtWu.AccessibleDescription = resources.GetString("txtWu.AccessibleDescription");
			this.txtWu.AccessibleName = resources.GetString("txtWu.AccessibleName");
			this.txtWu.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("txtWu.Anchor")));
			this.txtWu.AutoSize = ((bool)(resources.GetObject("txtWu.AutoSize")));
			this.txtWu.BackColor = System.Drawing.SystemColors.Window;
			this.txtWu.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("txtWu.BackgroundImage")));
			this.txtWu.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtWu.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtWu.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("txtWu.Dock")));
			this.txtWu.Enabled = ((bool)(resources.GetObject("txtWu.Enabled")));
			this.txtWu.Filter = RalroVio.Controls.ExTextBox.Filters.NUMERIC;
			this.txtWu.Font = ((System.Drawing.Font)(resources.GetObject("txtWu.Font")));
			this.txtWu.ForeColor = System.Drawing.SystemColors.WindowText;
			this.help.SetHelpKeyword(this.txtWu, resources.GetString("txtWu.HelpKeyword"));
			this.help.SetHelpNavigator(this.txtWu, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("txtWu.HelpNavigator"))));
			this.help.SetHelpString(this.txtWu, resources.GetString("txtWu.HelpString"));
			this.txtWu.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("txtWu.ImeMode")));
			this.txtWu.Location = ((System.Drawing.Point)(resources.GetObject("txtWu.Location")));
			this.txtWu.MaxLength = ((int)(resources.GetObject("txtWu.MaxLength")));
			this.txtWu.Multiline = ((bool)(resources.GetObject("txtWu.Multiline")));
			this.txtWu.Name = "txtWu";
			this.txtWu.PasswordChar = ((char)(resources.GetObject("txtWu.PasswordChar")));
			this.txtWu.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("txtWu.RightToLeft")));
			this.txtWu.ScrollBars = ((System.Windows.Forms.ScrollBars)(resources.GetObject("txtWu.ScrollBars")));
			this.help.SetShowHelp(this.txtWu, ((bool)(resources.GetObject("txtWu.ShowHelp"))));
			this.txtWu.Size = ((System.Drawing.Size)(resources.GetObject("txtWu.Size")));
			this.txtWu.TabIndex = ((int)(resources.GetObject("txtWu.TabIndex")));
			this.txtWu.Text = resources.GetString("txtWu.Text");
			this.txtWu.TextAlign = ((System.Windows.Forms.HorizontalAlignment)(resources.GetObject("txtWu.TextAlign")));
			this.tlt.SetToolTip(this.txtWu, resources.GetString("txtWu.ToolTip"));
			this.txtWu.Value = "";
			this.txtWu.Visible = ((bool)(resources.GetObject("txtWu.Visible")));
			this.txtWu.WordWrap = ((bool)(resources.GetObject("txtWu.WordWrap")));
			// 
			// label6
			// 
			this.label6.AccessibleDescription = resources.GetString("label6.AccessibleDescription");
			this.label6.AccessibleName = resources.GetString("label6.AccessibleName");
			this.label6.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("label6.Anchor")));
			this.label6.AutoSize = ((bool)(resources.GetObject("label6.AutoSize")));
			this.label6.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("label6.Dock")));
			this.label6.Enabled = ((bool)(resources.GetObject("label6.Enabled")));
			this.label6.Font = ((System.Drawing.Font)(resources.GetObject("label6.Font")));
			this.help.SetHelpKeyword(this.label6, resources.GetString("label6.HelpKeyword"));
			this.help.SetHelpNavigator(this.label6, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("label6.HelpNavigator"))));
			this.help.SetHelpString(this.label6, resources.GetString("label6.HelpString"));
			this.label6.Image = ((System.Drawing.Image)(resources.GetObject("label6.Image")));
			this.label6.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("label6.ImageAlign")));
			this.label6.ImageIndex = ((int)(resources.GetObject("label6.ImageIndex")));
			this.label6.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("label6.ImeMode")));
			this.label6.Location = ((System.Drawing.Point)(resources.GetObject("label6.Location")));
			this.label6.Name = "label6";
			this.label6.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("label6.RightToLeft")));
			this.help.SetShowHelp(this.label6, ((bool)(resources.GetObject("label6.ShowHelp"))));
			this.label6.Size = ((System.Drawing.Size)(resources.GetObject("label6.Size")));
			this.label6.TabIndex = ((int)(resources.GetObject("label6.TabIndex")));
			this.label6.Text = resources.GetString("label6.Text");
			this.label6.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("label6.TextAlign")));
			this.tlt.SetToolTip(this.label6, resources.GetString("label6.ToolTip"));
			this.label6.Visible = ((bool)(resources.GetObject("label6.Visible")));
			// 
			// txtTd
			// 
			this.txtTd.AcceptsTab = true;
			this.txtTd.AccessibleDescription = resources.GetString("txtTd.AccessibleDescription");
			this.txtTd.AccessibleName = resources.GetString("txtTd.AccessibleName");
			this.txtTd.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("txtTd.Anchor")));
			this.txtTd.AutoSize = ((bool)(resources.GetObject("txtTd.AutoSize")));
			this.txtTd.BackColor = System.Drawing.SystemColors.Window;
			this.txtTd.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("txtTd.BackgroundImage")));
			this.txtTd.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtTd.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtTd.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("txtTd.Dock")));
			this.txtTd.Enabled = ((bool)(resources.GetObject("txtTd.Enabled")));
			this.txtTd.Filter = RalroVio.Controls.ExTextBox.Filters.NUMERIC;
			this.txtTd.Font = ((System.Drawing.Font)(resources.GetObject("txtTd.Font")));
			this.txtTd.ForeColor = System.Drawing.SystemColors.WindowText;
			this.help.SetHelpKeyword(this.txtTd, resources.GetString("txtTd.HelpKeyword"));
			this.help.SetHelpNavigator(this.txtTd, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("txtTd.HelpNavigator"))));
			this.help.SetHelpString(this.txtTd, resources.GetString("txtTd.HelpString"));
			this.txtTd.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("txtTd.ImeMode")));
			this.txtTd.Location = ((System.Drawing.Point)(resources.GetObject("txtTd.Location")));
			this.txtTd.MaxLength = ((int)(resources.GetObject("txtTd.MaxLength")));
			this.txtTd.Multiline = ((bool)(resources.GetObject("txtTd.Multiline")));
			this.txtTd.Name = "txtTd";
			this.txtTd.PasswordChar = ((char)(resources.GetObject("txtTd.PasswordChar")));
			this.txtTd.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("txtTd.RightToLeft")));
			this.txtTd.ScrollBars = ((System.Windows.Forms.ScrollBars)(resources.GetObject("txtTd.ScrollBars")));
			this.help.SetShowHelp(this.txtTd, ((bool)(resources.GetObject("txtTd.ShowHelp"))));
			this.txtTd.Size = ((System.Drawing.Size)(resources.GetObject("txtTd.Size")));
			this.txtTd.TabIndex = ((int)(resources.GetObject("txtTd.TabIndex")));
			this.txtTd.Text = resources.GetString("txtTd.Text");
			this.txtTd.TextAlign = ((System.Windows.Forms.HorizontalAlignment)(resources.GetObject("txtTd.TextAlign")));
			this.tlt.SetToolTip(this.txtTd, resources.GetString("txtTd.ToolTip"));
			this.txtTd.Value = "";
			this.txtTd.Visible = ((bool)(resources.GetObject("txtTd.Visible")));
			this.txtTd.WordWrap = ((bool)(resources.GetObject("txtTd.WordWrap")));
			// 
			// label7
			// 
			this.label7.AccessibleDescription = resources.GetString("label7.AccessibleDescription");
			this.label7.AccessibleName = resources.GetString("label7.AccessibleName");
			this.label7.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("label7.Anchor")));
			this.label7.AutoSize = ((bool)(resources.GetObject("label7.AutoSize")));
			this.label7.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("label7.Dock")));
			this.label7.Enabled = ((bool)(resources.GetObject("label7.Enabled")));
			this.label7.Font = ((System.Drawing.Font)(resources.GetObject("label7.Font")));
			this.help.SetHelpKeyword(this.label7, resources.GetString("label7.HelpKeyword"));
			this.help.SetHelpNavigator(this.label7, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("label7.HelpNavigator"))));
			this.help.SetHelpString(this.label7, resources.GetString("label7.HelpString"));
			this.label7.Image = ((System.Drawing.Image)(resources.GetObject("label7.Image")));
			this.label7.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("label7.ImageAlign")));
			this.label7.ImageIndex = ((int)(resources.GetObject("label7.ImageIndex")));
			this.label7.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("label7.ImeMode")));
			this.label7.Location = ((System.Drawing.Point)(resources.GetObject("label7.Location")));
			this.label7.Name = "label7";
			this.label7.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("label7.RightToLeft")));
			this.help.SetShowHelp(this.label7, ((bool)(resources.GetObject("label7.ShowHelp"))));
			this.label7.Size = ((System.Drawing.Size)(resources.GetObject("label7.Size")));
			this.label7.TabIndex = ((int)(resources.GetObject("label7.TabIndex")));
			this.label7.Text = resources.GetString("label7.Text");
			this.label7.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("label7.TextAlign")));
			this.tlt.SetToolTip(this.label7, resources.GetString("label7.ToolTip"));
			this.label7.Visible = ((bool)(resources.GetObject("label7.Visible")));
			// 
			// txtYman
			// 
			this.txtYman.AcceptsTab = true;
			this.txtYman.AccessibleDescription = resources.GetString("txtYman.AccessibleDescription");
			this.txtYman.AccessibleName = resources.GetString("txtYman.AccessibleName");
			this.txtYman.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("txtYman.Anchor")));
			this.txtYman.AutoSize = ((bool)(resources.GetObject("txtYman.AutoSize")));
			this.txtYman.BackColor = System.Drawing.SystemColors.Window;
			this.txtYman.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("txtYman.BackgroundImage")));
			this.txtYman.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtYman.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtYman.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("txtYman.Dock")));
			this.txtYman.Enabled = ((bool)(resources.GetObject("txtYman.Enabled")));
			this.txtYman.Filter = RalroVio.Controls.ExTextBox.Filters.NUMERIC;
			this.txtYman.Font = ((System.Drawing.Font)(resources.GetObject("txtYman.Font")));
			this.txtYman.ForeColor = System.Drawing.SystemColors.WindowText;
			this.help.SetHelpKeyword(this.txtYman, resources.GetString("txtYman.HelpKeyword"));
			this.help.SetHelpNavigator(this.txtYman, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("txtYman.HelpNavigator"))));
			this.help.SetHelpString(this.txtYman, resources.GetString("txtYman.HelpString"));
			this.txtYman.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("txtYman.ImeMode")));
			this.txtYman.Location = ((System.Drawing.Point)(resources.GetObject("txtYman.Location")));
			this.txtYman.MaxLength = ((int)(resources.GetObject("txtYman.MaxLength")));
			this.txtYman.Multiline = ((bool)(resources.GetObject("txtYman.Multiline")));
			this.txtYman.Name = "txtYman";
			this.txtYman.PasswordChar = ((char)(resources.GetObject("txtYman.PasswordChar")));
			this.txtYman.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("txtYman.RightToLeft")));
			this.txtYman.ScrollBars = ((System.Windows.Forms.ScrollBars)(resources.GetObject("txtYman.ScrollBars")));
			this.help.SetShowHelp(this.txtYman, ((bool)(resources.GetObject("txtYman.ShowHelp"))));
			this.txtYman.Size = ((System.Drawing.Size)(resources.GetObject("txtYman.Size")));
			this.txtYman.TabIndex = ((int)(resources.GetObject("txtYman.TabIndex")));
			this.txtYman.Text = resources.GetString("txtYman.Text");
			this.txtYman.TextAlign = ((System.Windows.Forms.HorizontalAlignment)(resources.GetObject("txtYman.TextAlign")));
			this.tlt.SetToolTip(this.txtYman, resources.GetString("txtYman.ToolTip"));
			this.txtYman.Value = "";
			this.txtYman.Visible = ((bool)(resources.GetObject("txtYman.Visible")));
			this.txtYman.WordWrap = ((bool)(resources.GetObject("txtYman.WordWrap")));
			// 
			// label8
			// 
			this.label8.AccessibleDescription = resources.GetString("label8.AccessibleDescription");
			this.label8.AccessibleName = resources.GetString("label8.AccessibleName");
			this.label8.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("label8.Anchor")));
			this.label8.AutoSize = ((bool)(resources.GetObject("label8.AutoSize")));
			this.label8.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("label8.Dock")));
			this.label8.Enabled = ((bool)(resources.GetObject("label8.Enabled")));
			this.label8.Font = ((System.Drawing.Font)(resources.GetObject("label8.Font")));
			this.help.SetHelpKeyword(this.label8, resources.GetString("label8.HelpKeyword"));
			this.help.SetHelpNavigator(this.label8, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("label8.HelpNavigator"))));
			this.help.SetHelpString(this.label8, resources.GetString("label8.HelpString"));
			this.label8.Image = ((System.Drawing.Image)(resources.GetObject("label8.Image")));
			this.label8.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("label8.ImageAlign")));
			this.label8.ImageIndex = ((int)(resources.GetObject("label8.ImageIndex")));
			this.label8.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("label8.ImeMode")));
			this.label8.Location = ((System.Drawing.Point)(resources.GetObject("label8.Location")));
			this.label8.Name = "label8";
			this.label8.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("label8.RightToLeft")));
			this.help.SetShowHelp(this.label8, ((bool)(resources.GetObject("label8.ShowHelp"))));
			this.label8.Size = ((System.Drawing.Size)(resources.GetObject("label8.Size")));
			this.label8.TabIndex = ((int)(resources.GetObject("label8.TabIndex")));
			this.label8.Text = resources.GetString("label8.Text");
			this.label8.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("label8.TextAlign")));
			this.tlt.SetToolTip(this.label8, resources.GetString("label8.ToolTip"));
			this.label8.Visible = ((bool)(resources.GetObject("label8.Visible")));
			// 
			// chkAuto
			// 
			this.chkAuto.AccessibleDescription = resources.GetString("chkAuto.AccessibleDescription");
			this.chkAuto.AccessibleName = resources.GetString("chkAuto.AccessibleName");
			this.chkAuto.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("chkAuto.Anchor")));
			this.chkAuto.AutoScroll = ((bool)(resources.GetObject("chkAuto.AutoScroll")));
			this.chkAuto.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("chkAuto.AutoScrollMargin")));
			this.chkAuto.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("chkAuto.AutoScrollMinSize")));
			this.chkAuto.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("chkAuto.BackgroundImage")));
			this.chkAuto.BorderColor = System.Drawing.Color.FromArgb(((System.Byte)(224)), ((System.Byte)(224)), ((System.Byte)(224)));
			this.chkAuto.Caption = "Automatico";
			this.chkAuto.Checked = false;
			this.chkAuto.CheckerColor = System.Drawing.SystemColors.WindowText;
			this.chkAuto.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("chkAuto.Dock")));
			this.chkAuto.Enabled = ((bool)(resources.GetObject("chkAuto.Enabled")));
			this.chkAuto.Font = ((System.Drawing.Font)(resources.GetObject("chkAuto.Font")));
			this.chkAuto.ForeColor = System.Drawing.SystemColors.WindowText;
			this.help.SetHelpKeyword(this.chkAuto, resources.GetString("chkAuto.HelpKeyword"));
			this.help.SetHelpNavigator(this.chkAuto, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("chkAuto.HelpNavigator"))));
			this.help.SetHelpString(this.chkAuto, resources.GetString("chkAuto.HelpString"));
			this.chkAuto.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("chkAuto.ImeMode")));
			this.chkAuto.Location = ((System.Drawing.Point)(resources.GetObject("chkAuto.Location")));
			this.chkAuto.Name = "chkAuto";
			this.chkAuto.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("chkAuto.RightToLeft")));
			this.help.SetShowHelp(this.chkAuto, ((bool)(resources.GetObject("chkAuto.ShowHelp"))));
			this.chkAuto.Size = ((System.Drawing.Size)(resources.GetObject("chkAuto.Size")));
			this.chkAuto.TabIndex = ((int)(resources.GetObject("chkAuto.TabIndex")));
			this.chkAuto.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			this.tlt.SetToolTip(this.chkAuto, resources.GetString("chkAuto.ToolTip"));
			this.chkAuto.Visible = ((bool)(resources.GetObject("chkAuto.Visible")));
			// 
			// help
			// 
			this.help.HelpNamespace = resources.GetString("help.HelpNamespace");
			// 
			// UISPPID
			// 
			this.AccessibleDescription = resources.GetString("$this.AccessibleDescription");
			this.AccessibleName = resources.GetString("$this.AccessibleName");
			this.AutoScaleBaseSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScaleBaseSize")));
			this.AutoScroll = ((bool)(resources.GetObject("$this.AutoScroll")));
			this.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMargin")));
			this.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMinSize")));
			this.BackColor = System.Drawing.SystemColors.Window;
			this.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("$this.BackgroundImage")));
			this.ClientSize = ((System.Drawing.Size)(resources.GetObject("$this.ClientSize")));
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
			this.Enabled = ((bool)(resources.GetObject("$this.Enabled")));
			this.Font = ((System.Drawing.Font)(resources.GetObject("$this.Font")));
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
			this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
			this.help.SetHelpString(this, resources.GetString("$this.HelpString"));
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("$this.ImeMode")));
			this.Location = ((System.Drawing.Point)(resources.GetObject("$this.Location")));
			this.MaximizeBox = false;
			this.MaximumSize = ((System.Drawing.Size)(resources.GetObject("$this.MaximumSize")));
			this.MinimizeBox = false;
			this.MinimumSize = ((System.Drawing.Size)(resources.GetObject("$this.MinimumSize")));
			this.Name = "UISPPID";
			this.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("$this.RightToLeft")));
			this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
			this.StartPosition = ((System.Windows.Forms.FormStartPosition)(resources.GetObject("$this.StartPosition")));
			this.Text = resources.GetString("$this.Text");
			this.tlt.SetToolTip(this, resources.GetString("$this.ToolTip"));
			this.panBottom.ResumeLayout(false);
			this.ResumeLayout(false);
		}
		#endregion

		/// <summary>
		/// Checks and stores fields one at a time. Each value is written to m_block as soon as it
		/// passes. An early return puts back the unit and the setpoints the block had before.
		/// </summary>
		private void btnOK_Click(object sender, System.EventArgs e)
		{
			// Resolves the unit the same way cmbEU_SelectIndexChanged does: first App.EUs match,
			// then the enthalpy override. If nothing matches, OK returns and the block is left
			// unchanged.
			EU unit=null;
			EU.Ranges newrange=(EU.Ranges)cmbEU.SelectedItem;
			foreach(EU un in App.EUs)
			{
				if (newrange==un.Range)
				{
					unit=un;
					break;
				}
			}
			if (newrange==EU.Ranges.ENTHALPY) unit=m_euenthalpy;
			if (unit==null) return;



			// Snapshot taken before any field is written; each failure path copies it back so the
			// writes made by earlier fields are undone.
			byte[] setpoints=(byte[])m_block.PrimitiveModule.DefaultSetpointBuffer.Clone();
			EU.Ranges range=m_block.EURange;
			m_block.EURange=newrange;
			m_block.Auto=chkAuto.Checked;

			// Xp
			LorleLor.Math.DoubleParser parser=new LorleLor.Math.DoubleParser();
			// Me is the variable the unit formulas use; FormulaYInv turns the entered value into
			// the raw integer that is range-checked.
			parser.AddVariable("Me",0.0);
			string label="Xp";
			// Raw Xp must fit Int16 without its minimum. With the enthalpy unit the error message
			// converts the raw limits back through FormulaY and shows -327.67 to 327.67 kJ/kg.
			double min=Int16.MinValue+1;
			double max=Int16.MaxValue;
			parser.SetVariableValue("Me",Convert.ToDouble(txtXp.Value));
			double d=parser.Evaluate(unit.FormulaYInv);
			if (d>=min && d<=max)
				m_block.Sp=Convert.ToInt16(d);
			else
			{
				parser.SetVariableValue("Me",min);
				double start=parser.Evaluate(unit.FormulaY);
				parser.SetVariableValue("Me",max);
				double end=parser.Evaluate(unit.FormulaY);
				MessageBox.Show(
					string.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"),
					label,
					(start).ToString()+" "+unit.UnitY,
					(end).ToString()+" "+unit.UnitY),
					App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"),
					MessageBoxButtons.OK,
					MessageBoxIcon.Error);
				txtXp.Focus(); 
				m_block.EURange=range;
				setpoints.CopyTo(m_block.PrimitiveModule.DefaultSetpointBuffer,0);
				return;
			}

			// Bp
			label="Bp";
			// Bp has a raw floor of 20; with the enthalpy unit that is 0.2 kJ/kg, so entering 0.1
			// gives raw 10 and is rejected.
			min=20;
			max=Int16.MaxValue;
			parser.SetVariableValue("Me",Convert.ToDouble(txtBp.Value));
			d=parser.Evaluate(unit.FormulaYInv);
			if (d>=min && d<=max)
				m_block.Bp=Convert.ToInt16(d);
			else
			{
				parser.SetVariableValue("Me",min);
				double start=parser.Evaluate(unit.FormulaY);
				parser.SetVariableValue("Me",max);
				double end=parser.Evaluate(unit.FormulaY);
				MessageBox.Show(
					string.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"),
					label,
					(start).ToString()+" "+unit.UnitY,
					(end).ToString()+" "+unit.UnitY),
					App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"),
					MessageBoxButtons.OK,
					MessageBoxIcon.Error);
				txtBp.Focus(); 
				m_block.EURange=range;
				setpoints.CopyTo(m_block.PrimitiveModule.DefaultSetpointBuffer,0);
				return;
			}

			// Ymin
			label="Ymin";
			min=UInt16.MinValue;
			max=UInt16.MaxValue;
			// Percent fields scale by 655.35 onto the UInt16 range: 100 gives 65535, and 50 gives
			// 32767.5, which Convert.ToUInt16 rounds to the even 32768. Negative input fails the
			// min check.
			d=Convert.ToDouble(txtYmin.Value)*655.35;
			// Saved for the Ymin below Ymax check, which runs only after all percentage fields
			// pass.
			double minvalue=d;
			if (d>=min && d<=max)
				m_block.Ymin=Convert.ToUInt16(d);
			else
			{
				MessageBox.Show(
					string.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"),
					label,
					"0%",
					"100%"),
					App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"),
					MessageBoxButtons.OK,
					MessageBoxIcon.Error);
				txtYmin.Focus(); 
				m_block.EURange=range;
				setpoints.CopyTo(m_block.PrimitiveModule.DefaultSetpointBuffer,0);
				return;
			}


			// Ymax
			label="Ymax";
			min=UInt16.MinValue;
			max=UInt16.MaxValue;
			d=Convert.ToDouble(txtYmax.Value)*655.35;
			double maxvalue=d;
			if (d>=min && d<=max)
				m_block.Ymax=Convert.ToUInt16(d);
			else
			{
				MessageBox.Show(
					string.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"),
					label,
					"0%",
					"100%"),
					App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"),
					MessageBoxButtons.OK,
					MessageBoxIcon.Error);
				txtYmax.Focus(); 
				m_block.EURange=range;
				setpoints.CopyTo(m_block.PrimitiveModule.DefaultSetpointBuffer,0);
				return;
			}


			// Yman
			label="Yman";
			min=UInt16.MinValue;
			max=UInt16.MaxValue;
			d=Convert.ToDouble(txtYman.Value)*655.35;
			if (d>=min && d<=max)
				m_block.Yman=Convert.ToUInt16(d);
			else
			{
				MessageBox.Show(
					string.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"),
					label,
					"0%",
					"100%"),
					App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"),
					MessageBoxButtons.OK,
					MessageBoxIcon.Error);
				txtYman.Focus(); 
				m_block.EURange=range;
				setpoints.CopyTo(m_block.PrimitiveModule.DefaultSetpointBuffer,0);
				return;
			}

			// Windup
			label="Windup";
			min=UInt16.MinValue;
			max=UInt16.MaxValue;
			d=Convert.ToDouble(txtWu.Value)*655.35;
			if (d>=min && d<=max)
				m_block.Windup=Convert.ToUInt16(d);
			else
			{
				MessageBox.Show(
					string.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"),
					label,
					"0%",
					"100%"),
					App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"),
					MessageBoxButtons.OK,
					MessageBoxIcon.Error);
				txtWu.Focus(); 
				m_block.EURange=range;
				setpoints.CopyTo(m_block.PrimitiveModule.DefaultSetpointBuffer,0);
				return;
			}


			// Rejects equal values too, so Ymin 50 with Ymax 50 fails. Ymin, Ymax, Yman and Windup
			// are already written to the block at this point and are undone through the buffer
			// copy.
			if (minvalue>=maxvalue)
			{
				MessageBox.Show(
					App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_PIDYMINMAX"),
					App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"),
					MessageBoxButtons.OK,
					MessageBoxIcon.Error);
				txtYmin.Focus(); 
				m_block.EURange=range;
				setpoints.CopyTo(m_block.PrimitiveModule.DefaultSetpointBuffer,0);
				return;
			}


			
			// Ti
			if ((float)(txtTi.Value)==0)
				m_block.Ti=0;
			else
			{
				// A Ti of zero is stored as 0 with no range check; any other value is turned from
				// seconds into a count of PID loop periods.
				label="Ti";
				min=20;
				max=Int16.MaxValue;
				// With a 100 ms loop, 2 s gives 2/100*1000 = 20, the smallest value accepted; the
				// error message shows the limits back in seconds.
				d=Convert.ToDouble(txtTi.Value) / m_block.PIDLoopMilliseconds() * 1000.0;
				if (d>=min && d<=max)
					m_block.Ti=Convert.ToInt16(d);
				else
				{
					double start=min * m_block.PIDLoopMilliseconds() / 1000.0;
					double end=max * m_block.PIDLoopMilliseconds() / 1000.0;
					MessageBox.Show(
						string.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"),
						label,
						(start).ToString()+" s",
						(end).ToString()+" s"),
						App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"),
						MessageBoxButtons.OK,
						MessageBoxIcon.Error);
					txtTi.Focus(); 
					m_block.EURange=range;
					setpoints.CopyTo(m_block.PrimitiveModule.DefaultSetpointBuffer,0);
					return;
				}
			}
			
			// Td
			label="Td";
			min=0;
			max=Int16.MaxValue;
			// Td is also divided by DerivateLoop+1: with a 100 ms loop and DerivateLoop 1, 1 s
			// gives 1/100/2*1000 = 5. Unlike Ti, zero passes the range check here.
			d=Convert.ToDouble(txtTd.Value) / m_block.PIDLoopMilliseconds() / (m_block.DerivateLoop+1) * 1000.0;
			if (d>=min && d<=max)
				m_block.Td=Convert.ToInt16(d);
			else
			{
				double start=min * m_block.PIDLoopMilliseconds()* (m_block.DerivateLoop+1) / 1000.0;
				double end=max * m_block.PIDLoopMilliseconds()* (m_block.DerivateLoop+1) / 1000.0;
				MessageBox.Show(
					string.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"),
					label,
					(start).ToString()+" s",
					(end).ToString()+" s"),
					App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"),
					MessageBoxButtons.OK,
					MessageBoxIcon.Error);
				txtTd.Focus(); 
				m_block.EURange=range;
				setpoints.CopyTo(m_block.PrimitiveModule.DefaultSetpointBuffer,0);
				return;
			}
			


			// Reached only when every field has passed its check and been written.
			DialogResult=DialogResult.OK;
		}

		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			DialogResult=DialogResult.Cancel;
		}

		/// <summary>
		/// Overwrites every text box from the block's raw values through m_eu, so it must run after
		/// m_eu is set; each unit change calls it again, which discards anything typed before.
		/// </summary>
		private void FillData()
		{
			// Replaces the NUMERIC filter set in InitializeComponent: Xp accepts REAL and the
			// others NATURAL, while txtWu keeps NUMERIC.
			txtXp.Filter=RalroVio.Controls.ExTextBox.Filters.REAL;
			txtBp.Filter=RalroVio.Controls.ExTextBox.Filters.NATURAL;
			txtTi.Filter=RalroVio.Controls.ExTextBox.Filters.NATURAL;
			txtTd.Filter=RalroVio.Controls.ExTextBox.Filters.NATURAL;
			txtYmin.Filter=RalroVio.Controls.ExTextBox.Filters.NATURAL;
			txtYmax.Filter=RalroVio.Controls.ExTextBox.Filters.NATURAL;
			txtYman.Filter=RalroVio.Controls.ExTextBox.Filters.NATURAL;

			chkAuto.Checked=m_block.Auto;

			LorleLor.Math.DoubleParser parser=new LorleLor.Math.DoubleParser();
			parser.AddVariable("Me",0.0);
			
			parser.SetVariableValue("Me",Convert.ToDouble(m_block.Sp));
			txtXp.Text=string.Format(m_eu.FormatY,(float)parser.Evaluate(m_eu.FormulaY));
			// Labels carry UnitY, so they follow a unit change together with the values.
			lblXp.Text="Xp ("+m_eu.UnitY+")";

			parser.SetVariableValue("Me",Convert.ToDouble(m_block.Bp));
			txtBp.Text=string.Format(m_eu.FormatY,(float)parser.Evaluate(m_eu.FormulaY));
			lblBp.Text="Bp ("+m_eu.UnitY+")";

			// Inverse of the 655.35 scaling in btnOK_Click: raw 65535 shows as 100.00.
			txtYmin.Text=string.Format("{0:#0.00}",(m_block.Ymin/655.35));
			txtYmax.Text=string.Format("{0:#0.00}",(m_block.Ymax/655.35));
			txtYman.Text=string.Format("{0:#0.00}",(m_block.Yman/655.35));
			txtWu.Text=string.Format("{0:#0.00}",(m_block.Windup/655.35));
			// Shown in seconds: Ti 20 with a 100 ms loop shows 2.00. Td is also multiplied by
			// DerivateLoop+1, matching the division in btnOK_Click.
			txtTi.Text=string.Format("{0:#0.00}",m_block.PIDLoopMilliseconds()*m_block.Ti/1000.0);
			txtTd.Text=string.Format("{0:#0.00}",m_block.PIDLoopMilliseconds()*m_block.Td * (m_block.DerivateLoop+1) / 1000.0);

			// The box is disabled when the block's Xp pin is not hidden; it is still filled here
			// and still read back by btnOK_Click.
			if(m_block.GetPin("Xp").Hide==false)
			{
				txtXp.Enabled=false;
			}
		}

		/// <summary>
		/// Re-reads the block, not the text boxes, and the block is not changed until OK. If no
		/// unit matches and the range is not enthalpy, m_eu keeps the previous unit.
		/// </summary>
		private void cmbEU_SelectIndexChanged(object sender, System.EventArgs e)
		{
			EU.Ranges tag=(EU.Ranges)cmbEU.SelectedItem;
			foreach(EU un in App.EUs)
			{
				if (un.Range==tag)
				{
					m_eu=un;
					break;
				}
			}
			if (tag==EU.Ranges.ENTHALPY) m_eu=m_euenthalpy;
			FillData();
		}

	}
}
