/*
 * Shows a dialog for editing an on/off time program kept in a block's default setpoint buffer. The
 * constructor decodes the buffer into time bands for the week-program control. For weekly blocks
 * it also loads special dates and active days; for daily blocks it removes the holidays tab. OK
 * validates both controls, rebuilds the program from their contents and encodes it back into the
 * same buffer. Cancel only sets the dialog result.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace PLCSketch
{
  public class UISPPOnOff : System.Windows.Forms.Form
	{
				#region Data Members
        /// <summary>
        /// Block whose DefaultSetpointBuffer is read on open and written on OK; its Daily flag
        /// chooses between one day column and seven.
        /// </summary>
        protected POnOffBlock m_block;
        protected EU m_eu;
        protected System.Windows.Forms.ToolTip tlt;
        private RalroVio.Controls.TitleBar panBottom;
        protected RalroVio.Controls.exButton btnOK;
        protected RalroVio.Controls.exButton btnCancel;
        private RalroVio.Controls.WeekProgram weekprogram;
        public System.Windows.Forms.HelpProvider help;
				private System.Windows.Forms.TabControl tabControl1;
				private System.Windows.Forms.TabPage tabPage1;
				private System.Windows.Forms.TabPage tabHolidays;
				private RalroVio.Controls.YearDays yearDays;
				/// <summary>
				/// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components;
				#endregion

			#region Construction
				/// <summary>
				/// Builds the controls without a block, so nothing is loaded from a buffer.
				/// </summary>
				public UISPPOnOff()
				{
					InitializeComponent();
				}

        public UISPPOnOff(POnOffBlock block)
        {
          InitializeComponent();
          m_block = block;
          help.SetHelpKeyword(this,block.Help3);
          weekprogram.MaxBands = 8;
          weekprogram.Enabled=true;


          // Parse decodes the raw buffer into arrays indexed [day, band]. Each band index b
          // becomes one Band control that holds the start and stop times from column b for every
          // day.
          POnOffBlock.OnOffProgram n = POnOffBlock.Parse(m_block.PrimitiveModule.DefaultSetpointBuffer, m_block.Daily);

          System.Collections.ArrayList bands = new System.Collections.ArrayList();

          for(int b = 0; b < n.MaxBands; b++)
          {
          RalroVio.Controls.Band band = new RalroVio.Controls.Band();

        for(int d = 0; d < n.Days; d++)
        {
        band.StartTime[d].Hours = n.StartTime[d,b].Hours;
            band.StartTime[d].Minutes = n.StartTime[d,b].Minutes;
            band.StopTime[d].Hours = n.StopTime[d,b].Hours;
            band.StopTime[d].Minutes = n.StopTime[d,b].Minutes;
          }

          bands.Add(band);
        }


          // Daily programs show a single day column and weekly ones seven, the same counts
          // btnOK_Click copies back.
          if(m_block.Daily)
          {
          weekprogram.Days = 1;
         }
        else
        {
          weekprogram.Days = 7;
        }

        weekprogram.Bands = bands;


        // Weekly only: special dates with their start and stop ranges go to yearDays, and Fill
        // displays them. Each day's active flag is then set on the week program.
        if(!m_block.Daily)
          {
            yearDays.Dates = n.SpecialDate;
            yearDays.StartDates = n.StartDate;
            yearDays.StopDates= n.StopDate;
            yearDays.Fill();


            // --- what days are active? ---
            for(int d = 0; d < n.Days; d++)
            {
             weekprogram.SetdayStatus(d ,n.Active[d]);
            }
        }
        else
        {
          // Daily blocks have no holidays, so the tab is dropped and the form shrunk to fit one
          // tab.
          tabControl1.TabPages.Remove(tabHolidays);
          this.Height = 210;
          this.tabControl1.Height = 120;
          //special days
          yearDays.Visible = false;
        }





        }
				#endregion
			#region Desctruction
				/// <summary>
				/// Clean up any resources being used.
				/// </summary>
				protected override void Dispose( bool disposing )
				{
					if (disposing)
					{
						if (components != null)
						{
							components.Dispose();
						}
					}
					base.Dispose( disposing );
				}
			#endregion
			#region Windows Form Designer generated code
				/// <summary>
				/// Required method for Designer support - do not modify
				/// the contents of this method with the code editor.
				/// </summary>
				private void InitializeComponent() {
					this.components = new System.ComponentModel.Container();
					System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UISPPOnOff));
					this.tlt = new System.Windows.Forms.ToolTip(this.components);
					this.panBottom = new RalroVio.Controls.TitleBar();
					this.btnOK = new RalroVio.Controls.exButton();
					this.btnCancel = new RalroVio.Controls.exButton();
					this.weekprogram = new RalroVio.Controls.WeekProgram();
					this.help = new System.Windows.Forms.HelpProvider();
					this.tabControl1 = new System.Windows.Forms.TabControl();
					this.tabPage1 = new System.Windows.Forms.TabPage();
					this.tabHolidays = new System.Windows.Forms.TabPage();
					this.yearDays = new RalroVio.Controls.YearDays();
					this.panBottom.SuspendLayout();
					this.tabControl1.SuspendLayout();
					this.tabPage1.SuspendLayout();
					this.tabHolidays.SuspendLayout();
					this.SuspendLayout();
					// 
					// panBottom
					// 
					this.panBottom.Angle = 45;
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
					this.help.SetShowHelp(this.tabControl1, ((bool)(resources.GetObject("tabControl1.ShowHelp"))));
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
					this.tabHolidays.Controls.Add(this.yearDays);
					resources.ApplyResources(this.tabHolidays, "tabHolidays");
					this.tabHolidays.Name = "tabHolidays";
					this.help.SetShowHelp(this.tabHolidays, ((bool)(resources.GetObject("tabHolidays.ShowHelp"))));
					this.tabHolidays.UseVisualStyleBackColor = true;
					// 
					// yearDays
					// 
					resources.ApplyResources(this.yearDays, "yearDays");
					this.yearDays.Name = "yearDays";
					this.yearDays.Readonly = false;
					this.help.SetShowHelp(this.yearDays, ((bool)(resources.GetObject("yearDays.ShowHelp"))));
					// 
					// UISPPOnOff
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
					this.Name = "UISPPOnOff";
					this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
					this.panBottom.ResumeLayout(false);
					this.tabControl1.ResumeLayout(false);
					this.tabPage1.ResumeLayout(false);
					this.tabHolidays.ResumeLayout(false);
					this.ResumeLayout(false);

				}
			#endregion
        #region Event handlers


        private void btnOK_Click(object sender, System.EventArgs e)
        {
          int b = 0;
          int bands;


          // Here bands counts the day columns copied for each band (1 or 7), not the number of
          // bands.
          if(m_block.Daily)
            bands = 1;
          else
            bands = 7;




          // Both controls must validate; otherwise the buffer is not written and an error message
          // is shown.
          if ((weekprogram.ValidateData()) && (yearDays.ValidateData()))
          {



                  POnOffBlock.OnOffProgram n = new POnOffBlock.OnOffProgram();





          // b follows the enumeration order of Bands, and times are narrowed to byte. For example,
          // the third band (b = 2) with a day-0 start of 7:30 gives StartTime[0,2] = 7 hours, 30
          // minutes.
          foreach(RalroVio.Controls.Band band in weekprogram.Bands)
          {

            for(int d = 0; d < bands; d++)
            {
              n.StartTime[d,b].Hours = (byte)band.StartTime[d].Hours;
              n.StartTime[d,b].Minutes = (byte)band.StartTime[d].Minutes;
              n.StopTime[d,b].Hours = (byte)band.StopTime[d].Hours;
              n.StopTime[d,b].Minutes = (byte)band.StopTime[d].Minutes;
            }

            b++;

          }

            // Active flags are filled only for weekly blocks, while the dates below are copied in
            // both cases.
            if(!m_block.Daily)
              for(int d = 0; d < 7; d++)
                n.Active[d] = weekprogram.dayStatus(d);


              n.SpecialDate = yearDays.Dates;

              n.StartDate = yearDays.StartDates;
              n.StopDate = yearDays.StopDates;



          // The ref overload encodes n back into the block's buffer, using Daily to choose the
          // layout.
          POnOffBlock.Parse(ref m_block.PrimitiveModule.DefaultSetpointBuffer,n,m_block.Daily);

          DialogResult = DialogResult.OK;


        }
        else
        {



          MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_PONOFF_BADRANGES")),
            App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"),
            MessageBoxButtons.OK, MessageBoxIcon.Error);

        }

        }

        /// <summary>
        /// Leaves the block's buffer as it was.
        /// </summary>
        private void btnCancel_Click(object sender, System.EventArgs e)
        {
          DialogResult = DialogResult.Cancel;
        }
        #endregion


        private void FillData()
        {

        }



	}
}
