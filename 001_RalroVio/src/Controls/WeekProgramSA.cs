/*
 * Builds a week-schedule editor control with two parts: a column of day rows, each with an On/Off
 * checkbox, and a strip of time-band editors that scrolls sideways. Band data objects are kept in
 * mBands in the order they were added, and each one gets its own TimeBand editor inside panBands.
 * AddBand, RemoveBand and the scrollbar each recompute a 1-based window of visible bands, and
 * ShowBands then lays out that window. Days must be set before Bands is assigned, because the Days
 * setter creates the DayBands list that the Bands setter clears. ValidateData copies each editor's
 * times back into its Band and can also check consecutive bands for overlap.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;

namespace RalroVio.Controls
{
	/// <summary>
	/// Descrizione di riepilogo per WeekProgram.
	/// </summary>
	public class WeekProgramSA : System.Windows.Forms.UserControl
	{
		/// <summary>
		/// Only the value 1 changes the layout. The value is also copied into every TimeBand
		/// created by AddBand.
		/// </summary>
		private int mDays = 0;
		/// <summary>
		/// AddBand refuses to go past this cap and returns false. The Bands setter throws
		/// TooMuchBandsException instead.
		/// </summary>
		public int MaxBands = 20;

		/// <summary>
		/// Recreated empty each time Days is set. ValidateData refills it with the bands whose
		/// times passed validation.
		/// </summary>
		public System.Collections.ArrayList DayBands = null;

		private bool mReadonly = false;

		#region --- Controllo ---

		//Bands management
		private ArrayList mBands = new ArrayList();
		/// <summary>
		/// Seven checkboxes, with index 0 on the Monday row and index 6 on the Sunday row.
		/// </summary>
		private CheckBox[] chkStatus =null;
		/// <summary>
		/// 1-based positions in mBands of the first and last band currently shown.
		/// </summary>
		private int MinVisibleBand=0;
		private int MaxVisibleBand=0;
		/// <summary>
		/// Number of band editors that fit side by side. It stays 0 until VisibleBands is set, and
		/// every window calculation depends on it.
		/// </summary>
		private int mVisibleBands = 0;
		private Point mBandLocation = new Point(0,0);
		public string[] BandNames = null;
		private bool mEnabled = false;
		#endregion

		#region --- Componenti Disegnati ---
		internal System.Windows.Forms.Panel panBands;
		internal System.Windows.Forms.HScrollBar ScrollBar;
		internal System.Windows.Forms.Label lblOnOff;
		internal System.Windows.Forms.Panel panStatus;
		internal System.Windows.Forms.Label lblMonday;
		private System.ComponentModel.IContainer components;
		internal System.Windows.Forms.ToolTip tlt;
		internal System.Windows.Forms.Label lblSunday;
		internal System.Windows.Forms.Label lblSaturday;
		internal System.Windows.Forms.Label lblFriday;
		internal System.Windows.Forms.Label lblThrusday;
		internal System.Windows.Forms.Label lblWednesday;
		internal System.Windows.Forms.Label lblTuesday;
		internal System.Windows.Forms.Label lblStatus;
		internal System.Windows.Forms.Label lblDay;
		#endregion

		public WeekProgramSA()
		{
			//Questa chiamata è richiesta dalla finestra di progettazione.
			InitializeComponent();

			chkStatus = new CheckBox[7];
			for (int i=0; i<7; i++)
			{
				chkStatus[i] = new CheckBox();
				chkStatus[i].Appearance = Appearance.Normal;
				chkStatus[i].Checked = false;
				chkStatus[i].Text = "Off";
				chkStatus[i].FlatStyle = FlatStyle.Flat;
				chkStatus[i].BackColor = SystemColors.Control;
				chkStatus[i].Size = new Size(panStatus.Width-2, lblMonday.Height);
				// Each row steps down by the label height minus one, so adjacent borders overlap
				// the way the day labels do. With a label height of 17, row i sits at y = 16*i -
				// 1.
				chkStatus[i].Location = new Point(2, (i*(lblMonday.Height-1))-1);
				this.panStatus.Controls.Add(chkStatus[i]);
				chkStatus[i].CheckedChanged +=new EventHandler(this.PressCheck);
			}
		}

		#region --- Codice generato da Progettazione Windows Form ---

		/// <summary>
		/// Pulire le risorse in uso.
		/// </summary>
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

		#region Codice generato da Progettazione componenti
		/// <summary>
		/// Metodo necessario per il supporto della finestra di progettazione. Non modificare
		/// il contenuto del metodo con l'editor di codice.
		/// </summary>
		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent()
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
			this.lblSunday.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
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
			this.lblSaturday.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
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
			this.lblFriday.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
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
			this.lblThrusday.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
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
			this.lblWednesday.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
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
			this.lblTuesday.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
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
			this.lblMonday.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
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

		#endregion

		/// <summary>
		/// Numero dei giorni dei dati contenuti.
		/// Utile per presentare 1 o 7 righe.
		/// </summary>
		public int Days 
		{
			get
			{
				return mDays;
			}
			set
			{
				mDays = value;

				DayBands = new ArrayList();

				// Any other value keeps the seven-row layout, but DayBands is still replaced with
				// an empty list.
				if (mDays == 1) //adatta la visualizzazione
				{
					for (int i=1; i<7; i++) 
					{
						chkStatus[i].Visible = false;
					}

					this.Size = new Size (459, 92);
			
					lblMonday.Size = new Size(120, 17);
					lblMonday.Text = "Tutti i Giorni";
			
					lblDay.Size = new Size(120, 31);

					panBands.Size = new Size(328, 47);
					ScrollBar.Top = panBands.Top+panBands.Height+2;

					lblStatus.Visible = false;
					lblOnOff.Visible = false;
					panStatus.Visible = false;
					lblTuesday.Visible = false;
					lblThrusday.Visible = false;
					lblWednesday.Visible = false;
					lblFriday.Visible = false;
					lblSaturday.Visible = false;
					lblSunday.Visible = false;

					// Re-applies the band count so the widths are recomputed with the single-day
					// formula.
					this.VisibleBands = mVisibleBands;
				}
			}
		}

		/// <summary>
		/// i runs from 0 (Monday) to 6 (Sunday). Any other index throws IndexOutOfRangeException.
		/// </summary>
		public bool dayStatus(int i)
		{
			return chkStatus[i].Checked;
		}

		public void SetdayStatus(int i, bool Value)
		{
			chkStatus[i].Checked = Value;
		}

		#region --- Proprietà ---
		public ArrayList Bands 
		{
			get
			{
				return mBands;
			}
			set
			{
				// An empty list leaves the current bands untouched. An oversized list throws
				// before anything is cleared.
				if (value.Count == 0) 
				{
					return;
				}
				else if (value.Count > this.MaxBands)
				{
					throw new TooMuchBandsException();
				}

				Band newBand;
				Control c;

				//Remove bands otherwise possible exception is given
				foreach (object oc in panBands.Controls)
				{
					c = (Control)oc;
				}
				// Discards all existing editors and data, and resets the window to 1..1 with the
				// scrollbar disabled, before rebuilding.
				this.panBands.Controls.Clear();
				this.mBands.Clear();
				this.DayBands.Clear();
				mBandLocation = new Point(0,0);
				MinVisibleBand = 1;
				MaxVisibleBand = 1;
				ScrollBar.Minimum = 1;
				ScrollBar.Maximum = 1;
				ScrollBar.Enabled = false;
				ScrollBar.Value = MinVisibleBand;
				// AddBand creates a fresh editor for each band, and the band's stored start and
				// stop times are then loaded into it.
				for (int i=0; i<=value.Count-1; i++) 
				{
					newBand = (Band)value[i];
					this.AddBand(newBand);
					newBand.UI.SetStartTime(newBand.StartTime);
					newBand.UI.SetStopTime(newBand.StopTime);
					this.Refresh();
				}
				ScrollBar.Value = 1;
				this.ShowBands();
				// After scrolling back to the start, this recomputes the window from scrollbar
				// value 1, showing bands 1..mVisibleBands.
				this.ScrollBar_Scroll(null, null);
			}
		}

		#endregion

		/// <summary>
		/// Shows only the bands whose position is inside the window and packs them from x = 0 with
		/// a 2-pixel gap. For example, with MinVisibleBand 3 and 89-pixel editors, band 4 sits at x
		/// = 91.
		/// </summary>
		private void ShowBands()
		{
			int i = 1;
			foreach (Band b in mBands) 
			{
				if (i >= MinVisibleBand && i <= MaxVisibleBand) 
				{
					b.UI.Location = new Point((i-MinVisibleBand)*(b.UI.Width+2),0);
					b.UI.Visible = true;
				}
				else
				{
					b.UI.Visible = false;
				}
				i++;
			}
		}


		/// <summary>
		/// Appends the band and scrolls so that the new band is the last one shown. For example,
		/// adding a 5th band with 3 visible gives a window of 3..5 and a scrollbar range of 1..3 at
		/// value 3. Because LargeChange is 1, the scrollbar can actually reach its Maximum.
		/// </summary>
		public bool AddBand(Band newBand)
		{
			if (mBands.Count < MaxBands)
			{
				TimeBand newBandUI = new TimeBand();
				newBand.UI = newBandUI;
				newBandUI.Days = this.mDays;
				mBands.Insert(mBands.Count, newBand);
				newBandUI.Location = mBandLocation;
				newBandUI.Number = mBands.Count;
				
				MaxVisibleBand = mBands.Count;
				if (MaxVisibleBand > mVisibleBands) 
				{
					MinVisibleBand = MaxVisibleBand-mVisibleBands+1;				
				}
				else
				{
					MinVisibleBand = 1;
				}

				panBands.Controls.Add(newBandUI);
				
				if (MaxVisibleBand > mVisibleBands) 
				{
					ScrollBar.Minimum = 1;
					ScrollBar.Maximum = MinVisibleBand;
					ScrollBar.Enabled = true;
				}
				else
				{
					ScrollBar.Minimum = 1;
					ScrollBar.Maximum = 1;
					ScrollBar.Enabled = false;
				}
				ScrollBar.Value = MinVisibleBand;

				this.ShowBands();

				return true;
			}
			else
			{
				return false;
			}
		}

		/// <summary>
		/// Always removes the last band and keeps at least one. It returns false when one band or
		/// none is left, then snaps the window to the end of the list.
		/// </summary>
		public bool RemoveBand()
		{
			if (mBands.Count > 1)
			{
				Band oldBand = (Band)mBands[this.mBands.Count-1];
				mBands.RemoveAt(this.mBands.Count-1);
				panBands.Controls.Remove(oldBand.UI);

				
				if (this.mBands.Count > mVisibleBands) 
				{
					MaxVisibleBand = mBands.Count;
					MinVisibleBand = MaxVisibleBand-mVisibleBands+1;				
					ScrollBar.Minimum = 1;
					ScrollBar.Maximum = MinVisibleBand;
					ScrollBar.Enabled = true;
				}
				else
				{
					MaxVisibleBand = mBands.Count;
					MinVisibleBand = 1;				
					ScrollBar.Minimum = 1;
					ScrollBar.Maximum = 1;
					ScrollBar.Enabled = false;
				}
				ScrollBar.Value = MinVisibleBand;

				this.ShowBands();
				
				return true;
			}
			else
			{
				return false;
			}
		}

		public bool IsValid()
		{
			return false;
		}



		[Browsable(true)]
		public int VisibleBands
		{
			get
			{
				return mVisibleBands;
			}
			set
			{
				mVisibleBands = value;
				if (this.mDays != 1) 
				{
					// Each band column takes 91 pixels, minus one overall, so 3 bands give a width
					// of 272. The single-day layout adds 65 pixels here and another 100 to the
					// control's width.
					panBands.Width = (value)*(91)-1;
					this.Width = panBands.Width + lblMonday.Width + panStatus.Width + 2;
				}
				else
				{
					panBands.Width = (value)*(91)-1+65;
					this.Width = panBands.Width + lblMonday.Width + 2 + 100;
				}
			}
		}

		private void ScrollBar_Scroll(object sender, System.Windows.Forms.ScrollEventArgs e)
		{
			// A scrollbar value of v shows bands v through v + mVisibleBands - 1. For example,
			// value 2 with 3 visible shows bands 2..4.
			MaxVisibleBand = ScrollBar.Value+mVisibleBands-1;
			MinVisibleBand = ScrollBar.Value;
			this.ShowBands();
		}

		/// <summary>
		/// Keeps each checkbox caption matching its checked state.
		/// </summary>
		private void PressCheck(object sender, System.EventArgs e)
		{
			CheckBox chk = (CheckBox)sender; 
			if (chk.Checked)
			{
				chk.Text = "On";
			}	
			else
			{
				chk.Text = "Off";
			}
		}

		private void WeekProgram_Leave(object sender, System.EventArgs e)
		{
		}

		/// <summary>
		/// Valida le fasce
		/// </summary>
		/// <returns></returns>
        public bool ValidateData(bool checkoverlap)
		{
			Band eb, 
				sb;

			//Overlapping of the time bands is checked between the stop time
			//of the previous band and the start and stop time of the next band

			OnOffTime[] dslt = new OnOffTime[7], dslv = new OnOffTime[7], dsla = new OnOffTime[7];

			// Stops at the first band that fails validation and returns false. The bands checked
			// before it have already had their times written back and added to DayBands.
			this.DayBands.Clear();
            foreach (Band newband in mBands)
            {
                eb = newband;
                dslt = eb.UI.GetStartTime;
                dslv = eb.UI.GetStopTime;
                if (Band.IsValidData(dslt, dslv))
                {
                    eb.StartTime = dslt;
                    eb.StopTime = dslv;
                    this.DayBands.Add(eb);
                }
                else
                {
                    return false;
                }
            }

			if (checkoverlap)
			{
				// Compares each band with the one after it. A following band that IsNullBand
				// reports as empty is skipped. Otherwise the earlier band's stop time is checked
				// against the next band's start and stop times, all read again from the editors.
				for (int i=0; i<=this.DayBands.Count-1; i++)
				{
					eb = (Band)DayBands[i];
					if (i < this.mBands.Count-1)
					{
						sb = (Band)DayBands[i+1];
					}
					else
					{
						sb = null;
					}
					if (sb != null)
					{
						dslt = sb.UI.GetStartTime;
						dslv = sb.UI.GetStopTime;
						if (!Band.IsNullBand(dslt, dslv))
						{
							//NOT NULL BAND
							dslt = eb.UI.GetStopTime;
							dslv = sb.UI.GetStartTime; 
							dsla = sb.UI.GetStopTime;
							if (!Band.IsValidData(dslt, dslv, dsla))
							{
								return false;
							}
						}
					}
				}
			}
			return true;

		}

		#region Enabled / Readonly

		/// <summary>
		/// Hides Control.Enabled, so the control itself does not change state. The value is applied
		/// to the band and status panels, while the scrollbar is set to enabled whatever the value.
		/// </summary>
		public new bool Enabled
		{
			get
			{
				return mEnabled;
			}
			set
			{
				mEnabled = value;
				panBands.Enabled = value;
				panStatus.Enabled = value;
				ScrollBar.Enabled = true;
			}
		}

		/// <summary>
		/// Applied only to the editors that exist at the time it is set. AddBand does not pass this
		/// flag to editors created afterwards.
		/// </summary>
		public bool Readonly
		{
			get
			{
				return mReadonly;
			}
			set
			{
				mReadonly = value;
				panStatus.Enabled = !value;
				foreach (Band band in mBands) 
				{
					band.UI.@readonly = value;
				}
			}
		}

		#endregion
	}
}
