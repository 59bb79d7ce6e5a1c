/*
 * Runs a step-by-step wizard that calibrates the analog inputs of one PLC board against known
 * reference samples. The constructor opens the channel, switches the board's correction off and
 * resets the board. Assigning the private State property updates the labels, buttons and polling
 * timer for each step. In the measuring step, the timer reads raw ADC values in bursts, averages
 * them and checks that they are stable. The last step fits a least-squares line per input and
 * writes the coefficients onto the settings objects. Closing turns correction back on, resets the
 * board and closes the channel.
 */
namespace PLCSketch.UI
{
	using System;
	using System.Drawing;
	using System.Collections;
	using System.ComponentModel;
	using System.Windows.Forms;

	public class UIADCRemoteTuning : System.Windows.Forms.Form
	{
		
		private System.Windows.Forms.PictureBox pictureBox1;

		private System.ComponentModel.IContainer components;

		/// <summary>
		/// The numeric order matters: Next and Previous step through WELCOME..SAMPLE_CALCULUS by
		/// adding or subtracting 1. COMM_ERROR and OTHER_ERROR sit outside that run and disable
		/// Next.
		/// </summary>
		private enum States : int
		{
			COMM_ERROR = 0,
			WELCOME = 1,
			INSERT_SAMPLE = 2,
			SAMPLE_TUNING = 3,
			SAMPLE_CALCULUS = 4,
			
			OTHER_ERROR = 100
		}

