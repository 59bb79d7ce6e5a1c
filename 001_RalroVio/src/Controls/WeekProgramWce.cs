/*
 * A Windows Forms control for editing a weekly schedule. It shows a column of day labels with
 * On/Off checkboxes and a horizontally scrolling strip of time-band editors. Each Band handed in
 * gets a fresh TimeBand control as its UI and is appended to mBands. Only the 1-based window
 * MinVisibleBand..MaxVisibleBand is shown, and the scroll bar moves that window. Days must be
 * assigned before Bands or ValidateData, because only the Days setter creates DayBands, which both
 * of those clear.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Drawing.Text;
using System.Drawing.Imaging;
using System.Windows.Forms;
using System.ComponentModel;

namespace RalroVio.Controls
{
	public class WeekProgramWce : System.Windows.Forms.UserControl
	{
		/// <summary>
		/// A value of 1 switches the control to single-row layout, and the value is passed to every
		/// TimeBand created afterwards.
		/// </summary>
		private int mDays;

		/// <summary>
		/// The Bands setter throws above this count, while AddBand simply returns false.
		/// </summary>
		public int MaxBands = 20;
		private bool mReadonly = false;
		public ArrayList DayBands;
		private ArrayList mBands = new ArrayList();
		private CheckBox[] chkStatus;
		/// <summary>
		/// 1-based positions in mBands of the first and last band ShowBands displays; the last may
		/// exceed the band count, in which case only existing bands show.
		/// </summary>
		private int MinVisibleBand = 0;
		private int MaxVisibleBand = 0;
		/// <summary>
		/// How many bands fit side by side in panBands; set through VisibleBands.
		/// </summary>
		private int mVisibleBands;
		private Point mBandLocation = new Point(0, 0);
		public string[] BandNames;

		private bool mEnabled;

		#region "Windows Form Designer generated code "
		private System.ComponentModel.IContainer components;

		public WeekProgramWce()
		{
			InitializeComponent();
			// One checkbox per day, created in code. The y position i*(17-1)-1 gives -1, 15, 31…,
			// matching the 16-pixel pitch of the day labels (36, 52, 68…).
			chkStatus = new CheckBox[7];
			for (int i = 0; i < 7; i++)
			{
				chkStatus[i] = new CheckBox();
				CheckBox chk = chkStatus[i];
				chk.Appearance = Appearance.Normal;
				chk.Checked = false;
				chk.Text = "Off";
				chk.FlatStyle = FlatStyle.Flat;
				chk.BackColor = SystemColors.Control;
				chk.Size = new Size(panStatus.Width - 2, lblMonday.Height);
				chk.Location = new Point(2, i * (lblMonday.Height - 1) - 1);
				panStatus.Controls.Add(chkStatus[i]);
				chkStatus[i].CheckedChanged += PressCheck;
			}
		}


		//UserControl1 overrides dispose to clean up the component list.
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

		internal System.Windows.Forms.Panel panBands;
		internal System.Windows.Forms.HScrollBar ScrollBar;
		internal System.Windows.Forms.Label lblOnOff;
		internal System.Windows.Forms.Panel panStatus;
		internal System.Windows.Forms.Label lblMonday;
		internal System.Windows.Forms.ToolTip tlt;
		internal System.Windows.Forms.Label lblSunday;
		internal System.Windows.Forms.Label lblSaturday;
		internal System.Windows.Forms.Label lblFriday;
		internal System.Windows.Forms.Label lblThrusday;
		internal System.Windows.Forms.Label lblWednesday;
		internal System.Windows.Forms.Label lblTuesday;
		internal System.Windows.Forms.Label lblStatus;
		internal System.Windows.Forms.Label lblDay;
		//NOTE: The following procedure is required by the Windows Form Designer
		//It can be modified using the Windows Form Designer.  
		//Do not modify it using the code editor.
		[System.Diagnostics.DebuggerStepThrough()]private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			this.panStatus = new System.Windows.Forms.Panel();
			this.lblDay = new System.Windows.Forms.Label();
			this.lblSunday = new System.Windows.Forms.Label();
			this.lblSaturday = new System.Windows.Forms.Label();
			this.lblFriday = new System.Windows.Forms.Label();
			this.lblThrusday = new System.Windows.Forms.Label();
			this.lblWednesday = new System.Windows.Forms.Label();
			this.lblTuesday = new System.Windows.Forms.Label();
			this.lblMonday = new System.Windows.Forms.Label();
			this.panBands = new System.Windows.Forms.Panel();
			this.ScrollBar = new System.Windows.Forms.HScrollBar();
			this.lblStatus = new System.Windows.Forms.Label();
			this.lblOnOff = new System.Windows.Forms.Label();
			this.tlt = new System.Windows.Forms.ToolTip(this.components);
			this.SuspendLayout();
			// 
			// panStatus
			// 
			this.panStatus.BackColor = System.Drawing.SystemColors.Control;
			this.panStatus.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.panStatus.Location = new System.Drawing.Point(76, 36);
			this.panStatus.Name = "panStatus";
			this.panStatus.Size = new System.Drawing.Size(46, 113);
			this.panStatus.TabIndex = 1;
			// 
			// lblDay
			// 
			this.lblDay.BackColor = System.Drawing.Color.White;
			this.lblDay.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.lblDay.ForeColor = System.Drawing.Color.Black;
			this.lblDay.Location = new System.Drawing.Point(2, 6);
			this.lblDay.Name = "lblDay";
			this.lblDay.Size = new System.Drawing.Size(75, 31);
			this.lblDay.TabIndex = 4;
			this.lblDay.Text = "Giorno";
			this.lblDay.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// lblSunday
			// 
			this.lblSunday.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(192)))));
			this.lblSunday.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.lblSunday.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblSunday.ForeColor = System.Drawing.Color.Red;
			this.lblSunday.Location = new System.Drawing.Point(2, 132);
			this.lblSunday.Name = "lblSunday";
			this.lblSunday.Size = new System.Drawing.Size(75, 17);
			this.lblSunday.TabIndex = 11;
			this.lblSunday.Text = "Domenica";
			this.lblSunday.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblSaturday
			// 
			this.lblSaturday.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(192)))));
			this.lblSaturday.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.lblSaturday.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblSaturday.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
			this.lblSaturday.Location = new System.Drawing.Point(2, 116);
			this.lblSaturday.Name = "lblSaturday";
			this.lblSaturday.Size = new System.Drawing.Size(75, 17);
			this.lblSaturday.TabIndex = 10;
			this.lblSaturday.Text = "Sabato";
			this.lblSaturday.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblFriday
			// 
			this.lblFriday.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(192)))));
			this.lblFriday.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.lblFriday.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblFriday.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
			this.lblFriday.Location = new System.Drawing.Point(2, 100);
			this.lblFriday.Name = "lblFriday";
			this.lblFriday.Size = new System.Drawing.Size(75, 17);
			this.lblFriday.TabIndex = 9;
			this.lblFriday.Text = "Venerdì";
			this.lblFriday.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblThrusday
			// 
			this.lblThrusday.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(192)))));
			this.lblThrusday.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.lblThrusday.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblThrusday.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
			this.lblThrusday.Location = new System.Drawing.Point(2, 84);
			this.lblThrusday.Name = "lblThrusday";
			this.lblThrusday.Size = new System.Drawing.Size(75, 17);
			this.lblThrusday.TabIndex = 8;
			this.lblThrusday.Text = "Giovedì";
			this.lblThrusday.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblWednesday
			// 
			this.lblWednesday.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(192)))));
			this.lblWednesday.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.lblWednesday.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblWednesday.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
			this.lblWednesday.Location = new System.Drawing.Point(2, 68);
			this.lblWednesday.Name = "lblWednesday";
			this.lblWednesday.Size = new System.Drawing.Size(75, 18);
			this.lblWednesday.TabIndex = 7;
			this.lblWednesday.Text = "Mercoledì";
			this.lblWednesday.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblTuesday
			// 
			this.lblTuesday.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(192)))));
			this.lblTuesday.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.lblTuesday.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblTuesday.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
			this.lblTuesday.Location = new System.Drawing.Point(2, 52);
			this.lblTuesday.Name = "lblTuesday";
			this.lblTuesday.Size = new System.Drawing.Size(75, 17);
			this.lblTuesday.TabIndex = 6;
			this.lblTuesday.Text = "Martedì";
			this.lblTuesday.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblMonday
			// 
			this.lblMonday.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(192)))));
			this.lblMonday.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.lblMonday.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblMonday.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
			this.lblMonday.Location = new System.Drawing.Point(2, 36);
			this.lblMonday.Name = "lblMonday";
			this.lblMonday.Size = new System.Drawing.Size(75, 17);
			this.lblMonday.TabIndex = 5;
			this.lblMonday.Text = "Lunedì";
			this.lblMonday.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// panBands
			// 
			this.panBands.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.panBands.Location = new System.Drawing.Point(123, 6);
			this.panBands.Name = "panBands";
			this.panBands.Size = new System.Drawing.Size(328, 143);
			this.panBands.TabIndex = 0;
			// 
			// ScrollBar
			// 
			this.ScrollBar.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.ScrollBar.LargeChange = 1;
			this.ScrollBar.Location = new System.Drawing.Point(123, 150);
			this.ScrollBar.Name = "ScrollBar";
			this.ScrollBar.Size = new System.Drawing.Size(328, 20);
			this.ScrollBar.TabIndex = 2;
			this.ScrollBar.Scroll += new System.Windows.Forms.ScrollEventHandler(this.ScrollBar_Scroll);
			// 
			// lblStatus
			// 
			this.lblStatus.BackColor = System.Drawing.Color.White;
			this.lblStatus.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.lblStatus.ForeColor = System.Drawing.Color.Black;
			this.lblStatus.Location = new System.Drawing.Point(76, 6);
			this.lblStatus.Name = "lblStatus";
			this.lblStatus.Size = new System.Drawing.Size(46, 16);
			this.lblStatus.TabIndex = 12;
			this.lblStatus.Text = "Stato";
			this.lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// lblOnOff
			// 
			this.lblOnOff.BackColor = System.Drawing.Color.White;
			this.lblOnOff.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.lblOnOff.ForeColor = System.Drawing.Color.Black;
			this.lblOnOff.Location = new System.Drawing.Point(76, 21);
			this.lblOnOff.Name = "lblOnOff";
			this.lblOnOff.Size = new System.Drawing.Size(46, 16);
			this.lblOnOff.TabIndex = 13;
			this.lblOnOff.Text = "On/Off";
			this.lblOnOff.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// WeekProgramSA
			// 
			this.Controls.Add(this.ScrollBar);
			this.Controls.Add(this.lblDay);
			this.Controls.Add(this.lblOnOff);
			this.Controls.Add(this.lblStatus);
			this.Controls.Add(this.panBands);
			this.Controls.Add(this.lblSunday);
			this.Controls.Add(this.lblSaturday);
			this.Controls.Add(this.lblFriday);
			this.Controls.Add(this.lblThrusday);
			this.Controls.Add(this.lblWednesday);
			this.Controls.Add(this.lblTuesday);
			this.Controls.Add(this.lblMonday);
			this.Controls.Add(this.panStatus);
			this.Name = "WeekProgramSA";
			this.Size = new System.Drawing.Size(455, 170);
			this.Leave += new System.EventHandler(this.WeekProgram_Leave);
			this.ResumeLayout(false);

		}

		#endregion
		public int Days{
			get { return mDays; }
			set {
				mDays = value;
				DayBands = new ArrayList();
				// per la programmazione gg unico
				if (mDays == 1){
					for (int i = 1; i < 7; i++) {
						chkStatus[i].Visible = false;
					}
					this.Size = new Size(459, 92);
					lblMonday.Size = new Size(120, 17);
					lblMonday.Text = "Tutti i Giorni";
					lblDay.Size = new Size(120, 31);
					panBands.Size = new Size(328, 47);
					ScrollBar.Top = panBands.Top +panBands.Height + 2;
					lblStatus.Visible = false;
					lblOnOff.Visible = false;
					panStatus.Visible = false;
					lblTuesday.Visible = false;
					lblThrusday.Visible = false;
					lblWednesday.Visible = false;
					lblFriday.Visible = false;
					lblSaturday.Visible = false;
					lblSunday.Visible = false;
					// Reapplies the width using the single-day formula now that mDays is 1.
					VisibleBands = mVisibleBands;
				}
			}
		}

		/// <summary>
		/// i is a 0-based row index, 0 to 6, with Monday's row first.
		/// </summary>
		public bool dayStatus(int i)
		{
			return chkStatus[i].Checked;
		}

		public void SetdayStatus(int i, bool Value)
		{
			chkStatus[i].Checked = Value;
		}
		public ArrayList Bands{
			get	{	return mBands;	}
			set {
				// An empty list is ignored and the current bands stay; the count check throws
				// before anything is cleared.
				if (value.Count == 0) {
					return;
				}
				if (value.Count > MaxBands) {
					throw new TooMuchBandsException();
				}
				Band bnd;
				int i;
				panBands.Controls.Clear();
				mBands.Clear();
				DayBands.Clear();
				mBandLocation = new Point(0, 0);
				// Resets the window and scroll bar so each AddBand call recomputes them from an
				// empty state.
				MinVisibleBand = 1;
				MaxVisibleBand = 1;
				ScrollBar.Minimum = 1;
				ScrollBar.Maximum = 1;
				ScrollBar.Enabled = false;
				ScrollBar.Value = MinVisibleBand;
				for (i = 0; i <= value.Count - 1; i++) {
					bnd = ((Band)value[i]);
					AddBand(bnd);
					// AddBand has just replaced bnd.UI with a new TimeBand, so the stored times
					// must be pushed into it afterwards.
					bnd.UI.SetStartTime(bnd.StartTime);
					bnd.UI.SetStopTime(bnd.StopTime);
					this.Refresh();
				}
				ScrollBar.Value = 1;
				ShowBands();
				// With Value back at 1, this sets MinVisibleBand to 1 and MaxVisibleBand to
				// mVisibleBands, showing the first page.
				ScrollBar_Scroll(null, null);

			}
		}

		private void ShowBands()
		{
			int i = 1;
			foreach (Band bnd in mBands) {
				if (i >= MinVisibleBand && i <= MaxVisibleBand) {
					// Each visible band is placed by its offset from the window start; for
					// example, with MinVisibleBand 3, band 4 sits one UI width plus 2 pixels from
					// the left.
					bnd.UI.Location = new Point((i - MinVisibleBand) * (bnd.UI.Width + 2), 0);
					bnd.UI.Visible = true;
				} else {
					bnd.UI.Visible = false;
				}
				i += 1;
			}
		}

		/// <summary>
		/// Appends the band, numbers it by its 1-based position, and scrolls to the end. For
		/// example, with 3 visible bands, adding a 5th gives Max 5, Min 3, and a scroll range of
		/// 1..3 with Value 3.
		/// </summary>
		public bool AddBand(Band newBand)
		{
			if (mBands.Count < MaxBands) {
				TimeBand tmp = new TimeBand();
				newBand.UI = tmp;
				newBand.UI.Days = mDays;
				mBands.Insert(mBands.Count, newBand);
				tmp.Location = mBandLocation;
				tmp.Number = mBands.Count;
				MaxVisibleBand = mBands.Count;
				if (MaxVisibleBand > mVisibleBands) {
					MinVisibleBand = MaxVisibleBand - mVisibleBands + 1;
				} else {
					MinVisibleBand = 1;
				}
				panBands.Controls.Add(tmp);
				if (MaxVisibleBand > mVisibleBands) {
					ScrollBar.Minimum = 1;
					// LargeChange is 1, so the user can scroll all the way to Maximum, the last
					// valid first-visible index.
					ScrollBar.Maximum = MinVisibleBand;
					ScrollBar.Enabled = true;
				} else {
					ScrollBar.Minimum = 1;
					ScrollBar.Maximum = 1;
					ScrollBar.Enabled = false;
				}
				ScrollBar.Value = MinVisibleBand;
				ShowBands();
				return true;
			}
			return false;
		}

        public bool RemoveBand()
		{
			Band bnd;
			// Only the last band is removed, and never the only remaining one.
			if (mBands.Count > 1) {
				bnd = (Band)mBands[mBands.Count - 1];
				mBands.RemoveAt(mBands.Count - 1);
				panBands.Controls.Remove(bnd.UI);
				if (mBands.Count > mVisibleBands) {
					MaxVisibleBand = mBands.Count;
					MinVisibleBand = MaxVisibleBand - mVisibleBands + 1;
					ScrollBar.Minimum = 1;
					ScrollBar.Maximum = MinVisibleBand;
					ScrollBar.Enabled = true;
				} else {
					MaxVisibleBand = mBands.Count;
					MinVisibleBand = 1;
					ScrollBar.Minimum = 1;
					ScrollBar.Maximum = 1;
					ScrollBar.Enabled = false;
				}
				ScrollBar.Value = MinVisibleBand;
				ShowBands();
				return true;
			}
			return false;
		}

		public bool IsValid()
		{
			return false;
		}

		[Browsable(true)]
		public int VisibleBands{
			get { return mVisibleBands; }
			set {
				mVisibleBands = value;
				if (mDays != 1) {
					// Each band takes 91 pixels, one less overall; for example, 3 bands give a
					// 272-pixel panel.
					panBands.Width = (value * 91) - 1;
					this.Width = panBands.Width + lblMonday.Width + panStatus.Width + 2;
				}
				else
				{
					panBands.Width = ((value * 91) - 1 + 65);
					this.Width = panBands.Width + lblMonday.Width + 2 + 100;
				}
			}
		}

		private void ScrollBar_Scroll(System.Object sender, ScrollEventArgs e)
		{
			// The scroll value is the first visible band's position, and the window spans
			// mVisibleBands bands from it.
			MaxVisibleBand = ScrollBar.Value + mVisibleBands - 1;
			MinVisibleBand = ScrollBar.Value;
			ShowBands();
		}

		/// <summary>
		/// Shared by all seven checkboxes; it keeps their caption in step with their state.
		/// </summary>
		private void PressCheck(System.Object sender, EventArgs e)
		{
			CheckBox tmp = ((CheckBox)sender);
			if (tmp.Checked) {
				tmp.Text = "On";
			} else {
				tmp.Text = "Off";
			}

		}

		private void WeekProgram_Leave(System.Object sender, System.EventArgs e)
		{

		}

		/// <summary>
		/// The first pass copies each UI's times into its Band and DayBands, and returns false at
		/// the first invalid band. At that point Bands before it are already updated and DayBands
		/// is partly filled.
		/// </summary>
		public bool ValidateData(bool checkoverlap)
		{
			int i;
			Band curband;
			Band nextband;
			OnOffTime[] bnd1;
			OnOffTime[] bnd2;
			OnOffTime[] bnd3;
			bnd1 = new OnOffTime[7];
			bnd2 = new OnOffTime[7];
			bnd3 = new OnOffTime[7];
			DayBands.Clear();
			foreach (Band item in mBands) {
				curband = item;
				bnd1 = curband.UI.GetStartTime;
				bnd2 = curband.UI.GetStopTime;
				if (Band.IsValidData(bnd1, bnd2)) {
					curband.StartTime = bnd1;
					curband.StopTime = bnd2;
					DayBands.Add(curband);
				} else {
					return false;
				}
			}
			if (checkoverlap) {
				for (i = 0; i <= DayBands.Count - 1; i++) {
					curband = ((Band)DayBands[i]);
					// After a complete first pass, DayBands and mBands hold the same bands in the
					// same order, so this bound matches.
					if (i < mBands.Count - 1) {
						nextband = ((Band)DayBands[i + 1]);
					} else {
						nextband = null;
					}
					if (nextband != null) {
						bnd1 = nextband.UI.GetStartTime;
						bnd2 = nextband.UI.GetStopTime;
						// Next bands that Band.IsNullBand reports on are skipped; otherwise the
						// current stop and the next start/stop are checked together.
						if (!Band.IsNullBand(bnd1, bnd2)) {
							bnd1 = curband.UI.GetStopTime;
							bnd2 = nextband.UI.GetStartTime;
							bnd3 = nextband.UI.GetStopTime;
							if (!Band.IsValidData(bnd1, bnd2, bnd3)) {
								return false;
							}
						}
					}
				}
			}
			return true;
		}



		public bool Enabled
		{
			get { return mEnabled; }
			// Stores the flag and toggles the band and status panels.
			set { mEnabled = value;
				panBands.Enabled = value;
				panStatus.Enabled = value; 
				ScrollBar.Enabled = true; }
		}

		public bool Readonly
		{
			get { return mReadonly; }
			// Disables the status checkboxes and passes the flag to the UI of each band present at
			// this moment.
			set { mReadonly = value;
				panStatus.Enabled = !(value);

				foreach (Band tn in mBands) {
					tn.UI.@readonly = value;

				}

			}
		}
	}
}
