/*
 * Settings form for a block with numbered bands, holidays, festivities and optional T0/T1 and E
 * pins. The constructor copies the block's flags, counts and pin visibility into checkboxes and
 * combo boxes. SaveData writes them back onto the block and its pins. Both OK and the setpoints
 * button call SaveData, and the setpoints button then opens a setpoint editor on the same block.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Data;
using System.Windows.Forms;
using RalroVio.Controls;

namespace PLCSketch.UI
{
	public class UIPOnOffWce : UICodeBlockBase
	{
		private POnOffBlockWce m_block;
		private Label label2;
		private Checker chkNegateOutput;
		private Label lblBands;
		private SelectBox cmbBands;
		private Checker chkOverlap;
		protected ExTextBox txtBandNames;
		private Label label3;
		private Checker chkMultiBOutputs;
		private Label label4;
		private SelectBox cmbFestivities;
		private Label label5;
		private SelectBox cmbHolidays;
		private Checker chkT;
		private Checker chkE;
		private System.ComponentModel.IContainer components;

		//Default Conctructor For The Designer
		public UIPOnOffWce()
		{
			// This call is required by the Windows Form Designer.
			InitializeComponent();
		}
		public UIPOnOffWce(POnOffBlockWce block,FBDProgram program)
			:base(block,program)
		{
			InitializeComponent();

			m_block=block;

			// The window title follows the block's Daily flag, so daily and non-daily blocks share
			// this form.
			if (m_block.Daily)
				this.Text=App.Resources.GetString("BLOCK_PONOFFDAILY");
			else
				this.Text=App.Resources.GetString("BLOCK_PONOFF");

			for (int i=1;i<=m_block.MaxBands;i++)
				cmbBands.AddItem(i,i.ToString());

			cmbHolidays.AddItem(0,PLCSketch.Resources.ResStrings.STRING_NONE);
			// Holidays offer None (0) plus 1 to 7 and festivities None plus 1 to 15, the same
			// upper limits SaveData applies with Math.Min.
			for (int i=1;i<=7;i++)
				cmbHolidays.AddItem(i,i.ToString());

			cmbFestivities.AddItem(0,PLCSketch.Resources.ResStrings.STRING_NONE);
			for (int i=1;i<=15;i++)
				cmbFestivities.AddItem(i,i.ToString());

			txtBandNames.Filter=ExTextBox.Filters.CodeString;

			// The band count is shown as 8 whatever the block holds, and SaveData also writes
			// TotalBands as 8.
			cmbBands.SelectedItem=8;
			cmbFestivities.SelectedItem=m_block.TotalFestivities;
			cmbHolidays.SelectedItem=m_block.TotalHolidays;
			chkMultiBOutputs.Checked=m_block.MultiBOutput;
			chkOverlap.Checked=m_block.CheckBandOverlapping;
			chkE.Checked=!m_block.GetPin("E").Hide;

			//Get Band Names
			for (int i=0;i<m_block.BandNames.Length;i++)
			{
				txtBandNames.Text+=m_block.BandNames[i];
				if (i<m_block.BandNames.Length-1)
					txtBandNames.Text+=";";
			}

			//Look for "connected" pins
			foreach (Pin pin in m_block.Pins)
			{
				// One connected pin on the block is enough to disable the band combo for the life
				// of the form.
				if (pin.Connected)
				{
					cmbBands.Enabled=false;
					break;
				}
			}

			chkT.Checked=!(m_block.GetPin("T1")).Hide;

		
			//Nella versione WinCE uso nomi standard
			txtBandNames.Text="F1,F2,F3,F4,F5,F6,F7,F8";


			// Negation is read as a bit flag: Y counts as negated when its Shape has the NEGATE_IN
			// bit set.
			chkNegateOutput.Checked=(((int)m_block.GetPin("Y").Shape) & ((int)Pin.PinType.NEGATE_IN))!=0;


			this.Paint+=new PaintEventHandler(UIPOnOffWce_Paint);
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if ( disposing )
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
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIPOnOffWce));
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
			this.chkT = new RalroVio.Controls.Checker();
			this.chkE = new RalroVio.Controls.Checker();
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
			this.help.SetShowHelp(this.btnOK, ((bool)(resources.GetObject("btnOK.ShowHelp"))));
			resources.ApplyResources(this.btnOK, "btnOK");
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			this.help.SetShowHelp(this.btnCancel, ((bool)(resources.GetObject("btnCancel.ShowHelp"))));
			resources.ApplyResources(this.btnCancel, "btnCancel");
			// 
			// chkShowRemark
			// 
			this.help.SetShowHelp(this.chkShowRemark, ((bool)(resources.GetObject("chkShowRemark.ShowHelp"))));
			// 
			// btnSetpoints
			// 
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
			this.chkNegateOutput.BorderColor = System.Drawing.Color.FromArgb(((System.Byte)(224)), ((System.Byte)(224)), ((System.Byte)(224)));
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
			this.chkOverlap.BorderColor = System.Drawing.Color.FromArgb(((System.Byte)(224)), ((System.Byte)(224)), ((System.Byte)(224)));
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
			this.txtBandNames.Filter = RalroVio.Controls.ExTextBox.Filters.CodeString;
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
			this.chkMultiBOutputs.BorderColor = System.Drawing.Color.FromArgb(((System.Byte)(224)), ((System.Byte)(224)), ((System.Byte)(224)));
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
			// chkT
			// 
			this.chkT.BorderColor = System.Drawing.Color.FromArgb(((System.Byte)(224)), ((System.Byte)(224)), ((System.Byte)(224)));
			this.chkT.Caption = "Utilizza offset fasce orarie";
			this.chkT.Checked = false;
			this.chkT.CheckerColor = System.Drawing.SystemColors.WindowText;
			this.chkT.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.chkT, "chkT");
			this.chkT.Name = "chkT";
			this.help.SetShowHelp(this.chkT, ((bool)(resources.GetObject("chkT.ShowHelp"))));
			this.chkT.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// chkE
			// 
			this.chkE.BorderColor = System.Drawing.Color.FromArgb(((System.Byte)(224)), ((System.Byte)(224)), ((System.Byte)(224)));
			this.chkE.Caption = "Utilizza ingresso di abilitazione";
			this.chkE.Checked = false;
			this.chkE.CheckerColor = System.Drawing.SystemColors.WindowText;
			this.chkE.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.chkE, "chkE");
			this.chkE.Name = "chkE";
			this.help.SetShowHelp(this.chkE, ((bool)(resources.GetObject("chkE.ShowHelp"))));
			this.chkE.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// UIPOnOffWce
			// 
			resources.ApplyResources(this, "$this");
			this.Controls.Add(this.chkE);
			this.Controls.Add(this.chkT);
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
			this.help.SetHelpString(this, resources.GetString("$this.HelpString"));
			this.Name = "UIPOnOffWce";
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
			this.Controls.SetChildIndex(this.chkT, 0);
			this.Controls.SetChildIndex(this.chkE, 0);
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
			//Update the Pins
			m_block.TotalBands=8;
			if (chkNegateOutput.Checked)
			{
				// The main Y pin and each band output get the same shape, so negation applies to
				// every output at once.
				m_block.GetPin("Y").Shape=Pin.PinType.NEGATE_IN;
				// These loops use the TotalBands value of 8 set just above, so every band
				// output gets the new shape.
				for (int i=1;i<=m_block.TotalBands;i++)
					m_block.GetPin("Y"+i.ToString()).Shape=Pin.PinType.NEGATE_IN;
			}
			else
			{
				m_block.GetPin("Y").Shape=Pin.PinType.INPUT;
				for (int i=1;i<=m_block.TotalBands;i++)
					m_block.GetPin("Y"+i.ToString()).Shape=Pin.PinType.INPUT;
			}

			//Update The Block
			m_block.NegateY=chkNegateOutput.Checked;
			m_block.MultiBOutput=chkMultiBOutputs.Checked;
			m_block.CheckBandOverlapping=chkOverlap.Checked;


			try
			{
				// Names may be separated by commas or semicolons; the text F1,...,F8 set in the
				// constructor splits into eight names.
				m_block.BandNames=txtBandNames.Text.Split(',',';');
			}
			catch{}
			m_block.TotalFestivities= Math.Min(15,((int)cmbFestivities.SelectedItem));
			m_block.TotalHolidays=	Math.Min(7,((int)cmbHolidays.SelectedItem));
			m_block.TotalBands=8;

			// T1 and T0 are shown or hidden together from the one checkbox.
			m_block.GetPin("T1").Hide=!chkT.Checked;


			m_block.GetPin("T0").Hide=!chkT.Checked;
			m_block.GetPin("E").Hide=!chkE.Checked;
		}

		private void btnSetpoints_Click(object sender, System.EventArgs e)
		{
			// Saving first lets the setpoint dialog work on the block with the form's current
			// choices applied.
			SaveData();
			UISPPOnOffWce form=new UISPPOnOffWce(m_block);
			form.ShowDialog(this);
		}

		private void UIPOnOffWce_Paint(object sender, PaintEventArgs e)
		{
			// The frame spans from 2 pixels above the negate checkbox to 3 pixels below the
			// multi-output checkbox; e.g. a top of 100 and a bottom of 160 give y 98 and height
			// 65.
			Rectangle rect = new Rectangle(txtBandNames.Left, chkNegateOutput.Top  - 2, txtBandNames.Width, chkMultiBOutputs.Bottom - chkNegateOutput.Top + 5);
			using (Pen borderPen = new Pen(txtBandNames.BorderColor))
				e.Graphics.DrawRectangle(borderPen, rect);
		}

	
	}
}
