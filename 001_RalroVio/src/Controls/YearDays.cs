/*
 * A WinForms user control for editing 24 single day-month dates under a red header and five
 * start/stop date intervals under a second header. The constructor creates the NumericLinkText
 * boxes. InitializeComponent builds the fixed labels and the context menu. The Load handler then
 * places the boxes relative to those labels and links each box to its neighbours. Callers load
 * values with Fill from the public Dates, StartDates and StopDates arrays and read them back by
 * calling ValidateData, which checks every box before rebuilding those arrays; a day and month of
 * 0 together mark an empty slot.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using LorleLor;

namespace RalroVio.Controls
{
	public class YearDays:UserControl
	{
		/// <summary>
		/// Backing value for Readonly. It is stored only when the property is set and is not
		/// applied to the boxes by any other member.
		/// </summary>
		bool mReadOnly = false;
		/// <summary>
		/// The 24 single-date slots are laid out as three columns of SPECIALDAYSPERCOLUMN (8) rows
		/// each in TimeBand_Load.
		/// </summary>
		const int SPECIALDAYSNUMBER = 24;
		const int SPECIALDAYSPERCOLUMN = 8;
		#region Fields..
		private NumericLinkText[] txtDay;
		private NumericLinkText[] txtMonth;
		private Panel[] panDate;
		private NumericLinkText[] txtStartDay;
		private NumericLinkText[] txtStartMonth;
		private Panel[] panStartDate;
		private NumericLinkText[] txtStopDay;
		private NumericLinkText[] txtStopMonth;
		private Panel[] panStopDate;
		/// <summary>
		/// Created with 25 entries in the constructor, but ValidateData replaces it with a 24-entry
		/// array built from the boxes.
		/// </summary>
		public Date[] Dates; 
		public Date[] StartDates;
		private IContainer components;
		internal Label lblBand;		
		internal Label lblInterval4;
		internal Label lblInterval5;
		internal Label lblDate2;
		internal Label lblDate1;		
		internal Label lblDate3;
		internal ToolTip tlt;	
		internal ContextMenu mnu;
		internal MenuItem mnuRedDays;		
		private MenuItem menuItem1;
		private MenuItem menuItem3;
		internal MenuItem MenuItem2;
		internal MenuItem mnuReset;		
		internal Label Label3;
		internal Label lblInterval1;
		internal Label lblInterval2;		
		internal Label lblInterval3;
		public Date[] StopDates;
		#endregion

		public bool Readonly
		{
			get{ return mReadOnly;
			}
			// The loop reaches only the 24 single-date day and month boxes, so the constructor
			// must already have created them; the interval boxes keep their own state.
			set{mReadOnly = value;
				for (int i = 0;i<SPECIALDAYSNUMBER;i++)
				{
			          txtDay[i].ReadOnly = value;
			          txtMonth[i].ReadOnly = value;
				}
			}
		}
		/// <summary>
		/// Pushes the stored dates into the boxes, reading Dates[0..23] and five entries each of
		/// StartDates and StopDates. Any of those arrays with fewer entries throws
		/// IndexOutOfRangeException here.
		/// </summary>
		public void Fill()
		{
			for (int i = 0;i<SPECIALDAYSNUMBER;i++)
			{
				txtDay[i].Value = Dates[i].Day;
				txtMonth[i].Value = Dates[i].Month;
			}
			for (int i = 0;i < 5;i++)
			{
				txtStartDay[i].Value = StartDates[i].Day;
				txtStartMonth[i].Value = StartDates[i].Month;
				txtStopDay[i].Value = StopDates[i].Day;
				txtStopMonth[i].Value = StopDates[i].Month;
			}
		}
		/// <summary>
		/// The boxes are created here, before InitializeComponent, but they are positioned and
		/// added to panels only in TimeBand_Load, because their coordinates are taken from the
		/// designer labels.
		/// </summary>
		public YearDays()
		{
			//Array Creationor
			txtDay = new NumericLinkText[SPECIALDAYSNUMBER + 1];
			txtMonth = new NumericLinkText[SPECIALDAYSNUMBER + 1];
			panDate = new Panel[SPECIALDAYSNUMBER + 1];
			txtStartDay = new NumericLinkText[5];
			txtStartMonth = new NumericLinkText[5];
			panStartDate = new Panel[5];
			txtStopDay = new NumericLinkText[5];
			txtStopMonth = new NumericLinkText[5];
			panStopDate = new Panel[5];
			Dates = new Date[SPECIALDAYSNUMBER+1];
			StartDates = new Date[5];
			StopDates = new Date[5];
			// Controlsl array creation
			for (int i = 0;i<SPECIALDAYSNUMBER;i++)
			{
				txtDay[i] = new NumericLinkText();
				txtMonth[i] = new NumericLinkText();
				txtMonth[i].Digits = 2;
				txtDay[i].Digits = 2;
			}
			for (int i = 0;i< 5;i++)
			{
				txtStartDay[i] = new NumericLinkText();
				txtStartMonth[i] = new NumericLinkText();
				txtStopDay[i] = new NumericLinkText();
				txtStopMonth[i] = new NumericLinkText();
				txtStartDay[i].Digits = 2;
				txtStartMonth[i].Digits = 2;
				txtStopMonth[i].Digits = 2;
				txtStopDay[i].Digits = 2;
				
			}
			InitializeComponent();
			
		}
		/// <summary>
		/// Disposes the designer container, which owns the tooltip, and then lets the base class
		/// dispose the child controls.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if(disposing && components != null)
				components.Dispose();
			base.Dispose (disposing);
		}

		/// <summary>
		/// Builds the three date column headers, the red header labels and the five interval row
		/// labels, and a tooltip. It also builds a context menu with three actions split by "-"
		/// separator items and hooks the Load and Enter handlers.
		/// </summary>
		[System.Diagnostics.DebuggerStepThrough()]private void InitializeComponent()
		{
			components = new System.ComponentModel.Container();
			this.lblDate2 = new System.Windows.Forms.Label();
			this.lblDate1 = new System.Windows.Forms.Label();
			this.lblBand = new System.Windows.Forms.Label();
			this.lblDate3 = new System.Windows.Forms.Label();
			this.tlt = new System.Windows.Forms.ToolTip(components);
			this.Label3 = new System.Windows.Forms.Label();
			this.lblInterval1 = new System.Windows.Forms.Label();
			this.lblInterval2 = new System.Windows.Forms.Label();
			this.lblInterval3 = new System.Windows.Forms.Label();
			this.lblInterval4 = new System.Windows.Forms.Label();
			this.lblInterval5 = new System.Windows.Forms.Label();
			this.mnu = new System.Windows.Forms.ContextMenu();
			this.mnuRedDays = new System.Windows.Forms.MenuItem();
			this.MenuItem2 = new System.Windows.Forms.MenuItem();
			this.mnuReset = new System.Windows.Forms.MenuItem();
			this.menuItem1 = new System.Windows.Forms.MenuItem();
			this.menuItem3 = new System.Windows.Forms.MenuItem();
			this.SuspendLayout();
			// 
			// lblDate2
			// 
			this.lblDate2.BackColor = System.Drawing.Color.White;
			this.lblDate2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.lblDate2.ForeColor = System.Drawing.Color.Black;
			this.lblDate2.Location = new System.Drawing.Point(44, 24);
			this.lblDate2.Name = "lblDate2";
			this.lblDate2.Size = new System.Drawing.Size(45, 23);
			this.lblDate2.TabIndex = 18;
			this.lblDate2.Text = "gg-mm";
			this.lblDate2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// lblDate1
			// 
			this.lblDate1.BackColor = System.Drawing.Color.White;
			this.lblDate1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.lblDate1.ForeColor = System.Drawing.Color.Black;
			this.lblDate1.Location = new System.Drawing.Point(0, 24);
			this.lblDate1.Name = "lblDate1";
			this.lblDate1.Size = new System.Drawing.Size(45, 23);
			this.lblDate1.TabIndex = 16;
			this.lblDate1.Text = "gg-mm";
			this.lblDate1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// lblBand
			// 
			this.lblBand.BackColor = System.Drawing.Color.Red;
			this.lblBand.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.lblBand.ForeColor = System.Drawing.Color.White;
			this.lblBand.Location = new System.Drawing.Point(0, 0);
			this.lblBand.Name = "lblBand";
			this.lblBand.Size = new System.Drawing.Size(133, 26);
			this.lblBand.TabIndex = 14;
			this.lblBand.Text = "FESTIVITA\'";
			this.lblBand.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			this.tlt.SetToolTip(this.lblBand, "Programma delle festività. Inserire qui i giorni in cui si desidera che il progra" +
					"mma risulti disabilitato.");
			// 
			// lblDate3
			// 
			this.lblDate3.BackColor = System.Drawing.Color.White;
			this.lblDate3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.lblDate3.ForeColor = System.Drawing.Color.Black;
			this.lblDate3.Location = new System.Drawing.Point(88, 24);
			this.lblDate3.Name = "lblDate3";
			this.lblDate3.Size = new System.Drawing.Size(45, 23);
			this.lblDate3.TabIndex = 19;
			this.lblDate3.Text = "gg-mm";
			this.lblDate3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// Label3
			// 
			this.Label3.BackColor = System.Drawing.Color.Red;
			this.Label3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.Label3.ForeColor = System.Drawing.Color.White;
			this.Label3.Location = new System.Drawing.Point(135, 0);
			this.Label3.Name = "Label3";
			this.Label3.Size = new System.Drawing.Size(133, 25);
			this.Label3.TabIndex = 22;
			this.Label3.Text = "FERIE";
			this.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			this.tlt.SetToolTip(this.Label3, "Programma delle festività. Inserire qui i giorni in cui si desidera che il progra" +
					"mma risulti disabilitato.");
			// 
			// lblInterval1
			// 
			this.lblInterval1.BackColor = System.Drawing.Color.White;
			this.lblInterval1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.lblInterval1.ForeColor = System.Drawing.Color.Black;
			this.lblInterval1.Location = new System.Drawing.Point(135, 24);
			this.lblInterval1.Name = "lblInterval1";
			this.lblInterval1.Size = new System.Drawing.Size(45, 16);
			this.lblInterval1.TabIndex = 23;
			this.lblInterval1.Text = "Int. 1";
			this.lblInterval1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.tlt.SetToolTip(this.lblInterval1, "Programma delle festività. Inserire qui i giorni in cui si desidera che il progra" +
					"mma risulti disabilitato.");
			// 
			// lblInterval2
			// 
			this.lblInterval2.BackColor = System.Drawing.Color.White;
			this.lblInterval2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.lblInterval2.ForeColor = System.Drawing.Color.Black;
			this.lblInterval2.Location = new System.Drawing.Point(135, 39);
			this.lblInterval2.Name = "lblInterval2";
			this.lblInterval2.Size = new System.Drawing.Size(45, 17);
			this.lblInterval2.TabIndex = 24;
			this.lblInterval2.Text = "Int. 2";
			this.lblInterval2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.tlt.SetToolTip(this.lblInterval2, "Programma delle festività. Inserire qui i giorni in cui si desidera che il progra" +
					"mma risulti disabilitato.");
			// 
			// lblInterval3
			// 
			this.lblInterval3.BackColor = System.Drawing.Color.White;
			this.lblInterval3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.lblInterval3.ForeColor = System.Drawing.Color.Black;
			this.lblInterval3.Location = new System.Drawing.Point(135, 55);
			this.lblInterval3.Name = "lblInterval3";
			this.lblInterval3.Size = new System.Drawing.Size(45, 17);
			this.lblInterval3.TabIndex = 25;
			this.lblInterval3.Text = "Int. 3";
			this.lblInterval3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.tlt.SetToolTip(this.lblInterval3, "Programma delle festività. Inserire qui i giorni in cui si desidera che il progra" +
					"mma risulti disabilitato.");
			// 
			// lblInterval4
			// 
			this.lblInterval4.BackColor = System.Drawing.Color.White;
			this.lblInterval4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.lblInterval4.ForeColor = System.Drawing.Color.Black;
			this.lblInterval4.Location = new System.Drawing.Point(135, 71);
			this.lblInterval4.Name = "lblInterval4";
			this.lblInterval4.Size = new System.Drawing.Size(45, 17);
			this.lblInterval4.TabIndex = 26;
			this.lblInterval4.Text = "Int. 4";
			this.lblInterval4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.tlt.SetToolTip(this.lblInterval4, "Programma delle festività. Inserire qui i giorni in cui si desidera che il progra" +
					"mma risulti disabilitato.");
			// 
			// lblInterval5
			// 
			this.lblInterval5.BackColor = System.Drawing.Color.White;
			this.lblInterval5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.lblInterval5.ForeColor = System.Drawing.Color.Black;
			this.lblInterval5.Location = new System.Drawing.Point(135, 87);
			this.lblInterval5.Name = "lblInterval5";
			this.lblInterval5.Size = new System.Drawing.Size(45, 17);
			this.lblInterval5.TabIndex = 27;
			this.lblInterval5.Text = "Int. 5";
			this.lblInterval5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.tlt.SetToolTip(this.lblInterval5, "Programma delle festività. Inserire qui i giorni in cui si desidera che il progra" +
					"mma risulti disabilitato.");
			// 
			// mnu
			// 
			this.mnu.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																				this.mnuRedDays,
																				this.MenuItem2,
																				this.mnuReset,
																				this.menuItem1,
																				this.menuItem3});
			// 
			// mnuRedDays
			// 
			this.mnuRedDays.Index = 0;
			this.mnuRedDays.Text = "Imposta Festività di default";
			this.mnuRedDays.Click += new System.EventHandler(this.mnuRedDays_Click);
			// 
			// MenuItem2
			// 
			this.MenuItem2.Index = 1;
			this.MenuItem2.Text = "-";
			// 
			// mnuReset
			// 
			this.mnuReset.Index = 2;
			this.mnuReset.Text = "Azzera tutte le festività";
			this.mnuReset.Click += new System.EventHandler(this.mnuReset_Click);
			// 
			// menuItem1
			// 
			this.menuItem1.Index = 3;
			this.menuItem1.Text = "-";
			// 
			// menuItem3
			// 
			this.menuItem3.Index = 4;
			this.menuItem3.Text = "Azzera tutte le Ferie";
			this.menuItem3.Click += new System.EventHandler(this.menuItem3_Click);
			// 
			// YearDays
			// 
			this.Controls.Add(this.lblInterval5);
			this.Controls.Add(this.lblInterval4);
			this.Controls.Add(this.lblInterval3);
			this.Controls.Add(this.lblInterval2);
			this.Controls.Add(this.lblInterval1);
			this.Controls.Add(this.Label3);
			this.Controls.Add(this.lblDate3);
			this.Controls.Add(this.lblDate2);
			this.Controls.Add(this.lblDate1);
			this.Controls.Add(this.lblBand);
			this.Name = "YearDays";
			this.Size = new System.Drawing.Size(270, 175);
			this.Load += new System.EventHandler(this.TimeBand_Load);
			this.Enter += new System.EventHandler(this.TimeBand_Enter);
			this.ResumeLayout(false);

		}
		/// <summary>
		/// Places every date box and links the boxes to each other. It runs on Load so that the
		/// header labels already have their final positions.
		/// </summary>
		private void TimeBand_Load(object sender, System.EventArgs e)
		{
			int i;
			Label lbl;

			// Layout constants: l is the width of a number box, h the row height, w and q the
			// panel size, d the gap before the month box. Day box x = 13-9 = 4, dash x = 17, month
			// box x = 13+8+4 = 25, all inside a 45-pixel panel.
			int l = 13;
			int h = 17;
			int w = 45;
			int q = 17;
			int d = 8;
			int fx = 0;
			int fy;

			for (i = 0;i<SPECIALDAYSNUMBER;i++)
			{
				// The checks run from widest to narrowest bound so the last match wins: slots 0-7
				// go under lblDate1, 8-15 under lblDate2, 16-23 under lblDate3.
				if (i<SPECIALDAYSNUMBER) fx = lblDate3.Left;
				fy = lblDate3.Top + lblDate3.Height - 1;
				if (i<(SPECIALDAYSPERCOLUMN*2)) fx = lblDate2.Left;
				fy = lblDate2.Top + lblDate2.Height - 1;
				if (i<SPECIALDAYSPERCOLUMN) fx = lblDate1.Left;
				fy = lblDate1.Top + lblDate1.Height - 1;
				panDate[i] = new System.Windows.Forms.Panel();
				Panel p = panDate[i];
				int px = fx;
				// Rows step by h-1 so neighbouring panel borders overlap by one pixel. For
				// example, i=10 lands at y = 46 + 2*16 = 78.
				int py = fy + ((i%(SPECIALDAYSPERCOLUMN))*(h-1));
				p.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
				p.Size = new Size(w,q);
				p.Location = new Point(px,py);
				p.BackColor = System.Drawing.Color.White;
				this.Controls.Add(panDate[i]);
				NumericLinkText t1 = txtDay[i] ;
				// The holiday boxes and the stop-interval boxes get the shared context menu; the
				// start-interval boxes below are given none.
				t1.ContextMenu = this.mnu;
				t1.Location = new System.Drawing.Point(l-9,0);
				t1.Size = new System.Drawing.Size(l,h);
				t1.BorderStyle = System.Windows.Forms.BorderStyle.None;
				t1.Digits = 2;
				t1.BackColor = System.Drawing.Color.White;
				t1.MinValue = 0 ;
				// MinValue 0 allows the 0/0 pair that ValidateData treats as an empty slot.
				t1.MaxValue = 31;
				panDate[i].Controls.Add(txtDay[i]);
				lbl = new System.Windows.Forms.Label();
				lbl.AutoSize = true ;
				lbl.Location = new System.Drawing.Point(l+4,-1);
				lbl.BorderStyle = System.Windows.Forms.BorderStyle.None;
				lbl.BackColor = System.Drawing.Color.White;
				lbl.TextAlign = System.Drawing.ContentAlignment.TopLeft ;
				lbl.Text = "-";
				panDate[i].Controls.Add(lbl);
				NumericLinkText t2 = txtMonth[i];
				t2.ContextMenu =this.mnu;
				t2.Location = new System.Drawing.Point(l+d+4,0);
				t2.Size = new System.Drawing.Size(l,h);
				t2.BorderStyle = System.Windows.Forms.BorderStyle.None;
				t2.Digits = 2;
				t2.MinValue = 0 ;
				t2.MaxValue = 12;
				t2.BackColor = System.Drawing.Color.White;
				panDate[i].Controls.Add(txtMonth[i]);
			}
			// Right from a day goes to its month and down moves through the slots. The last slot
			// wraps down to slot 0, and its month wraps right to txtDay[0].
			for (i = 0;i<SPECIALDAYSNUMBER ;i++)
			{
				txtDay[i].RigthControl = txtMonth[i];
				if (i != 0) txtDay[i].LeftControl = txtMonth[i-1];
				if (i == 0) txtDay[i].LeftControl = txtMonth[SPECIALDAYSNUMBER];
				if (i != 0) txtDay[i].UpControl = txtDay[i-1];
				if (i == 0) txtDay[i].UpControl = txtDay[SPECIALDAYSNUMBER];
				if (i != SPECIALDAYSNUMBER - 1) txtDay[i].DownControl = txtDay[i+1];
				if (i == SPECIALDAYSNUMBER - 1) txtDay[i].DownControl = txtDay[0];	
				if (i != SPECIALDAYSNUMBER - 1) txtMonth[i].RigthControl = txtDay[i+1];
				if (i == SPECIALDAYSNUMBER - 1) txtMonth[i].RigthControl = txtDay[0];
				if (i != 0) txtMonth[i].UpControl = txtMonth[i-1];
				if (i == 0) txtMonth[i].UpControl = txtMonth[SPECIALDAYSNUMBER];
				if (i != SPECIALDAYSNUMBER - 1) txtMonth[i].DownControl = txtMonth[i+1];
				if (i == SPECIALDAYSNUMBER - 1) txtMonth[i].DownControl = txtMonth[0];
				txtMonth[i].LeftControl = txtDay[i];					
			}

			
			l = 13;
			h = 17;
			w =  45;
			q =  17;
			d = 8;
			// All interval rows start one pixel above lblInterval1, so with 16-pixel steps row 4
			// lands at y = 23 + 4*16 = 87, level with lblInterval5.
			fy = lblInterval1.Top - 1;
			for (i = 0;i<=4;i++)
			{
				// Reset each pass because the stop panel below advances fx: start panels sit at x
				// = 135+45-1 = 179 and stop panels at 179+45-1 = 223.
				fx = lblInterval1.Left + lblInterval1.Width - 1;
				panStartDate[i] = new System.Windows.Forms.Panel();
				Panel p = panStartDate[i];
				int px = fx;
				int py = fy  + (i*(h-1));
				p.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
				p.Size = new Size(w,q);
				p.Location = new Point(px,py) ;
				p.BackColor = System.Drawing.Color.White; 
				p.TabStop = false;
				this.Controls.Add(panStartDate[i]);
				NumericLinkText t1 = txtStartDay[i];
				t1.Location = new System.Drawing.Point(l - 9,1);
				t1.Size = new System.Drawing.Size(l,h);
				t1.BorderStyle = System.Windows.Forms.BorderStyle.None ;
				t1.Digits = 2;
				t1.BackColor = System.Drawing.Color.White; 
				t1.MinValue = 0 ;
				t1.MaxValue = 31;
				panStartDate[i].Controls.Add(txtStartDay[i]);
				lbl = new System.Windows.Forms.Label();
				lbl.AutoSize = true ;
				lbl.Location = new System.Drawing.Point(l+4,0);
				lbl.BorderStyle = System.Windows.Forms.BorderStyle.None;
				lbl.BackColor = System.Drawing.Color.White; 
				lbl.TextAlign = System.Drawing.ContentAlignment.TopLeft ;
				lbl.TabStop = false;
				lbl.Text = "-";
				panStartDate[i].Controls.Add(lbl);
				NumericLinkText t2 = txtStartMonth[i];
				t2.Location = new System.Drawing.Point(l+d+4,1);
				t2.Size = new System.Drawing.Size(l,h);
				t2.BorderStyle = System.Windows.Forms.BorderStyle.None ;
				t2.Digits = 2;
				t2.MinValue = 0 ;
				t2.MaxValue = 12;
				t2.BackColor = System.Drawing.Color.White; 
				panStartDate[i].Controls.Add(txtStartMonth[i]);
				
				//Controls for stop day
				fx = fx + lblInterval1.Width - 1;
				panStopDate[i] = new System.Windows.Forms.Panel();
				Panel p1 = panStopDate[i];
				px = fx;
				py = fy  + (i*(h-1)) ;
				p1.TabStop = false;
				p1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
				p1.Size = new Size(w,q);
				p1.Location = new Point(px,py)  ;
				p1.BackColor = System.Drawing.Color.White; 
				this.Controls.Add(panStopDate[i]);
				NumericLinkText t3 = txtStopDay[i];
				t3.ContextMenu = this.mnu;
				t3.Location = new System.Drawing.Point(l - 9,1);
				t3.Size = new System.Drawing.Size(l,h);
				t3.BorderStyle = System.Windows.Forms.BorderStyle.None ;
				t3.Digits = 2;
				t3.BackColor = System.Drawing.Color.White;
				t3.MinValue = 0 ;
				t3.MaxValue = 31;
				panStopDate[i].Controls.Add(txtStopDay[i]);
				lbl = new System.Windows.Forms.Label();
				lbl.AutoSize = true ;
				lbl.Location = new System.Drawing.Point(l+4,0);
				lbl.BorderStyle = System.Windows.Forms.BorderStyle.None;
				lbl.BackColor = System.Drawing.Color.White; 
				lbl.TextAlign = System.Drawing.ContentAlignment.TopLeft ;
				lbl.Text = "-";
				panStopDate[i].Controls.Add(lbl);
				NumericLinkText t4 = txtStopMonth[i];
				t4.ContextMenu = this.mnu;
				t4.Location = new System.Drawing.Point(l+d+4,1);
				t4.Size = new System.Drawing.Size(l,h);
				t4.BorderStyle = System.Windows.Forms.BorderStyle.None ;
				t4.Digits = 2;
				t4.MinValue = 0 ;
				t4.MaxValue = 12;
				t4.BackColor = System.Drawing.Color.White; 
				panStopDate[i].Controls.Add(txtStopMonth[i]);
				
			}
			// Only left and right links are set here, chaining start day, start month, stop day
			// and stop month within a row. No up or down links are given to the interval boxes.
			for (i = 0;i<=4 ;i++)
			{
				txtStartDay[i].RigthControl = txtStartMonth[i];
				txtStartMonth[i].RigthControl = txtStopDay[i];
				txtStopDay[i].RigthControl = txtStopMonth[i];
				txtStartMonth[i].LeftControl = txtStartDay[i];
				txtStopMonth[i].LeftControl = txtStopDay[i];
				txtStopDay[i].LeftControl = txtStartMonth[i];
				
			}
		}

		private void TimeBand_Enter(object sender, System.EventArgs e)
		{
		}
		/// <summary>
		/// Two phases: first every non-empty box pair must build a Date and every interval must
		/// pass its start/end ordering check, returning false at the first failure; then the public
		/// arrays are rewritten from the boxes.
		/// </summary>
		public bool ValidateData()
		{
			int days;
			int months;
			int Sday;
			int Smonth;
			int Eday;
			int Emonth;
			Date startDate = new Date(0,0);
			Date endDate = new Date(0,0);
			for (int i = 0;i<SPECIALDAYSNUMBER ;i++)
			{
				days = Convert.ToInt32(this.txtDay[i].Value);
				months = Convert.ToInt32(this.txtMonth[i].Value);
				// A slot is skipped only when both parts are 0. A pair like day 0 and month 3
				// still goes to the Date constructor, and any exception from it fails validation.
				if ((days != 0)||(months!=0))
				{
					// The Date is built only to see whether its constructor throws, and the value
					// is then discarded. Month is passed first, then day.
					try {Date d = new Date(months,days);}
				    catch 
				    {
				    	return false;
				    }
				}

			}
			for (int i = 0;i<=4 ;i++)
			{
				Sday = Convert.ToInt32(this.txtStartDay[i].Value);
				Smonth = Convert.ToInt32(this.txtStartMonth[i].Value);
				Eday = Convert.ToInt32(this.txtStopDay[i].Value);
				Emonth = Convert.ToInt32(this.txtStopMonth[i].Value);
				if ((Sday != 0)||(Smonth!=0))
				{
					try 
					{
						startDate = new Date(Smonth,Sday);
					}
				    catch 
				    {
				    	return false;
				    }
				}
				if ((Eday != 0)||(Emonth!=0))
				{
					try 
					{
						endDate = new Date(Emonth,Eday);	
					}
				    catch 
				    {
				    	return false;
				    }
				}
				// With no start date, ordering is not checked. Otherwise a positive
				// Date.Compare(start, end) rejects the interval, so a start of 10-08 with a stop
				// of 05-08 would give a positive result if Compare orders by month and then day.
				if (!startDate.IsZero())
				{
					if (Date.Compare(startDate,endDate) > 0) return false;
				}
			}
			// The stored arrays are rebuilt only after every check has passed, so a false return
			// leaves Dates, StartDates and StopDates as they were.
			Dates = new Date[SPECIALDAYSNUMBER ];
			for (int i = 0;i<SPECIALDAYSNUMBER ;i++)
			{
				// Empty slots are stored as Date(0,0), using the same month-then-day order as the
				// checks above.
				Dates[i] = new Date(Convert.ToInt32(this.txtMonth[i].Value),Convert.ToInt32(this.txtDay[i].Value));
			}
		    for (int i = 0;i<=4 ;i++)
			{
				StartDates[i] = new Date(Convert.ToInt32(this.txtStartMonth[i].Value),Convert.ToInt32(this.txtStartDay[i].Value));
				StopDates[i] = new Date(Convert.ToInt32(this.txtStopMonth[i].Value),Convert.ToInt32(this.txtStopDay[i].Value));
			}		
			return true;		
		}

		/// <summary>
		/// Clears only the 24 single-date boxes; the interval boxes and the stored Dates array are
		/// left unchanged until ValidateData runs.
		/// </summary>
		private void mnuReset_Click(object sender, System.EventArgs e)
		{
			for (int i = 0;i<SPECIALDAYSNUMBER ;i++)
			{
				txtDay[i].Value = 0;
				txtMonth[i].Value = 0;
			}
		}

		/// <summary>
		/// Fills slots 0 to 8 with fixed day-month pairs and clears slots 9 to 23. Values reach the
		/// stored arrays only after ValidateData.
		/// </summary>
		private void mnuRedDays_Click(object sender, System.EventArgs e)
		{
			txtDay[0].Value = 1;
			txtMonth[0].Value = 1;
            txtDay[1].Value = 6;
            txtMonth[1].Value = 1;
            txtDay[2].Value = 25;
            txtMonth[2].Value = 4;
            txtDay[3].Value = 1;
            txtMonth[3].Value = 5;
            txtDay[4].Value = 15;
            txtMonth[4].Value = 8;
            txtDay[5].Value = 1;
            txtMonth[5].Value = 11;
            txtDay[6].Value = 8;
            txtMonth[6].Value = 12;
            txtDay[7].Value = 25;
            txtMonth[7].Value = 12;
            txtDay[8].Value = 26;
            txtMonth[8].Value = 12;
		    for (int i = 9;i<SPECIALDAYSNUMBER ;i++)
			{
				txtDay[i].Value = 0;
				txtMonth[i].Value = 0;
			}
		}

		/// <summary>
		/// Clears the start and stop boxes of all five intervals, leaving the single-date boxes
		/// unchanged.
		/// </summary>
		private void menuItem3_Click(object sender, System.EventArgs e)
		{
      for (int i = 0;i<=4 ;i++)
			{
				txtStartDay[i].Value = 0;
				txtStartMonth[i].Value = 0;
				txtStopDay[i].Value = 0;
				txtStopMonth[i].Value = 0;
			}
		}

	}
}
