/*
 * Edits a yearly calendar of up to fifteen single day-month dates and six start-stop day-month
 * intervals as a WinForms user control built from NumericLinkText boxes. The constructor creates
 * every box and the data arrays, so a caller can set Dates, StartDates, StopDates and the two
 * totals and call Fill before the control is shown. The Load handler later places the boxes in
 * bordered panels and links them to one another. ValidateData reads the boxes back, rejecting any
 * pair the Date constructor refuses or any interval whose start is later than its stop, and only
 * then rewrites the public arrays. The context menu fills a default set of festivity dates or
 * clears them.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using LorleLor;

namespace RalroVio.Controls
{
	public class YearDaysSA : UserControl
	{
		private bool mReadOnly;
        /// <summary>
        /// Fifteen single dates, laid out as three columns of SPECIALDAYSPERCOLUMN = 5 rows each.
        /// </summary>
        const int SPECIALDAYSNUMBER = 15;
        const int SPECIALDAYSPERCOLUMN=5;
        /// <summary>
        /// Number of start-stop intervals. The holiday loops in TimeBand_Load and ValidateData
        /// hard-code 5 as their last index, so they match this value only while it is 6.
        /// </summary>
        const int HOLIDAYS = 6;

		#region "COntrol Array Definition"
		
		/// <summary>
		/// These three festivity arrays get SPECIALDAYSNUMBER + 1 slots, but only indices 0 to 14
		/// are ever filled or read.
		/// </summary>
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
        /// Fill disables the boxes at any index at or above these counts. The constructor sets them
        /// to the full counts, so nothing is disabled unless the caller lowers them before calling
        /// Fill.
        /// </summary>
        public int TotalFestivities;
        public int TotalHolidays;

        /// <summary>
        /// Exchange arrays: the caller sets them before Fill and reads them back after ValidateData
        /// returns true.
        /// </summary>
        public Date[] Dates;
        public Date[] StartDates;
        internal Label lblInterval4;
        internal Label lblInterval5;
        internal Label lblInterval6;
        public Date[] StopDates;

		/// <summary>
		/// Applies only to the fifteen festivity day-month pairs; the interval boxes are not
		/// touched.
		/// </summary>
		public bool Readonly {
			get {
				return mReadOnly;
			}
			set {
				mReadOnly = value;
				for (int i = 0; i < SPECIALDAYSNUMBER; i++) {
					txtDay[i].ReadOnly = value;
					txtMonth[i].ReadOnly = value;
				}
			}
		}
		
		#endregion

		/// <summary>
		/// Copies the public arrays into the boxes. It expects Dates to have 15 entries and
		/// StartDates and StopDates 6 each. Boxes past the totals are disabled here, and this
		/// method does not enable any box.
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
		
        /// <summary>
        /// Builds every box and array before InitializeComponent, so Fill and Readonly work on the
        /// boxes even before the Load handler has placed them.
        /// </summary>
        public YearDaysSA()
        {
            int i;
            mReadOnly = false;

            txtDay = new NumericLinkText[SPECIALDAYSNUMBER + 1];
            txtMonth = new NumericLinkText[SPECIALDAYSNUMBER + 1];
            panDate = new Panel[SPECIALDAYSNUMBER + 1];

            txtStartDay = new NumericLinkText[HOLIDAYS];
            txtStartMonth = new NumericLinkText[HOLIDAYS];
            panStartDate = new Panel[HOLIDAYS];

            txtStopDay = new NumericLinkText[HOLIDAYS];
            txtStopMonth = new NumericLinkText[HOLIDAYS];
            panStopDate = new Panel[HOLIDAYS];


            Dates = new Date[SPECIALDAYSNUMBER+1];
            StartDates = new Date[HOLIDAYS];
            StopDates = new Date[HOLIDAYS];
            
            TotalFestivities = SPECIALDAYSNUMBER;
            TotalHolidays = HOLIDAYS;

            for (i = 0; i < SPECIALDAYSNUMBER; i++)
            {
                txtDay[i] = new NumericLinkText();
                txtMonth[i] = new NumericLinkText();
                txtMonth[i].Digits=2;
                txtDay[i].Digits=2;
            }

            for (i = 0; i < HOLIDAYS; i++)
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


        #region "COMPONENTS SECTION"
		
		#region " Dispose "
		/// <summary>
		/// Disposes the designer container that owns the tooltip; the runtime panels are child
		/// controls and go through base.Dispose.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null) {
				components.Dispose();
			}
			base.Dispose(disposing);
		}
		#endregion

		#region " Component "
		private IContainer components;
		internal Label lblBand;
		internal Label lblDate2;
		internal Label lblDate1;
		internal Label lblDate3;
        internal ToolTip tlt;
		internal ContextMenu mnu;
        internal MenuItem mnuRedDays;
        internal MenuItem MenuItem2;
        internal MenuItem mnuReset;
        internal Label Label3;
        internal Label lblInterval1;
        internal Label lblInterval2;
        internal Label lblInterval3;

		/// <summary>
		/// Builds the two red headers, the three column labels lblDate1 to lblDate3 at x 0, 44 and
		/// 88, and the six interval labels spaced 17 pixels apart from y 24. It also wires both
		/// menu items and the Load and Enter handlers.
		/// </summary>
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
            this.lblInterval1.Size = new System.Drawing.Size(45, 18);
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
            this.lblInterval2.Location = new System.Drawing.Point(135, 41);
            this.lblInterval2.Name = "lblInterval2";
            this.lblInterval2.Size = new System.Drawing.Size(45, 18);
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
            this.lblInterval3.Location = new System.Drawing.Point(135, 58);
            this.lblInterval3.Name = "lblInterval3";
            this.lblInterval3.Size = new System.Drawing.Size(45, 18);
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
            this.lblInterval4.Location = new System.Drawing.Point(135, 75);
            this.lblInterval4.Name = "lblInterval4";
            this.lblInterval4.Size = new System.Drawing.Size(45, 18);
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
            this.lblInterval5.Location = new System.Drawing.Point(135, 92);
            this.lblInterval5.Name = "lblInterval5";
            this.lblInterval5.Size = new System.Drawing.Size(45, 18);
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
            this.mnuReset});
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
            // lblInterval6
            // 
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
            // 
            // YearDaysSA
            // 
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
		#endregion

		/// <summary>
		/// Runs on Load. It creates one bordered panel per date, each holding a day box, a "-"
		/// label and a month box, then sets each box's Left, Right, Up and Down links.
		/// </summary>
		private void TimeBand_Load(object sender, EventArgs e)
		{
			int i;
			int ii;

            System.Windows.Forms.Label lbl;
			int x1, y;
			int zHeigth = 13, yHeigth = 17, xWidth = 45, yGrid = 17, xGrid = 8;
			int xPosition=0;

			//'************************************************************
			//'***************** FESTIVITA' ***********************************
			//'************************************************************
			for (i = 0; i < SPECIALDAYSNUMBER; i++)
			{
				// The three tests run widest range first, so the narrowest matching one wins:
				// index 0 to 4 takes lblDate1's column, 5 to 9 lblDate2's and 10 to 14 lblDate3's.
				// y is reassigned after each test and ends as lblDate1's bottom minus one; all
				// three labels share top 24 and height 23, so y is 46.
				if (i < SPECIALDAYSNUMBER)
				{
					xPosition = lblDate3.Left;
				}
				y = lblDate3.Top + lblDate3.Height - 1;
				if (i < 2 * SPECIALDAYSPERCOLUMN)
				{
					xPosition = lblDate2.Left;
				}
				y = lblDate2.Top + lblDate2.Height - 1;
				if (i < SPECIALDAYSPERCOLUMN)
				{
                    xPosition = lblDate1.Left;
				}
                y = lblDate1.Top + lblDate1.Height - 1;
				panDate[i] = new Panel();
				Panel pnl = panDate[i];
				x1 = xPosition;
				// Worked example: i = 7 gives column x 44 and y 46 + (7 % 5) * 16 = 78. Panels are
				// 17 high but stepped by 16, so neighbouring borders overlap by one pixel.
				ii = y + ((i % SPECIALDAYSPERCOLUMN) * (yHeigth - 1));
			    pnl.BorderStyle= BorderStyle.FixedSingle;
				pnl.Size = new Size(xWidth, yGrid);
				pnl.Location = new Point(x1, ii);
				pnl.BackColor= Color.White;
				this.Controls.Add(panDate[i]);

				NumericLinkText tNum = txtDay[i];
				tNum.ContextMenu = mnu;
				tNum.Location = new Point(4, 0);
				tNum.Size = new Size(zHeigth,yHeigth);
				tNum.BorderStyle= BorderStyle.None;
				tNum.Digits = 2;
				tNum.BackColor= Color.White;
				// A lower bound of 0 permits the all-zero pair that ValidateData and
				// mnuReset_Click treat as an empty slot.
				tNum.MinValue = 0;
				tNum.MaxValue = 31;
				panDate[i].Controls.Add(txtDay[i]);

                lbl = new Label();
                lbl.AutoSize = true;
                lbl.Location = new Point(4 + zHeigth, -1);
                lbl.BorderStyle = BorderStyle.None;
				lbl.BackColor= Color.White;
                lbl.TextAlign = ContentAlignment.TopLeft;
                lbl.Text = "-";
                panDate[i].Controls.Add(lbl);

				NumericLinkText tNum2 = txtMonth[i];
				tNum2.ContextMenu= mnu;
				tNum2.Location = new Point(4 + zHeigth + xGrid, 0);
				tNum2.Size = new Size(zHeigth, yHeigth);
				tNum2.BorderStyle= BorderStyle.None;
				tNum2.Digits = 2;
				tNum2.MinValue = 0;
				tNum2.MaxValue = 12;
				tNum2.BackColor= Color.White;
				panDate[i].Controls.Add(txtMonth[i]);
			}
			// The links form rings. Right goes from day to month and on to the next day, Left goes
			// the opposite way, and Up and Down step through the same column of boxes. Index 0
			// wraps to index 14 and back, so no link is left unset.
			for (i = 0; i < SPECIALDAYSNUMBER; i++) {
				txtDay[i].RigthControl = txtMonth[i];
				if (i != 0) {
					txtDay[i].LeftControl = txtMonth[i - 1];
				}
				if (i == 0) {
					txtDay[i].LeftControl = txtMonth[SPECIALDAYSNUMBER - 1];
				}
				if (i != 0) {
					txtDay[i].UpControl = txtDay[i - 1];
				}
				if (i == 0) {
					txtDay[i].UpControl = txtDay[SPECIALDAYSNUMBER - 1];
				}
				if (i != SPECIALDAYSNUMBER - 1) {
					txtDay[i].DownControl = txtDay[i + 1];
				}
				if (i == SPECIALDAYSNUMBER - 1) {
					txtDay[i].DownControl = txtDay[0];
				}
				if (i != SPECIALDAYSNUMBER - 1) {
					txtMonth[i].RigthControl = txtDay[i + 1];
				}
				if (i == SPECIALDAYSNUMBER - 1) {
					txtMonth[i].RigthControl = txtDay[0];
				}
				if (i != 0) {
					txtMonth[i].UpControl = txtMonth[i - 1];
				}
				if (i == 0) {
					txtMonth[i].UpControl = txtMonth[SPECIALDAYSNUMBER - 1];
				}
				if (i != SPECIALDAYSNUMBER - 1) {
					txtMonth[i].DownControl = txtMonth[i + 1];
				}
				if (i == SPECIALDAYSNUMBER - 1) {
					txtMonth[i].DownControl = txtMonth[0];
				}
				txtMonth[i].LeftControl = txtDay[i];
			}


            // Switches to a grid 18 pixels high stepped by 17, matching the spacing of the Int.
            // labels.
            zHeigth = 13; // POSIZIONE CIFRE IN OGNI CELLA
            yHeigth = 18; // ALTEZZA GRIGLIA
            xWidth = 45;  // LARGHEZZA GRIGLIA
            yGrid = 18;
            xGrid = 8;

            y = lblInterval1.Top;
			//'************************************************************
			//'***************** FERIE ***********************************
            for (i = 0; i <= 5; i++)
            {
                // Start panels sit at 135 + 45 - 1 = 179 and stop panels at 179 + 44 = 223. Row i
                // = 2 lands at y 24 + 2 * 17 = 58, the top of lblInterval3.
                xPosition = lblInterval1.Left + lblInterval1.Width - 1;
                panStartDate[i] = new Panel();
                Panel pnl = panStartDate[i];
                x1 = xPosition;
                ii = y + (i * (yHeigth - 1));
                pnl.BorderStyle = BorderStyle.FixedSingle;
                pnl.Size = new Size(xWidth, yGrid);
                pnl.Location = new Point(x1, ii);
                pnl.BackColor = Color.White;
                pnl.TabStop = false;
                this.Controls.Add(panStartDate[i]);

                NumericLinkText tNum = txtStartDay[i];
                tNum.Location = new Point(4, 1);
                tNum.Size = new Size(zHeigth, yHeigth);
                tNum.BorderStyle = BorderStyle.None;
                tNum.Digits = 2;
                tNum.BackColor = Color.White;
                tNum.MinValue = 0;
                tNum.MaxValue = 31;
                panStartDate[i].Controls.Add(txtStartDay[i]);

                lbl = new Label();
                lbl.AutoSize = true;
                lbl.Location = new Point(4 + zHeigth, 0);
                lbl.BorderStyle = BorderStyle.None;
                lbl.BackColor = Color.White;
                lbl.TextAlign = ContentAlignment.TopLeft;
                lbl.TabStop = false;
                lbl.Text = "-";
                panStartDate[i].Controls.Add(lbl);

                NumericLinkText tNum2 = txtStartMonth[i];
                tNum2.Location = new Point(4 + zHeigth + xGrid, 1);
                tNum2.Size = new Size(zHeigth, yHeigth);
                tNum2.BorderStyle = BorderStyle.None;
                tNum2.Digits = 2;
                tNum2.MinValue = 0;
                tNum2.MaxValue = 12;
                tNum2.BackColor = Color.White;
                panStartDate[i].Controls.Add(txtStartMonth[i]);


                xPosition = xPosition + lblInterval1.Width-1;
                panStopDate[i] = new Panel();
                Panel pnl1 = panStopDate[i];
                x1 = xPosition;
                ii = y + (i * (yHeigth - 1));
                pnl1.TabStop = false;
                pnl1.BorderStyle = BorderStyle.FixedSingle;
                pnl1.Size = new Size(xWidth, yGrid);
                pnl1.Location = new Point(x1, ii);
                pnl1.BackColor = Color.White;
                this.Controls.Add(panStopDate[i]);

                NumericLinkText tNum11 = txtStopDay[i];
                tNum11.ContextMenu = mnu;
                tNum11.Location = new Point(4, 1);
                tNum11.Size = new Size(zHeigth, yHeigth);
                tNum11.BorderStyle = BorderStyle.None;
                tNum11.Digits = 2;
                tNum11.BackColor = Color.White;
                tNum11.MinValue = 0;
                tNum11.MaxValue = 31;
                panStopDate[i].Controls.Add(txtStopDay[i]);

                lbl = new Label();
                lbl.AutoSize = true;
                lbl.Location = new Point(4 + zHeigth, 0);
                lbl.BorderStyle = BorderStyle.None;
                lbl.BackColor = Color.White;
                lbl.TextAlign = ContentAlignment.TopLeft;
                lbl.Text = "-";
                panStopDate[i].Controls.Add(lbl);

                NumericLinkText tNum21 = txtStopMonth[i];
                tNum21.ContextMenu = mnu;
                tNum21.Location = new Point(4 + zHeigth + xGrid, 1);
                tNum21.Size = new Size(zHeigth, yHeigth);
                tNum21.BorderStyle = BorderStyle.None;
                tNum21.Digits = 2;
                tNum21.MinValue = 0;
                tNum21.MaxValue = 12;
                tNum21.BackColor = Color.White;
                panStopDate[i].Controls.Add(txtStopMonth[i]);
            }
            // Interval links stay within a row, from start day to start month to stop day to stop
            // month and back; no Up or Down links are set.
            for (i = 0; i <= 5; i++)
            {
                txtStartDay[i].RigthControl = txtStartMonth[i];
                txtStartMonth[i].RigthControl = txtStopDay[i];
                txtStopDay[i].RigthControl = txtStopMonth[i];
                txtStartMonth[i].LeftControl = txtStartDay[i];
                txtStopMonth[i].LeftControl = txtStopDay[i];
                txtStopDay[i].LeftControl = txtStartMonth[i];
            }
		}

		private void TimeBand_Enter(object sender, EventArgs e) {}
		/// <summary>
		/// Returns false at the first rejected entry and true once all fifteen dates and six
		/// intervals pass.
		/// </summary>
		public bool ValidateData()
		{
			int i, a, b, j, k, jj;
			Date MinDate = new Date(0, 0);
			Date MaxDate = new Date(0, 0);

			// Dates, StartDates and StopDates are written only after every check passes, so a
			// false return leaves them as they were.
			for (i = 0; i < SPECIALDAYSNUMBER; i++) {
				b = Convert.ToInt32(txtDay[i].Value);
				j = Convert.ToInt32(txtMonth[i].Value);
				// A pair with both values zero counts as empty and is skipped. For any other pair
				// the only rejection is an exception from the Date constructor, so Date decides
				// which day-month combinations are invalid.
				if (b != 0 || j != 0) {
					try {
						new Date(j, b);
					} catch {
						return false;
					}
				}
			}
			for (i = 0; i <= 5; i++)
			{
				a = Convert.ToInt32(txtStartDay[i].Value);
				k = Convert.ToInt32(txtStartMonth[i].Value);
                if (a != 0 || k != 0)
                {
					try {
						MinDate = new Date(k, a);
					} catch {
						return false;
					}
				}

                b = Convert.ToInt32(txtStopDay[i].Value);
                jj = Convert.ToInt32(txtStopMonth[i].Value);
                if (b != 0 || jj != 0)
                {
					try {
						MaxDate = new Date(jj, b);
					} catch {
						return false;
					}
				}

                // Rejects an interval whose start compares later than its stop, unless
                // MinDate.IsZero() holds.
                if (!MinDate.IsZero() && Date.Compare(MinDate,MaxDate) > 0)
				{
					return false;
				}

			}
			// Replaced with a fresh 15-slot array, whereas StartDates and StopDates are
			// overwritten in place. Empty pairs are stored as Date(0, 0), the same value MinDate
			// starts from.
			Dates = new Date[SPECIALDAYSNUMBER];
			for (i = 0; i < SPECIALDAYSNUMBER; i++) {
				Dates[i] = new Date(Convert.ToInt32(txtMonth[i].Value), Convert.ToInt32(txtDay[i].Value));
			}
			for (i = 0; i <= 5; i++)
			{
				StartDates[i] = new Date(Convert.ToInt32(txtStartMonth[i].Value), Convert.ToInt32(txtStartDay[i].Value));
				StopDates[i] = new Date(Convert.ToInt32(txtStopMonth[i].Value), Convert.ToInt32(txtStopDay[i].Value));
			}
			return true;
		}

		#region "Events"
		/// <summary>
		/// Zeros only the fifteen festivity pairs and leaves the intervals as they are. The change
		/// reaches Dates only after a later successful ValidateData.
		/// </summary>
		private void mnuReset_Click(object sender, EventArgs e)
		{
			for (int i = 0; i < SPECIALDAYSNUMBER; i++) {
                txtDay[i].Value = 0;
                txtMonth[i].Value = 0;
            }

        }

        /// <summary>
        /// Writes nine fixed day-month pairs into indices 0 to 8 and zeros 9 to 14. Like the reset,
        /// it changes only the boxes until ValidateData copies them into Dates.
        /// </summary>
        private void mnuRedDays_Click(object sender, EventArgs e)
        {
            // Capodanno
            txtDay[0].Value = 1;
            txtMonth[0].Value = 1;

            // Epifania
            txtDay[1].Value = 6;
            txtMonth[1].Value = 1;

            // Liberazione
            txtDay[2].Value = 25;
            txtMonth[2].Value = 4;

            // Festa dei lavoratori
            txtDay[3].Value = 1;
            txtMonth[3].Value = 5;

            // Assunta
            txtDay[4].Value = 15;
            txtMonth[4].Value = 8;

            txtDay[5].Value = 1;
            txtMonth[5].Value = 11;

            // Immacolata
            txtDay[6].Value = 8;
            txtMonth[6].Value = 12;

            // Natale
            txtDay[7].Value = 25;
            txtMonth[7].Value = 12;

            // Santo Stefano
            txtDay[8].Value = 26;
            txtMonth[8].Value = 12;

            // Altri giorni
            for (int i = 9; i < SPECIALDAYSNUMBER; i++) {
                txtDay[i].Value = 0;
                txtMonth[i].Value = 0;
            }
        }
    }
		#endregion
}