		private System.Windows.Forms.Label lblDescription;
		/// <summary>
		/// Holds ADCSetting objects, one per input being tuned. Row iAD of every 2D array below
		/// belongs to element iAD. The results (a, b, TuneCorrect) are written onto these same
		/// objects, which the caller passed in.
		/// </summary>
		private System.Collections.ArrayList m_adctotune;
		private RalroVio.Controls.exButton btnNext;
		private RalroVio.Controls.exButton btnPrevious;
		private RalroVio.Controls.exButton btnClose;
		private System.Windows.Forms.Label lblTitle;
		private States m_state;
		/// <summary>
		/// The setter is not a plain store: every assignment, even of the current value, reruns
		/// that step's UI setup, timer start or stop and, for SAMPLE_CALCULUS, the whole
		/// regression.
		/// </summary>
		private States State
		{
			get
			{
				return m_state;
			}

			set 
			{
				m_state = value;
				switch(m_state)
				{
					case States.WELCOME:
						tmrPolling.Stop();
						lblDescription.Visible =true;
						lblTitle.Text = "Benvenuto nel processo di taratura";
						lblDescription.Text = "Inizio del processo di taratura degli ingressi analogici. Attraverso le finestre che seguiranno sarà richiesto di effettuare alcune operazioni sugli ingressi analogici del PLC, ciò al fine di effettuare la taratura di questi ingressi.\n"
							+ "Saranno parte del processo di taratura:";
						btnNext.Enabled = true;
						btnPrevious.Enabled=false;
						btnClose.Caption="Chiudi";
						btnClose.Enabled=true;
						this.Invalidate();
						break;
					case States.COMM_ERROR:
						tmrPolling.Stop();
						lblDescription.Visible = true;
						lblTitle.Text = "Errore di comunicazione";
						lblDescription.Text = "La scheda non risponde ai comandi controllare la connessione e ripovare.";
						btnNext.Enabled = false;
						btnPrevious.Enabled=false;
						btnClose.Caption="Chiudi";
						btnClose.Enabled=true;
						this.Invalidate();
						break;
					case States.OTHER_ERROR:
						tmrPolling.Stop();
						lblDescription.Visible = true;
						lblTitle.Text = "Errore di Handshake con la scheda";
						lblDescription.Text = "La scheda risponde ai comandi ma non riesce ad effettuare l'operazione di reset.";
						btnNext.Enabled = false;
						btnPrevious.Enabled=false;
						btnClose.Caption="Chiudi";
						btnClose.Enabled=true;
						this.Invalidate();
						break;
					case States.INSERT_SAMPLE:
						// Clearing both flags makes OnPaint show the "reading" placeholder until
						// the first polling burst for this sample completes.
						m_stable=false;
						m_firstread = true;
						tmrPolling.Stop();
						lblDescription.Visible =true;
						for(int iAD=0;iAD<m_measuredvalues.GetUpperBound(0)+1;iAD++)
						{ 
							for(int iMS=0;iMS<m_measuredvalues.GetUpperBound(1)+1;iMS++)
							{
								m_samples[iAD,iMS] =((ADCSetting)m_adctotune[iAD]).Samples[iMS];
							}
							m_sampleUM[iAD] = ((ADCSetting)m_adctotune[iAD]).UMSample;
						}
						// The title shows the reference value and unit of the first input only,
						// with the index shown from 1, e.g. index 0 displays "Campione numero 1".
						lblTitle.Text = string.Format("Campione numero {0} ({1:##0.0##} {2})",m_sampleindex+1,m_samples[0,m_sampleindex],m_sampleUM[0]);
						lblDescription.Text = "Applicare il campione richiesto a tutti gli ingressi analogici in fase di taratura, premere Avanti per procedere con la verifica di stabilita e la misura.";
						btnNext.Enabled = true;
						btnPrevious.Enabled=true;
						btnClose.Caption="Chiudi";
						btnClose.Enabled=true;
						this.Invalidate();
						break;
					case States.SAMPLE_TUNING:
						// Starting the timer begins polling. Each tick stops the timer and
						// restarts it only while the readings are still unstable.
						tmrPolling.Start();
						m_stable=false;
						this.Invalidate();
						lblDescription.Visible =true;
						for(int iAD=0;iAD<m_measuredvalues.GetUpperBound(0)+1;iAD++)
						{ 
							for(int iMS=0;iMS<m_measuredvalues.GetUpperBound(1)+1;iMS++)
							{
								m_samples[iAD,iMS] =((ADCSetting)m_adctotune[iAD]).Samples[iMS];
							}
							m_sampleUM[iAD] = ((ADCSetting)m_adctotune[iAD]).UMSample;
						}
						lblTitle.Text = string.Format("Misura in corso con {0:##0.0##} {1}....",m_samples[0,m_sampleindex],m_sampleUM[0]);
						lblDescription.Text = "In questo momento si sta effettuando la misura degli ingressi, prima di procedere con il prossimo campione si dovrà attendere che i valori siano tutti quanti stabili.";
						btnNext.Enabled = false;
						btnPrevious.Enabled=true;
						btnClose.Caption="Chiudi";
						btnClose.Enabled=true;
						this.Invalidate();
						break;
					
					case States.SAMPLE_CALCULUS:
						tmrPolling.Stop();
						lblDescription.Visible =true;
						for(int iAD=0;iAD<m_measuredvalues.GetUpperBound(0)+1;iAD++)
						{ 
							for(int iMS=0;iMS<m_measuredvalues.GetUpperBound(1)+1;iMS++)
							{
								m_samples[iAD,iMS] =((ADCSetting)m_adctotune[iAD]).Samples[iMS];
							}
							m_sampleUM[iAD] = ((ADCSetting)m_adctotune[iAD]).UMSample;
						}
						lblTitle.Text = "Calcolo dei coefficienti di taratura....";
						lblDescription.Text = "I coefficienti di taratura per ogni ingresso analogico sono rappresentati dai seguenti polinomi di interpolazione calcolati attraverso regressione lineare.";
						btnNext.Enabled = false;
						btnPrevious.Enabled=true;
						btnClose.Caption="Fine";
						btnClose.Enabled=true;

						// Fits measured = m·x + q by least squares for each input, where x is the
						// reference sample converted with the setting's Ca and Cb. Here a=Σxy,
						// c=Σx, d=Σx², f=Σy, and n is the sample-array width.
						for(int iAD=0;iAD<=m_measuredvalues.GetUpperBound(0);iAD++)
						{
							double m = 1.0d;
							double q = 0.0d;
							double a=0.0d;double b=0.0d;double c=0.0d;double d=0.0d;double f=0.0d;  
							double n=m_measuredvalues.GetUpperBound(1)+1;
							double[] rVal = new double[m_samples.Length];
							for(int iMS=0;iMS<n;iMS++)
							{
								rVal[iMS] = (double)m_samples[iAD,iMS]*((ADCSetting)m_adctotune[iAD]).Ca+((ADCSetting)m_adctotune[iAD]).Cb;
								a+=(m_measuredvalues[iAD,iMS]*rVal[iMS]);
								c+=rVal[iMS];
								d+=(rVal[iMS]*rVal[iMS]);
								f+=m_measuredvalues[iAD,iMS];
							}
							// Worked example: x = 0 and 10, measured 2 and 22, give n=2, a=220,
							// c=10, d=100, f=24. Then m=(440−240)/100=2 and q=(2400−2200)/100=2,
							// so the stored a is 0.5 and b is −2. If every x is equal, the
							// denominator is zero, so 1/m becomes 0 or NaN and TuneCorrect ends up
							// false.
							m = (n*a-c*f)/(n*d-c*c);
							q = (f*d-c*a)/(n*d-c*c);
							((ADCSetting)m_adctotune[iAD]).a = (float)(1.0d/m);
							((ADCSetting)m_adctotune[iAD]).b = (float)(-q);

							// The fit is accepted only when the inverse gain lies in 0.5..1.5
							// inclusive. The boundary value 0.5 from the example above passes.
							if((((ADCSetting)m_adctotune[iAD]).a>=0.5f)&&(((ADCSetting)m_adctotune[iAD]).a<=1.5f))
								((ADCSetting)m_adctotune[iAD]).TuneCorrect=true;
							else
								((ADCSetting)m_adctotune[iAD]).TuneCorrect=false;
						}
						this.Invalidate();
						break;
				}
			}
		}

