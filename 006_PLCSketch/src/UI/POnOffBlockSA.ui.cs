/*
 * Edits an on/off time-band block. The constructor sets the title by the block's Daily flag and
 * fills the band, holiday and festivity lists up to the block's maxima. It then loads the block's
 * settings into the controls and derives the negate option from pin "Y"'s shape. SaveData writes
 * every control back into the block. It runs both on OK and before the setpoints dialog opens, so
 * that dialog reads the current edits. A paint handler draws one frame around the checkbox group.
 */
using System;
using System.Drawing;
using RalroVio.Controls;
using System.Windows.Forms;
using System.ComponentModel;

namespace PLCSketch.UI
{
	public class UIPOnOffSA : UICodeBlockBase
	{
		private POnOffBlockSA m_block;
		private System.Windows.Forms.Label label2;
		private RalroVio.Controls.Checker chkNegateOutput;
		private System.Windows.Forms.Label lblBands;
		private RalroVio.Controls.SelectBox cmbBands;
		private RalroVio.Controls.Checker chkOverlap;
		protected RalroVio.Controls.ExTextBox txtBandNames;
		private System.Windows.Forms.Label label3;
		private RalroVio.Controls.Checker chkMultiBOutputs;
		private System.Windows.Forms.Label label4;
		private RalroVio.Controls.SelectBox cmbFestivities;
		private System.Windows.Forms.Label label5;
		private RalroVio.Controls.SelectBox cmbHolidays;
		private System.ComponentModel.IContainer components;

		public UIPOnOffSA()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}
        
        public UIPOnOffSA(POnOffBlockSA block, FBDProgram program) : base(block, program)
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();

            m_block = block;
			
			if(m_block.Daily)
			{
				this.Text = App.Resources.GetString("BLOCK_PONOFFDAILY");
			}
			else
			{
				this.Text = App.Resources.GetString("BLOCK_PONOFF");
			}
			// Band counts start at 1, while the holiday and festivity lists also get a 0 item
			// shown as "none".
			for(int i = 1 ; i <= m_block.MaxBands ; i++)
			{
				cmbBands.AddItem(i,i.ToString());    
			}
			cmbHolidays.AddItem(0,PLCSketch.Resources.ResStrings.STRING_NONE);    
			for(int i = 1 ; i <= m_block.MaxHolidays ; i++)
			{
				cmbHolidays.AddItem(i,i.ToString());    
			}
			cmbFestivities.AddItem(0,PLCSketch.Resources.ResStrings.STRING_NONE);    
			for(int i = 1 ; i <= m_block.MaxFestivities ; i++)
			{
				cmbFestivities.AddItem(i,i.ToString());    
			}
			
			txtBandNames.Filter			= RalroVio.Controls.ExTextBox.Filters.Unfiltered;
			
			cmbBands.SelectedItem		= m_block.TotalBands;
			cmbFestivities.SelectedItem	= m_block.TotalFestivities;
			cmbHolidays.SelectedItem	= m_block.TotalHolidays;
			chkMultiBOutputs.Checked	= m_block.MultiBOutput;
			chkOverlap.Checked			= m_block.CheckBandOverlapping;
            // Names are joined with ';' and no trailing separator, so {"A","B","C"} shows as
            // "A;B;C". An empty array leaves the box empty.
            for( int i = 0 ; i < m_block.BandNames.Length ; i++)
            {
                txtBandNames.Text += m_block.BandNames[i];
                if(i < m_block.BandNames.Length -1) txtBandNames.Text += ";";
            }
			// One connected pin of any kind is enough to lock the band count, and the loop stops
			// at the first one.
			foreach(Pin pin in m_block.Pins)
			{
				if(pin.Connected == true) 
				{
					cmbBands.Enabled = false;
					break;
				}
			}
			// The option is checked only when the Negate bit is set in Y's shape; other bits do
			// not affect it.
			chkNegateOutput.Checked		= (m_block.GetPin("Y").Shape & Pin.PinType.Negate) == Pin.PinType.Negate ;

