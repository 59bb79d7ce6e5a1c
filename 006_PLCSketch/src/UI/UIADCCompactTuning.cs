/*
 * Runs a step-by-step dialog that calibrates a board's analog inputs: for each reference sample
 * the user applies the value to every input, the form polls the board until the readings settle,
 * and a least-squares line is then fitted per input to produce gain and offset coefficients stored
 * back into the ADCSetting objects. The constructor opens the channel, turns board correction off
 * and resets the board, and the Closing handler turns correction back on and closes the channel.
 * The State setter is where each screen is set up, while the Next and Previous handlers move
 * between states and sample indexes. Timer ticks write readings into arrays indexed by input and
 * sample, and OnPaint and the fit read them from there.
 */
using System;
using System.Threading;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows;
using System.Windows.Forms;
using System.Xml.Serialization;
using RalroVio.Controls;
using PLCSketch;


namespace PLCSketch.UI
{
	/// <summary>
	/// Descrizione di riepilogo per UIADCCompactTuning.
	/// </summary>
	public class UIADCCompactTuning : System.Windows.Forms.Form
	{
        private System.Windows.Forms.PictureBox pictureBox1;
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Label lblDescription;
        /// <summary>
        /// Settings being tuned, in the same order as the first dimension of every per-input array
        /// below; entries are cast to ADCSetting wherever they are used.
        /// </summary>
        private System.Collections.ArrayList m_adctotune;
        private exButton btnNext;
        private exButton btnPrevious;
        private exButton btnClose;
        private System.Windows.Forms.Label lblTitle;
        private States m_state;
        /// <summary>
        /// Column of the sample currently being applied and measured, from 0 to m_maxsamples - 1.
        /// </summary>
        private int m_sampleindex;
        /// <summary>
        /// Largest Samples length over all settings; it sets the second dimension of the sample and
        /// measurement arrays.
        /// </summary>
        private int m_maxsamples;
        private float[,] m_samples;
        /// <summary>
        /// Latest averaged raw reading per input and sample, written by the polling tick and used
        /// as the y values of the fit.
        /// </summary>
        private int[,] m_measuredvalues;
        /// <summary>
        /// Reading from the previous tick for the same cell, kept only so the next tick can measure
        /// the change.
        /// </summary>
        private int[,] m_oldmeasuredvalues;

        private int m_actualaveragemeasure;
        private const int MAX_STATES = 4;

        private String[] m_sampleUM;

        /// <summary>
        /// Board whose inputs are calibrated; its ADC list and address are used to read all inputs
        /// in one block.
        /// </summary>
        private SmartBoard m_board;

        /// <summary>
        /// Bus address used for every channel call, taken from RemoteSlot or Slot depending on the
        /// board's Remote flag.
        /// </summary>
        private int m_slot;

        /// <summary>
        /// True until the first successful tick after entering INSERT_SAMPLE, so OnPaint shows a
        /// reading-in-progress text in place of values.
        /// </summary>
        private bool m_firstread;

        /// <summary>
        /// Set by each tick to true only when every input moved by at most MAX_DEVIATION since the
        /// previous tick.
        /// </summary>
        private bool m_stable;

        /// <summary>
        /// Position in board.ADCs of the first tuned input; reading i of the tuned list is taken
        /// from board position i plus this offset.
        /// </summary>
        private int m_startadindex;

        /// <summary>
        /// Largest change in raw units between two consecutive ticks that still counts as stable.
        /// </summary>
        private const int MAX_DEVIATION = 36;

        private TitleBar panBottom;
        private System.Windows.Forms.Timer tmrPolling;

        /// <summary>
        /// Possibili stati della macchina comunica errore di comunicazione
        /// di messaggio e errori sconosciuti.
        /// </summary>
        private enum States : int
        {
            /// <summary>
            /// The arithmetic in the Next and Previous handlers depends on COMM_ERROR through
            /// SAMPLE_CALCULUS being the consecutive values 0 to 4; OTHER_ERROR sits far outside
            /// that range.
            /// </summary>
            COMM_ERROR = 0,
            WELCOME,
            INSERT_SAMPLE,
            SAMPLE_TUNING,
            SAMPLE_CALCULUS,
            OTHER_ERROR = 100
        }