		//max number of states
		private const int MAX_STATES = 4;
		//samples index
		private int m_sampleindex;
		//#samples
		private int m_maxsamples;
		//inserted samples
		private float[,] m_samples;
		//measured analogic board values
		private int[,] m_measuredvalues;
		//old measured analogic board values
		private int[,] m_oldmeasuredvalues;
		//actual average measure
		private int m_actualaveragemeasure;

		//inserted unistims
		private string[] m_sampleUM;
		//AD compacts board
		private ADCBoard m_board; 
		/// <summary>
		/// The slot number used for every direct-channel call. It comes from RemoteSlot for remote
		/// boards and from Slot otherwise.
		/// </summary>
		private int m_slot;
		/// <summary>
		/// True from entering INSERT_SAMPLE until the first successful polling burst. While set,
		/// OnPaint shows a placeholder instead of numbers.
		/// </summary>
		private bool m_firstread;
		/// <summary>
		/// Set only by a polling burst in which every tuned input moved by at most MAX_DEVIATION
		/// counts from the previous average. It gates the Next button.
		/// </summary>
		private bool m_stable;
		/// <summary>
		/// The position in board.ADCs of the first tuned input. Averaged readings are indexed by
		/// iAD plus this offset.
		/// </summary>
		private int m_startadindex;
		//max deviation
		private const int MAX_DEVIATION = 36;

		private RalroVio.Controls.TitleBar panBottom;
		private System.Windows.Forms.Timer tmrPolling;
		private BoardProtocol m_protocol;

