/*
 * Builds a dialog that edits the on/off time-band program of a POnOffBlockC. The constructor
 * unpacks the block with POnOffBlockC.Parse and copies each band's per-day start and stop times
 * into Band objects for the WeekProgramSA control. It also loads holiday and festivity dates into
 * the YearDaysSA control. The block's Daily flag and its holiday and festivity counts decide
 * whether one or seven days are shown, whether per-day active flags are used, and whether the
 * holidays tab stays. On OK, both controls validate, then a fresh program is filled from them and
 * handed back through the two-argument Parse; if validation fails, an error box is shown instead.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using SelriVo.Designer;
using RalroVio.Controls;

namespace PLCSketch
{
    public class UISPPOnOffCompact : System.Windows.Forms.Form
    {
        /// <summary>
        /// Block being edited; it is read in the constructor and written back only from
        /// btnOK_Click.
        /// </summary>
        protected POnOffBlockC m_block;
        protected EU	      	  m_eu;
        protected ToolTip		tlt;
		private RalroVio.Controls.TitleBar panBottom;
		protected RalroVio.Controls.exButton btnOK;
		protected RalroVio.Controls.exButton btnCancel;
        private RalroVio.Controls.WeekProgramSA weekprogram;
        private RalroVio.Controls.YearDaysSA years;
        public HelpProvider help;
        private TabControl tabControl1;
        private TabPage tabPage1;
        private TabPage tabHolidays;
		private System.ComponentModel.IContainer components;

        public UISPPOnOffCompact()
        {
            InitializeComponent();
        }

        /// <summary>
        /// InitializeComponent must run first, because every step below sets properties on controls
        /// it creates.
        /// </summary>
        public UISPPOnOffCompact(POnOffBlockC block)
        {
            InitializeComponent();
            weekprogram.Enabled = true;
            						

            m_block = block;
            help.SetHelpKeyword(this, block.Help3);
            // The band limit comes from the block, so the control cannot hold more bands than the
            // block stores.
            weekprogram.MaxBands = m_block.TotalBands;
            POnOffBlockC.OnOffProgram pgm = POnOffBlockC.Parse(m_block);

            ArrayList bands = new ArrayList();

            // Each band k collects column k of the program's [day, band] time tables, one entry
            // per day, so the control sees bands as rows spanning all days.
            for (int k=0; k < pgm.MaxBands; k++)
            {
                Band band = new Band();
                for (int i=0; i < pgm.Days; i++)
                {
                    band.StartTime[i].Hours   = pgm.StartTime[i,k].Hours;   
                    band.StartTime[i].Minutes = pgm.StartTime[i,k].Minutes; 
                    band.StopTime[i].Hours    = pgm.StopTime[i,k].Hours;    
                    band.StopTime[i].Minutes  = pgm.StopTime[i,k].Minutes;  
                }
                bands.Add(band);

            }
            // A daily block keeps a single time set shared by all days, so the control shows one
            // column instead of seven.
            if (m_block.Daily)
            {
                weekprogram.Days=1;
            }
            else
            {
                weekprogram.Days=7;
            }
            weekprogram.Bands = bands;

            // Dates are loaded only when the block has holiday or festivity slots; Fill is called
            // after the counts are set.
            if (m_block.TotalHolidays != 0 || m_block.TotalFestivities != 0)
            {
                years.Dates = pgm.SpecialDate;
                years.StartDates = pgm.StartDate;
                years.StopDates = pgm.StopDate;

				years.TotalFestivities = m_block.TotalFestivities;
				years.TotalHolidays = m_block.TotalHolidays;

                years.Fill();
            }

			// Per-day active flags exist only for weekly programs; a daily dialog is shrunk
			// instead, since it has a single day column.
			if (!m_block.Daily)
			{
				for (int k = 0; k < pgm.Days; k++)
				{
					weekprogram.SetdayStatus(k,pgm.Active[k]);
				}
			}
			else
			{
				this.Height = 210;
				tabControl1.Height = 120;
			}
			if (m_block.TotalHolidays == 0 && m_block.TotalFestivities == 0 && m_block.Daily)
			{
				this.years.Visible = false;
			}
			// With no holiday or festivity slots, the tab is removed whether the block is daily or
			// weekly.
			if (m_block.TotalHolidays == 0 && m_block.TotalFestivities == 0)
			{
				tabControl1.TabPages.Remove(tabHolidays);
			}
        }


        protected override void Dispose( bool disposing )
        {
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
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PLCSketch.UISPPOnOffSA));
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
			this.panBottom.VTextAlign = RalroVio.Controls.VerticalAlignment.Middle;
			// 
			// btnOK
			// 
			resources.ApplyResources(this.btnOK, "btnOK");
			this.btnOK.BackColor = System.Drawing.SystemColors.Control;
			this.btnOK.ButtonBorderColor = System.Drawing.Color.FromArgb(((System.Byte)(112)), ((System.Byte)(112)), ((System.Byte)(112)));
			this.btnOK.ButtonEndColor = System.Drawing.Color.FromArgb(((System.Byte)(192)), ((System.Byte)(192)), ((System.Byte)(255)));
			this.btnOK.ButtonStartColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(0)), ((System.Byte)(192)));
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
			this.btnCancel.ButtonBorderColor = System.Drawing.Color.FromArgb(((System.Byte)(112)), ((System.Byte)(112)), ((System.Byte)(112)));
			this.btnCancel.ButtonEndColor = System.Drawing.Color.FromArgb(((System.Byte)(192)), ((System.Byte)(192)), ((System.Byte)(255)));
			this.btnCancel.ButtonStartColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(0)), ((System.Byte)(192)));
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

        /// <summary>
        /// b is the band index in the new program; c is how many day columns are copied, 1 for a
        /// daily block and 7 otherwise.
        /// </summary>
        private void btnOK_Click(object sender, System.EventArgs e)
        {
            int b = 0;
            int c;
            if (m_block.Daily)
                c = 1;
            else
                c =7;
            // Band validation honours the block's CheckBandOverlapping setting, and the date
            // control must also pass; the && skips the date check when the bands fail.
            if (this.weekprogram.ValidateData(m_block.CheckBandOverlapping) && this.years.ValidateData())
            {
                POnOffBlockC.OnOffProgram pgm = POnOffBlockC.OnOffProgram.CreateOnOffProgramC();

                // Example: a daily block with three bands copies only day 0 of each band, writing
                // into columns b = 0, 1 and 2. Hours and minutes are narrowed to byte.
                foreach (Band band in weekprogram.Bands)
                {
                    for (int i = 0; i < c; i++)
                    {
                        pgm.StartTime[i,b].Hours   = (byte)band.StartTime[i].Hours;
                        pgm.StartTime[i,b].Minutes = (byte)band.StartTime[i].Minutes;  
                        pgm.StopTime[i,b].Hours    = (byte)band.StopTime[i].Hours;   
                        pgm.StopTime[i,b].Minutes  = (byte)band.StopTime[i].Minutes; 
                    }
                    b++;
                }

				if (!m_block.Daily)
				{
					for (int i = 0; i < 7; i++)
					{
						pgm.Active[i] = weekprogram.dayStatus(i);
					}
				}
                // Festivity dates and holiday ranges are copied only when the block has slots for
                // them, so the new program keeps its initial values otherwise.
                if (m_block.TotalFestivities != 0)
	                pgm.SpecialDate = years.Dates;
                if (m_block.TotalHolidays != 0)
	            {
					pgm.StartDate = years.StartDates;
					pgm.StopDate   = years.StopDates;
	            }

                // Writes the edited program back into m_block before the dialog reports OK.
                POnOffBlockC.Parse(m_block, pgm);


                DialogResult = DialogResult.OK;
            }
            else
                MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_PONOFF_BADRANGES")),
                                     App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), 
                                     MessageBoxButtons.OK, 
                                     MessageBoxIcon.Error);

        }

        private void btnCancel_Click(object sender, System.EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
        }

        private void FillData()
        {
        }
    }
}
