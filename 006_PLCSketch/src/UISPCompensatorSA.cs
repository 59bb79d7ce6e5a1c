/*
 * Lets the user edit the four X/Y point pairs of a compensator block, shown in a chosen
 * engineering unit for each axis, and writes them back to the block as raw integers. The
 * constructor fills the two unit selectors and resolves the unit objects. Then
 * cmbEU_SelectIndexChanged maps the current selections to m_euX and m_euY and calls FillData,
 * which turns the stored raw points into display text with each unit's FormulaY. On OK,
 * btnOK_Click turns each typed value back into a raw value with FormulaYInv and checks it against
 * the integer range. It writes the points to the block one by one and rolls everything back on the
 * first rejection.
 */
using System;
using RalroVio.Controls;
using B=LorleLor;
using System.Collections.Specialized;
using System.Windows.Forms;


namespace PLCSketch
{
	/// <summary>
	/// Modal dialog bound to one CompensatorBlockSA; its OK handler sets DialogResult only after
	/// all eight points are accepted.
	/// </summary>
	public class UISPCompensatorSA : System.Windows.Forms.Form
	{
		private RalroVio.Controls.TitleBar panBottom;
		/// <summary>
		/// Container that owns the ToolTip created in InitializeComponent, so disposing it also
		/// disposes the tooltip.
		/// </summary>
		private System.ComponentModel.IContainer components; 
		protected RalroVio.Controls.exButton btnOK;
		protected RalroVio.Controls.exButton btnCancel;

		/// <summary>
		/// Block being edited; its pin type picks the raw integer range and the set of units
		/// offered.
		/// </summary>
		protected CompensatorBlockSA m_block;

		/// <summary>
		/// Units currently applied to the X and Y axes; cmbEU_SelectIndexChanged reassigns them,
		/// and FillData reads them.
		/// </summary>
		protected EU m_euX;
		protected EU m_euY;
		/// <summary>
		/// Built only when the X pin is not REAL; they are the only two units offered to such a
		/// block.
		/// </summary>
		protected EU m_euPercentual;
		protected EU m_euNumber;

		protected System.Windows.Forms.ToolTip tlt;
		private System.Windows.Forms.Label label2;
        public HelpProvider help;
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
		private System.Windows.Forms.Label lblXp1;
		private System.Windows.Forms.Label lblYp1;
		private System.Windows.Forms.Label lblYp2;
		private System.Windows.Forms.Label lblXp2;
		private System.Windows.Forms.Label lblYp3;
		private System.Windows.Forms.Label lblXp3;
		private System.Windows.Forms.Label lblYp4;
		private System.Windows.Forms.Label lblXp4;

