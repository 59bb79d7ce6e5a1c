/*
 * Edits the on/off time program of a POnOffBlockSA block in a dialog. The block constructor parses
 * the block into an OnOffProgram, copies its start and stop times into Band objects for the
 * week-program control, and shows either one day or seven. It fills the holidays tab only when the
 * block has holidays or festivities. On OK the edited bands, day flags and dates are validated,
 * copied into a newly created program and passed with the block to POnOffBlockSA.Parse.
 * btnOK_Click relies on m_block, which only the block constructor sets.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Windows.Forms;

using RalroVio;
using RalroVio.Controls;
using SelriVo.Designer;

namespace PLCSketch
{
	public class UISPPOnOffSA : System.Windows.Forms.Form
	{
		protected POnOffBlockSA m_block;
		protected EU m_eu;
		protected System.Windows.Forms.ToolTip tlt;
		private RalroVio.Controls.TitleBar panBottom;
		protected RalroVio.Controls.exButton btnOK;
		protected RalroVio.Controls.exButton btnCancel;
		private RalroVio.Controls.WeekProgramSA weekprogram;
        private YearDaysSA years;
		public System.Windows.Forms.HelpProvider help;
        private TabControl tabControl1;
        private TabPage tabPage1;
        private TabPage tabHolidays;
        private System.ComponentModel.IContainer components;

		public UISPPOnOffSA()
		{
			InitializeComponent();
		}

		public UISPPOnOffSA(POnOffBlockSA block)
		{
			InitializeComponent();
			weekprogram.Enabled = true;

			m_block = block;
			this.help.SetHelpKeyword(this, block.Help3);

			// The program is indexed [day, band] while each Band holds one entry per day, so the
			// loops transpose. For example, program.StartTime[2, 0] becomes band 0's StartTime[2].
			weekprogram.MaxBands = m_block.TotalBands;
			POnOffBlockSA.OnOffProgram program = POnOffBlockSA.Parse(m_block);
			ArrayList command = new ArrayList();
			for (int i=0;i<program.MaxBands;i++)
			{
				Band band = new Band();
				for (int j=0;j<program.Days;j++)
				{
					band.StartTime[j].Hours = program.StartTime[j, i].Hours;
					band.StartTime[j].Minutes = program.StartTime[j, i].Minutes;
					band.StopTime[j].Hours = program.StopTime[j, i].Hours;
					band.StopTime[j].Minutes = program.StopTime[j, i].Minutes;
				}
				command.Add(band);
			}
			// A daily block shows a single day column; otherwise there is one column per weekday.
			if (m_block.Daily)
				weekprogram.Days = 1;
			else
				weekprogram.Days = 7;
			weekprogram.Bands = command;
			// Dates are loaded into the calendar control only when the block has holidays or
			// festivities to edit.
			if (m_block.TotalHolidays != 0 || m_block.TotalFestivities != 0) 
			{
				years.Dates = program.SpecialDate;
                years.StartDates = program.StartDate;
                years.StopDates = program.StopDate;
				years.TotalFestivities = m_block.TotalFestivities;
				years.TotalHolidays = m_block.TotalHolidays;
				years.Fill();
			}

			// Per-day active flags exist only in weekly mode. A daily block instead shrinks the
			// form to 210 and the tab control to 120 pixels in height.
			if (!m_block.Daily) 
			{
				for(int k = 0; k < program.Days; k++) 
				{
					this.weekprogram.SetdayStatus(k, program.Active[k]);
				}
			} 
            else 
            {
                this.Height = 210;
                tabControl1.Height = 120;
            }
            if (m_block.TotalHolidays == 0 && m_block.TotalFestivities == 0 && m_block.Daily)
                years.Visible = false;

            // Without holidays or festivities the holidays tab is removed, leaving only the week
            // program.
            if (m_block.TotalHolidays == 0 && m_block.TotalFestivities == 0)
            {
                tabControl1.TabPages.Remove(tabHolidays);
            }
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
		/// Metodo necessario per il supporto della finestra di progettazione. Non modificare
		/// il contenuto del metodo con l'editor di codice.
		/// </summary>
		private void InitializeComponent()
		{
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UISPPOnOffSA));
            this.tlt = new System.Windows.Forms.ToolTip(this.components);
            this.panBottom = new RalroVio.Controls.TitleBar();
            this.btnOK = new RalroVio.Controls.exButton();
            this.btnCancel = new RalroVio.Controls.exButton();
            this.weekprogram = new RalroVio.Controls.WeekProgramSA();
            this.years = new RalroVio.Controls.YearDaysSA();
            this.help = new System.Windows.Forms.HelpProvider();
            this.tabControl1 = new System.Windows.Forms.TabControl();
            this.tabPage1 = new System.Windows.Forms.TabPage();
            this.tabHolidays = new System.Windows.Forms.TabPage();
            this.panBottom.SuspendLayout();
            this.tabControl1.SuspendLayout();
            this.tabPage1.SuspendLayout();
            this.tabHolidays.SuspendLayout();
            this.SuspendLayout();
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
            this.btnOK.Caption = "Ok";
            this.btnOK.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOK.ForeColor = System.Drawing.Color.White;
            this.btnOK.Image = global::PLCSketch.Properties.Resources.check2;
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
            this.btnCancel.Image = global::PLCSketch.Properties.Resources.croce2;
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Radius = 8;
            this.help.SetShowHelp(this.btnCancel, ((bool)(resources.GetObject("btnCancel.ShowHelp"))));
            this.btnCancel.TrasparentColor = System.Drawing.Color.Purple;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // weekprogram
            // 
            this.weekprogram.Bands = ((System.Collections.ArrayList)(resources.GetObject("weekprogram.Bands")));
            this.weekprogram.Days = 7;
            resources.ApplyResources(this.weekprogram, "weekprogram");
            this.weekprogram.Name = "weekprogram";
            this.weekprogram.Readonly = false;
            this.help.SetShowHelp(this.weekprogram, ((bool)(resources.GetObject("weekprogram.ShowHelp"))));
            this.weekprogram.VisibleBands = 4;
            // 
            // years
            // 
            resources.ApplyResources(this.years, "years");
            this.years.Name = "years";
            this.years.Readonly = false;
            this.help.SetShowHelp(this.years, ((bool)(resources.GetObject("years.ShowHelp"))));
            // 
            // help
            // 
            resources.ApplyResources(this.help, "help");
            // 
            // tabControl1
            // 
            this.tabControl1.Controls.Add(this.tabPage1);
            this.tabControl1.Controls.Add(this.tabHolidays);
            resources.ApplyResources(this.tabControl1, "tabControl1");
            this.tabControl1.Name = "tabControl1";
            this.tabControl1.SelectedIndex = 0;
            // 
            // tabPage1
            // 
            this.tabPage1.Controls.Add(this.weekprogram);
            resources.ApplyResources(this.tabPage1, "tabPage1");
            this.tabPage1.Name = "tabPage1";
            this.tabPage1.UseVisualStyleBackColor = true;
            // 
            // tabHolidays
            // 
            this.tabHolidays.Controls.Add(this.years);
            resources.ApplyResources(this.tabHolidays, "tabHolidays");
            this.tabHolidays.Name = "tabHolidays";
            this.tabHolidays.UseVisualStyleBackColor = true;
            // 
            // UISPPOnOffSA
            // 
            resources.ApplyResources(this, "$this");
            this.BackColor = System.Drawing.SystemColors.Window;
            this.Controls.Add(this.tabControl1);
            this.Controls.Add(this.panBottom);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
            this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "UISPPOnOffSA";
            this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
            this.panBottom.ResumeLayout(false);
            this.tabControl1.ResumeLayout(false);
            this.tabPage1.ResumeLayout(false);
            this.tabHolidays.ResumeLayout(false);
            this.ResumeLayout(false);

		}
		#endregion

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			// index is the band slot in the program's second dimension, advanced once per band.
			int index = 0;
            int days;
            if (m_block.Daily)
                days = 1;
            else
                days = 7;

            // Because of &&, the dates are validated only when the bands pass. Overlap checking
            // depends on the block's CheckBandOverlapping flag.
            if (weekprogram.ValidateData(m_block.CheckBandOverlapping) && years.ValidateData())
			{
				POnOffBlockSA.OnOffProgram program = POnOffBlockSA.OnOffProgram.CreateOnOffProgramSA();

				foreach(Band band in this.weekprogram.Bands)
				{
					for(int i = 0; i < days; i++)
					{
						// Hours and minutes are narrowed to byte to fit the program's fields.
						program.StartTime[i, index].Hours = (byte)band.StartTime[i].Hours;
						program.StartTime[i, index].Minutes = (byte)band.StartTime[i].Minutes;
						program.StopTime[i, index].Hours = (byte)band.StopTime[i].Hours;
						program.StopTime[i, index].Minutes = (byte)band.StopTime[i].Minutes;
					}
					index++;
				}
				if (!m_block.Daily) 
				{
					for(int i = 0; i < 7; i++) 
					{
						program.Active[i] = this.weekprogram.dayStatus(i);
					}
				}
                // Each date set is copied only when the block reserves room for it. Festivities
                // use SpecialDate, and holidays use StartDate and StopDate.
                if (m_block.TotalFestivities != 0)
                {
                    program.SpecialDate = years.Dates;
                }
                if (m_block.TotalHolidays != 0)
                {
                    program.StartDate = years.StartDates;
                    program.StopDate = years.StopDates;
                }
				POnOffBlockSA.Parse(m_block, program);
				this.DialogResult = DialogResult.OK;
			}
			else
				System.Windows.Forms.MessageBox.Show(
					string.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_PONOFF_BADRANGES")), 
					App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"),
					MessageBoxButtons.OK, MessageBoxIcon.Hand);
		}

		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			this.DialogResult = DialogResult.Cancel;
		}

		private void FillData()
		{
		}
	}
}
