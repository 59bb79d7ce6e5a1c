/*
 * A wizard dialog that calibrates a PLC's analog inputs. The constructor opens the channel and
 * pings the PLC. The user then applies one reference sample at a time while a timer polls the
 * PLC's analog area until every input reading settles. Finally a linear regression is fitted per
 * input, and the coefficients are written back into the ADCSetting objects of the caller's list.
 * The State setter drives everything: it refreshes labels, buttons and the timer, while the Next
 * and Previous handlers move it together with m_sampleindex. The timer handler fills the current
 * column of m_measuredvalues, which OnPaint displays and SAMPLE_CALCULUS consumes.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using System.Timers;

namespace PLCSketch.UI
{
	/// <summary>
	/// Gestisce la procedura di taratura degli ingressi ADC al PLC
	/// </summary>
	public partial class UIADCTuning : System.Windows.Forms.Form
	{
        /// <summary>
        /// Largest change in raw counts between two consecutive averaged readings of an input that
        /// still counts as stable; e.g. 1000 followed by 1040 differs by 40, so the step stays
        /// unstable.
        /// </summary>
        private const int MAX_DEVIATION = 36;

		/// <summary>
		/// Le possibili fasi della procedura
		/// </summary>
		private enum States
		{
			/// <summary>
			/// Order matters: Next and Previous step through these by integer value (COMM_ERROR is
			/// 0, SAMPLE_CALCULUS is 4), so inserting a member changes navigation and MAX_STATES.
			/// </summary>
			COMM_ERROR,
			WELCOME,
			INSERT_SAMPLE,
			SAMPLE_TUNING,
			SAMPLE_CALCULUS,
			
		}
		/// <summary>
		/// Integer value of the last state; Next stops advancing once State reaches it.
		/// </summary>
		private const int MAX_STATES = 4;
		private States m_state;

		/// <summary>
		/// Stato del dialogo. Cambiandolo, il dialogo viene aggiornato per la nuova fase.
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

				// Every case stops the acquisition timer except SAMPLE_TUNING, which starts it, so
				// the PLC is polled only during a tuning step.
				switch(m_state)
				{
                    case States.WELCOME:
                        m_timer.Stop();
                        lblDescription.Visible = true;
                        lblTitle.Text = "Benvenuto nel processo di taratura";
                        lblDescription.Text = "Inizio del processo di taratura degli ingressi analogici. Attraverso le finestre che seguiranno sarà richiesto di effettuare alcune operazioni sugli ingressi analogici del PLC, ciò al fine di effettuare la taratura di questi ingressi.\nSaranno parte del processo di taratura:";
                        btnNext.Enabled = true;
                        btnPrevious.Enabled = false;
                        btnClose.Caption = "Chiudi";
                        btnClose.Enabled = true;
                        this.Invalidate();
                        break;

                    case States.COMM_ERROR:
                        m_timer.Stop();
                        lblDescription.Visible = true;
                        lblTitle.Text = "Errore di comunicazione";
                        lblDescription.Text = "Il PLC selezionato non risponde ai comandi controllare la connessione e ripovare.";
                        btnNext.Enabled = false;
                        btnPrevious.Enabled = false;
                        btnClose.Caption = "Chiudi";
                        btnClose.Enabled = true;
                        this.Invalidate();
                        break;
                    
					case States.INSERT_SAMPLE:
                        // Resetting both flags makes the following tuning step show the reading
                        // placeholder until its first averaged read completes.
                        m_stable = false;
                        m_firstread = true;
                        m_timer.Stop();
						lblDescription.Visible = true;
                        

                        // Sample values and units are copied again from the settings, so the title
                        // always shows the current list contents; the title uses input 0's sample
                        // and unit.
                        for (int adccount = 0; adccount <= m_measuredvalues.GetUpperBound(0); adccount++)
                        {
                            for (int samplecount = 0; samplecount <= m_measuredvalues.GetUpperBound(1); samplecount++)
                            {
                                m_samples[adccount, samplecount] = ((ADCSetting)m_adctotune[adccount]).Samples[samplecount];
                            }
                            m_sampleUM[adccount] = ((ADCSetting)m_adctotune[adccount]).UMSample;
                        }
						
						// Titoli e descrizioni
						lblTitle.Text = string.Format("Campione numero {0} ({1:##0.0##} {2})", m_sampleindex + 1, m_samples[0,m_sampleindex], m_sampleUM[0]);
						lblDescription.Text = "Applicare il campione richiesto a tutti gli ingressi analogici in fase di taratura, premere Avanti per procedere con la verifica di stabilita e la misura.";
						
						// Comandi visibili/selezionabili
						btnNext.Enabled = true;
						btnPrevious.Enabled = true;
                        btnClose.Caption = "Chiudi";
						btnClose.Enabled = true;

                        this.Invalidate();
                        break;

					case States.SAMPLE_TUNING:
                        // From here m_timer_Elapsed takes over and re-enables Next only when a
                        // pass finds all inputs stable; Next is disabled below until then.
                        m_timer.Start();
                        m_stable = false;
                        this.Invalidate();
						lblDescription.Visible = true;
						
						for (int adccount = 0; adccount <= m_measuredvalues.GetUpperBound(0); adccount++)
						{
							for (int samplecount=0; samplecount <= m_measuredvalues.GetUpperBound(1); samplecount++)
							{
								m_samples[adccount,samplecount] = ((ADCSetting)m_adctotune[adccount]).Samples[samplecount];
							}
							m_sampleUM[adccount] = ((ADCSetting)m_adctotune[adccount]).UMSample;
						}
						
						// Titoli e descrizioni
						lblTitle.Text = string.Format("Misura in corso con {0:##0.0##} {1}....", m_samples[0,m_sampleindex], m_sampleUM[0]);
						lblDescription.Text = "In questo momento si sta effettuando la misura degli ingressi, prima di procedere con il prossimo campione si dovrà attendere che i valori siano tutti quanti stabili.";
						
						// Comandi visibili/selezionabili
						btnNext.Enabled = false;
						btnPrevious.Enabled = true;
                        btnClose.Caption = "Chiudi";
						btnClose.Enabled = true;

                        
						
                        this.Invalidate();
						break;

					case States.SAMPLE_CALCULUS:
                        m_timer.Stop();
						lblDescription.Visible = true;

                        for (int adccount = 0; adccount <= m_measuredvalues.GetUpperBound(0); adccount++)
                        {
                            for (int samplecount = 0; samplecount <= m_measuredvalues.GetUpperBound(1); samplecount++)
                            {
                                m_samples[adccount, samplecount] = ((ADCSetting)m_adctotune[adccount]).Samples[samplecount];
                            }
                            m_sampleUM[adccount] = ((ADCSetting)m_adctotune[adccount]).UMSample;
                        }

                        // Titoli e descrizioni
						lblTitle.Text = string.Format("Calcolo dei coefficienti di taratura....");
						lblDescription.Text = "I coefficienti di taratura per ogni ingresso analogico sono rappresentati dai seguenti polinomi di interpolazione calcolati attraverso regressione lineare.";
						
						// Comandi visibili/selezionabili
						btnNext.Enabled = false;
						btnPrevious.Enabled = true;
						btnClose.Caption = "Fine";
						btnClose.Enabled = true;

						#region calcolo coefficienti
						// Per input, x is the reading expected from the current Ca and Cb and y
						// the measured reading; PE and b are the least-squares slope and intercept
						// of y against x. Example with Ca=1, Cb=0, samples 0 and 10, measured 2
						// and 22: sums are Σxy=220, Σx=10, Σy=24, Σx²=100, giving PE=2, b=2, so
						// a=0.5 and b=-2 are stored.
						for (int adc = 0; adc <= m_measuredvalues.GetUpperBound(0); adc++)
						{
							double PE = 1;
							double b = 0;

							double sum1 = 0;
							double Media_x = 0;
							double sum2 = 0;
							double numCampioni = 0;
							double sum4 = 0;

							// n is the shared sample count, i.e. the shortest Samples array among
							// the inputs.
							numCampioni = m_measuredvalues.GetUpperBound(1) + 1;
							// Sized to the total element count of m_samples; only the first n
							// slots are used.
							double[] calculatedvalues = new double[m_samples.Length];

							for (int count = 0; count < numCampioni; count++)
							{
								calculatedvalues[count] = (double)m_samples[adc, count] * ((ADCSetting)m_adctotune[adc]).Ca + ((ADCSetting)m_adctotune[adc]).Cb;
								
								sum1 = sum1 + (m_measuredvalues[adc, count] * calculatedvalues[count]);
								sum2 = sum2 + calculatedvalues[count];
								sum4 = sum4 + calculatedvalues[count] * calculatedvalues[count];
								// Despite its name, Media_x accumulates the sum of the measured
								// values, not their mean.
								Media_x = Media_x + m_measuredvalues[adc, count];
							}

							// When all x values are equal (e.g. a single sample), the denominator
							// is zero and the double division yields NaN or infinity rather than
							// throwing.
							PE = (numCampioni * sum1 - sum2 * Media_x) / (numCampioni * sum4 - sum2 * sum2);
							b = (Media_x * sum4 - sum2 * sum1) / (numCampioni * sum4 - sum2 * sum2);

							((ADCSetting)m_adctotune[adc]).a = (float)(1/PE);
							((ADCSetting)m_adctotune[adc]).b = (float)(-b);
						}
						#endregion

						this.Invalidate();
						break;
				}
			}
		}

		/// <summary>
		/// Current sample column, from 0 to m_maxsamples - 1; shared by the state setter, OnPaint
		/// and the timer handler.
		/// </summary>
		private int m_sampleindex;
		private int m_maxsamples;
		
		private float[,] m_samples;
		/// <summary>
		/// Averaged raw readings indexed [input, sample]; m_oldmeasuredvalues holds the previous
		/// pass for the stability comparison.
		/// </summary>
		private int[,] m_measuredvalues;
        private int[,] m_oldmeasuredvalues;
		/// <summary>
		/// Reset to 1 and incremented after each successful read within one timer pass.
		/// </summary>
		private int m_actualaveragemeasure;
		private string[] m_sampleUM;

		private PLC m_plc;

        private System.Timers.Timer m_timer;
        private bool m_firstread;
        private bool m_stable;

		/// <summary>
		/// Costruttore.
		/// </summary>
		/// <param name="adctotune">Caratteristiche degli ingressi ADC da tarare</param>
		/// <param name="plc">Caratteristiche del PLC al quale gli ingressi sono connessi</param>
		public UIADCTuning(ref ArrayList adctotune, PLC plc)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			
			// Only the reference is stored, so the coefficients assigned in SAMPLE_CALCULUS end up
			// in the caller's ADCSetting objects.
			this.m_adctotune = adctotune;
			m_plc = plc;
			this.Text = this.Text + " " + plc.ToString();
            m_timer = new System.Timers.Timer();
            // Delay before each acquisition pass; the pass itself adds at least 16 × 100 ms of
            // sleeps.
            m_timer.Interval = 500; // 0.5 secondi
            m_timer.Enabled = false;
            m_timer.Elapsed += new System.Timers.ElapsedEventHandler(m_timer_Elapsed);

			m_sampleindex = 0;
			m_maxsamples = 0;
			for (int count=0; count<m_adctotune.Count; count++)
			{
				// Keeps the minimum Samples length; an empty list leaves m_maxsamples at 0 and the
				// arrays empty.
				if (count == 0 || ((ADCSetting)m_adctotune[count]).Samples.Length < m_maxsamples)
				{
					m_maxsamples = ((ADCSetting)m_adctotune[count]).Samples.Length;
				}
			}
			// Every per-sample array is sized inputs × shortest Samples array: the inputs are tuned
			// together on the samples they all have.
			m_measuredvalues = new int[m_adctotune.Count,m_maxsamples];
            m_oldmeasuredvalues = new int[m_adctotune.Count, m_maxsamples];
			m_samples = new float[m_adctotune.Count,m_maxsamples];
			
			for (int adccount = 0; adccount <= m_measuredvalues.GetUpperBound(0); adccount++)
			{
				for (int samplecount=0; samplecount <= m_measuredvalues.GetUpperBound(1); samplecount++)
				{
					m_samples[adccount,samplecount] = ((ADCSetting)m_adctotune[adccount]).Samples[samplecount];
				}
			}
 

			m_sampleUM = new string[m_adctotune.Count];
			for (int adccount = 0; adccount < m_adctotune.Count; adccount++)
			{
                m_sampleUM[adccount] = ((ADCSetting)m_adctotune[adccount]).UMSample;
				
			}
			
            // Apre il canale di comunicazione e verifica che il PLC risponda
            try
            {
                // Any exception from opening or pinging lands in the catch and shows COMM_ERROR
                // instead of propagating out of the constructor.
                App.Channel.Open(App.ConnectionType);

                if (App.Channel.Ping(plc.Code))
                {
                    State = States.WELCOME;
                }
                else
                {
                    State = States.COMM_ERROR;
                }
            }
            catch
            {
                State = States.COMM_ERROR;
            }

		}

		/// <summary>
		/// Azione associata alla pressione del tasto btnNext
		/// </summary>
		/// <param name="sender">Controllo nel quale l'evento è stato sollevato </param>
		/// <param name="e">Parametri dell'evento</param>
		private void btnNext_Click(object sender, EventArgs e)
		{
			// Trace: WELCOME → INSERT_SAMPLE (via the last branch) → SAMPLE_TUNING → INSERT_SAMPLE
			// with the next index, and so on; at the last index SAMPLE_TUNING falls through to
			// SAMPLE_CALCULUS.
			if (this.State == States.INSERT_SAMPLE)
			{
                this.State = States.SAMPLE_TUNING;
			}
			else if (State == States.SAMPLE_TUNING && m_sampleindex < m_samples.GetUpperBound(1))
			{
				this.m_sampleindex++;
                this.State = States.INSERT_SAMPLE;
			}
			else if ((int)this.State < MAX_STATES)
			{
				this.State = (States)((int)this.State + 1);
			}
		}

		/// <summary>
		/// Azione associata alla pressione del tasto btnPrevious
		/// </summary>
		/// <param name="sender">Controllo nel quale l'evento è stato sollevato </param>
		/// <param name="e">Parametri dell'evento</param>
		private void btnPrevious_Click(object sender, EventArgs e)
		{
			// Going back from a sample's insert step returns to the previous sample's tuning step,
			// or to WELCOME at index 0; SAMPLE_CALCULUS steps back to the last sample's tuning.
			if (this.State == States.INSERT_SAMPLE)
			{
				if (this.m_sampleindex > 0)
				{
					this.m_sampleindex--;
					this.State = States.SAMPLE_TUNING;
				}
                else if (m_sampleindex == 0)
                {
                    this.State = States.WELCOME;
                }
			}
			else if (this.State == States.SAMPLE_TUNING)
			{
				this.State = States.INSERT_SAMPLE;
			}
			else if ((int)this.State > 0)
			{
				this.State = (States)((int)this.State - 1);
			}
		}

		/// <summary>
		/// Draws the per-state content below lblDescription: input names, live readings, or the
		/// fitted formulas.
		/// </summary>
		protected override void OnPaint(PaintEventArgs e)
		{
			Graphics g = e.Graphics;
			
			base.OnPaint (e);

			// Disegna per il pannello iniziale
			int displacement = lblDescription.Bottom + 20;
			int horloc = lblDescription.Left;
            
			switch (State)
			{
				case States.WELCOME:
                    
                    // Mostra i nomi degli ingressi/i ciascuno su di una linea
					for (int count=0; count <= m_measuredvalues.GetUpperBound(0); count++)
					{
						g.DrawString(((ADCSetting)m_adctotune[count]).Name, lblDescription.Font, Brushes.Black, horloc, displacement);
						// 15 px per line and a wrap at 180 px give twelve names per column, with
						// columns 105 px apart.
						displacement += 15;

						// Disegna su due colonne se non ci stanno tutti i valori
						if (displacement >= lblDescription.Bottom + 20 + 180)
						{
							displacement = lblDescription.Bottom + 20;
							horloc += 105;
						}
					}
					break;

				case States.SAMPLE_TUNING:
					// Mostra gli ingressi ed il rispettivo valore
					for (int count=0; count <= m_measuredvalues.GetUpperBound(0); count++)
					{
						g.DrawString(((ADCSetting)m_adctotune[count]).Name + ":", lblDescription.Font, Brushes.Black, horloc, displacement);
						
						int lettura = m_measuredvalues[count, m_sampleindex];
						// Shows the reading shifted right by 4 bits next to the raw value; e.g.
						// raw 4656 is shown as "291 (4656)".
						string strLettura = string.Format("{0} ({1})", lettura >> 4, lettura);

                        if (m_firstread)
                        {
                            g.DrawString(App.Resources.GetString("STRING_ADC_READING"), lblDescription.Font, Brushes.Red, horloc + 30, displacement);
                        }
                        else if (m_stable)
                        {
                            g.DrawString(strLettura, lblDescription.Font, Brushes.Blue, horloc + 30, displacement);
                        }
                        else
                        {
                            g.DrawString(strLettura, lblDescription.Font, Brushes.Red, horloc + 30, displacement);
                        }

						// Same layout as the welcome list: twelve lines per column.
						displacement += 15;
						
						if (displacement >= 180 + lblDescription.Bottom + 20) 
						{
							displacement = lblDescription.Bottom + 20;
							horloc += 105;
						}
					}
					// Disegna degli indicatori del risultato
					horloc = lblDescription.Left;
					if (m_stable == true)
					{
                        g.DrawString("INGRESSI STABILI", lblDescription.Font, Brushes.Blue, horloc + 140, this.panBottom.Top - 30);
 					}
					else
					{
						g.DrawString("INGRESSI INSTABILI", lblDescription.Font, Brushes.Red, horloc + 130, this.panBottom.Top - 30);
					}
					break;

				case States.SAMPLE_CALCULUS:
					displacement = lblDescription.Bottom + 5;
					int offset = 140;
					for (int count=0; count <= this.m_measuredvalues.GetUpperBound(0); count++)
					{
						string riga = ((ADCSetting)m_adctotune[count]).Name + ":";
						string riga2 = ((ADCSetting)m_adctotune[count]).Formula();
						g.DrawString(riga, lblDescription.Font, Brushes.Blue, horloc, displacement);
						g.DrawString(riga2, lblDescription.Font, Brushes.Green, horloc + 27, displacement);
						// 14 px lines wrapping at 215 px give sixteen formulas per column, with
						// columns 140 px apart.
						displacement += 14;
						
						// Disegna su due colonne se non ci stanno tutti i valori
						if (displacement >= 230 - 15 +  lblDescription.Bottom + 5)
						{
							displacement = lblDescription.Bottom + 5;
							horloc += offset;
						}
					}
					break;

                case States.COMM_ERROR:
                    break;
			}
		}

		/// <summary>
		/// One acquisition pass. It averages 16 reads of the PLC's analog area, compares each input
		/// with the previous pass, and reschedules itself only while some input is unstable and the
		/// dialog is still tuning.
		/// </summary>
		private void m_timer_Elapsed(object sender, ElapsedEventArgs e)
		{
            // Stopping first prevents a new pass from starting while this one is still running.
            m_timer.Stop();
            // 48 two-byte words are read in each request.
            byte[] output = new byte[48 * 2];
            byte[] tmp = new byte[2];
            double[] values = new double[48];
            bool commerror = false;

            // Prove multiple per verificare che i valori siano stabili
            m_actualaveragemeasure = 1;

            for (int count = 0; count < 16; count++)
            {
                this.Invalidate();

                // A failed read aborts the loop and sets commerror, which sends the dialog to
                // COMM_ERROR.
                if (App.Channel.ReadMemory(m_plc.Code, m_plc.AIBINAREA_ADDRESS, 48 * 2, ref output))
                {
                    for (int i = 0; i < 48; i++)
                    {
                        tmp[0] = output[i*2];
                        tmp[1] = output[i*2+1];
                        // Words are decoded in host byte order by BitConverter and summed across
                        // the 16 reads.
                        values[i] += BitConverter.ToUInt16(tmp,0);
                    }
                    System.Threading.Thread.Sleep(100);
                }
                else
                {
                    commerror = true;
                    break;
                }
                m_actualaveragemeasure += 1;
            }

            for (int i = 0; i < 48; i++)
            {
                // Divides the sums by 16 to get the averages; they are used only when every read
                // succeeded.
                values[i] = values[i] / 16;
            } 
            if (commerror == false)
            {
                m_firstread = false;
                m_stable = true;

                for (int count = 0; count < m_adctotune.Count; count++)
                {
                    // The input's channel number comes from its name starting at the third
                    // character; a suffix of 12 selects values[11].
                    int index = Convert.ToInt32(((ADCSetting)m_adctotune[count]).Name.Substring(2, ((ADCSetting)m_adctotune[count]).Name.Length - 2));

                    m_oldmeasuredvalues[count, m_sampleindex] = m_measuredvalues[count, m_sampleindex];
                    m_measuredvalues[count, m_sampleindex] = (int)values[index - 1];
 
                    // The first pass compares against the previous content of the array (initially
                    // 0), so at least two passes are normally needed before all inputs read
                    // stable.
                    if (Math.Abs(m_oldmeasuredvalues[count, m_sampleindex] - m_measuredvalues[count, m_sampleindex]) > MAX_DEVIATION)
                    {
                        m_stable = false;
                    }
                }
            }
            else
            {
                State = States.COMM_ERROR;
            }

            // Abilita il tasto avanti quando tutti i valori sono stabili
            if (this.m_stable == true) this.btnNext.Enabled = true;
            else this.btnNext.Enabled = false;

           this.Invalidate();

            // Se il dato non è stabile riavvia il timer di acquisizione
            if (this.m_stable == false && this.State == States.SAMPLE_TUNING)
            {
                // When the inputs are stable the timer stays stopped, freezing the readings shown
                // for this sample.
                this.m_timer.Start();
            }
          
        }

		private void btnClose_Click(object sender, EventArgs e)
		{
			// Returns Cancel in every state, including when the caption reads "Fine".
			this.DialogResult = DialogResult.Cancel;
		}
	}
}
