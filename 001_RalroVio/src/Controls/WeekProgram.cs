/*
 * A WinForms control for editing a list of time bands: each Band gets a TimeBand control laid out
 * side by side in panBands, a horizontal scrollbar pages through them, and seven checkboxes hold a
 * per-day on/off flag. AddBand, RemoveBand and the Bands setter all recompute a 1-based inclusive
 * window MinVisibleBand..MaxVisibleBand, set the scrollbar to match, and call ShowBands to place
 * or hide each band's UI. Days must be set first, because its setter creates DayBands, which the
 * Bands setter and ValidateData then clear. ValidateData reads the edited times back from each UI
 * into its Band and fills DayBands.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace RalroVio.Controls
{
	public class WeekProgram : System.Windows.Forms.UserControl
	{
#region Membri Dichiarati

		/// <summary>
		/// Cap on band count: AddBand returns false at this size and the Bands setter throws when
		/// given more.
		/// </summary>
		public int MaxBands = 20;
		/// <summary>
		/// Null until Days is set; after validation it holds the bands that passed, in display
		/// order.
		/// </summary>
		public System.Collections.ArrayList DayBands;
		private int mDays;
		private bool mReadonly = false;
		private System.Collections.ArrayList mBands = new System.Collections.ArrayList();
		private CheckBox[] chkStatus;
		/// <summary>
		/// 1-based inclusive range of band positions currently shown; ShowBands hides every band
		/// outside it.
		/// </summary>
		private int MinVisibleBand = 0;
		private int MaxVisibleBand = 0;
		/// <summary>
		/// How many bands fit in panBands at once; it drives both the window size and the control
		/// width.
		/// </summary>
		private int mVisibleBands;
		private Point mBandLocation = new Point(0,0);
		private exButton btnRemove;
		private exButton btnAdd;
		private bool mEnabled;
		#endregion

#region Membri non cfg

		private System.ComponentModel.IContainer components;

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
		#endregion

#region Inizializzazione
		public WeekProgram()
		{
			InitializeComponent();
			
			// One checkbox per day, stacked one label height minus one apart so the borders
			// overlap; with a height of 17, i = 2 gives y = 2 * 16 - 1 = 31.
			chkStatus = new CheckBox[7]; 
			for (int i = 0; i < 7; i++)
			{
				chkStatus[i] = new CheckBox(); 
				CheckBox d = chkStatus[i];
				d.Appearance = System.Windows.Forms.Appearance.Normal;
				d.Checked = false;
				d.Text = "Off";
				d.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
				d.BackColor = System.Drawing.SystemColors.Control;
				d.Size = new System.Drawing.Size(panStatus.Width - 2, lblMonday.Height);
				d.Location = new System.Drawing.Point(2, ((i * (lblMonday.Height - 1)) - 1)); 
				panStatus.Controls.Add(chkStatus[i]);
				
				chkStatus[i].CheckedChanged += new EventHandler(PressCheck);
			}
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

		#region Codice generato da Progettazione componenti

		/// <summary>
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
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
			this.btnAdd = new RalroVio.Controls.exButton();
			this.btnRemove = new RalroVio.Controls.exButton();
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
			this.ScrollBar.Location = new System.Drawing.Point(189, 150);
			this.ScrollBar.Name = "ScrollBar";
			this.ScrollBar.Size = new System.Drawing.Size(262, 20);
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
			// btnAdd
			// 
			this.btnAdd.BackColor = System.Drawing.SystemColors.Window;
			this.btnAdd.ButtonBorderColor = System.Drawing.Color.DarkBlue;
			this.btnAdd.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
			this.btnAdd.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
			this.btnAdd.Caption = "Aggiungi Fascia";
			this.btnAdd.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnAdd.DialogResult = System.Windows.Forms.DialogResult.None;
			this.btnAdd.ForeColor = System.Drawing.Color.White;
			this.btnAdd.Image = null;
			this.btnAdd.Location = new System.Drawing.Point(2, 150);
			this.btnAdd.Name = "btnAdd";
			this.btnAdd.Radius = 0;
			this.btnAdd.Size = new System.Drawing.Size(94, 20);
			this.btnAdd.TabIndex = 0;
			this.btnAdd.TrasparentColor = System.Drawing.Color.Purple;
			this.btnAdd.Click += new System.EventHandler(this.btnAddBand_Click);
			// 
			// btnRemove
			// 
			this.btnRemove.BackColor = System.Drawing.SystemColors.Window;
			this.btnRemove.ButtonBorderColor = System.Drawing.Color.DarkBlue;
			this.btnRemove.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
			this.btnRemove.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
			this.btnRemove.Caption = "Elimina Fascia";
			this.btnRemove.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnRemove.DialogResult = System.Windows.Forms.DialogResult.None;
			this.btnRemove.ForeColor = System.Drawing.Color.White;
			this.btnRemove.Image = null;
			this.btnRemove.Location = new System.Drawing.Point(95, 150);
			this.btnRemove.Name = "btnRemove";
			this.btnRemove.Radius = 0;
			this.btnRemove.Size = new System.Drawing.Size(94, 20);
			this.btnRemove.TabIndex = 14;
			this.btnRemove.TrasparentColor = System.Drawing.Color.Purple;
			this.btnRemove.Click += new System.EventHandler(this.btnRemoveBand_Click);
			// 
			// WeekProgram
			// 
			this.Controls.Add(this.ScrollBar);
			this.Controls.Add(this.btnRemove);
			this.Controls.Add(this.btnAdd);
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
			this.Name = "WeekProgram";
			this.Size = new System.Drawing.Size(455, 170);
			this.Leave += new System.EventHandler(this.WeekProgram_Leave);
			this.ResumeLayout(false);

		}
		#endregion

#endregion

#region Proprietà
		public int Days
		{
			get
			{
				return mDays;
			}
			set
			{
				this.mDays = value;
				// Each assignment replaces DayBands, dropping any list built by an earlier
				// ValidateData.
				this.DayBands = new System.Collections.ArrayList();
				
				//se mDays == 1 (modalità giornaliero) vengono nascosti i chrk box
				//celle di stato e on/off viene ridotta la dimensione dei label e
				//del panel pan bandes.
				if (mDays == 1)
				{
					// Daily mode keeps only the first row; the six other checkboxes and day labels
					// are hidden and the control shrinks.
					for (int i = 1; i < 7; i++)
					{
						chkStatus[i].Visible = false;
					}
					this.Size = new System.Drawing.Size(459, 92);
					lblMonday.Size = new System.Drawing.Size(120, 17);
					lblMonday.Text = "Tutti i Giorni";
					lblDay.Size = new System.Drawing.Size(120, 31);
					panBands.Size = new System.Drawing.Size(328, 47);
					this.ScrollBar.Top = panBands.Top + panBands.Height + 2;
					this.btnAdd.Top = ScrollBar.Top;
					this.btnRemove.Top = ScrollBar.Top;
					this.lblStatus.Visible = false;
					this.lblOnOff.Visible = false;
					this.panStatus.Visible = false;
					this.lblTuesday.Visible = false;
					this.lblThrusday.Visible = false;
					this.lblWednesday.Visible = false;
					this.lblFriday.Visible = false;
					this.lblSaturday.Visible = false;
					this.lblSunday.Visible = false;

					//modifica le dimensioni del controllo
					//imposta la visibilità delle fasce
					this.VisibleBands = this.mVisibleBands;
				}
			}
		}

		/// <summary>
		/// i is a day index from 0 to 6; any other value throws IndexOutOfRangeException.
		/// </summary>
		public bool dayStatus(int i)
		{
			return chkStatus[i].Checked;
		}

		public void SetdayStatus(int i, bool Value)
		{
			chkStatus[i].Checked = Value;
		}

		public System.Collections.ArrayList Bands
		{
			get
			{
				return mBands;
			}
			set
			{
				// An empty list is ignored and the current bands stay as they are.
				if (value.Count == 0)
				{
					return;
				}
				// The size check runs before anything is cleared, so an oversized list leaves the
				// control unchanged.
				if (value.Count > MaxBands)
				{
					throw new TooMuchBandsException();
				}
				Band TmpBand;
				int i;
				panBands.Controls.Clear();
				mBands.Clear();
				DayBands.Clear();
				mBandLocation = new Point(0, 0);
				MinVisibleBand = 1;
				MaxVisibleBand = 1;
				
				ScrollBar.Minimum = 1;
				ScrollBar.Maximum = 1;
				ScrollBar.Enabled = false;
				ScrollBar.Value = MinVisibleBand;
				for (i = 0; i <= value.Count - 1; i++)
				{
					TmpBand = (Band) value[i];
					// AddBand gives the band a new TimeBand, so the stored start and stop times
					// have to be pushed into that fresh UI.
					AddBand(TmpBand);
					TmpBand.UI.SetStartTime(TmpBand.StartTime);
					TmpBand.UI.SetStopTime(TmpBand.StopTime);
					this.Refresh();
				}
				// Jumps back to the first page; ScrollBar_Scroll then sets the window to
				// 1..mVisibleBands.
				ScrollBar.Value = 1;
				ShowBands();
				ScrollBar_Scroll(null, null);
			}
		}

		private void ShowBands()
		{
			int i = 1;
			foreach (Band b in mBands)
			{
				if (i >= MinVisibleBand && i <= MaxVisibleBand)
				{
					// Positions are relative to the first visible band; with MinVisibleBand 3 and
					// a width of 70, band 4 lands at x = 1 * 72 = 72.
					b.UI.Location = new System.Drawing.Point((i - MinVisibleBand) * (b.UI.Width + 2), 0);
					b.UI.Visible = true;
					
				}
				else
				{
					b.UI.Visible = false;
				}
				i++;
			}
		}

		public bool AddBand(Band newBand)
		{
			if (mBands.Count < MaxBands)
			{
				TimeBand timebandTmp = new TimeBand();
				newBand.UI = timebandTmp;
				timebandTmp.Days = mDays;
				// Inserting at Count appends, so Number matches the band's 1-based position.
				mBands.Insert(mBands.Count, newBand);

				timebandTmp.Location = mBandLocation;
				timebandTmp.Number = mBands.Count;
				MaxVisibleBand = mBands.Count;
				// The new band becomes the last visible one; with 3 visible and 5 bands, the
				// window is 3..5.
				if (MaxVisibleBand > mVisibleBands)
				{
					MinVisibleBand = MaxVisibleBand - mVisibleBands + 1;
				}
				else
				{
					MinVisibleBand = 1;
				}
				panBands.Controls.Add(timebandTmp);
				if (MaxVisibleBand > mVisibleBands)
				{
					ScrollBar.Minimum = 1;
					// The scroll value is the first visible band number, so Maximum is the first
					// band of the last page; with LargeChange 1 the thumb can reach that value.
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
				ShowBands();
				return true;
			}
			else
			{
				return false;
			}
		}

		public bool RemoveBand()
		{
			// At least one band is always kept; the last band is the one removed.
			if (mBands.Count > 1)
			{
				Band Tmp = (Band) mBands[(mBands.Count - 1)];
				mBands.RemoveAt(mBands.Count - 1);
				panBands.Controls.Remove(Tmp.UI);
				// The same window rule as AddBand: the view jumps to the page that ends at the
				// last band.
				if (mBands.Count > mVisibleBands)
				{
					MaxVisibleBand = mBands.Count;
					MinVisibleBand = MaxVisibleBand - mVisibleBands + 1;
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
				ShowBands();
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
				this.mVisibleBands = value;
				if (mDays != 1)
				{
					// Each band slot takes 91 pixels less one trailing pixel; 3 bands give 272.
					panBands.Width = value * (70 + 20 + 1) - 1;
					this.Width = panBands.Width + lblMonday.Width + panStatus.Width + 2;
				}
				else
				{
					// In daily mode the panel gets 65 extra pixels, and the control width adds 100
					// in place of the status column.
					panBands.Width = value * (70 + 20 + 1) - 1 + 65;
					this.Width = panBands.Width + lblMonday.Width + 2 + 100;
				}
			}
		}

		private void ScrollBar_Scroll(System.Object sender, System.Windows.Forms.ScrollEventArgs e)
		{
			// The window starts at the scroll value; Value 2 with 3 visible shows bands 2..4. The
			// arguments are unused, so null is accepted.
			this.MaxVisibleBand = (this.ScrollBar.Value + this.mVisibleBands - 1);
			this.MinVisibleBand = this.ScrollBar.Value;
			ShowBands();
		}

		private void PressCheck(object sender, EventArgs e)
		{
			CheckBox c = (CheckBox)sender;
			if (c.Checked)
			{
				c.Text = "On";
			}
			else
			{
				c.Text = "Off";
			}
		}

		private void btnAddBand_Click(System.Object sender, System.EventArgs e)
		{
			Band NewBand = new Band();
			AddBand(NewBand);
		}

		private void btnRemoveBand_Click(System.Object sender, System.EventArgs e)
		{
			this.RemoveBand();
		}

		private void WeekProgram_Leave(object sender, System.EventArgs e)
		{
		}

		/// <summary>
		/// The first pass stops at the first invalid band, leaving DayBands holding only the bands
		/// checked before it. The second pass checks each band's stop time against the next band's
		/// start and stop times, and skips pairs where the next band is null.
		/// </summary>
		public bool ValidateData()
		{
			int i, j;
			Band CurrentBand, NextBand;
			OnOffTime[] Start = new OnOffTime[7];
			OnOffTime[] Stop = new OnOffTime[7];
			OnOffTime[] NullTime = new OnOffTime[7];
			this.DayBands.Clear();

			//carica in lista le bande con dati validi
			foreach (Band b in mBands)
			{
				CurrentBand = b;
				Start = CurrentBand.UI.GetStartTime;
				Stop = CurrentBand.UI.GetStopTime;
				if (Band.IsValidData(Start, Stop))
				{
					CurrentBand.StartTime = Start;
					CurrentBand.StopTime = Stop;
					DayBands.Add(CurrentBand);
				}
				else
				{
					return false;
				}
			}

			//controlla se le bande inserite hanno valori coerenti gli uni in seguiti agli altri
			for (i = 0; i <= DayBands.Count - 1; i++)
			{
				CurrentBand = (Band)DayBands[i];
				// DayBands holds every band once the first pass completes, so mBands.Count matches
				// its length here.
				if (i < mBands.Count - 1)
				{
					NextBand = (Band)DayBands[i + 1];
				}
				else
				{
					NextBand = null;
				}
				if (NextBand != null)
				{
					Start = NextBand.UI.GetStartTime;
					Stop = NextBand.UI.GetStopTime;
					if (!Band.IsNullBand(Start, Stop))
					{
						Start = CurrentBand.UI.GetStopTime;
						Stop = NextBand.UI.GetStartTime;
						NullTime = NextBand.UI.GetStopTime;
						if (!Band.IsValidData(Start, Stop, NullTime))
						{
							return false;
						}
					}
				}
			}
			return true;
		}

		public bool Enabled
		{
			get
			{
				return mEnabled;
			}
			set
			{
				// Bands and day checkboxes follow the value; the add and remove buttons are not
				// changed here.
				mEnabled = value;
				panBands.Enabled = value;
				panStatus.Enabled = value;
				ScrollBar.Enabled = true;
			}
		}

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
				btnAdd.Enabled = !value;
				btnRemove.Enabled = !value;
				// Only bands that exist at this moment are switched; bands added later keep their
				// own setting.
				foreach (Band b in mBands)
				{
					b.UI.@readonly = value;
				}
			}
		}
#endregion
	}
}