			this.Paint += new PaintEventHandler(UIPOnOffSA_Paint);
		}
        
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if( components != null )
					components.Dispose();
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIPOnOffSA));
			this.label2 = new System.Windows.Forms.Label();
			this.chkNegateOutput = new RalroVio.Controls.Checker();
			this.lblBands = new System.Windows.Forms.Label();
			this.cmbBands = new RalroVio.Controls.SelectBox();
			this.chkOverlap = new RalroVio.Controls.Checker();
			this.txtBandNames = new RalroVio.Controls.ExTextBox();
			this.label3 = new System.Windows.Forms.Label();
			this.chkMultiBOutputs = new RalroVio.Controls.Checker();
			this.label4 = new System.Windows.Forms.Label();
			this.cmbFestivities = new RalroVio.Controls.SelectBox();
			this.label5 = new System.Windows.Forms.Label();
			this.cmbHolidays = new RalroVio.Controls.SelectBox();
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
			this.btnOK.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
			this.help.SetShowHelp(this.btnOK, ((bool)(resources.GetObject("btnOK.ShowHelp"))));
			resources.ApplyResources(this.btnOK, "btnOK");
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
			this.help.SetShowHelp(this.btnCancel, ((bool)(resources.GetObject("btnCancel.ShowHelp"))));
			resources.ApplyResources(this.btnCancel, "btnCancel");
			// 
			// chkShowRemark
			// 
			this.help.SetShowHelp(this.chkShowRemark, ((bool)(resources.GetObject("chkShowRemark.ShowHelp"))));
			// 
			// btnSetpoints
			// 
			this.btnSetpoints.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
			this.help.SetShowHelp(this.btnSetpoints, ((bool)(resources.GetObject("btnSetpoints.ShowHelp"))));
			resources.ApplyResources(this.btnSetpoints, "btnSetpoints");
			this.btnSetpoints.Click += new System.EventHandler(this.btnSetpoints_Click);
			// 
			// label2
			// 
			resources.ApplyResources(this.label2, "label2");
			this.label2.Name = "label2";
			this.help.SetShowHelp(this.label2, ((bool)(resources.GetObject("label2.ShowHelp"))));
			// 
			// chkNegateOutput
			// 
			this.chkNegateOutput.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
			this.chkNegateOutput.Caption = "Nega l\'uscita";
			this.chkNegateOutput.Checked = false;
			this.chkNegateOutput.CheckerColor = System.Drawing.SystemColors.WindowText;
			this.chkNegateOutput.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.chkNegateOutput, "chkNegateOutput");
			this.chkNegateOutput.Name = "chkNegateOutput";
			this.help.SetShowHelp(this.chkNegateOutput, ((bool)(resources.GetObject("chkNegateOutput.ShowHelp"))));
			this.chkNegateOutput.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// lblBands
			// 
			resources.ApplyResources(this.lblBands, "lblBands");
			this.lblBands.Name = "lblBands";
			this.help.SetShowHelp(this.lblBands, ((bool)(resources.GetObject("lblBands.ShowHelp"))));
			// 
			// cmbBands
			// 
			this.cmbBands.BackBorderColor = System.Drawing.Color.Black;
			this.cmbBands.BackColor = System.Drawing.SystemColors.Window;
			this.cmbBands.BackEndColor = System.Drawing.Color.White;
			this.cmbBands.BackStartColor = System.Drawing.Color.CornflowerBlue;
			this.cmbBands.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbBands.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbBands.ButtonEndColor = System.Drawing.Color.LightBlue;
			this.cmbBands.ButtonStartColor = System.Drawing.Color.Navy;
			this.cmbBands.DrawBorder = true;
			this.cmbBands.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.cmbBands, "cmbBands");
			this.cmbBands.MaxItems = 8;
			this.cmbBands.Name = "cmbBands";
			this.cmbBands.Radius = 0;
			this.cmbBands.SelectedIndex = -1;
			this.cmbBands.SelectedItem = null;
			this.help.SetShowHelp(this.cmbBands, ((bool)(resources.GetObject("cmbBands.ShowHelp"))));
			// 
			// chkOverlap
			// 
			this.chkOverlap.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
			this.chkOverlap.Caption = "Controlla Sovrapposizione Fasce Orarie";
			this.chkOverlap.Checked = false;
			this.chkOverlap.CheckerColor = System.Drawing.SystemColors.WindowText;
			this.chkOverlap.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.chkOverlap, "chkOverlap");
			this.chkOverlap.Name = "chkOverlap";
			this.help.SetShowHelp(this.chkOverlap, ((bool)(resources.GetObject("chkOverlap.ShowHelp"))));
			this.chkOverlap.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// txtBandNames
			// 
			this.txtBandNames.AcceptsTab = true;
			this.txtBandNames.BackColor = System.Drawing.SystemColors.Window;
			this.txtBandNames.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtBandNames.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtBandNames.Filter = RalroVio.Controls.ExTextBox.Filters.Unfiltered;
			this.txtBandNames.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.txtBandNames, "txtBandNames");
			this.txtBandNames.Name = "txtBandNames";
			this.help.SetShowHelp(this.txtBandNames, ((bool)(resources.GetObject("txtBandNames.ShowHelp"))));
			this.txtBandNames.Value = "";
			// 
			// label3
			// 
			resources.ApplyResources(this.label3, "label3");
			this.label3.Name = "label3";
			this.help.SetShowHelp(this.label3, ((bool)(resources.GetObject("label3.ShowHelp"))));
			// 
			// chkMultiBOutputs
			// 
			this.chkMultiBOutputs.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
			this.chkMultiBOutputs.Caption = "Un\'uscita per ogni fascia";
			this.chkMultiBOutputs.Checked = false;
			this.chkMultiBOutputs.CheckerColor = System.Drawing.SystemColors.WindowText;
			this.chkMultiBOutputs.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.chkMultiBOutputs, "chkMultiBOutputs");
			this.chkMultiBOutputs.Name = "chkMultiBOutputs";
			this.help.SetShowHelp(this.chkMultiBOutputs, ((bool)(resources.GetObject("chkMultiBOutputs.ShowHelp"))));
			this.chkMultiBOutputs.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// label4
			// 
			resources.ApplyResources(this.label4, "label4");
			this.label4.Name = "label4";
			this.help.SetShowHelp(this.label4, ((bool)(resources.GetObject("label4.ShowHelp"))));
			// 
			// cmbFestivities
			// 
			this.cmbFestivities.BackBorderColor = System.Drawing.Color.Black;
			this.cmbFestivities.BackColor = System.Drawing.SystemColors.Window;
			this.cmbFestivities.BackEndColor = System.Drawing.Color.White;
			this.cmbFestivities.BackStartColor = System.Drawing.Color.CornflowerBlue;
			this.cmbFestivities.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbFestivities.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbFestivities.ButtonEndColor = System.Drawing.Color.LightBlue;
			this.cmbFestivities.ButtonStartColor = System.Drawing.Color.Navy;
			this.cmbFestivities.DrawBorder = true;
			this.cmbFestivities.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.cmbFestivities, "cmbFestivities");
			this.cmbFestivities.MaxItems = 8;
			this.cmbFestivities.Name = "cmbFestivities";
			this.cmbFestivities.Radius = 0;
			this.cmbFestivities.SelectedIndex = -1;
			this.cmbFestivities.SelectedItem = null;
			this.help.SetShowHelp(this.cmbFestivities, ((bool)(resources.GetObject("cmbFestivities.ShowHelp"))));
			// 
			// label5
			// 
			resources.ApplyResources(this.label5, "label5");
			this.label5.Name = "label5";
			this.help.SetShowHelp(this.label5, ((bool)(resources.GetObject("label5.ShowHelp"))));
			// 
			// cmbHolidays
			// 
			this.cmbHolidays.BackBorderColor = System.Drawing.Color.Black;
			this.cmbHolidays.BackColor = System.Drawing.SystemColors.Window;
			this.cmbHolidays.BackEndColor = System.Drawing.Color.White;
			this.cmbHolidays.BackStartColor = System.Drawing.Color.CornflowerBlue;
			this.cmbHolidays.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbHolidays.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbHolidays.ButtonEndColor = System.Drawing.Color.LightBlue;
			this.cmbHolidays.ButtonStartColor = System.Drawing.Color.Navy;
			this.cmbHolidays.DrawBorder = true;
			this.cmbHolidays.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.cmbHolidays, "cmbHolidays");
			this.cmbHolidays.MaxItems = 8;
			this.cmbHolidays.Name = "cmbHolidays";
			this.cmbHolidays.Radius = 0;
			this.cmbHolidays.SelectedIndex = -1;
			this.cmbHolidays.SelectedItem = null;
			this.help.SetShowHelp(this.cmbHolidays, ((bool)(resources.GetObject("cmbHolidays.ShowHelp"))));
			// 
			// UIPOnOffSA
			// 
			resources.ApplyResources(this, "$this");
			this.Controls.Add(this.label5);
			this.Controls.Add(this.cmbHolidays);
			this.Controls.Add(this.label4);
			this.Controls.Add(this.cmbFestivities);
			this.Controls.Add(this.chkMultiBOutputs);
			this.Controls.Add(this.label3);
			this.Controls.Add(this.txtBandNames);
			this.Controls.Add(this.chkOverlap);
			this.Controls.Add(this.lblBands);
			this.Controls.Add(this.cmbBands);
			this.Controls.Add(this.chkNegateOutput);
			this.Controls.Add(this.label2);
			this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
			this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
			this.Name = "UIPOnOffSA";
			this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
			this.Controls.SetChildIndex(this.chkShowRemark, 0);
			this.Controls.SetChildIndex(this.txtRemark, 0);
			this.Controls.SetChildIndex(this.txtName, 0);
			this.Controls.SetChildIndex(this.label2, 0);
			this.Controls.SetChildIndex(this.chkNegateOutput, 0);
			this.Controls.SetChildIndex(this.cmbBands, 0);
			this.Controls.SetChildIndex(this.lblBands, 0);
			this.Controls.SetChildIndex(this.chkOverlap, 0);
			this.Controls.SetChildIndex(this.txtBandNames, 0);
			this.Controls.SetChildIndex(this.label3, 0);
			this.Controls.SetChildIndex(this.chkMultiBOutputs, 0);
			this.Controls.SetChildIndex(this.cmbFestivities, 0);
			this.Controls.SetChildIndex(this.label4, 0);
			this.Controls.SetChildIndex(this.cmbHolidays, 0);
			this.Controls.SetChildIndex(this.label5, 0);
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			SaveData();
		}

		private void SaveData()
		{
			//- Imposta la negazione dell'uscita per la caratteristica ...
			if(chkNegateOutput.Checked == true)
			{
				// Shape is replaced outright, not combined. The loop uses TotalBands as it stands
				// before this save, because the new count is stored only at the end of SaveData.
				m_block.GetPin("Y").Shape				= Pin.PinType.Negate ;
				for(int p = 1 ; p <= m_block.TotalBands ; p++)
				{
					m_block.GetPin("Y" + p.ToString()).Shape	= Pin.PinType.Negate ;
				}
			}
			else
			{
				// default(Pin.PinType) is the enum's zero value, so every shape bit on these pins
				// is cleared.
				m_block.GetPin("Y").Shape				= default(Pin.PinType) ;
				for(int p = 1 ; p <= m_block.TotalBands ; p++)
				{
					m_block.GetPin("Y" + p.ToString()).Shape	= default(Pin.PinType) ;
				}
			}
			m_block.NegateY				    = chkNegateOutput.Checked ;	
			m_block.MultiBOutput				= chkMultiBOutputs.Checked ;
			m_block.CheckBandOverlapping		= chkOverlap.Checked ;
			try
			{
				// Both ',' and ';' separate names, so "A,B;C" gives three names and no name can
				// contain either character. If an exception occurs, it is swallowed and the
				// earlier names stay.
				m_block.BandNames				= txtBandNames.Text.Split(new char[]{',',';'});
			}
			catch
			{
			}
			// These unboxing casts need an item selected in each list.
			m_block.TotalFestivities			= (int)cmbFestivities.SelectedItem;
			m_block.TotalHolidays				= (int)cmbHolidays.SelectedItem;
			m_block.TotalBands					= (int)cmbBands.SelectedItem;
		}
		
		private void btnSetpoints_Click(object sender, System.EventArgs e)
		{
			SaveData();
			UISPPOnOffSA dlg = new UISPPOnOffSA(m_block);
			dlg.ShowDialog(this);
		}

		private void UIPOnOffSA_Paint(object sender, PaintEventArgs e)
		{
			// The frame is as wide as txtBandNames and runs from 2 px above chkNegateOutput to 3
			// px below chkMultiBOutputs.
			Rectangle	rec = new Rectangle(txtBandNames.Left, chkNegateOutput.Top - 2, txtBandNames.Width, chkMultiBOutputs.Bottom - chkNegateOutput.Top + 5);
			using (Pen	pen = new Pen(txtBandNames.BorderColor))
			{
				e.Graphics.DrawRectangle(pen, rec);
			}
		}
	}
}