		/// <summary>
		/// Builds only the controls; m_block and the unit fields stay null, so no block is bound to
		/// this instance.
		/// </summary>
		public UISPCompensatorSA()
		{
			InitializeComponent();
		}
		/// <summary>
		/// Order matters here: the selectors are filled and selected before the change handlers are
		/// attached, so filling them does not fire the handler early. The single explicit handler
		/// call at the end then loads the text boxes once.
		/// </summary>
		public UISPCompensatorSA(CompensatorBlockSA block)
		{
			InitializeComponent();

			m_block=block;

			this.help.SetHelpKeyword(this,block.Help3);

			// Tracks the ranges already added, so that several units sharing one range appear only
			// once in each selector.
			ListDictionary ranges=new ListDictionary();

			this.cmbEUX.Clear();
			this.cmbEUY.Clear();

			// REAL blocks choose from the application's unit list; other blocks get the two
			// locally built units.
			if(m_block.GetPin("X").Type==Pin.Types.REAL) // Floating point compensator
			{
				foreach(EU eu in App.EUs)
				{
					// There is no null check here, so if several units share the block's range,
					// the last one in App.EUs wins.
					if(eu.Range==m_block.EURangeX)
						m_euX=eu;
	
					if(eu.Range==m_block.EURangeY)
						m_euY=eu;
	
					// Only the first unit seen for each range is keyed in the dictionary and shown
					// in the selectors.
					if(!ranges.Contains(eu.Range))
					{
						this.cmbEUX.AddItem(eu.Range,eu.GetRangeDescription());
						this.cmbEUY.AddItem(eu.Range,eu.GetRangeDescription());
						ranges.Add(eu.Range,eu);
					}
				}
				// If setting the selection throws, both axes fall back to the first unit in
				// App.EUs, even when only one axis failed.
				try{this.cmbEUX.SelectedItem=m_block.EURangeX;}
				catch{m_euX=(EU) App.EUs[0];m_euY=(EU) App.EUs[0];}
				try{this.cmbEUY.SelectedItem=m_block.EURangeY;}
				catch{m_euX=(EU) App.EUs[0];m_euY=(EU) App.EUs[0];}
			}
			else // Number compensator
			{
				// Identity unit: FormulaY and FormulaYInv both return the raw value unchanged, so
				// raw 1234 is shown as 1234.00.
				m_euNumber=new EU();
				m_euNumber.Range=EU.Ranges.VNUMBER;
				m_euNumber.ID=10002;
				m_euNumber.FormulaY="Me";
    	        m_euNumber.FormulaYInv="Me";
        	    m_euNumber.Name="";
            	m_euNumber.UnitX="V";
            	m_euNumber.UnitY=""; 	 	 		 		
	            m_euNumber.FormatX="{0:0.000}";
    	        m_euNumber.FormatY="{0:0.00}"; 	              
				m_euNumber.MinXValue=0;
				m_euNumber.MaxXValue=10;

				this.cmbEUX.AddItem(m_euNumber.Range,m_euNumber.GetRangeDescription());
				this.cmbEUY.AddItem(m_euNumber.Range,m_euNumber.GetRangeDescription());
				if(m_euNumber.Range==m_block.EURangeX)
					m_euX=m_euNumber;

				if(m_euNumber.Range==m_block.EURangeY)
					m_euY=m_euNumber;


				// Percent unit over the full unsigned range: display = raw / 655.35, raw = display
				// * 655.35. For example, raw 65535 shows as 100.00 %, and 50 % becomes raw
				// 32767.5.
				m_euPercentual=new EU();
				m_euPercentual.Range=EU.Ranges.VPERCENTUAL;
				m_euPercentual.ID=10003;
				m_euPercentual.FormulaY="Me/655.35";
    	        m_euPercentual.FormulaYInv="Me*655.35";
        	    m_euPercentual.Name="";
            	m_euPercentual.UnitX="V";
				m_euPercentual.UnitY="%"; 	 	 		 		
	            m_euPercentual.FormatX="{0:0.000}";
    	        m_euPercentual.FormatY="{0:0.00}"; 	              
				m_euPercentual.MinXValue=0;
				m_euPercentual.MaxXValue=10;

				this.cmbEUX.AddItem(m_euPercentual.Range,m_euPercentual.GetRangeDescription());
				this.cmbEUY.AddItem(m_euPercentual.Range,m_euPercentual.GetRangeDescription());

				// A failed selection sets both axes to the identity unit before the selection is
				// checked below.
				try{this.cmbEUX.SelectedItem=m_block.EURangeX;}
				catch{m_euX=m_euNumber;m_euY=m_euNumber;}
				try{this.cmbEUY.SelectedItem=m_block.EURangeY;}
				catch{m_euX=m_euNumber;m_euY=m_euNumber;}

                // The selector state has the final say over the block's stored ranges, so the unit
                // that is displayed and the one applied match.
                if((EU.Ranges)this.cmbEUX.SelectedItem==EU.Ranges.VPERCENTUAL)
					m_euX=m_euPercentual;

                if((EU.Ranges)this.cmbEUY.SelectedItem==EU.Ranges.VPERCENTUAL)
					m_euY=m_euPercentual;

				if((EU.Ranges)this.cmbEUX.SelectedItem==EU.Ranges.VNUMBER)
					m_euX=m_euNumber;

                if((EU.Ranges)this.cmbEUY.SelectedItem==EU.Ranges.VNUMBER)
					m_euY=m_euNumber;
			}

			// The dictionary was needed only for de-duplication while filling the selectors.
			ranges.Clear();

			this.cmbEUX.SelectIndexChanged += new SelectBox.SelectIndexChangedDelegate(this.cmbEU_SelectIndexChanged);
			this.cmbEUY.SelectIndexChanged+=new SelectBox.SelectIndexChangedDelegate(this.cmbEU_SelectIndexChanged);
			// Called directly with null arguments, which the handler ignores, to resolve the units
			// and fill the text boxes for the first time.
			this.cmbEU_SelectIndexChanged(null,null);

		}
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Disposes the component container only on explicit disposal, not during finalization.
			if( disposing )
			{
				if (components != null)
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
            this.txtXp1.Filter = RalroVio.Controls.ExTextBox.Filters.NONE;
            this.txtXp1.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtXp1, "txtXp1");
            this.txtXp1.Name = "txtXp1";
            this.help.SetShowHelp(this.txtXp1, ((bool)(resources.GetObject("txtXp1.ShowHelp"))));
            this.txtXp1.Value = "";
            //
            // lblXp1
            //
            resources.ApplyResources(this.lblXp1, "lblXp1");
            this.lblXp1.Name = "lblXp1";
            this.help.SetShowHelp(this.lblXp1, ((bool)(resources.GetObject("lblXp1.ShowHelp"))));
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
            this.btnOK.ButtonBorderColor = System.Drawing.Color.FromArgb(((System.Byte)(112)), ((System.Byte)(112)), ((System.Byte)(112)));
            this.btnOK.ButtonEndColor = System.Drawing.Color.FromArgb(((System.Byte)(192)), ((System.Byte)(192)), ((System.Byte)(255)));
            this.btnOK.ButtonStartColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(0)), ((System.Byte)(192)));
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
            this.btnCancel.ButtonBorderColor = System.Drawing.Color.FromArgb(((System.Byte)(112)), ((System.Byte)(112)), ((System.Byte)(112)));
            this.btnCancel.ButtonEndColor = System.Drawing.Color.FromArgb(((System.Byte)(192)), ((System.Byte)(192)), ((System.Byte)(255)));
            this.btnCancel.ButtonStartColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(0)), ((System.Byte)(192)));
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
            this.help.SetShowHelp(this.cmbEUX, ((bool)(resources.GetObject("cmbEUX.ShowHelp"))));
            //
            // txtYp1
            //
            this.txtYp1.AcceptsTab = true;
            this.txtYp1.BackColor = System.Drawing.SystemColors.Window;
            this.txtYp1.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtYp1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtYp1.Filter = RalroVio.Controls.ExTextBox.Filters.NONE;
            this.txtYp1.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtYp1, "txtYp1");
            this.txtYp1.Name = "txtYp1";
            this.help.SetShowHelp(this.txtYp1, ((bool)(resources.GetObject("txtYp1.ShowHelp"))));
            this.txtYp1.Value = "";
            //
            // lblYp1
            //
            resources.ApplyResources(this.lblYp1, "lblYp1");
            this.lblYp1.Name = "lblYp1";
            this.help.SetShowHelp(this.lblYp1, ((bool)(resources.GetObject("lblYp1.ShowHelp"))));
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
            this.help.SetShowHelp(this.cmbEUY, ((bool)(resources.GetObject("cmbEUY.ShowHelp"))));
            //
            // label1
            //
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            this.help.SetShowHelp(this.label1, ((bool)(resources.GetObject("label1.ShowHelp"))));
            //
            // txtYp2
            //
            this.txtYp2.AcceptsTab = true;
            this.txtYp2.BackColor = System.Drawing.SystemColors.Window;
            this.txtYp2.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtYp2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtYp2.Filter = RalroVio.Controls.ExTextBox.Filters.NONE;
            this.txtYp2.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtYp2, "txtYp2");
            this.txtYp2.Name = "txtYp2";
            this.help.SetShowHelp(this.txtYp2, ((bool)(resources.GetObject("txtYp2.ShowHelp"))));
            this.txtYp2.Value = "";
            //
            // txtXp2
            //
            this.txtXp2.AcceptsTab = true;
            this.txtXp2.BackColor = System.Drawing.SystemColors.Window;
            this.txtXp2.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtXp2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtXp2.Filter = RalroVio.Controls.ExTextBox.Filters.NONE;
            this.txtXp2.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtXp2, "txtXp2");
            this.txtXp2.Name = "txtXp2";
            this.help.SetShowHelp(this.txtXp2, ((bool)(resources.GetObject("txtXp2.ShowHelp"))));
            this.txtXp2.Value = "";
            //
            // lblYp2
            //
            resources.ApplyResources(this.lblYp2, "lblYp2");
            this.lblYp2.Name = "lblYp2";
            this.help.SetShowHelp(this.lblYp2, ((bool)(resources.GetObject("lblYp2.ShowHelp"))));
            //
            // lblXp2
            //
            resources.ApplyResources(this.lblXp2, "lblXp2");
            this.lblXp2.Name = "lblXp2";
            this.help.SetShowHelp(this.lblXp2, ((bool)(resources.GetObject("lblXp2.ShowHelp"))));
            //
            // txtYp3
            //
            this.txtYp3.AcceptsTab = true;
            this.txtYp3.BackColor = System.Drawing.SystemColors.Window;
            this.txtYp3.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtYp3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtYp3.Filter = RalroVio.Controls.ExTextBox.Filters.NONE;
            this.txtYp3.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtYp3, "txtYp3");
            this.txtYp3.Name = "txtYp3";
            this.help.SetShowHelp(this.txtYp3, ((bool)(resources.GetObject("txtYp3.ShowHelp"))));
            this.txtYp3.Value = "";
            //
            // txtXp3
            //
            this.txtXp3.AcceptsTab = true;
            this.txtXp3.BackColor = System.Drawing.SystemColors.Window;
            this.txtXp3.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtXp3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtXp3.Filter = RalroVio.Controls.ExTextBox.Filters.NONE;
            this.txtXp3.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtXp3, "txtXp3");
            this.txtXp3.Name = "txtXp3";
            this.help.SetShowHelp(this.txtXp3, ((bool)(resources.GetObject("txtXp3.ShowHelp"))));
            this.txtXp3.Value = "";
            //
            // lblYp3
            //
            resources.ApplyResources(this.lblYp3, "lblYp3");
            this.lblYp3.Name = "lblYp3";
            this.help.SetShowHelp(this.lblYp3, ((bool)(resources.GetObject("lblYp3.ShowHelp"))));
            //
            // lblXp3
            //
            resources.ApplyResources(this.lblXp3, "lblXp3");
            this.lblXp3.Name = "lblXp3";
            this.help.SetShowHelp(this.lblXp3, ((bool)(resources.GetObject("lblXp3.ShowHelp"))));
            //
            // txtYp4
            //
            this.txtYp4.AcceptsTab = true;
            this.txtYp4.BackColor = System.Drawing.SystemColors.Window;
            this.txtYp4.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtYp4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtYp4.Filter = RalroVio.Controls.ExTextBox.Filters.NONE;
            this.txtYp4.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtYp4, "txtYp4");
            this.txtYp4.Name = "txtYp4";
            this.help.SetShowHelp(this.txtYp4, ((bool)(resources.GetObject("txtYp4.ShowHelp"))));
            this.txtYp4.Value = "";
            //
            // txtXp4
            //
            this.txtXp4.AcceptsTab = true;
            this.txtXp4.BackColor = System.Drawing.SystemColors.Window;
            this.txtXp4.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtXp4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtXp4.Filter = RalroVio.Controls.ExTextBox.Filters.NONE;
            this.txtXp4.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtXp4, "txtXp4");
            this.txtXp4.Name = "txtXp4";
            this.help.SetShowHelp(this.txtXp4, ((bool)(resources.GetObject("txtXp4.ShowHelp"))));
            this.txtXp4.Value = "";
            //
            // lblYp4
            //
            resources.ApplyResources(this.lblYp4, "lblYp4");
            this.lblYp4.Name = "lblYp4";
            this.help.SetShowHelp(this.lblYp4, ((bool)(resources.GetObject("lblYp4.ShowHelp"))));
            //
            // lblXp4
            //
            resources.ApplyResources(this.lblXp4, "lblXp4");
            this.lblXp4.Name = "lblXp4";
            this.help.SetShowHelp(this.lblXp4, ((bool)(resources.GetObject("lblXp4.ShowHelp"))));
            //
            // UISPCompensatorSA
            //
            resources.ApplyResources(this.help, "help");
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
            this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "UISPCompensatorSA";
            this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
            this.panBottom.ResumeLayout(false);
            this.ResumeLayout(false);
        }
		#endregion

		/// <summary>
		/// Validates and stores the points in the fixed order Xp1, Yp1, Xp2, Yp2, Xp3, Yp3, Xp4,
		/// Yp4. X values use the X unit and Y values use the Y unit. The first value out of range
		/// stops the sequence, and the dialog stays open.
		/// </summary>
		private void btnOK_Click(object sender, System.EventArgs e)
		{
			double vdbl;
			bool dbl;
			double minV,maxV;
			string errorPin;
			
			EU euX=null;
			EU euY=null;

			EU.Ranges rangeX=(EU.Ranges)this.cmbEUX.SelectedItem;
			EU.Ranges rangeY=(EU.Ranges)this.cmbEUY.SelectedItem;
			
			// Raw limits: REAL blocks take -32767..32767 (short.MinValue + 1), other blocks take
			// 0..65535. Checking against these before Convert.ToInt16 or Convert.ToUInt16 keeps
			// those conversions from overflowing.
			if(m_block.XYType==Pin.Types.REAL)
			{
				minV=short.MinValue+1;
				maxV=short.MaxValue;
				dbl=true;	
			}
			else
			{
				minV=0;
				maxV=ushort.MaxValue;
				dbl=false;
			}
			
			if(dbl) // Floating point compensator
			{
				// Takes the first unit in App.EUs for each selected range, the same rule
				// cmbEU_SelectIndexChanged uses.
				foreach(EU eu in App.EUs)
				{
					if(euX==null && rangeX==eu.Range)
						euX=eu;
	
					if(euY==null && rangeY==eu.Range)
						euY=eu;
				}
			}
			else // Number compensator
			{
				if(rangeX==this.m_euNumber.Range)
					euX=m_euNumber;

				if(rangeY==this.m_euNumber.Range)
					euY=m_euNumber;

				if(rangeX==this.m_euPercentual.Range)
					euX=m_euPercentual;

				if(rangeY==this.m_euPercentual.Range)
					euY=m_euPercentual;
			}

			// If no unit matches a selection, the handler returns without a message, and the block
			// and DialogResult are left unchanged.
			if(euX==null || euY==null)
				return;

			// The axis ranges and each point are written to the block as soon as they are
			// accepted. A rejection further down puts back the ranges and the points the block
			// had before, and returns.
			byte[] setpoints=(byte[])m_block.PrimitiveModule.DefaultSetpointBuffer.Clone();
			EU.Ranges oldX=m_block.EURangeX, oldY=m_block.EURangeY;
			m_block.EURangeX=euX.Range;
			m_block.EURangeY=euY.Range;

			// A single parser is reused for every point; the variable "Me" carries the typed value
			// into FormulaYInv, and carries the raw limits into FormulaY.
			LorleLor.Math.DoubleParser dp=new LorleLor.Math.DoubleParser();
			dp.AddVariable("Me",0);

			errorPin="Xp1";
			dp.SetVariableValue("Me",Convert.ToDouble(txtXp1.Value));

			// Converts the display value into the raw integer domain. For example, with the
			// percent unit, 40 becomes 40 * 655.35 = 26214.
			vdbl=dp.Evaluate(euX.FormulaYInv);

			// The bounds are inclusive. Convert rounds to the nearest integer, with halves going
			// to the even neighbour, so 26214.5 is stored as 26214.
			if((vdbl>=minV)  && (vdbl<=maxV))
			{
				if(dbl)
					m_block.Xp1=Convert.ToInt16(vdbl);
				else
					m_block.UXp1=Convert.ToUInt16(vdbl);
			}
			else
			{
				// Runs the raw limits forward through FormulaY so the message shows the allowed
				// range in display units. For the percent unit that is 0 % to 100 %, and 65535 /
				// 655.35 = 100.
				dp.SetVariableValue("Me",minV);
				double minF=dp.Evaluate(euX.FormulaY);
				dp.SetVariableValue("Me",maxV);
				double maxF=dp.Evaluate(euX.FormulaY);
				MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"),errorPin,minF.ToString()+" "+euX.UnitY,maxF.ToString()+" "+euX.UnitY),
					App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"),MessageBoxButtons.OK,MessageBoxIcon.Error);
				this.txtXp1.Focus();
				m_block.EURangeX=oldX;
				m_block.EURangeY=oldY;
				setpoints.CopyTo(m_block.PrimitiveModule.DefaultSetpointBuffer,0);
				return;
			}

			// Same check for Yp1, but using the Y axis unit's formulas and unit text.
			errorPin="Yp1";
			dp.SetVariableValue("Me",Convert.ToDouble(txtYp1.Value));

			vdbl=dp.Evaluate(euY.FormulaYInv);

			if((vdbl>=minV)  && (vdbl<=maxV))
			{
				if(dbl)
					m_block.Yp1=Convert.ToInt16(vdbl);
				else
					m_block.UYp1=Convert.ToUInt16(vdbl);
			}
			else
			{
				dp.SetVariableValue("Me",minV);
				double minF=dp.Evaluate(euY.FormulaY);
				dp.SetVariableValue("Me",maxV);
				double maxF=dp.Evaluate(euY.FormulaY);
				MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"),errorPin,minF.ToString()+" "+euY.UnitY,maxF.ToString()+" "+euY.UnitY),
					App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"),MessageBoxButtons.OK,MessageBoxIcon.Error);
				this.txtYp1.Focus();
				m_block.EURangeX=oldX;
				m_block.EURangeY=oldY;
				setpoints.CopyTo(m_block.PrimitiveModule.DefaultSetpointBuffer,0);
				return;
			}

			errorPin="Xp2";
			dp.SetVariableValue("Me",Convert.ToDouble(txtXp2.Value));

			vdbl=dp.Evaluate(euX.FormulaYInv);

			if((vdbl>=minV)  && (vdbl<=maxV))
			{
				if(dbl)
					m_block.Xp2=Convert.ToInt16(vdbl);
				else
					m_block.UXp2=Convert.ToUInt16(vdbl);
			}
			else
			{
				dp.SetVariableValue("Me",minV);
				double minF=dp.Evaluate(euX.FormulaY);
				dp.SetVariableValue("Me",maxV);
				double maxF=dp.Evaluate(euX.FormulaY);
				MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"),errorPin,minF.ToString()+" "+euX.UnitY,maxF.ToString()+" "+euX.UnitY),
					App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"),MessageBoxButtons.OK,MessageBoxIcon.Error);
				this.txtXp2.Focus();
				m_block.EURangeX=oldX;
				m_block.EURangeY=oldY;
				setpoints.CopyTo(m_block.PrimitiveModule.DefaultSetpointBuffer,0);
				return;
			}

			errorPin="Yp2";
			dp.SetVariableValue("Me",Convert.ToDouble(txtYp2.Value));

			vdbl=dp.Evaluate(euY.FormulaYInv);

			if((vdbl>=minV)  && (vdbl<=maxV))
			{
				if(dbl)
					m_block.Yp2=Convert.ToInt16(vdbl);
				else
					m_block.UYp2=Convert.ToUInt16(vdbl);
			}
			else
			{
				dp.SetVariableValue("Me",minV);
				double minF=dp.Evaluate(euY.FormulaY);
				dp.SetVariableValue("Me",maxV);
				double maxF=dp.Evaluate(euY.FormulaY);
				MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"),errorPin,minF.ToString()+" "+euY.UnitY,maxF.ToString()+" "+euY.UnitY),
					App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"),MessageBoxButtons.OK,MessageBoxIcon.Error);
				this.txtYp2.Focus();
				m_block.EURangeX=oldX;
				m_block.EURangeY=oldY;
				setpoints.CopyTo(m_block.PrimitiveModule.DefaultSetpointBuffer,0);
				return;
			}

            errorPin="Xp3";
			dp.SetVariableValue("Me",Convert.ToDouble(txtXp3.Value));

			vdbl=dp.Evaluate(euX.FormulaYInv);

			if((vdbl>=minV)  && (vdbl<=maxV))
			{
				if(dbl)
					m_block.Xp3=Convert.ToInt16(vdbl);
				else
					m_block.UXp3=Convert.ToUInt16(vdbl);
			}
			else
			{
				dp.SetVariableValue("Me",minV);
				double minF=dp.Evaluate(euX.FormulaY);
				dp.SetVariableValue("Me",maxV);
				double maxF=dp.Evaluate(euX.FormulaY);
				MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"),errorPin,minF.ToString()+" "+euX.UnitY,maxF.ToString()+" "+euX.UnitY),
					App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"),MessageBoxButtons.OK,MessageBoxIcon.Error);
				this.txtXp3.Focus();
				m_block.EURangeX=oldX;
				m_block.EURangeY=oldY;
				setpoints.CopyTo(m_block.PrimitiveModule.DefaultSetpointBuffer,0);
				return;
			}

			errorPin="Yp3";
			dp.SetVariableValue("Me",Convert.ToDouble(txtYp3.Value));

			vdbl=dp.Evaluate(euY.FormulaYInv);

			if((vdbl>=minV)  && (vdbl<=maxV))
			{
				if(dbl)
					m_block.Yp3=Convert.ToInt16(vdbl);
				else
					m_block.UYp3=Convert.ToUInt16(vdbl);
			}
			else
			{
				dp.SetVariableValue("Me",minV);
				double minF=dp.Evaluate(euY.FormulaY);
				dp.SetVariableValue("Me",maxV);
				double maxF=dp.Evaluate(euY.FormulaY);
				MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"),errorPin,minF.ToString()+" "+euY.UnitY,maxF.ToString()+" "+euY.UnitY),
					App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"),MessageBoxButtons.OK,MessageBoxIcon.Error);
				this.txtYp3.Focus();
				m_block.EURangeX=oldX;
				m_block.EURangeY=oldY;
				setpoints.CopyTo(m_block.PrimitiveModule.DefaultSetpointBuffer,0);
				return;
			}

            errorPin="Xp4";
			dp.SetVariableValue("Me",Convert.ToDouble(txtXp4.Value));

			vdbl=dp.Evaluate(euX.FormulaYInv);

			if((vdbl>=minV)  && (vdbl<=maxV))
			{
				if(dbl)
					m_block.Xp4=Convert.ToInt16(vdbl);
				else
					m_block.UXp4=Convert.ToUInt16(vdbl);
			}
			else
			{
				dp.SetVariableValue("Me",minV);
				double minF=dp.Evaluate(euX.FormulaY);
				dp.SetVariableValue("Me",maxV);
				double maxF=dp.Evaluate(euX.FormulaY);
				MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"),errorPin,minF.ToString()+" "+euX.UnitY,maxF.ToString()+" "+euX.UnitY),
					App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"),MessageBoxButtons.OK,MessageBoxIcon.Error);
				this.txtXp4.Focus();
				m_block.EURangeX=oldX;
				m_block.EURangeY=oldY;
				setpoints.CopyTo(m_block.PrimitiveModule.DefaultSetpointBuffer,0);
				return;
			}

			errorPin="Yp4";
			dp.SetVariableValue("Me",Convert.ToDouble(txtYp4.Value));

			vdbl=dp.Evaluate(euY.FormulaYInv);

			if((vdbl>=minV)  && (vdbl<=maxV))
			{
				if(dbl)
					m_block.Yp4=Convert.ToInt16(vdbl);
				else
					m_block.UYp4=Convert.ToUInt16(vdbl);
			}
			else
			{
				dp.SetVariableValue("Me",minV);
				double minF=dp.Evaluate(euY.FormulaY);
				dp.SetVariableValue("Me",maxV);
				double maxF=dp.Evaluate(euY.FormulaY);
				MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"),errorPin,minF.ToString()+" "+euY.UnitY,maxF.ToString()+" "+euY.UnitY),
					App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"),MessageBoxButtons.OK,MessageBoxIcon.Error);
				this.txtYp4.Focus();
				m_block.EURangeX=oldX;
				m_block.EURangeY=oldY;
				setpoints.CopyTo(m_block.PrimitiveModule.DefaultSetpointBuffer,0);
				return;
			}


			// Set only after all eight points have passed and been written.
			this.DialogResult=DialogResult.OK;
		}
		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			// Closes the dialog without touching the block; OK restores the block itself before it
			// returns on a rejection.
			this.DialogResult=DialogResult.Cancel;
		}
		/// <summary>
		/// Renders the block's stored raw points in the current units. It chooses signed or
		/// unsigned fields, and the matching input filter, from the X pin type. m_euX and m_euY
		/// must already be set.
		/// </summary>
		private void FillData()
		{
			bool typeReal;

			if(this.m_block.GetPin("X").Type==Pin.Types.REAL)
			{
				typeReal=true;
				this.txtXp1.Filter=ExTextBox.Filters.DOUBLEREAL;
				this.txtXp2.Filter=ExTextBox.Filters.DOUBLEREAL;
                this.txtXp3.Filter = ExTextBox.Filters.DOUBLEREAL;
				this.txtXp4.Filter=ExTextBox.Filters.DOUBLEREAL;
				this.txtYp1.Filter=ExTextBox.Filters.DOUBLEREAL;
				this.txtYp2.Filter=ExTextBox.Filters.DOUBLEREAL;
				this.txtYp3.Filter=ExTextBox.Filters.DOUBLEREAL;
				this.txtYp4.Filter=ExTextBox.Filters.DOUBLEREAL;
			}
			else
			{
				typeReal=false;
				this.txtXp1.Filter=ExTextBox.Filters.DOUBLEPOSITIVEREAL;
				this.txtXp2.Filter=ExTextBox.Filters.DOUBLEPOSITIVEREAL;
                this.txtXp3.Filter = ExTextBox.Filters.DOUBLEPOSITIVEREAL;
				this.txtXp4.Filter=ExTextBox.Filters.DOUBLEPOSITIVEREAL;
				this.txtYp1.Filter=ExTextBox.Filters.DOUBLEPOSITIVEREAL;
				this.txtYp2.Filter=ExTextBox.Filters.DOUBLEPOSITIVEREAL;
				this.txtYp3.Filter=ExTextBox.Filters.DOUBLEPOSITIVEREAL;
				this.txtYp4.Filter=ExTextBox.Filters.DOUBLEPOSITIVEREAL;
			}

			// "Me" holds the raw value of each point in turn, and FormulaY converts it to display
			// units.
			LorleLor.Math.DoubleParser dp=new LorleLor.Math.DoubleParser();
			dp.AddVariable("Me",0);

			if(typeReal)
				dp.SetVariableValue("Me",Convert.ToDouble(m_block.Xp1));	
			else
				dp.SetVariableValue("Me",Convert.ToDouble(m_block.UXp1));	
			// The result is cast to float before formatting. For example, raw 32767 with the
			// percent unit gives 49.9992, which FormatY shows as "50.00".
			this.txtXp1.Text=String.Format(this.m_euX.FormatY,(float)dp.Evaluate(this.m_euX.FormulaY));
			this.lblXp1.Text="Xp1 ("+m_euX.UnitY+")";

			if(typeReal)
				dp.SetVariableValue("Me",Convert.ToDouble(m_block.Yp1));	
			else
				dp.SetVariableValue("Me",Convert.ToDouble(m_block.UYp1));	
			this.txtYp1.Text=String.Format(this.m_euY.FormatY,(float)dp.Evaluate(this.m_euY.FormulaY));
			this.lblYp1.Text="Yp1 ("+m_euY.UnitY+")";

			if(typeReal)
				dp.SetVariableValue("Me",Convert.ToDouble(m_block.Xp2));	
			else
				dp.SetVariableValue("Me",Convert.ToDouble(m_block.UXp2));	
			this.txtXp2.Text=String.Format(this.m_euX.FormatY,(float)dp.Evaluate(this.m_euX.FormulaY));
			this.lblXp2.Text="Xp2 ("+m_euX.UnitY+")";

			if(typeReal)
				dp.SetVariableValue("Me",Convert.ToDouble(m_block.Yp2));	
			else
				dp.SetVariableValue("Me",Convert.ToDouble(m_block.UYp2));	
			this.txtYp2.Text=String.Format(this.m_euY.FormatY,(float)dp.Evaluate(this.m_euY.FormulaY));
			this.lblYp2.Text="Yp2 ("+m_euY.UnitY+")";

            if (typeReal)
                dp.SetVariableValue("Me",Convert.ToDouble(m_block.Xp3));	
			else
                dp.SetVariableValue("Me",Convert.ToDouble(m_block.UXp3));	
			this.txtXp3.Text=String.Format(this.m_euX.FormatY,(float)dp.Evaluate(this.m_euX.FormulaY));
			this.lblXp3.Text="Xp3 ("+m_euX.UnitY+")";

			if(typeReal)
                dp.SetVariableValue("Me",Convert.ToDouble(m_block.Yp3));	
			else
                dp.SetVariableValue("Me",Convert.ToDouble(m_block.UYp3));	
			this.txtYp3.Text=String.Format(this.m_euY.FormatY,(float)dp.Evaluate(this.m_euY.FormulaY));
			this.lblYp3.Text="Yp3 ("+m_euY.UnitY+")";

			if(typeReal)
				dp.SetVariableValue("Me",Convert.ToDouble(m_block.Xp4));	
			else
				dp.SetVariableValue("Me",Convert.ToDouble(m_block.UXp4));	
			this.txtXp4.Text=String.Format(this.m_euX.FormatY,(float)dp.Evaluate(this.m_euX.FormulaY));
			this.lblXp4.Text="Xp4 ("+m_euX.UnitY+")";

			if(typeReal)
				dp.SetVariableValue("Me",Convert.ToDouble(m_block.Yp4));	
			else
				dp.SetVariableValue("Me",Convert.ToDouble(m_block.UYp4));	
			this.txtYp4.Text=String.Format(this.m_euY.FormatY,(float)dp.Evaluate(this.m_euY.FormulaY));
			this.lblYp4.Text="Yp4 ("+m_euY.UnitY+")";
		}
		/// <summary>
		/// Resolves the units for both selectors from scratch and refills every box from the values
		/// stored in the block, so text typed before a unit change is replaced. Either selector
		/// firing updates both axes.
		/// </summary>
		private void cmbEU_SelectIndexChanged(object sender, System.EventArgs e)
		{
			EU.Ranges rangeX=(EU.Ranges)this.cmbEUX.SelectedItem;
			EU.Ranges rangeY=(EU.Ranges)this.cmbEUY.SelectedItem;

			// Cleared first, so a selection with no matching unit leaves that axis null and is not
			// kept from the previous choice.
			m_euX=null;
			m_euY=null;

			if(this.m_block.XYType==Pin.Types.REAL)
			{
				// Floating point compensator
				foreach(EU eu in App.EUs)
				{
					if(m_euX==null && rangeX==eu.Range)
						m_euX=eu;
	
					if(m_euY==null && rangeY==eu.Range)
						m_euY=eu;

					// Stops at the first match for both axes, unlike the constructor, which keeps
					// the last match.
					if(m_euX!=null && m_euY!=null)
						break;
				}
			}
			else
			{
				// Number compensator 
				if(rangeX==this.m_euPercentual.Range)
					m_euX=m_euPercentual;

				// Only two ranges are possible here; a range matching neither unit leaves the axis
				// null.
				if(rangeY==this.m_euPercentual.Range)
					m_euY=m_euPercentual;

				if(rangeX==this.m_euNumber.Range)
					m_euX=m_euNumber;

				if(rangeY==this.m_euNumber.Range)
					m_euY=m_euNumber;
			}

			// Redraws the boxes and labels with the newly resolved units.
			this.FillData();
		}
	}
}