        /// <summary>
        /// Setting the state rebuilds the screen for it and starts or stops polling; only
        /// SAMPLE_TUNING starts the timer, and SAMPLE_CALCULUS also computes the coefficients.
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
                // Each case refreshes labels and button states and then calls Invalidate so
                // OnPaint draws the list that belongs to the new state.
                switch (m_state)
                {
                    case States.WELCOME:
                        tmrPolling.Stop();
                        lblDescription.Visible = true;
                        lblTitle.Text = "Benvenuto nel processo di taratura";
                        lblDescription.Text = "Inizio del processo di taratura degli ingressi analogici. " +
                            "Attraverso le finestre che seguiranno sarà richiesto di " +
                            "effettuare alcune operazioni sugli ingressi analogici del PLC, ciò al " +
                            "fine di effettuare la taratura di questi ingressi.\n" +
                            "Saranno parte del processo di taratura:";
                        btnNext.Enabled = true;
                        btnPrevious.Enabled = false;
                        btnClose.Caption = "Chiudi";
                        btnClose.Enabled = true;
                        this.Invalidate();
                        break;
                    case States.COMM_ERROR:
                        tmrPolling.Stop();
                        lblDescription.Visible = true;
                        lblTitle.Text = "Errore di comunicazione";
                        lblDescription.Text = "La scheda non risponde ai comandi controllare la connessione " +
                            "e ripovare.";
                        btnNext.Enabled = false;
                        btnPrevious.Enabled = false;
                        btnClose.Caption = "Chiudi";
                        btnClose.Enabled = true;
                        this.Invalidate();
                        break;
                    case States.OTHER_ERROR:
                        tmrPolling.Stop();
                        lblDescription.Visible = true;
                        lblTitle.Text = "Errore di Handshake con la scheda";
                        lblDescription.Text = "La scheda risponde ai comandi ma non riesce ad effettuare " +
                            "l'operazione di reset.";
                        btnNext.Enabled = false;
                        btnPrevious.Enabled = false;
                        btnClose.Caption = "Chiudi";
                        btnClose.Enabled = true;
                        this.Invalidate();
                        break;
                    case States.INSERT_SAMPLE:
                        m_stable = false;
                        m_firstread = true;
                        tmrPolling.Stop();
                        lblDescription.Visible = true;
                        // Copies reference values and units again from the settings; this needs
                        // every setting to have at least m_maxsamples samples, since Samples is
                        // indexed up to that bound.
                        for (int i = 0; i <= m_measuredvalues.GetUpperBound(0); i++)
                        {
                            for (int j = 0; j <= m_measuredvalues.GetUpperBound(1); j++)
                            {
                                m_samples[i, j] = ((ADCSetting)m_adctotune[i]).Samples[j];
                            }
                            m_sampleUM[i] = ((ADCSetting)m_adctotune[i]).UMSample;
                        }
                        // The title shows only the first input's reference value and unit; with
                        // format ##0.0## a value of 2.5 prints as 2.5 and 10 prints as 10.0.
                        lblTitle.Text = String.Format("Campione numero {0} ({1:##0.0##} {2})", (m_sampleindex + 1),
                            m_samples[0, m_sampleindex], m_sampleUM[0]);
                        lblDescription.Text = "Applicare il campione richiesto a tutti gli ingressi analogici in " +
                            "fase di taratura, premere Avanti per procedere con la verifica di stabilita " +
                            "e la misura.";
                        // Next leads to SAMPLE_TUNING; Previous goes back to the previous sample
                        // or to WELCOME.
                        btnNext.Enabled = true;
                        btnPrevious.Enabled = true;
                        btnClose.Caption = "Chiudi";
                        btnClose.Enabled = true;
                        this.Invalidate();
                        break;
                    case States.SAMPLE_TUNING:
                        // Polling starts before the labels are changed; the first tick fires after
                        // the 500 ms interval.
                        tmrPolling.Start();
                        m_stable = false;
                        this.Invalidate();
                        lblDescription.Visible = true;
                        for (int i = 0; i <= m_measuredvalues.GetUpperBound(0); i++)
                        {
                            for (int j = 0; j <= m_measuredvalues.GetUpperBound(1); j++)
                            {
                                m_samples[i, j] = ((ADCSetting)m_adctotune[i]).Samples[j];
                            }
                            m_sampleUM[i] = ((ADCSetting)m_adctotune[i]).UMSample;
                        }
                        lblTitle.Text = String.Format("Misura in corso con {0:##0.0##} {1}....", m_samples[0, m_sampleindex], m_sampleUM[0]);
                        lblDescription.Text = "In questo momento si sta effettuando la misura degli ingressi, " +
                            "prima di procedere con il prossimo campione si dovrà attendere che i valori " +
                            "siano tutti quanti stabili.";
                        // Next stays disabled until a tick finds all inputs stable and enables it.
                        btnNext.Enabled = false;
                        btnPrevious.Enabled = true;
                        btnClose.Caption = "Chiudi";
                        btnClose.Enabled = true;
                        this.Invalidate();
                        break;
                    case States.SAMPLE_CALCULUS:
                        tmrPolling.Stop();
                        lblDescription.Visible = true;
                        for (int i = 0; i <= m_measuredvalues.GetUpperBound(0); i++)
                        {
                            for (int j = 0; j <= m_measuredvalues.GetUpperBound(1); j++)
                            {
                                m_samples[i, j] = ((ADCSetting)m_adctotune[i]).Samples[j];
                            }
                            m_sampleUM[i] = ((ADCSetting)m_adctotune[i]).UMSample;
                        }
                        lblTitle.Text = "Calcolo dei coefficienti di taratura....";
                        lblDescription.Text = "I coefficienti di taratura per ogni ingresso analogico " +
                            "sono rappresentati dai seguenti polinomi di interpolazione calcolati " +
                            "attraverso regressione lineare.";
                        btnNext.Enabled = false;
                        btnPrevious.Enabled = true;
                        btnClose.Caption = "Fine";
                        btnClose.Enabled = true;
                        // For each input a straight line y = p1 x + p0 is fitted, where x is the
                        // reference sample scaled by the setting's Ca and Cb and y is the measured
                        // raw value; sumd collects x*y and sumxd collects y.
                        for (int i = 0; i <= m_measuredvalues.GetUpperBound(0); i++)
                        {
                            double p1 = 1.0;
                            double p0 = 0.0;
                            double sumd = 0.0;
                            double sumxd = 0.0;
                            double sumx = 0.0;
                            double sumxx = 0.0;
                            // n is the number of sample columns, the same for all inputs.
                            double n = m_measuredvalues.GetUpperBound(1) + 1;
                            double[] xi = new double[m_samples.Length];

                            //least square method
                            for (int j = 0; j < n; j++)
                            {
                                xi[j] = (double)m_samples[i, j] *
                                    ((ADCSetting)m_adctotune[i]).Ca + ((ADCSetting)m_adctotune[i]).Cb;
                                sumd += m_measuredvalues[i, j] * xi[j];
                                sumx += xi[j];
                                sumxx += xi[j] * xi[j];
                                sumxd += m_measuredvalues[i, j];
                            }
                            // Least-squares slope and intercept. Example: x = 0 and 1000 with
                            // readings 10 and 1010 gives n = 2, sumx = 1000, sumxx = 1000000, sumd
                            // = 1010000, sumxd = 1020, so p1 = 1.0 and p0 = 10.
                            p1 = (n * sumd - sumx * sumxd) / (n * sumxx - sumx * sumx);
                            p0 = (sumxd * sumxx - sumx * sumd) / (n * sumxx - sumx * sumx);

                            ((ADCSetting)m_adctotune[i]).a = (float)(1.0 / p1);
                            ((ADCSetting)m_adctotune[i]).b = (float)-p0;
                            // A gain between 0.5 and 1.5 counts as a good tuning; if all x are
                            // equal the denominator is zero, a ends up as 0 or NaN, and the test
                            // fails.
                            if (((ADCSetting)m_adctotune[i]).a >= 0.5 && ((ADCSetting)m_adctotune[i]).a <= 1.5)
                            {
                                ((ADCSetting)m_adctotune[i]).TuneCorrect = true;
                            }
                            else
                            {
                                ((ADCSetting)m_adctotune[i]).TuneCorrect = false;
                            }
                        }
                        this.Invalidate();
                        break;
                }

            }
        }

        /// <summary>
        /// adctotune must hold at least one ADCSetting, because the first entry is read without a
        /// check; these objects receive the computed coefficients.
        /// </summary>
        public UIADCCompactTuning(ref System.Collections.ArrayList adctotune, SmartBoard board)
        {

            //
            // Necessario per il supporto della finestra di progettazione
            //
            this.InitializeComponent();
            // The wait cursor covers the channel opening and the board reset below and is restored
            // in the finally block.
            this.Cursor = Cursors.WaitCursor;

            int i = 0;
            m_startadindex = 0;
            ADCSetting as1 = (ADCSetting)adctotune[0];

            // Finds the board input whose name, with dots removed, equals the first setting's
            // name; if none matches the offset stays 0.
            foreach (ADC ad in board.ADCs)
            {
                if (as1.Name == ad.Name.Replace(".", ""))
                {
                    m_startadindex = i;
                    break;
                }
                i++;
            }

            // Subscribed here so that every close, through any path, runs the
            // restore-and-close-channel handler.
            this.Closing += new CancelEventHandler(this.UIADCRemoteTuning_Closing);
            m_adctotune = adctotune;
            m_board = board;

            if (m_board.Remote)
            {
                m_slot = m_board.RemoteSlot;
            }
            else
            {
                m_slot = m_board.Slot;
            }

            this.Text += " " + m_board.Name;
            m_sampleindex = 0;
            m_maxsamples = 0;
            // Arrays are sized by the longest sample list so that one column index covers every
            // input.
            for (int i1 = 0; i1 < m_adctotune.Count; i1++)
            {
                if (((ADCSetting)m_adctotune[i1]).Samples.Length > m_maxsamples)
                {
                    m_maxsamples = ((ADCSetting)m_adctotune[i1]).Samples.Length;
                }
            }
            m_measuredvalues = new Int32[m_adctotune.Count, m_maxsamples];
            m_oldmeasuredvalues = new Int32[m_adctotune.Count, m_maxsamples];
            m_samples = new float[m_adctotune.Count, m_maxsamples];
            m_sampleUM = new String[m_adctotune.Count];
            for (int j = 0; j < m_adctotune.Count; j++)
            {
                for (int j1 = 0; j1 <= m_samples.GetUpperBound(1); j1++)
                {
                    m_samples[j, j1] = ((ADCSetting)m_adctotune[j]).Samples[j1];
                }
                m_sampleUM[j] = ((ADCSetting)m_adctotune[j]).UMSample;
            }

            try
            {
                // The channel stays open for the life of the dialog and is closed only by the
                // Closing handler.
                App.Channel.Open(App.ConnectionType);
                tmrPolling.Interval = 500;
                // If the ping fails the dialog shows the communication error, and if the ping
                // succeeds but Reset returns false it shows the handshake error.
                if (App.Channel.PingBoard((byte)(m_slot)))
                {
                    //resetting board
                    m_board.UIAndCorrectionEnabled = false;
                    m_board.CorrectionEnabled = false;
                    App.Channel.WriteRegisterSS64((byte)m_slot, 0x27, m_board.AIBuffer, true);
                    App.Channel.WriteRegisterSS64((byte)m_slot, 0x2C, m_board.AIFarmBuffer, true);
                    if (m_board.Reset() == true)
                    {
                        this.State = States.WELCOME;
                    }
                    else
                    {
                        this.State = States.OTHER_ERROR;
                    }
                }
                else
                {
                    this.State = States.COMM_ERROR;
                }

            }
            catch (Exception)
            {
                // Any exception during setup, including a failure to open the channel, is shown as
                // a communication error.
                this.State = States.COMM_ERROR;
            }
            finally
            {
                this.Cursor = Cursors.Arrow;
            }
        }

        /// <summary>
        /// Pulire le risorse in uso.
        /// </summary>
        protected override void Dispose( bool disposing )
		{
			// Only managed components such as the polling timer are released here; the channel is
			// closed by the Closing handler.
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIADCRemoteTuning));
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
            this.panBottom.VTextAlign = RalroVio.Controls.VerticalAlignment.Top;
            // 
            // btnClose
            // 
            this.btnClose.BackColor = System.Drawing.Color.Red;
            this.btnClose.ButtonBorderColor = System.Drawing.Color.Black;
            this.btnClose.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnClose.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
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
            this.btnPrevious.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnPrevious.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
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
            this.btnNext.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnNext.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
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
        /// From INSERT_SAMPLE it starts measuring; from SAMPLE_TUNING it moves to the next sample
        /// while one remains, otherwise the state number goes up by one, so WELCOME leads to
        /// INSERT_SAMPLE and the last sample leads to SAMPLE_CALCULUS.
        /// </summary>
        private void btnNext_Click(object sender, EventArgs e)
        {
            if (this.State == States.INSERT_SAMPLE)
            {
                this.State = States.SAMPLE_TUNING;
            }
            else
                if (this.State == States.SAMPLE_TUNING && m_sampleindex < m_samples.GetUpperBound(1))
                {
                    m_sampleindex++;
                    this.State = States.INSERT_SAMPLE;
                }
                else
                    if (this.State < States.SAMPLE_CALCULUS)
                    {
                        // Error states never reach here with an effect: OTHER_ERROR is above
                        // SAMPLE_CALCULUS and both error states disable Next.
                        this.State++;
                    }
        }

        /// <summary>
        /// Draws a per-input list below the description label for WELCOME, SAMPLE_TUNING and
        /// SAMPLE_CALCULUS and nothing extra in the other states.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            Graphics g;
            g = e.Graphics;
            base.OnPaint(e);

            int top;
            int left;

            top = lblDescription.Bottom + 20;
            left = lblDescription.Left;
            switch (m_state)
            {
                case States.WELCOME:
                    for (int i = 0; i <= m_measuredvalues.GetUpperBound(0); i++)
                    {
                        g.DrawString(((ADCSetting)m_adctotune[i]).Name, lblDescription.Font, Brushes.Black, left, top);
                        top += 15;
                        // After 12 rows of 15 pixels (180 pixels) the list starts a new column 105
                        // pixels to the right.
                        if (top >= 180 + lblDescription.Bottom + 20)
                        {
                            top = lblDescription.Bottom + 20;
                            left += 105;
                        }
                    }
                    break;
                case States.SAMPLE_TUNING:
                    for (int i = 0; i <= m_measuredvalues.GetUpperBound(0); i++)
                    {
                        g.DrawString(((ADCSetting)m_adctotune[i]).Name + ":", lblDescription.Font, Brushes.Black, left, top);
                        // The value shown is the raw reading shifted right by 4 with the raw value
                        // in brackets, so 1040 prints as 65 (1040).
                        int j = m_measuredvalues[i, m_sampleindex];
                        String s = String.Format("{0} ({1})", j >> 4, j);
                        // Red means not yet read or still moving and blue means stable.
                        if (m_firstread == true)
                        {
                            g.DrawString(App.Resources.GetString("STRING_ADC_READING"), lblDescription.Font,
                                Brushes.Red, left + 30, top);
                        }
                        else
                            if (m_stable == true)
                            {
                                g.DrawString(s, lblDescription.Font, Brushes.Blue, left + 30, top);
                            }
                            else
                            {
                                g.DrawString(s, lblDescription.Font, Brushes.Red, left + 30, top);
                            }

                        top += 15;
                        if (top >= 180 + lblDescription.Bottom + 20)
                        {
                            top = lblDescription.Bottom + 20;
                            left += 105;
                        }
                    }
                    // The stability banner is placed just above the bottom button panel.
                    left = lblDescription.Left;
                    if (m_stable)
                    {
                        g.DrawString("INGRESSI STABILI", lblDescription.Font, Brushes.Blue, left + 140, panBottom.Top - 30);
                    }
                    else
                    {
                        g.DrawString("INGRESSI INSTABILI", lblDescription.Font, Brushes.Red, left + 130, panBottom.Top - 30);
                    }
                    break;
                case States.SAMPLE_CALCULUS:
                    // The formula list starts closer to the label and wraps after 16 rows of 14
                    // pixels, since 16 times 14 is the first multiple reaching 215, into columns
                    // 140 pixels apart.
                    top = lblDescription.Bottom + 5;
                    for (int i = 0; i <= m_measuredvalues.GetUpperBound(0); i++)
                    {
                        g.DrawString(((ADCSetting)m_adctotune[i]).Name + ":", lblDescription.Font, Brushes.Blue, left, top);
                        // Formula is drawn only for inputs whose gain passed the range check in
                        // SAMPLE_CALCULUS.
                        if (((ADCSetting)m_adctotune[i]).TuneCorrect)
                        {
                            g.DrawString(((ADCSetting)m_adctotune[i]).Formula(),
                                lblDescription.Font, Brushes.Green, left + 27, top);
                        }
                        else
                        {
                            g.DrawString("Taratura Errata", lblDescription.Font, Brushes.Green, left + 27, top);
                        }
                        top += 14;
                        if (top >= 215 + lblDescription.Bottom + 5)
                        {
                            top = lblDescription.Bottom + 5;
                            left += 140;
                        }
                    }
                    break;

            }
        }

        /// <summary>
        /// From INSERT_SAMPLE it goes back to measuring the previous sample, or to WELCOME at
        /// sample 0; SAMPLE_TUNING returns to INSERT_SAMPLE; any other state above COMM_ERROR drops
        /// by one, so SAMPLE_CALCULUS returns to SAMPLE_TUNING on the last sample.
        /// </summary>
        private void btnPrevious_Click(object sender, EventArgs e)
        {
            if (this.State == States.INSERT_SAMPLE)
            {
                if (m_sampleindex > 0)
                {
                    m_sampleindex--;
                    // Re-measuring an earlier sample compares new ticks against the values already
                    // stored for that column.
                    this.State = States.SAMPLE_TUNING;
                    return;
                }
                else
                    if (m_sampleindex == 0)
                    {
                        this.State = States.WELCOME;
                        return;
                    }
            }
            if (this.State == States.SAMPLE_TUNING)
            {
                this.State = States.INSERT_SAMPLE;
            }
            else
            {
                if (this.State > States.COMM_ERROR)
                {
                    this.State--;
                }
            }
        }


        /// <summary>
        /// Setting DialogResult on a form shown as a modal dialog closes it, which runs the Closing
        /// handler that restores the board.
        /// </summary>
        private void btnClose_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
        }

        /// <summary>
        /// Performs one polling round: it stops the timer, averages 16 block reads of all board
        /// inputs, checks the change against the previous round and restarts the timer only while
        /// the inputs are still moving.
        /// </summary>
        private void tmrPolling_Tick(object sender, EventArgs e)
        {
            int MAXMISURE = 16;
            // The timer is stopped for the whole round so that ticks cannot overlap while DoEvents
            // lets other messages run.
            tmrPolling.Stop();
            // Each board input takes two bytes in the block read from ADCAddress.
            Byte[] rxBuffer = new Byte[m_board.ADCs.Count * 2];
            Byte[] buffer_value = new Byte[2];
            double[] RealValueInMilliVolt = new Double[m_board.ADCs.Count];

            bool buserr = false;
            m_actualaveragemeasure = 1;

            for (int j = 0; j < MAXMISURE; j++)
            {
                this.Invalidate();
                if (App.Channel.ReadBoardMemory((Byte)(m_slot), (int)m_board.ADCAddress,
                    (Byte)(m_board.ADCs.Count * 2), ref rxBuffer) == true)
                {
                    for (int i = 0; i < m_board.ADCs.Count; i++)
                    {
                        buffer_value[0] = rxBuffer[i * 2];
                        buffer_value[1] = rxBuffer[i * 2 + 1];
                        // Each pair of bytes is read as an unsigned 16-bit value in the host's
                        // byte order and added to that input's running sum.
                        RealValueInMilliVolt[i] += BitConverter.ToUInt16(buffer_value, 0);
                    }
                }
                else
                {
                    buserr = true;
                    break;
                }
                m_actualaveragemeasure++;
                // DoEvents keeps the dialog painting and responding to buttons during the 16
                // reads.
                System.Windows.Forms.Application.DoEvents();
            }
            for (int i = 0; i < RealValueInMilliVolt.Length; i++)
            {
                // The sum is always divided by 16, even when a read failed early; in that case the
                // averages are not used, because the state switches to COMM_ERROR.
                RealValueInMilliVolt[i] = (RealValueInMilliVolt[i] / MAXMISURE);
            }

            if (buserr == false)
            {
                m_firstread = false;

                // Inputs start as stable, and any input that moved by more than MAX_DEVIATION
                // clears the flag; for example 1000 followed by 1040 differs by 40 and counts as
                // unstable, while 1000 followed by 1030 is stable.
                m_stable = true;
                for (int i = 0; i < m_adctotune.Count; i++)
                {
                    m_oldmeasuredvalues[i, m_sampleindex] = m_measuredvalues[i, m_sampleindex];
                    // The board average at position i + m_startadindex is stored, so the tuned
                    // inputs are expected to be consecutive on the board in the same order as the
                    // list.
                    m_measuredvalues[i, m_sampleindex] = (int)(RealValueInMilliVolt[i + m_startadindex]);
                    if (Math.Abs(m_oldmeasuredvalues[i, m_sampleindex] - m_measuredvalues[i, m_sampleindex]) > MAX_DEVIATION)
                    {
                        m_stable = false;
                    }
                }
            }

            else
            {
                this.State = States.COMM_ERROR;
            }
            // If the user pressed Previous during the round, or a read failed, the state has
            // changed and polling stops here without touching Next.
            if (this.State != States.SAMPLE_TUNING)
            {
                return;
            }
            if (m_stable == true)
            {
                btnNext.Enabled = true;
            }
            else
            {
                btnNext.Enabled = false;
            }
            this.Invalidate();
            // Once every input is stable polling ends and the readings for this sample stay as
            // they are until Next or Previous.
            if (m_stable == false)
            {
                tmrPolling.Start();
            }
        }


        /// <summary>
        /// Restores the board when the dialog closes: it turns the UI and correction back on,
        /// writes both buffers back and resets the board, then always closes the channel even if
        /// those steps throw.
        /// </summary>
        private void UIADCRemoteTuning_Closing(object sender, CancelEventArgs e)
        {
            this.Cursor = Cursors.WaitCursor;
            try
            {
                m_board.UIEnabled = true;
                m_board.CorrectionEnabled = true;
                App.Channel.WriteRegisterSS((byte)(m_slot), 0x27, m_board.AIBuffer, true);
                App.Channel.WriteRegisterSS((byte)(m_slot), 0x2C, m_board.AIFarmBuffer, true);
                m_board.Reset();
            }
            catch (Exception)
            {
                // A failure while restoring is only shown as a communication error; the close
                // itself still goes ahead.
                this.State = States.COMM_ERROR;
            }
            finally
            {
                App.Channel.Close();
                this.Cursor = Cursors.Arrow;
            }
        }

    }
}
