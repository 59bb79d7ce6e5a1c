/*
 * Shows a grid of start and stop times (hours:minutes) with one row per day, up to seven days,
 * under a gradient title bar. Setting Days builds the rows and links each box to its keyboard
 * neighbours. SetStartTime, SetStopTime, GetStartTime and GetStopTime move OnOffTime arrays in and
 * out, one element per row. A context menu shared by every box fills all rows with preset hours.
 * Days must be set first: until then mDays is 0, so every loop runs zero times and the getters
 * return empty arrays.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace RalroVio.Controls
{
	/// <summary>
	/// Descrizione di riepilogo per TimeBand.
	/// </summary>
	public class TimeBand : System.Windows.Forms.UserControl
	{
		#region Dichiarazioni e costruttori

		/// <summary>
		/// Pushed into the boxes only by the readonly setter; Initialize does not read it.
		/// </summary>
		private bool mReadOnly = false;
		/// <summary>
		/// Number of day rows built by Initialize; it bounds every loop over the row arrays.
		/// </summary>
		private int mDays = 0;
		/// <summary>
		/// Seven slots, one per day row. A Days value above 7 makes Initialize index past the end
		/// of these arrays.
		/// </summary>
		private NumericLinkText[] txtStartHours = new NumericLinkText[7];
		private NumericLinkText[] txtStartMinutes = new NumericLinkText[7];
		/// <summary>
		/// Each panel holds an hours box, a ':' label and a minutes box; the panels are stacked in
		/// a column under the start header.
		/// </summary>
		private System.Windows.Forms.Panel[] panStart= new Panel[7];
		private NumericLinkText[] txtStopHours = new NumericLinkText[7];
		private NumericLinkText[] txtStopMinutes = new NumericLinkText[7];
		private System.Windows.Forms.Panel[] panStop = new Panel[7];
		/// <summary>
		/// Designer text is "FASCIA"; the Number setter replaces it.
		/// </summary>
		private TitleBar lblBand;
		private int mNumber;
		/// <summary>
		/// Variabile di progettazione necessaria.
		/// </summary>
		private System.ComponentModel.Container components = null;
		/// <summary>
		/// Header pictures above the start and stop columns; Initialize places the row panels
		/// relative to their position and height.
		/// </summary>
		internal System.Windows.Forms.PictureBox lblHoursMinutesStart;
		internal System.Windows.Forms.PictureBox lblHoursMinutesStop;
		/// <summary>
		/// Every hours and minutes box gets this one menu, so right-clicking any box offers presets
		/// that rewrite all rows.
		/// </summary>
		internal System.Windows.Forms.ContextMenu mnu;
		internal System.Windows.Forms.MenuItem mnuAM;
		internal System.Windows.Forms.MenuItem mnuPM;
		internal System.Windows.Forms.MenuItem MenuItem3;
		internal System.Windows.Forms.MenuItem mnuReset;
		internal System.Windows.Forms.MenuItem mnu24H;
		public TimeBand()
		{
			//Chiamata richiesta da Progettazione Windows Form
			InitializeComponent();
		}
		#endregion
		#region Metodi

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
		private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(TimeBand));
			this.lblHoursMinutesStart = new System.Windows.Forms.PictureBox();
			this.lblHoursMinutesStop = new System.Windows.Forms.PictureBox();
			this.mnu = new System.Windows.Forms.ContextMenu();
			this.mnu24H = new System.Windows.Forms.MenuItem();
			this.mnuAM = new System.Windows.Forms.MenuItem();
			this.mnuPM = new System.Windows.Forms.MenuItem();
			this.MenuItem3 = new System.Windows.Forms.MenuItem();
			this.mnuReset = new System.Windows.Forms.MenuItem();
			this.lblBand = new TitleBar();
			this.SuspendLayout();
			// 
			// lblHoursMinutesStart
			// 
			this.lblHoursMinutesStart.BackColor = System.Drawing.Color.White;
			this.lblHoursMinutesStart.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.lblHoursMinutesStart.Image = ((System.Drawing.Image)(resources.GetObject("lblHoursMinutesStart.Image")));
			this.lblHoursMinutesStart.Location = new System.Drawing.Point(0, 14);
			this.lblHoursMinutesStart.Name = "lblHoursMinutesStart";
			this.lblHoursMinutesStart.Size = new System.Drawing.Size(45, 17);
			this.lblHoursMinutesStart.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage;
			this.lblHoursMinutesStart.TabIndex = 19;
			this.lblHoursMinutesStart.TabStop = false;
			// 
			// lblHoursMinutesStop
			// 
			this.lblHoursMinutesStop.BackColor = System.Drawing.Color.White;
			this.lblHoursMinutesStop.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.lblHoursMinutesStop.Image = ((System.Drawing.Image)(resources.GetObject("lblHoursMinutesStop.Image")));
			this.lblHoursMinutesStop.Location = new System.Drawing.Point(44, 14);
			this.lblHoursMinutesStop.Name = "lblHoursMinutesStop";
			this.lblHoursMinutesStop.Size = new System.Drawing.Size(45, 17);
			this.lblHoursMinutesStop.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage;
			this.lblHoursMinutesStop.TabIndex = 20;
			this.lblHoursMinutesStop.TabStop = false;
			// 
			// mnu
			// 
			this.mnu.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																				this.mnu24H,
																				this.mnuAM,
																				this.mnuPM,
																				this.MenuItem3,
																				this.mnuReset});
			// 
			// mnu24H
			// 
			this.mnu24H.Index = 0;
			this.mnu24H.Text = "Imposta orario 24H";
			this.mnu24H.Click += new System.EventHandler(this.mnu24H_Click);
			// 
			// mnuAM
			// 
			this.mnuAM.Index = 1;
			this.mnuAM.Text = "Imposta orario Ufficio Mattutino";
			this.mnuAM.Click += new System.EventHandler(this.mnuAM_Click);
			// 
			// mnuPM
			// 
			this.mnuPM.Index = 2;
			this.mnuPM.Text = "Imposta orario Uffico Pomeridiano";
			this.mnuPM.Click += new System.EventHandler(this.mnuPM_Click);
			// 
			// MenuItem3
			// 
			this.MenuItem3.Index = 3;
			this.MenuItem3.Text = "-";
			// 
			// mnuReset
			// 
			this.mnuReset.Index = 4;
			this.mnuReset.Text = "Azzera la fascia oraria";
			this.mnuReset.Click += new System.EventHandler(this.mnuReset_Click);
			// 
			// lblBand
			// 
			this.lblBand.Border = true;
			this.lblBand.BorderColor = System.Drawing.Color.Black;
			this.lblBand.EndColor = System.Drawing.Color.LightBlue;
			this.lblBand.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblBand.ForeColor = System.Drawing.Color.White;
			this.lblBand.HTextAlign = System.Windows.Forms.HorizontalAlignment.Center;
			this.lblBand.Location = new System.Drawing.Point(0, 0);
			this.lblBand.Name = "lblBand";
			this.lblBand.Size = new System.Drawing.Size(89, 15);
			this.lblBand.StartColor = System.Drawing.Color.DarkBlue;
			this.lblBand.TabIndex = 21;
			this.lblBand.Title = "FASCIA";
			this.lblBand.VTextAlign = VerticalAlignment.Center;
			// 
			// TimeBand
			// 
			this.Controls.Add(this.lblHoursMinutesStop);
			this.Controls.Add(this.lblHoursMinutesStart);
			this.Controls.Add(this.lblBand);
			this.Name = "TimeBand";
			this.Size = new System.Drawing.Size(89, 210);
			this.Enter += new System.EventHandler(this.TimeBand_Enter);
			this.Load += new System.EventHandler(this.TimeBand_Load);
			this.ResumeLayout(false);

		}
		#endregion
		#region Properietà
		/// <summary>
		/// Fissa l'intervallo di partenza
		/// </summary>
		public void SetStartTime(OnOffTime[] OnOffTime)
		{
			// Copies the first mDays elements into the boxes, so the array needs at least mDays
			// elements.
			for(int i=0;i<=mDays-1;i++)
			{
				txtStartHours[i].Value = OnOffTime[i].Hours;
				txtStartMinutes[i].Value = OnOffTime[i].Minutes;
			}
		}
		/// <summary>
		/// Fissa l'intervallo di arrivo
		/// </summary>
		public void SetStopTime(OnOffTime[] OnOffTime)
		{
			// Same rule as SetStartTime, applied to the stop column.
			for(int i=0;i<= mDays-1;i++)
			{
				txtStopHours[i].Value = OnOffTime[i].Hours;
				txtStopMinutes[i].Value = OnOffTime[i].Minutes;
			}
		}
		/// <summary>
		/// Restituisce o fissa la fascia visualizzata
		/// </summary>
		public int Number
		{
			get
			{
				return mNumber;
			}
			set
			{
				mNumber = value;
				// For example, Number = 3 shows "Fascia 3" in the title bar.
				lblBand.Title = "Fascia " + mNumber;
			}
		}
		/// <summary>
		/// Restituisce l'intervallo di partenza
		/// </summary>
		public OnOffTime[] GetStartTime
		{
			get
			{
				int i;
				// The size works out to mDays, so with mDays 0 the result is an empty array.
				OnOffTime[] oTime = new OnOffTime[mDays-1+1];
				for(i=0;i<=mDays-1;i++)
				{
					oTime[i] = new OnOffTime();
					// Reads the box Text rather than Value, so text that is not an integer, such
					// as an empty box, makes int.Parse throw FormatException.
					int stime1 = int.Parse(txtStartHours[i].Text);
					int stime2 = int.Parse(txtStartMinutes[i].Text);
					// Hours range 0-23 and minutes 0-59, as set in Initialize, so the values fit
					// in Int16.
					oTime[i].Hours = Convert.ToInt16(stime1);
					oTime[i].Minutes = Convert.ToInt16(stime2);
				}
				return oTime;
			}
		}
		/// <summary>
		/// Restituisce l'intervallo di arrivo
		/// </summary>
		public OnOffTime[] GetStopTime
		{
			get
			{
				int i;
				OnOffTime[] oTime = new OnOffTime[mDays-1+1];
				for(i=0;i<=mDays-1;i++)
				{
					oTime[i] = new OnOffTime();
					// Parses the stop boxes the same way as GetStartTime, with the same
					// FormatException on non-numeric text.
					int etime1 = int.Parse(txtStopHours[i].Text);
					int etime2 = int.Parse(txtStopMinutes[i].Text);
					oTime[i].Hours = Convert.ToInt16(etime1);
					oTime[i].Minutes = Convert.ToInt16(etime2);
				}
				return oTime;
			}
		}

		/// <summary>
		/// Inizializzazione del controllo
		/// </summary>
		private void Initialize()
		{
			int i;
			System.Windows.Forms.Label lblMacchinaVar;

			int X,Y;
			// Each hour or minute box is 13x17, each panel is 45x17, and Distance is the 8-pixel
			// gap that leaves room for the ':' between hours and minutes.
			int WithControl = 13, HeightControl=17, WidthLabel = 45, HeightLabel = 17;
			int Distance = 8;

			//Creazione componenti
			for(i=0;i<= mDays-1;i++)
			{
				//Partenza
				X = lblHoursMinutesStart.Left ;
				// Taking one pixel off overlaps the first panel's top border with the header's
				// bottom border. With the header at top 14 and height 17, Y = 30.
				Y = lblHoursMinutesStart.Top + lblHoursMinutesStart.Height - 1; 
				panStart[i] = new System.Windows.Forms.Panel();
				panStart[i].BorderStyle = BorderStyle.FixedSingle;
				panStart[i].Size = new Size(WidthLabel,HeightLabel);
				// Rows step by HeightControl - 1 = 16 pixels so adjacent borders overlap. Row i
				// starts at 30 + 16*i, so row 6 starts at 126.
				panStart[i].Location = new Point(X,Y + i*(HeightControl - 1));
				panStart[i].BackColor = Color.White;
				this.Controls.Add(panStart[i]);
				
				txtStartHours[i] = new NumericLinkText();
				txtStartHours[i].ContextMenu = mnu;
				// Inside the panel the hours box sits at x=4, the ':' label at 5+13 = 18, and the
				// minutes box at 4+13+8 = 25.
				txtStartHours[i].Location = new Point(4,0);
				txtStartHours[i].Size = new Size(WithControl,HeightControl);
				txtStartHours[i].BorderStyle = BorderStyle.None;
				txtStartHours[i].Digits = 2;
				txtStartHours[i].BackColor = Color.White;
				txtStartHours[i].MinValue = 0;
				txtStartHours[i].MaxValue = 23;
				txtStartHours[i].Value = 0;
				// Row index 6, the seventh day, shows red text in the hours and minutes boxes.
				if(i==6)
				{
					txtStartHours[i].ForeColor = Color.Red;
				}	
				panStart[i].Controls.Add(txtStartHours[i]);
				
				lblMacchinaVar = new System.Windows.Forms.Label();
				lblMacchinaVar.AutoSize = true;
				lblMacchinaVar.Location = new Point(5+WithControl,-1);
				lblMacchinaVar.BorderStyle = BorderStyle.None;
				lblMacchinaVar.BackColor = Color.White;
				lblMacchinaVar.TextAlign = ContentAlignment.TopLeft;
				lblMacchinaVar.Text = ":";
				panStart[i].Controls.Add(lblMacchinaVar);
				
				txtStartMinutes[i] = new NumericLinkText();
				txtStartMinutes[i].ContextMenu = mnu;
				txtStartMinutes[i].Location = new Point(4+WithControl+Distance,0);
				txtStartMinutes[i].Size = new Size(WithControl,HeightControl);
				txtStartMinutes[i].BorderStyle = BorderStyle.None;
				txtStartMinutes[i].Digits = 2;
				txtStartMinutes[i].MinValue = 0;
				txtStartMinutes[i].MaxValue = 59;
				txtStartMinutes[i].Value =0;
				txtStartMinutes[i].BringToFront();
				txtStartMinutes[i].BackColor = Color.White;
				if(i==6)
				{
					txtStartMinutes[i].ForeColor = Color.Red;
				}	
				panStart[i].Controls.Add(txtStartMinutes[i]);

				//Arrivo
				X = lblHoursMinutesStop.Left ;
				// Same overlap rule as the start column, measured from the stop header at x=44.
				Y = lblHoursMinutesStop.Top + lblHoursMinutesStop.Height - 1; 
				panStop[i] = new System.Windows.Forms.Panel();
				panStop[i].BorderStyle = BorderStyle.FixedSingle;
				panStop[i].Size = new Size(WidthLabel,HeightLabel);
				panStop[i].Location = new Point(X,Y + i*(HeightControl - 1));
				panStop[i].BackColor = Color.White;
				this.Controls.Add(panStop[i]);
				
				txtStopHours[i] = new NumericLinkText();
				txtStopHours[i].ContextMenu = mnu;
				txtStopHours[i].Location = new Point(4,0);
				txtStopHours[i].Size = new Size(WithControl,HeightControl);
				txtStopHours[i].BorderStyle = BorderStyle.None;
				txtStopHours[i].Digits = 2;
				txtStopHours[i].BackColor = Color.White;
				txtStopHours[i].MinValue = 0;
				txtStopHours[i].Value = 0;
				txtStopHours[i].MaxValue = 23;
				if(i==6)
				{
					txtStopHours[i].ForeColor = Color.Red;
				}	
				panStop[i].Controls.Add(txtStopHours[i]);
				
				lblMacchinaVar = new System.Windows.Forms.Label();
				lblMacchinaVar.AutoSize = true;
				lblMacchinaVar.Location = new Point(5+WithControl,-1);
				lblMacchinaVar.BorderStyle = BorderStyle.None;
				lblMacchinaVar.BackColor = Color.White;
				lblMacchinaVar.TextAlign = ContentAlignment.TopLeft;
				lblMacchinaVar.Text = ":";
				if(i==6)
				{
					lblMacchinaVar.ForeColor = Color.Red;
				}	
				panStop[i].Controls.Add(lblMacchinaVar);
				
				txtStopMinutes[i] = new NumericLinkText();
				txtStopMinutes[i].ContextMenu = mnu;
				txtStopMinutes[i].Location = new Point(4+WithControl+Distance,0);
				txtStopMinutes[i].Size = new Size(WithControl,HeightControl);
				txtStopMinutes[i].BorderStyle = BorderStyle.None;
				txtStopMinutes[i].Digits = 2;
				txtStopMinutes[i].MinValue = 0;
				txtStopMinutes[i].BringToFront();
				txtStopMinutes[i].MaxValue = 59;
				txtStopMinutes[i].Value =0;
				txtStopMinutes[i].BackColor = Color.White;
				if(i==6)
				{
					txtStopMinutes[i].ForeColor = Color.Red;
				}	
				panStop[i].Controls.Add(txtStopMinutes[i]);
			}
			//Inizializzazione relazioni tra caselle
			for(i=0;i<=mDays-1;i++)
			{
				//Controlli inizio fascia
				txtStartHours[i].RigthControl = txtStartMinutes[i]; 
				// Up and Down links wrap around the column: row 0's Up is the last row and the
				// last row's Down is row 0. With mDays = 1 both cases hold, so each box links up
				// and down to itself.
				if(i!=0)
				{
					txtStartHours[i].UpControl = txtStartHours[i-1];
				}
				if(i==0)
				{
					txtStartHours[i].UpControl = txtStartHours[mDays-1];
				}
				if(i!=mDays-1)
				{
					txtStartHours[i].DownControl = txtStartHours[i+1];
				}
				if(i==mDays-1)
				{
					txtStartHours[i].DownControl = txtStartHours[0];
				}
				if(i!=0)
				{
					// Left and Right links chain all boxes in reading order: start hours, start
					// minutes, stop hours, stop minutes, then the next row's start hours. Moving
					// left from a row's start hours lands on the previous row's stop minutes.
					txtStartHours[i].LeftControl = txtStopMinutes[i-1];
				}
				if(i==0)
				{
					txtStartHours[i].LeftControl = txtStopMinutes[mDays-1];
				}
				//Controlli Minuti del mentre
				txtStartMinutes[i].RigthControl = txtStopHours[i]; 
				if(i!=0)
				{
					txtStartMinutes[i].UpControl = txtStartMinutes[i-1];
				}
				if(i==0)
				{
					txtStartMinutes[i].UpControl = txtStartMinutes[mDays-1];
				}
				if(i!=mDays-1)
				{
					txtStartMinutes[i].DownControl = txtStartMinutes[i+1];
				}
				if(i==mDays-1)
				{
					txtStartMinutes[i].DownControl = txtStartMinutes[0];
				}
				txtStartMinutes[i].LeftControl = txtStartHours[i];

				//Controlli fine fascia
				txtStopHours[i].RigthControl = txtStopMinutes[i]; 
				if(i!=0)
				{
					txtStopHours[i].UpControl = txtStopHours[i-1];
				}
				if(i==0)
				{
					txtStopHours[i].UpControl = txtStopHours[mDays-1];
				}
				if(i!=mDays-1)
				{
					txtStopHours[i].DownControl = txtStopHours[i+1];
				}
				if(i==mDays-1)
				{
					txtStopHours[i].DownControl = txtStopHours[0];
				}
				txtStopHours[i].LeftControl = txtStartMinutes[i];
				
				//Controlli minuti del mentre
				if(i!=mDays-1)
				{
					// The last row's stop minutes wraps to row 0's start hours. With seven rows,
					// txtStopMinutes[6] links right to txtStartHours[0].
					txtStopMinutes[i].RigthControl = txtStartHours[i+1];
				}
				if(i==mDays-1)
				{
					txtStopMinutes[i].RigthControl = txtStartHours[0];
				}
				if(i!=0)
				{
					txtStopMinutes[i].UpControl = txtStopMinutes[i-1];
				}
				if(i==0)
				{
					txtStopMinutes[i].UpControl = txtStopMinutes[mDays-1];
				}
				if(i!=mDays-1)
				{
					txtStopMinutes[i].DownControl = txtStopMinutes[i+1];
				}
				if(i==mDays-1)
				{
					txtStopMinutes[i].DownControl = txtStopMinutes[0];
				}
				txtStopMinutes[i].LeftControl = txtStopHours[i];
			}
		
		}

		/// <summary>
		/// Write-only. Each assignment runs Initialize, which creates new panels and boxes for
		/// value rows and adds them to Controls.
		/// </summary>
		public int Days
		{
			set
			{
				mDays = value;
				// Must come after mDays is stored, because Initialize loops on it.
				Initialize();
			}
		}

		#endregion

		#region event's handler

		/// <summary>
		/// Primo caricamento del form
		/// </summary>
		private void TimeBand_Load(object sender, System.EventArgs e)
		{		
		}
		/// <summary>
		/// Empty handlers, hooked up to Enter and Load in InitializeComponent.
		/// </summary>
		private void TimeBand_Enter(object sender, System.EventArgs e)
		{
		}

		/// <summary>
		/// Ripristino dei valori della fascia
		/// </summary>
		private void mnuReset_Click(object sender, System.EventArgs e)
		{
			// Sets every row to 00:00-00:00.
			for(int i=0;i<= mDays-1;i++)
			{
				txtStartHours[i].Value = 0;
				txtStartMinutes[i].Value = 0;
				txtStopHours[i].Value = 0;
				txtStopMinutes[i].Value = 0;
			}

		}
		/// <summary>
		/// Fissa l'orario mattutino standard
		/// </summary>
		private void mnuAM_Click(object sender, System.EventArgs e)
		{
			// Morning preset: every row gets 07:00-12:00.
			for(int i=0;i<= mDays-1;i++)
			{
				txtStartHours[i].Value = 7;
				txtStartMinutes[i].Value = 0;
				txtStopHours[i].Value = 12;
				txtStopMinutes[i].Value = 0;
			}
			// With exactly seven rows, the seventh is set to 00:00-00:00. With fewer rows, no row
			// is zeroed.
			if(mDays-1==6)
			{ //Chiusura settimo giorno
				txtStartHours[6].Value = 0;
				txtStartMinutes[6].Value = 0;
				txtStopHours[6].Value = 0;
				txtStopMinutes[6].Value = 0;
			}
		}

		/// <summary>
		/// Fissa l'orario pomeridiano standard
		/// </summary>
		private void mnuPM_Click(object sender, System.EventArgs e)
		{
			for(int i=0;i<= mDays-1;i++)
			{
				// Afternoon preset: every row gets 13:00-17:00.
				txtStartHours[i].Value = 13;
				txtStartMinutes[i].Value = 0;
				txtStopHours[i].Value = 17;
				txtStopMinutes[i].Value = 0;
			}
			// Same seventh-row rule as the morning preset.
			if(mDays-1==6)
			{ //Chiusura settimo giorno
				txtStartHours[6].Value = 0;
				txtStartMinutes[6].Value = 0;
				txtStopHours[6].Value = 0;
				txtStopMinutes[6].Value = 0;
			}		
		}

		/// <summary>
		/// Fissa l'orario 24H standard
		/// </summary>
		private void mnu24H_Click(object sender, System.EventArgs e)
		{
			// Full-day preset: 00:00-23:59 for every row, the seventh row included, because this
			// handler has no seventh-row step.
			for(int i=0;i<= mDays-1;i++)
			{
				txtStartHours[i].Value = 0;
				txtStartMinutes[i].Value = 0;
				txtStopHours[i].Value = 23;
				txtStopMinutes[i].Value = 59;
			}		
		}

		#endregion

		/// <summary>
		/// Fissa il modo di sola lettura
		/// </summary>
		public bool @readonly
		{
			get
			{
				return mReadOnly;
			}
			set
			{
				// Applies the flag to the boxes that exist at this moment; set Days first or the
				// loop runs over zero rows.
				mReadOnly = value;
				for(int i=0;i<= mDays-1;i++)
				{
					txtStartHours[i].ReadOnly = value;
					txtStartMinutes[i].ReadOnly = value;
					txtStopHours[i].ReadOnly = value;
					txtStopMinutes[i].ReadOnly = value;
				}
			}
		}
		#endregion

	}
}