		/// <summary>
		/// Disposes the designer container, which owns the polling timer.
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
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PLCSketch.UI.UIADCRemoteTuning));
			this.pictureBox1 = new System.Windows.Forms.PictureBox();
			this.lblTitle = new System.Windows.Forms.Label();
			this.lblDescription = new System.Windows.Forms.Label();
			this.panBottom = new RalroVio.Controls.TitleBar();
			this.btnClose = new RalroVio.Controls.exButton();
			this.btnPrevious = new RalroVio.Controls.exButton();
			this.btnNext = new RalroVio.Controls.exButton();
			this.tmrPolling = new System.Windows.Forms.Timer(this.components);
			((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
			this.panBottom.SuspendLayout();
			this.SuspendLayout();
			// 
			// pictureBox1
			// 
			this.pictureBox1.BackColor = System.Drawing.SystemColors.InactiveCaption;
			resources.ApplyResources(this.pictureBox1, "pictureBox1");
			this.pictureBox1.Name = "pictureBox1";
			this.pictureBox1.TabStop = false;
			// 
			// lblTitle
			// 
			resources.ApplyResources(this.lblTitle, "lblTitle");
			this.lblTitle.Name = "lblTitle";
			// 
			// lblDescription
			// 
			resources.ApplyResources(this.lblDescription, "lblDescription");
			this.lblDescription.Name = "lblDescription";
			// 
			// panBottom
			// 
			this.panBottom.Border = true;
			this.panBottom.BorderColor = System.Drawing.SystemColors.ControlDarkDark;
			this.panBottom.Controls.Add(this.btnClose);
			this.panBottom.Controls.Add(this.btnPrevious);
			this.panBottom.Controls.Add(this.btnNext);
			resources.ApplyResources(this.panBottom, "panBottom");
			this.panBottom.EndColor = System.Drawing.SystemColors.ControlLightLight;
			this.panBottom.ForeColor = System.Drawing.Color.White;
			this.panBottom.HTextAlign = System.Windows.Forms.HorizontalAlignment.Left;
			this.panBottom.Name = "panBottom";
			this.panBottom.StartColor = System.Drawing.SystemColors.ActiveBorder;
			this.panBottom.Title = null;
			this.panBottom.VTextAlign = RalroVio.Controls.VerticalAlignment.Center;
			// 
			// btnClose
			// 
			this.btnClose.BackColor = System.Drawing.Color.Red;
			this.btnClose.ButtonBorderColor = System.Drawing.Color.Black;
			this.btnClose.ButtonEndColor = System.Drawing.Color.FromArgb(((System.Byte)(192)), ((System.Byte)(192)), ((System.Byte)(255)));
			this.btnClose.ButtonStartColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(0)), ((System.Byte)(192)));
			this.btnClose.Caption = "Chiudi";
			this.btnClose.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnClose.DialogResult = System.Windows.Forms.DialogResult.None;
			this.btnClose.ForeColor = System.Drawing.Color.White;
			this.btnClose.Image = null;
			resources.ApplyResources(this.btnClose, "btnClose");
			this.btnClose.Name = "btnClose";
			this.btnClose.Radius = 9;
			this.btnClose.TrasparentColor = System.Drawing.Color.Purple;
			this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
			// 
			// btnPrevious
			// 
			this.btnPrevious.BackColor = System.Drawing.Color.Red;
			this.btnPrevious.ButtonBorderColor = System.Drawing.Color.Black;
			this.btnPrevious.ButtonEndColor = System.Drawing.Color.FromArgb(((System.Byte)(192)), ((System.Byte)(192)), ((System.Byte)(255)));
			this.btnPrevious.ButtonStartColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(0)), ((System.Byte)(192)));
			this.btnPrevious.Caption = "<<Indietro";
			this.btnPrevious.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnPrevious.DialogResult = System.Windows.Forms.DialogResult.None;
			this.btnPrevious.ForeColor = System.Drawing.Color.White;
			this.btnPrevious.Image = null;
			resources.ApplyResources(this.btnPrevious, "btnPrevious");
			this.btnPrevious.Name = "btnPrevious";
			this.btnPrevious.Radius = 9;
			this.btnPrevious.TrasparentColor = System.Drawing.Color.Purple;
			this.btnPrevious.Click += new System.EventHandler(this.btnPrevious_Click);
			// 
			// btnNext
			// 
			this.btnNext.BackColor = System.Drawing.Color.Red;
			this.btnNext.ButtonBorderColor = System.Drawing.Color.Black;
			this.btnNext.ButtonEndColor = System.Drawing.Color.FromArgb(((System.Byte)(192)), ((System.Byte)(192)), ((System.Byte)(255)));
			this.btnNext.ButtonStartColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(0)), ((System.Byte)(192)));
			this.btnNext.Caption = "Avanti>>";
			this.btnNext.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnNext.DialogResult = System.Windows.Forms.DialogResult.None;
			this.btnNext.ForeColor = System.Drawing.Color.White;
			this.btnNext.Image = null;
			resources.ApplyResources(this.btnNext, "btnNext");
			this.btnNext.Name = "btnNext";
			this.btnNext.Radius = 9;
			this.btnNext.TrasparentColor = System.Drawing.Color.Purple;
			this.btnNext.Click += new System.EventHandler(this.btnNext_Click);
			// 
			// tmrPolling
			// 
			this.tmrPolling.Interval = 500;
			this.tmrPolling.Tick += new System.EventHandler(this.tmrPolling_Tick);
			this.tmrPolling.Tick += new System.EventHandler(this.tmrPolling_Tick);
			// 
			// UIADCRemoteTuning
			// 
			resources.ApplyResources(this, "$this");
			this.BackColor = System.Drawing.SystemColors.Window;
			this.ControlBox = false;
			this.Controls.Add(this.lblDescription);
			this.Controls.Add(this.lblTitle);
			this.Controls.Add(this.panBottom);
			this.Controls.Add(this.pictureBox1);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.Name = "UIADCRemoteTuning";
			((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
			this.panBottom.ResumeLayout(false);
			this.ResumeLayout(false);
		
		}
		#endregion

		/// <summary>
		/// Precondition: adctotune must hold at least one setting, because element 0 is read
		/// outside the try block. The form opens the shared App.Channel here, and the Closing
		/// handler closes it.
		/// </summary>
		public UIADCRemoteTuning(ref System.Collections.ArrayList adctotune, ADCBoard board,BoardProtocol protocol)
		{

			//
			// Necessario per la gestione della finestra di progettazione
			//
			InitializeComponent();

			//PROTOCOLLO
			m_protocol = protocol;
			
			this.Cursor = Cursors.WaitCursor;
		
		 	
			//Effetuo la ricerca dell'indice base della scheda analogica che mi interessa
			int iNI=0;m_startadindex=0;
			// The base index is found by matching the first setting's name against each ADC name
			// with its dots removed. If nothing matches, the offset stays 0.
			ADCSetting setting = ((ADCSetting)adctotune[0]);
			foreach(ADC adc in board.ADCs)
			{
				if(setting.Name == adc.Name.Replace(".",""))
				{
					//trovata scheda analogica il cui indice di base è pari a
					m_startadindex=iNI;
					break;
				}
				else
					iNI++;
			}

			Closing+=new CancelEventHandler(this.UIADCRemoteTuning_Closing);

			m_adctotune = adctotune;
			m_board = board;
			if(m_board.Remote)
				m_slot = m_board.RemoteSlot;
			else
				m_slot = m_board.Slot;

			
			this.Text += " "+m_board.Name;
			int i,j;

			m_sampleindex = 0;
			//Entro nel processo 
			m_maxsamples=0;
			// The arrays are sized to the longest sample list, so every row has room for that many
			// samples.
			for(i=0;i<m_adctotune.Count;i++)
			{
				if(((ADCSetting)m_adctotune[i]).Samples.Length>m_maxsamples)
					m_maxsamples = ((ADCSetting)m_adctotune[i]).Samples.Length;
			}
			m_measuredvalues = new int[m_adctotune.Count,m_maxsamples];
			m_oldmeasuredvalues = new int[m_adctotune.Count,m_maxsamples];
			m_samples = new float[m_adctotune.Count,m_maxsamples];
			m_sampleUM = new string[m_adctotune.Count];
			for(i=0;i<m_adctotune.Count;i++)
				for(j=0;j<m_samples.GetUpperBound(1)+1;j++)
				{
					m_samples[i,j] =((ADCSetting)m_adctotune[i]).Samples[j];
				}
			for(i=0;i<m_adctotune.Count;i++)
			{
				m_sampleUM[i] = ((ADCSetting)m_adctotune[i]).UMSample;
			}

			// Any exception during connection or setup lands in COMM_ERROR, and the finally block
			// restores the cursor either way.
			try
			{
				App.Channel.Open(App.ConnectionType);

				//PING SU SCHEDA DIRETTA
				if(m_protocol==null)
				{
					tmrPolling.Interval = 500;
					if(App.Channel.PingBoard((byte)m_slot))
					{
						// A compact board gets its tune buffer written straight to EEPROM. Other
						// boards have correction disabled through the AI config and then wait 800
						// ms before the reset.
						if(m_board is ADC4Board) //Scheda compatta
						{
							byte[] b = m_board.GetTuneBuffer();
							App.Channel.WriteBoardEEPROM((byte)m_slot,m_board.CFGAddress,b);
						}
						else
						{
							m_board.EnableCorrect = false;
							m_board.WriteConfigAIBuffer(null);

							System.Threading.Thread.Sleep(800);
						}
						
						// The reset result decides between starting the wizard and the handshake
						// error page.
						if(m_board.ResetBoard())
							State = States.WELCOME;
						else
							State = States.OTHER_ERROR;
						
					}
					else
						State = States.COMM_ERROR;
				}
				else//protocollo
				{
					tmrPolling.Interval = 250;
					if(m_protocol.PingBoard(m_board.LocalRemoteSlot))
					{
						m_board.EnableCorrect = false;
						m_board.WriteConfigAIBuffer(m_protocol);
						if(m_protocol.ResetBoard(m_board.LocalRemoteSlot))
							State = States.WELCOME;
						else
							State = States.OTHER_ERROR;
					}
					else
						State = States.COMM_ERROR;
				}
			}
			catch
			{
				State = States.COMM_ERROR;
			}
			finally
			{
				this.Cursor = Cursors.Arrow;
			}
		}

		/// <summary>
		/// Example with 3 samples (upper bound 2): from SAMPLE_TUNING, indexes 0 and 1 advance to
		/// the next INSERT_SAMPLE. At index 2 the final branch moves to SAMPLE_CALCULUS. From
		/// WELCOME, that same branch goes to INSERT_SAMPLE.
		/// </summary>
		private void btnNext_Click(object sender, System.EventArgs e)
		{
		
			if(State == States.INSERT_SAMPLE)
				State = States.SAMPLE_TUNING;
			else if(State == States.SAMPLE_TUNING &&
				m_sampleindex< m_samples.GetUpperBound(1))
			{
				m_sampleindex++;
				State = States.INSERT_SAMPLE;
			}
			else if(m_state<States.SAMPLE_CALCULUS)
				State = m_state+1;
		}
		/// <summary>
		/// Proc. Evento di OnPaint del controllo
		/// </summary>
		/// <param name="e">Parametri relativi all'evento</param>
		protected override void OnPaint(System.Windows.Forms.PaintEventArgs e)
		{
			Graphics g = e.Graphics;
			base.OnPaint(e);
			
			// Rows are 15 px apart and wrap into a new column 105 px to the right once 180 px are
			// used, so each column holds 12 inputs.
			int ay = lblDescription.Bottom+20;
			int ax = lblDescription.Left;
		
			switch(m_state)
			{
				case States.WELCOME:
					for(int iAD=0;iAD<=m_measuredvalues.GetUpperBound(0);iAD++)
					{ 
						//::::::::::::::::::::::::::::::::::::::::
						//Scrivo il canale a cui mi riferisco
						//::::::::::::::::::::::::::::::::::::::::
					
						g.DrawString(
							((ADCSetting)m_adctotune[iAD]).Name,
							lblDescription.Font,
							System.Drawing.Brushes.Black,
							ax,
							ay);
					
						ay+=15;
						if(ay>=lblDescription.Bottom+20+180)
						{
							ay = lblDescription.Bottom+20;
							ax+=105;
						}
					}
					break;	
				case States.SAMPLE_TUNING:
					for(int iAD=0;iAD<=m_measuredvalues.GetUpperBound(0);iAD++)
					{ 
						//::::::::::::::::::::::::::::::::::::::::
						//Scrivo il canale a cui mi riferisco
						//::::::::::::::::::::::::::::::::::::::::
						
						g.DrawString(
							((ADCSetting)m_adctotune[iAD]).Name+":",
							lblDescription.Font,
							System.Drawing.Brushes.Black,
							ax,
							ay);
						int ivalue = m_measuredvalues[iAD,m_sampleindex];
						// Shows the raw value shifted right by 4 alongside the raw value, e.g.
						// 4660 is shown as "291 (4660)".
						string stringtoshow = string.Format("{0} ({1})",ivalue>>4,ivalue);
						
						// Red means not yet read or still unstable, and blue means the last burst
						// was stable.
						if(m_firstread)
							g.DrawString(App.Resources.GetString("STRING_ADC_READING"),
								lblDescription.Font,
								System.Drawing.Brushes.Red,
								ax+30,ay);
						else if(m_stable)
							g.DrawString(stringtoshow,
								lblDescription.Font,
								System.Drawing.Brushes.Blue,
								ax+30,ay);
						else
							g.DrawString(stringtoshow,
								lblDescription.Font,
								System.Drawing.Brushes.Red,
								ax+30,ay);
						ay+=15;
						if(ay>=lblDescription.Bottom+20+180)
						{
							ay = lblDescription.Bottom+20;
							ax+=105;
						}
					}
					ax = lblDescription.Left;
					if(m_stable)
						g.DrawString(
							"INGRESSI STABILI",
							lblDescription.Font,
							System.Drawing.Brushes.Blue,
							ax+140,this.panBottom.Top-30);
					else
						g.DrawString(
							"INGRESSI INSTABILI",
							lblDescription.Font,
							System.Drawing.Brushes.Red,
							ax+130,this.panBottom.Top-30);
					break;
				case States.SAMPLE_CALCULUS:

					// This page uses 14 px rows with wrapping at 215 px, so 16 inputs fit per
					// column, with columns 140 px apart.
					ay = lblDescription.Bottom+5;
					//Visualizzo i coefficienti per ogni ingresso
					for(int iAD=0;iAD<=m_measuredvalues.GetUpperBound(0);iAD++)
					{
						//::::::::::::::::::::::::::::::::::::::::
						//Scrivo il canale a cui mi riferisco
						//::::::::::::::::::::::::::::::::::::::::
				
						g.DrawString(
							((ADCSetting)m_adctotune[iAD]).Name+":",
							lblDescription.Font,
							System.Drawing.Brushes.Blue,
							ax,
							ay);
						if(((ADCSetting)m_adctotune[iAD]).TuneCorrect)
							g.DrawString(
								((ADCSetting)m_adctotune[iAD]).Formula(),
								lblDescription.Font,
								System.Drawing.Brushes.Green,
								ax+27,ay);
						else
							g.DrawString(
								"Taratura Errata",
								lblDescription.Font,
								System.Drawing.Brushes.Green,
								ax+27,ay);

						ay+=14;
						if(ay>=lblDescription.Bottom+5+215)
						{
							ay = lblDescription.Bottom+5;
							ax+=140;
						}
					}


					break;
			}
		}

		/// <summary>
		/// From INSERT_SAMPLE with index above 0, Previous returns to measuring the previous
		/// sample, which restarts polling for it. At index 0 it returns to WELCOME. From
		/// SAMPLE_CALCULUS, subtracting 1 gives SAMPLE_TUNING, still on the last sample.
		/// </summary>
		private void btnPrevious_Click(object sender, System.EventArgs e)
		{

			if(State == States.INSERT_SAMPLE)
			{
				if(m_sampleindex >0)
				{
					m_sampleindex--;
					State = States.SAMPLE_TUNING;
					return;
				}
				else if (m_sampleindex==0)
				{
					State = States.WELCOME;
					return;
				}
			}
			if(State == States.SAMPLE_TUNING)
				State = States.INSERT_SAMPLE;
			else if(m_state>0)
				State = (States)((int)m_state-1);
		}

		private void btnClose_Click(object sender, System.EventArgs e)
		{
			// Setting DialogResult closes the modal form, which raises Closing and restores the
			// board.
			this.DialogResult = DialogResult.Cancel;
		}

		/// <summary>
		/// Each tick reads all board ADCs in a burst of 16 reads on the direct channel or 6 through
		/// the protocol, averages them and updates the stability flag. The timer is stopped first
		/// so that ticks cannot overlap while DoEvents runs inside the loop.
		/// </summary>
		private void tmrPolling_Tick(object sender, System.EventArgs e)
		{
			int max_count;

			//#samples

			if(m_protocol==null)
				max_count=16;
			else
				max_count=6;
			tmrPolling.Stop();
			
			// Each ADC occupies 2 bytes, decoded with BitConverter in the machine's byte order.
			byte[] bufferMemory = new byte[m_board.ADCs.Count*2]; //2 byte x ADC
			byte[] tempbuffer = new byte[2];
			double[] doubt= new double[m_board.ADCs.Count];
			bool rd = false;
			m_actualaveragemeasure=1;
			for(int iRead=0;iRead<max_count;iRead++)
			{
				
				this.Invalidate();
				bool b= false;

				if(m_protocol==null)
				{
					if(m_board is ADC4Board ||
						 m_board is IO22MIX || m_board is A2O2)
					{
						// A local, non-compact board is read at the fixed ADC bus address. Remote
						// and compact boards use the board's own ADCAddress.
						if(!m_board.Remote && !(m_board is ADC4Board))
							b = App.Channel.ReadBoardMemory((byte)m_slot,(int)ADCBoard.ADC_BUS_ADDRESS,m_board.ADCs.Count*2,ref bufferMemory);
						else
							b = App.Channel.ReadBoardMemory((byte)m_slot,(int)m_board.ADCAddress,(byte)m_board.ADCs.Count*2,ref bufferMemory);
						System.Threading.Thread.Sleep(100);
					}
					else
					{
						b = App.Channel.ReadBoardMemory((byte)m_slot,(int)m_board.ADCAddress,m_board.ADCs.Count*2,ref bufferMemory);
						
						System.Threading.Thread.Sleep(10);
					}
				}
				else 
				{
					// The protocol reply carries one leading byte before the ADC data, so the copy
					// starts at offset 1.
					byte[] bufferReadSwapOP = new byte[m_board.ADCs.Count*2+1];
					b = m_protocol.ReadMemory(m_board.LocalRemoteSlot,
						(int)m_board.ADCAddress,1+(m_board.ADCs.Count*2),
						ref bufferReadSwapOP,true);
					Array.Copy(bufferReadSwapOP,1,bufferMemory,0,bufferMemory.Length);
					
					System.Threading.Thread.Sleep(10);
					
				}

				if(b)
				{
					for(int j=0;j<m_board.ADCs.Count;j++)
					{
						tempbuffer[0] = bufferMemory[j*2];
						tempbuffer[1] = bufferMemory[j*2+1];
						doubt[j]+=System.BitConverter.ToUInt16(tempbuffer,0);
					}		
				}
				else
				{
					// A single failed read ends the burst, and the tick then switches to
					// COMM_ERROR.
					rd = true;
					break;
				}
				m_actualaveragemeasure++;
				System.Windows.Forms.Application.DoEvents();
			}

			for(int i=0;i<doubt.Length;i++)
			{
				// Averages over the full burst count, e.g. 16 reads summing to 16160 give 1010.
				doubt[i] = doubt[i]/max_count;
			}


			if(!rd)
			{
				m_firstread = false;
				// Input 0 sets stable to true when it is within tolerance, and any input over
				// tolerance clears it, so the flag ends true only if all inputs are within 36
				// counts. For example, a previous value of 1000 and a new value of 1040 differ by
				// 40, which is unstable.
				for(int iAD=0;iAD<m_adctotune.Count;iAD++)
				{
					m_oldmeasuredvalues[iAD,m_sampleindex]=m_measuredvalues[iAD,m_sampleindex]; 
					m_measuredvalues[iAD,m_sampleindex] = (int)doubt[iAD+m_startadindex];
				
					if(Math.Abs(m_oldmeasuredvalues[iAD,m_sampleindex]-
						m_measuredvalues[iAD,m_sampleindex])>MAX_DEVIATION)
					{
						m_stable = false;
					}
					else if(iAD==0)
						m_stable = true;
				}
			}
			else
				State = States.COMM_ERROR;

			// Once a burst is stable, Next is enabled and the timer is not restarted, so polling
			// stops until the state is entered again.
			if(m_stable)
				btnNext.Enabled = true;
			else
				btnNext.Enabled = false;

			this.Invalidate();

			
			if(!m_stable)
				tmrPolling.Start();
		}

		private void UIADCRemoteTuning_Closing(object sender, System.ComponentModel.CancelEventArgs e)
		{
			this.Cursor = Cursors.WaitCursor;
			try
			{
				byte[] b = m_board.GetTuneBuffer();
				if(m_protocol==null)
				{
					if(m_board is ADC4Board)
					{
						// Clears bit 3 of byte 0 (mask 0xF7) and puts back byte 3 from m_olddata1
						// before the buffer is written to EEPROM.
						b[0] = (byte)(b[0]&(0xFF-(1 << 3)));
						b[3] = m_board.m_olddata1;
						App.Channel.WriteBoardEEPROM((byte)m_slot,m_board.CFGAddress,b);
						m_board.ResetBoard();
					}
					else
					{
						m_board.EnableCorrect = true;
						m_board.WriteConfigAIBuffer(null);
						m_board.ResetBoard();
					}
				}
				else
				{
					m_board.EnableCorrect = true;
					m_board.WriteConfigAIBuffer(m_protocol);
					m_protocol.ResetBoard(m_board.LocalRemoteSlot);
				}

			}
			catch
			{
				State = States.COMM_ERROR;
			}
			finally
			{
				// The channel opened in the constructor is always closed here, even after a
				// failure.
				App.Channel.Close();
				this.Cursor = Cursors.Arrow;
			}
		}
	}
}
