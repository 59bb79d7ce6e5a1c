/*
 * Edits a year calendar of fifteen single day-month dates and six start/stop intervals. The single
 * dates sit in three columns of five under lblDate1 to lblDate3, and the intervals sit in rows
 * beside lblInterval1 to lblInterval6. The constructor creates the NumericLinkText boxes before
 * InitializeComponent builds the fixed labels and context menu, and the Load handler then places
 * each box in a bordered panel and links the boxes through their Left/Right/Up/Down properties.
 * Fill copies the public Dates, StartDates and StopDates arrays into the boxes. ValidateData
 * checks the boxes and, only when every check passes, copies their values back into those arrays.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using LorleLor;

namespace RalroVio.Controls
{
	public class YearDaysWce : System.Windows.Forms.UserControl
	{
		internal System.Windows.Forms.Label lblBand;
		internal System.Windows.Forms.Label lblDate2;
		internal System.Windows.Forms.Label lblDate1;
		internal System.Windows.Forms.Label lblDate3;
		internal System.Windows.Forms.ToolTip tlt;
		internal System.Windows.Forms.ContextMenu mnu;
		internal System.Windows.Forms.MenuItem mnuRedDays;
		internal System.Windows.Forms.MenuItem MenuItem2;
		internal System.Windows.Forms.MenuItem mnuReset;
		internal System.Windows.Forms.Label Label3;
		internal System.Windows.Forms.Label lblInterval1;
		internal System.Windows.Forms.Label lblInterval2;
		internal System.Windows.Forms.Label lblInterval3;
		internal System.Windows.Forms.Label lblInterval4;
		internal System.Windows.Forms.Label lblInterval5;
		internal System.Windows.Forms.Label lblInterval6;
		private bool mReadOnly = false;
		/// <summary>
		/// Setting it toggles ReadOnly on the fifteen day and month boxes only, and the interval
		/// boxes keep their state; the boxes exist from the constructor on, so the setter works
		/// before Load has run.
		/// </summary>
		public bool Readonly
		{
			get { return mReadOnly; }
			set
			{
				mReadOnly = value;
				for (int i = 0; i < SPECIALDAYSNUMBER; i++)
				{
					txtDay[i].ReadOnly = value;
					txtMonth[i].ReadOnly = value;
				}
			}
		}

		/// <summary>
		/// Fifteen single dates shown five per column give three columns; the Load layout picks a
		/// column only for indexes below three times SPECIALDAYSPERCOLUMN.
		/// </summary>
		private const int SPECIALDAYSNUMBER = 15;
		private const int SPECIALDAYSPERCOLUMN = 5;
		/// <summary>
		/// Number of interval rows, one per lblInterval label.
		/// </summary>
		private const int HOLIDAYS = 6;
		/// <summary>
		/// Sized SPECIALDAYSNUMBER + 1, while the constructor creates boxes for indexes 0 to
		/// SPECIALDAYSNUMBER - 1.
		/// </summary>
		private NumericLinkText[] txtDay = new NumericLinkText[SPECIALDAYSNUMBER + 1];
		private NumericLinkText[] txtMonth = new NumericLinkText[SPECIALDAYSNUMBER + 1];
		private Panel[] panDate = new Panel[SPECIALDAYSNUMBER + 1];
		/// <summary>
		/// Reads Day and Month from Dates[0..14], StartDates[0..5] and StopDates[0..5]. Rows at or
		/// past TotalFestivities or TotalHolidays still get their values but are disabled, and rows
		/// below the counts are not re-enabled here, so a row disabled by an earlier call stays
		/// disabled. Example: TotalHolidays = 4 disables interval rows 4 and 5.
		/// </summary>
		public void Fill()
		{
			for (int i = 0; i < SPECIALDAYSNUMBER; i++)
			{
				txtDay[i].Value = Dates[i].Day;
				txtMonth[i].Value = Dates[i].Month;
				if (i >= TotalFestivities)
				{
					txtDay[i].Enabled = false;
					txtMonth[i].Enabled = false;
				}
			}
			for (int i = 0; i < HOLIDAYS; i++)
			{
				txtStartDay[i].Value = StartDates[i].Day;
				txtStartMonth[i].Value = StartDates[i].Month;
				txtStopDay[i].Value = StopDates[i].Day;
				txtStopMonth[i].Value = StopDates[i].Month;
				if (i >= TotalHolidays)
				{
					txtStartDay[i].Enabled = false;
					txtStartMonth[i].Enabled = false;
					txtStopDay[i].Enabled = false;
					txtStopMonth[i].Enabled = false;
				}
			}
		}
		private NumericLinkText[] txtStartDay = new NumericLinkText[HOLIDAYS];
		private NumericLinkText[] txtStartMonth = new NumericLinkText[HOLIDAYS];
		private Panel[] panStartDate = new Panel[HOLIDAYS];
		private NumericLinkText[] txtStopDay = new NumericLinkText[HOLIDAYS];
		private NumericLinkText[] txtStopMonth = new NumericLinkText[HOLIDAYS];
		private Panel[] panStopDate = new Panel[HOLIDAYS];
		/// <summary>
		/// Counts that Fill compares against row indexes; with these defaults Fill disables no row.
		/// </summary>
		public int TotalFestivities = SPECIALDAYSNUMBER;
		public int TotalHolidays = HOLIDAYS;
		/// <summary>
		/// Holds SPECIALDAYSNUMBER + 1 slots until ValidateData replaces it with a new array of
		/// SPECIALDAYSNUMBER entries, whereas StartDates and StopDates are overwritten in place.
		/// </summary>
		public Date[] Dates = new Date[SPECIALDAYSNUMBER + 1];
		public Date[] StartDates = new Date[HOLIDAYS];
		public Date[] StopDates = new Date[HOLIDAYS];

		/// <summary>
		/// The boxes must exist before InitializeComponent and before any Fill or Readonly call,
		/// because Load only sizes, places and links them. Digits = 2 gives every day and month box
		/// two digits.
		/// </summary>
		public YearDaysWce()
		{
			for (int i = 0; i < SPECIALDAYSNUMBER; i++)
			{
				txtDay[i] = new NumericLinkText();
				txtMonth[i] = new NumericLinkText();
				txtMonth[i].Digits = 2;
				txtDay[i].Digits = 2;
			}
			for (int i = 0; i < HOLIDAYS; i++)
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

		//This method overrides dispose, execute as last job.
		protected override void Dispose(bool disposing)
		{
			// components owns the ToolTip created in InitializeComponent, so disposing it releases
			// the tooltip.
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Component Designer generated code
		//Required by the Windows Form Designer
		private System.ComponentModel.IContainer components;

		//NOTE: The following procedure is required by the Windows Form Designer
		//It can be modified using the Windows Form Designer.  
		//Do not modify it using the code editor.
		[System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
		{
            this.components = new System.ComponentModel.Container();
            this.lblDate2 = new System.Windows.Forms.Label();
            this.lblDate1 = new System.Windows.Forms.Label();
            this.lblBand = new System.Windows.Forms.Label();
            this.lblDate3 = new System.Windows.Forms.Label();
            this.tlt = new System.Windows.Forms.ToolTip(this.components);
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
            this.lblInterval6 = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // lblDate2
            this.lblDate2.BackColor = System.Drawing.Color.White;
            this.lblDate2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lblDate2.ForeColor = System.Drawing.Color.Black;
            this.lblDate2.Location = new System.Drawing.Point(44, 24);
            this.lblDate2.Name = "lblDate2";
            this.lblDate2.Size = new System.Drawing.Size(45, 23);
            this.lblDate2.TabIndex = 18;
            this.lblDate2.Text = "gg-mm";
            this.lblDate2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // lblDate1
            this.lblDate1.BackColor = System.Drawing.Color.White;
            this.lblDate1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lblDate1.ForeColor = System.Drawing.Color.Black;
            this.lblDate1.Location = new System.Drawing.Point(0, 24);
            this.lblDate1.Name = "lblDate1";
            this.lblDate1.Size = new System.Drawing.Size(45, 23);
            this.lblDate1.TabIndex = 16;
            this.lblDate1.Text = "gg-mm";
            this.lblDate1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // lblBand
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
            // lblDate3
            this.lblDate3.BackColor = System.Drawing.Color.White;
            this.lblDate3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lblDate3.ForeColor = System.Drawing.Color.Black;
            this.lblDate3.Location = new System.Drawing.Point(88, 24);
            this.lblDate3.Name = "lblDate3";
            this.lblDate3.Size = new System.Drawing.Size(45, 23);
            this.lblDate3.TabIndex = 19;
            this.lblDate3.Text = "gg-mm";
            this.lblDate3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // Label3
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
            // lblInterval1
            this.lblInterval1.BackColor = System.Drawing.Color.White;
            this.lblInterval1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lblInterval1.ForeColor = System.Drawing.Color.Black;
            this.lblInterval1.Location = new System.Drawing.Point(135, 24);
            this.lblInterval1.Name = "lblInterval1";
            this.lblInterval1.Size = new System.Drawing.Size(45, 18);
            this.lblInterval1.TabIndex = 23;
            this.lblInterval1.Text = "Int. 1";
            this.lblInterval1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.tlt.SetToolTip(this.lblInterval1, "Programma delle festività. Inserire qui i giorni in cui si desidera che il progra" +
        "mma risulti disabilitato.");
            // lblInterval2
            this.lblInterval2.BackColor = System.Drawing.Color.White;
            this.lblInterval2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lblInterval2.ForeColor = System.Drawing.Color.Black;
            this.lblInterval2.Location = new System.Drawing.Point(135, 41);
            this.lblInterval2.Name = "lblInterval2";
            this.lblInterval2.Size = new System.Drawing.Size(45, 18);
            this.lblInterval2.TabIndex = 24;
            this.lblInterval2.Text = "Int. 2";
            this.lblInterval2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.tlt.SetToolTip(this.lblInterval2, "Programma delle festività. Inserire qui i giorni in cui si desidera che il progra" +
        "mma risulti disabilitato.");
            // lblInterval3
            this.lblInterval3.BackColor = System.Drawing.Color.White;
            this.lblInterval3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lblInterval3.ForeColor = System.Drawing.Color.Black;
            this.lblInterval3.Location = new System.Drawing.Point(135, 58);
            this.lblInterval3.Name = "lblInterval3";
            this.lblInterval3.Size = new System.Drawing.Size(45, 18);
            this.lblInterval3.TabIndex = 25;
            this.lblInterval3.Text = "Int. 3";
            this.lblInterval3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.tlt.SetToolTip(this.lblInterval3, "Programma delle festività. Inserire qui i giorni in cui si desidera che il progra" +
        "mma risulti disabilitato.");
            // lblInterval4
            this.lblInterval4.BackColor = System.Drawing.Color.White;
            this.lblInterval4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lblInterval4.ForeColor = System.Drawing.Color.Black;
            this.lblInterval4.Location = new System.Drawing.Point(135, 75);
            this.lblInterval4.Name = "lblInterval4";
            this.lblInterval4.Size = new System.Drawing.Size(45, 18);
            this.lblInterval4.TabIndex = 26;
            this.lblInterval4.Text = "Int. 4";
            this.lblInterval4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.tlt.SetToolTip(this.lblInterval4, "Programma delle festività. Inserire qui i giorni in cui si desidera che il progra" +
        "mma risulti disabilitato.");
            // lblInterval5
            this.lblInterval5.BackColor = System.Drawing.Color.White;
            this.lblInterval5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lblInterval5.ForeColor = System.Drawing.Color.Black;
            this.lblInterval5.Location = new System.Drawing.Point(135, 92);
            this.lblInterval5.Name = "lblInterval5";
            this.lblInterval5.Size = new System.Drawing.Size(45, 18);
            this.lblInterval5.TabIndex = 27;
            this.lblInterval5.Text = "Int. 5";
            this.lblInterval5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.tlt.SetToolTip(this.lblInterval5, "Programma delle festività. Inserire qui i giorni in cui si desidera che il progra" +
        "mma risulti disabilitato.");
            // mnu
            this.mnu.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
            this.mnuRedDays,
            this.MenuItem2,
            this.mnuReset});
            // mnuRedDays
            this.mnuRedDays.Index = 0;
            this.mnuRedDays.Text = "Imposta Festività di default";
            this.mnuRedDays.Click += new System.EventHandler(this.mnuRedDays_Click);
            // MenuItem2
            this.MenuItem2.Index = 1;
            this.MenuItem2.Text = "-";
            // mnuReset
            this.mnuReset.Index = 2;
            this.mnuReset.Text = "Azzera tutte le festività";
            this.mnuReset.Click += new System.EventHandler(this.mnuReset_Click);
            // lblInterval6
            this.lblInterval6.BackColor = System.Drawing.Color.White;
            this.lblInterval6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lblInterval6.ForeColor = System.Drawing.Color.Black;
            this.lblInterval6.Location = new System.Drawing.Point(135, 109);
            this.lblInterval6.Name = "lblInterval6";
            this.lblInterval6.Size = new System.Drawing.Size(45, 18);
            this.lblInterval6.TabIndex = 29;
            this.lblInterval6.Text = "Int. 6";
            this.lblInterval6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.tlt.SetToolTip(this.lblInterval6, "Programma delle festività. Inserire qui i giorni in cui si desidera che il progra" +
        "mma risulti disabilitato.");
            // YearDaysSA
            this.Controls.Add(this.lblInterval6);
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
            this.Name = "YearDaysSA";
            this.Size = new System.Drawing.Size(270, 159);
            this.Load += new System.EventHandler(this.TimeBand_Load);
            this.Enter += new System.EventHandler(this.TimeBand_Enter);
            this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Builds the panels at runtime from the designer labels' positions, so moving lblDate1 to
		/// lblDate3 or lblInterval1 in the designer moves the boxes with them.
		/// </summary>
		private void TimeBand_Load(object sender, System.EventArgs e)
		{
			int i;
			Label lbl = null;
			int tLeft, tTop, X, Y;
			int myWidth = 13, subHeight = 17, dWidth = 45, dHeight = 17, dVinc = 8;
			int pLeft = 0, pTop = 0;
			subHeight = 17;
			dWidth = 45;
			dHeight = 17;
			dVinc = 8;
			for (i = 0; i < SPECIALDAYSNUMBER; i++)
			{
				// The three tests run from widest to narrowest, so the last one that matches wins.
				// For example, i = 7 fails i < 5 and takes lblDate2's column (Left 44) with pTop =
				// 24 + 23 - 1 = 46.
				if (i < SPECIALDAYSPERCOLUMN * 3)
				{
					pLeft = lblDate3.Left;
					pTop = lblDate3.Top + lblDate3.Height - 1;
				}
				if (i < SPECIALDAYSPERCOLUMN * 2)
				{
					pLeft = lblDate2.Left;
					pTop = lblDate2.Top + lblDate2.Height - 1;
				}
				if (i < SPECIALDAYSPERCOLUMN)
				{
					pLeft = lblDate1.Left;
					pTop = lblDate1.Top + lblDate1.Height - 1;
				}
				panDate[i] = new Panel();

				X = pLeft;
				// Rows step by subHeight - 1 = 16, so neighbouring panel borders overlap by one
				// pixel; for i = 7, Y = 46 + (7 % 5) * 16 = 78.
				Y = pTop + i % SPECIALDAYSPERCOLUMN * (subHeight - 1);
				panDate[i].BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
				panDate[i].Size = new System.Drawing.Size(dWidth, dHeight);
				panDate[i].Location = new System.Drawing.Point(X, Y);
				panDate[i].BackColor = Color.White;
				Controls.Add(panDate[i]);
                // Single-date boxes carry the context menu, so right-clicking one offers the
                // default and reset commands.
                this.txtDay[i].ContextMenu = this.mnu;
                this.txtDay[i].Location = new System.Drawing.Point(4, 0);
                this.txtDay[i].Size = new System.Drawing.Size(myWidth, subHeight);
                this.txtDay[i].BorderStyle = System.Windows.Forms.BorderStyle.None;
                this.txtDay[i].Digits = 2;
                this.txtDay[i].BackColor = Color.White;
                this.txtDay[i].MinValue = 0;
                this.txtDay[i].MaxValue = 31;
                panDate[i].Controls.Add(txtDay[i]);
                // Dash label between day and month; the day box spans x 4 to 17 and the month box
                // starts at 4 + 13 + 8 = 25.
                lbl = new System.Windows.Forms.Label();
                lbl.AutoSize = true;
                lbl.Location = new System.Drawing.Point(4 + myWidth, -1);
                lbl.BorderStyle = System.Windows.Forms.BorderStyle.None;
                lbl.BackColor = Color.White;
                lbl.TextAlign = System.Drawing.ContentAlignment.TopLeft;
                lbl.Text = "-";
                panDate[i].Controls.Add(lbl);
                this.txtMonth[i].ContextMenu = this.mnu;
                this.txtMonth[i].Location = new System.Drawing.Point(4 + myWidth + dVinc, 0);
                this.txtMonth[i].Size = new System.Drawing.Size(myWidth, subHeight);
                this.txtMonth[i].BorderStyle = System.Windows.Forms.BorderStyle.None;
                this.txtMonth[i].Digits = 2;
                this.txtMonth[i].MinValue = 0;
                this.txtMonth[i].MaxValue = 12;
                this.txtMonth[i].BackColor = Color.White;
                panDate[i].Controls.Add(txtMonth[i]);
            }
            // Right moves from day to month and then on to the next row's day, and Down moves to
            // the same field of the next index. Because indexes run down one column and then into
            // the next, Down from row 4 lands on row 5 at the top of the second column. The last
            // row's Right and Down return to row 0.
            for (i = 0; i < SPECIALDAYSNUMBER; i++)
            {
                txtDay[i].RigthControl = txtMonth[i];
                if (i != 0)
                    txtDay[i].LeftControl = txtMonth[i - 1];
                if (i == 0)
                    txtDay[i].LeftControl = txtMonth[SPECIALDAYSNUMBER];
                if (i != 0)
                    txtDay[i].UpControl = txtDay[i - 1];
                if (i == 0)
                    txtDay[i].UpControl = txtDay[SPECIALDAYSNUMBER];
                if (i != SPECIALDAYSNUMBER - 1)
                    txtDay[i].DownControl = txtDay[i + 1];
                if (i == SPECIALDAYSNUMBER - 1)
                    txtDay[i].DownControl = txtDay[0];
                if (i != SPECIALDAYSNUMBER - 1)
                    txtMonth[i].RigthControl = txtDay[i + 1];
                if (i == SPECIALDAYSNUMBER - 1)
                    txtMonth[i].RigthControl = txtDay[0];
                if (i != 0)
                    txtMonth[i].UpControl = txtMonth[i - 1];
                if (i == 0)
                    txtMonth[i].UpControl = txtMonth[SPECIALDAYSNUMBER];
                if (i != SPECIALDAYSNUMBER - 1)
                    txtMonth[i].DownControl = txtMonth[i + 1];
                if (i == SPECIALDAYSNUMBER - 1)
                    txtMonth[i].DownControl = txtMonth[0];
                txtMonth[i].LeftControl = txtDay[i];
            }
            // Interval boxes are 18 pixels high and stepped by 17, matching the 17-pixel spacing
            // of the interval labels (tops 24, 41, 58 and so on).
            myWidth = 13;
            subHeight = dHeight = 18;
            dWidth = 45;
            dVinc = 8;
            pTop = lblInterval1.Top;
            for (i = 0; i <= HOLIDAYS - 1; i++)
            {
                // The start panel begins one pixel inside the label's right edge, at 135 + 45 - 1
                // = 179, and the stop panel is shifted a further 44 pixels to 223, which ends near
                // the control's width of 270.
                pLeft = lblInterval1.Left + lblInterval1.Width - 1;
                panStartDate[i] = new Panel();
                X = pLeft;
                Y = pTop + i * (subHeight - 1);
                panStartDate[i].BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
                panStartDate[i].Size = new System.Drawing.Size(dWidth, dHeight);
                panStartDate[i].Location = new System.Drawing.Point(X, Y);
                panStartDate[i].BackColor = Color.White;
                panStartDate[i].TabStop = false;
                Controls.Add(panStartDate[i]);
                this.txtStartDay[i].Location = new System.Drawing.Point(4, 1);
                this.txtStartDay[i].Size = new System.Drawing.Size(myWidth, subHeight);
                this.txtStartDay[i].BorderStyle = System.Windows.Forms.BorderStyle.None;
                this.txtStartDay[i].Digits = 2;
                this.txtStartDay[i].BackColor = Color.White;
                this.txtStartDay[i].MinValue = 0;
                this.txtStartDay[i].MaxValue = 31;
                panStartDate[i].Controls.Add(txtStartDay[i]);
                lbl = new System.Windows.Forms.Label();
                lbl.AutoSize = true;
                lbl.Location = new System.Drawing.Point(4 + myWidth, 0);
                lbl.BorderStyle = System.Windows.Forms.BorderStyle.None;
                lbl.BackColor = Color.White;
                lbl.TextAlign = System.Drawing.ContentAlignment.TopLeft;
                lbl.TabStop = false;
                lbl.Text = "-";
                panStartDate[i].Controls.Add(lbl);
                this.txtStartMonth[i].Location = new System.Drawing.Point(4 + myWidth + dVinc, 1);
                this.txtStartMonth[i].Size = new System.Drawing.Size(myWidth, subHeight);
                this.txtStartMonth[i].BorderStyle = System.Windows.Forms.BorderStyle.None;
                this.txtStartMonth[i].Digits = 2;
                this.txtStartMonth[i].MinValue = 0;
                this.txtStartMonth[i].MaxValue = 12;
                this.txtStartMonth[i].BackColor = Color.White;
                panStartDate[i].Controls.Add(txtStartMonth[i]);
                pLeft = pLeft + lblInterval1.Width - 1;
                panStopDate[i] = new Panel();
                X = pLeft;
                Y = pTop + i * (subHeight - 1);
                panStopDate[i].TabStop = false;
                panStopDate[i].BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
                panStopDate[i].Size = new System.Drawing.Size(dWidth, dHeight);
                panStopDate[i].Location = new System.Drawing.Point(X, Y);
                panStopDate[i].BackColor = Color.White;
                Controls.Add(panStopDate[i]);
                this.txtStopDay[i].ContextMenu = this.mnu;
                this.txtStopDay[i].Location = new System.Drawing.Point(4, 1);
                this.txtStopDay[i].Size = new System.Drawing.Size(myWidth, subHeight);
                this.txtStopDay[i].BorderStyle = System.Windows.Forms.BorderStyle.None;
                this.txtStopDay[i].Digits = 2;
                this.txtStopDay[i].BackColor = Color.White;
                this.txtStopDay[i].MinValue = 0;
                this.txtStopDay[i].MaxValue = 31;
                panStopDate[i].Controls.Add(txtStopDay[i]);
                lbl = new System.Windows.Forms.Label();
                lbl.AutoSize = true;
                lbl.Location = new System.Drawing.Point(4 + myWidth, 0);
                lbl.BorderStyle = System.Windows.Forms.BorderStyle.None;
                lbl.BackColor = Color.White;
                lbl.TextAlign = System.Drawing.ContentAlignment.TopLeft;
                lbl.Text = "-";
                panStopDate[i].Controls.Add(lbl);
                this.txtStopMonth[i].ContextMenu = this.mnu;
                this.txtStopMonth[i].Location = new System.Drawing.Point(4 + myWidth + dVinc, 1);
                this.txtStopMonth[i].Size = new System.Drawing.Size(myWidth, subHeight);
                this.txtStopMonth[i].BorderStyle = System.Windows.Forms.BorderStyle.None;
                this.txtStopMonth[i].Digits = 2;
                this.txtStopMonth[i].MinValue = 0;
                this.txtStopMonth[i].MaxValue = 12;
                this.txtStopMonth[i].BackColor = Color.White;
                panStopDate[i].Controls.Add(txtStopMonth[i]);
            }
            // Intervals get only Left/Right links. Right runs start day, start month, stop day,
            // stop month within one row, and no Up or Down links are set.
            for (i = 0; i <= HOLIDAYS - 1; i++)
            {
                txtStartDay[i].RigthControl = txtStartMonth[i];
                txtStartMonth[i].RigthControl = txtStopDay[i];
                txtStopDay[i].RigthControl = txtStopMonth[i];
                txtStartMonth[i].LeftControl = txtStartDay[i];
                txtStopMonth[i].LeftControl = txtStopDay[i];
                txtStopDay[i].LeftControl = txtStartMonth[i];
            }
		}
		/// <summary>
		/// Wired to Enter in InitializeComponent; the body is empty.
		/// </summary>
		private void TimeBand_Enter(object sender, System.EventArgs e)
		{
		}

		/// <summary>
		/// Returns false at the first bad entry without touching the public arrays. An entry is
		/// valid when new Date(month, day) does not throw. A day and month both 0 mark an empty
		/// slot, which is skipped.
		/// </summary>
		public bool ValidateData()
		{
			int i, sd, ed, sm, em, sy, ey;
			Date sDate;
			Date eDate;
			// Both start as Date(0, 0) and are reassigned only for non-empty interval fields.
			sDate = new Date(0, 0);
			eDate = new Date(0, 0);

			for (i = 0; i <= SPECIALDAYSNUMBER - 1; i++)
			{
				ed = System.Convert.ToInt32(txtDay[i].Value);
				em = System.Convert.ToInt32(txtMonth[i].Value);
				if (ed != 0 || em != 0)
				{
					try
					{
						// The constructor takes month first, then day; the object is built only to
						// see whether it throws.
						new Date(em, ed);
					}
					catch
					{
						return false;
					}
				}
			}

			for (i = 0; i <= HOLIDAYS - 1; i++)
			{
				sd = System.Convert.ToInt32(txtStartDay[i].Value);
				sm = System.Convert.ToInt32(txtStartMonth[i].Value);
				if (sd != 0 || sm != 0)
				{
					try
					{
						sDate = new Date(sm, sd);
					}
					catch
					{
						return false;
					}
				}

				ed = System.Convert.ToInt32(txtStopDay[i].Value);
				em = System.Convert.ToInt32(txtStopMonth[i].Value);
				if (ed != 0 || em != 0)
				{
					try
					{
						eDate = new Date(em, ed);
					}
					catch
					{
						return false;
					}
				}
				// An interval whose start is not zero is rejected when Date.Compare ranks its
				// start above its end.
				if (!sDate.IsZero() && Date.Compare(sDate, eDate) > 0)
				{
					return false;
				}
			}
			// Reached only after every slot has passed, so empty slots are stored as Date(0, 0).
			Dates = new Date[SPECIALDAYSNUMBER];
			for (i = 0; i <= SPECIALDAYSNUMBER - 1; i++)
			{
				Dates[i] = new Date(System.Convert.ToInt32(txtMonth[i].Value), System.Convert.ToInt32(txtDay[i].Value));
			}

			for (i = 0; i <= HOLIDAYS - 1; i++)
			{
				StartDates[i] = new Date(System.Convert.ToInt32(txtStartMonth[i].Value), System.Convert.ToInt32(txtStartDay[i].Value));
				StopDates[i] = new Date(System.Convert.ToInt32(txtStopMonth[i].Value), System.Convert.ToInt32(txtStopDay[i].Value));
			}
			return true;
		}
		/// <summary>
		/// Zeroes only the fifteen single-date boxes; interval boxes are left as they are.
		/// </summary>
		private void mnuReset_Click(object sender, System.EventArgs e)
		{
			for (int i = 0; i <= SPECIALDAYSNUMBER - 1; i++)
			{
				this.txtDay[i].Value = 0;
				this.txtMonth[i].Value = 0;
			}
		}

		/// <summary>
		/// Writes nine fixed day-month pairs into rows 0 to 8 (row 2, for example, gets day 25 and
		/// month 4) and zeroes rows 9 to 14. Interval boxes are untouched, and nothing is validated
		/// until ValidateData runs.
		/// </summary>
		private void mnuRedDays_Click(object sender, System.EventArgs e)
		{
			txtDay[0].Value = 1; txtMonth[0].Value = 1;
			txtDay[1].Value = 6; txtMonth[1].Value = 1;
			txtDay[2].Value = 25; txtMonth[2].Value = 4;
			txtDay[3].Value = 1; txtMonth[3].Value = 5;
			txtDay[4].Value = 15; txtMonth[4].Value = 8;
			txtDay[5].Value = 1; txtMonth[5].Value = 11;
			txtDay[6].Value = 8; txtMonth[6].Value = 12;
			txtDay[7].Value = 25; txtMonth[7].Value = 12;
			txtDay[8].Value = 26; txtMonth[8].Value = 12;
			for (int i = 9; i <= SPECIALDAYSNUMBER - 1; i++)
			{
				this.txtDay[i].Value = 0;
				this.txtMonth[i].Value = 0;
			}
		}
	}
}
