/*
 * Guides the user through a two-point calibration of a board's analog outputs and builds a
 * gain/offset table from it. The constructor opens the channel, turns off output correction and
 * watchdog, and drives the outputs to 0. The State property setter redraws the wizard for each
 * step, and in the tuning step it writes the current sample voltage (2 V, then 8 V) to every
 * selected output. Next and Previous walk through the steps and store the voltages the user
 * measures. After the last sample, Calculate turns them into per-output coefficients in BinTable.
 * Closing restores correction and watchdog and closes the channel, so the channel stays open for
 * the whole life of the form.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using RalroVio.Controls;
using SelriVo.Designer;
using SelriVo.Runtime;

namespace PLCSketch.UI
{
	/// <summary>
	/// Descrizione di riepilogo per UIDACCompactTuning.
	/// </summary>
	public class UIDACCompactTuning : System.Windows.Forms.Form
	{
		#region Variables ...
		private System.Windows.Forms.PictureBox pictureBox1;
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.Label lblDescription;
		/// <summary>
		/// Selected DAC objects. Their order sets the order of the text boxes, of the
		/// measured-value rows and of the 4-byte groups in BinTable.
		/// </summary>
		private System.Collections.ArrayList m_dactotune;
		private RalroVio.Controls.exButton btnNext;
		private RalroVio.Controls.exButton btnPrevious;
		private RalroVio.Controls.exButton btnClose;
		private System.Windows.Forms.Label lblTitle;
		States m_state;
		bool m_oldcorrect = false;
		int m_sampleindex;
		int m_maxsamples;
		/// <summary>
		/// Indexed [channel, sample]. The constructor fills every channel with 2 and 8 V, while
		/// prompts, SetDAC and the tolerance check read only channel 0's row.
		/// </summary>
		float[,] m_samples;			//primo indice relativo all'uscita secondo ai valori
		/// <summary>
		/// Filled in btnNext_Click: row c belongs to the c-th entry of m_dactotune, and the column
		/// is m_sampleindex.
		/// </summary>
		float[,] m_measuredvalues;	//stessa cosa
		string[] m_sampleUM;		//u.m. di misura per campioni (stessa per tutti i canali?)
		/// <summary>
		/// Result for the caller. WELCOME resets it to null, and a successful SAMPLE_CALCULUS
		/// assigns the buffer from Calculate.
		/// </summary>
		public byte[] BinTable = null;
		DDCCompact m_tempaddressplc;
		SmartBoard m_board;
		ExTextBox[] m_textboxes;
		/// <summary>
		/// Slot sent with every channel command: RemoteSlot for a remote board, otherwise Slot.
		/// </summary>
		int m_slot;
		bool m_firstread;
		bool m_stable;
		int m_startadindex;
		const int MAX_DEVIATION = 36;
		private RalroVio.Controls.TitleBar panBottom;
		private System.Windows.Forms.Timer tmrPolling;		//timer polling
		private System.Windows.Forms.Panel panVals;
		private System.Windows.Forms.Label lblresults;
		/// <summary>
		/// Highest state that btnNext_Click reaches by plain increment; State++ and State-- rely on
		/// the numeric values of States.
		/// </summary>
		const int MAX_STATES = 4;

		#endregion

		enum States
		{
			COMM_ERROR = 0,
			WELCOME = 1,		//benvenuto
			INSERT_SAMPLE = 2,	//inserire campione e premere continua
			SAMPLE_TUNING = 3,	//aspetta taratura campione
			SAMPLE_CALCULUS = 4,	//esecuzione calcolo parametri
			OTHER_ERROR = 100	
		}

		/// <summary>
		/// The setter stores the step and redraws title, text, buttons and panels for it. A value
		/// with no case changes only m_state.
		/// </summary>
		private States State
		{
			get{ return m_state;}
			set
			{
				m_state = value;
				switch(m_state)
				{
					case States.WELCOME:
						BinTable = null;
						lblresults.Visible = false;
						panVals.Visible = false;
						tmrPolling.Stop();
						lblDescription.Visible = true;
						lblTitle.Text = "Benvenuto nel processo di taratura";
						lblDescription.Text = "Inizio del processo di taratura delle uscite analogiche. Attraverso " +
							"le finestre che seguiranno sarà richiesto di effettuare alcune operazioni sulle uscite" +
							" analogiche del DDC, ciò al fine di effettuare la taratura.\n" +
							"Saranno parte del processo di taratura:";
						btnNext.Enabled = true;
						btnPrevious.Enabled = false;
						btnClose.Caption = "Chiudi";
						btnClose.Enabled = true;

						this.Invalidate();
						break;
					case States.COMM_ERROR:
						lblresults.Visible = false;
						panVals.Visible = false;
						tmrPolling.Stop();
						lblDescription.Visible = true;
						lblTitle.Text = "Errore di comunicazione";
						lblDescription.Text = "La scheda non risponde ai comandi controllare la connessione e ripovare.";
						btnNext.Enabled = false;
						btnPrevious.Enabled = false;
						btnClose.Caption = "Chiudi";
						btnClose.Enabled = true;

						this.Invalidate();
						break;
					case States.OTHER_ERROR:
						lblresults.Visible = false;
						panVals.Visible = false;
						tmrPolling.Stop();
						lblDescription.Visible = true;
						lblTitle.Text = "Errore di Handshake con la scheda";
						lblDescription.Text = "La scheda risponde ai comandi ma non riesce ad effettuare" +
							" l'operazione di reset.";
						btnNext.Enabled = false;
						btnPrevious.Enabled = false;
						btnClose.Caption = "Chiudi";
						btnClose.Enabled = true;

						this.Invalidate();
						break;
					case States.INSERT_SAMPLE:
						lblresults.Visible = false;
						panVals.Visible = false;
						lblTitle.Text = String.Format("Campione numero {0} ({1:##0.0##} {2})",
							m_sampleindex+1,m_samples[0,m_sampleindex],m_sampleUM[0]);
						lblDescription.Text = "Ora sarà applicato il seguente campione alle uscite, effettuare"+
							" la misura della tensione effettiva in uscita e premere Avanti per inserire il valore misurato.";
						btnNext.Enabled = true;
						btnPrevious.Enabled = true;
						btnClose.Caption = "Chiudi";
						btnClose.Enabled = true;

						this.Invalidate();
						break;
					case States.SAMPLE_TUNING:

						this.Invalidate();
						lblDescription.Visible = true;
						try
						{
							// The sample is written before the entry boxes are shown. On failure
							// the setter re-enters itself with COMM_ERROR, and return skips the
							// labels below.
							SetDAC(m_samples[0,m_sampleindex]);
							lblresults.Visible = false;
							panVals.Visible = true;
						}
						catch
						{
							State = States.COMM_ERROR;
							return;
						}
							
						this.Invalidate();
						lblTitle.Text = String.Format("Impostazione tensione in corso con {0:##0.0##} {1}....",
							m_samples[0,m_sampleindex],m_sampleUM[0]);
						lblDescription.Text = "Effettuare la misura delle uscite e riportarle nelle caselle di testo sottostanti.";
						btnNext.Enabled = true;
						btnPrevious.Enabled = true;
						btnClose.Caption = "Chiudi";
						btnClose.Enabled = true;
						

						this.Invalidate();
						break;
					case States.SAMPLE_CALCULUS:

						panVals.Visible = false;
						lblDescription.Visible = true;
						byte[] buffer = null;
						float[] a1 = null;
						float[] b1 = null;
						// On success the formulas are listed and BinTable gets the table; on
						// failure BinTable is left as it was.
						if(Calculate(ref buffer,ref a1,ref b1))
						{
							lblTitle.Text = "Calcolo dei coefficienti di taratura....";
							lblDescription.Text = "I coefficienti di taratura per ogni uscita analogica sono rappresentati dala seguente formula.";
							btnNext.Enabled = false;
							btnPrevious.Enabled = true;
							btnClose.Caption = "Fine";
							btnClose.Enabled = true;
							//generazione delle formule per la visualizzazione
							lblresults.Text = "";
							for(int c=0;c<a1.Length;c++)
							{
								// Example: a=1, b=-0.1 on "AO.1" prints "AO.1: y=1.000x+-0.1" and
								// then "Y=X+-0.1".
								lblresults.Text += String.Format("{0}: y={1:0.000}x+{2}\r\n",
									(m_dactotune[c] as DAC).Name,a1[c],b1[c]);
								if(b1[c] == 0 && a1[c] == 1)
									lblresults.Text += "Y=X\r\n";
								else if(a1[c] == 1)
									lblresults.Text += String.Format("Y=X+{0}\r\n",b1[c]);
								else if(b1[c] == 0)
									lblresults.Text += String.Format("Y={0:0.000}X\r\n",a1[c]);
								else
									lblresults.Text += String.Format("Y={0:0.000}X+{1}\r\n",a1[c],b1[c]);
							}
							lblresults.Visible = true;
							lblresults.Update();
							BinTable = buffer;

							this.Invalidate();
						}
						else
						{
							lblTitle.Text = "Coefficienti di taratura errati....";
							lblDescription.Text = "I coefficienti di taratura sono errati a causa di problemi di misura o sulla scheda.";
							btnNext.Enabled = false;
							btnPrevious.Enabled = true;
							btnClose.Caption = "Fine";
							btnClose.Enabled = true;

							this.Invalidate();
						}
						break;
				}
			}
		}

		/// <summary>
		/// Calcola i parametri a b per la ricalibrazione e li inserisce all'interno di un
		/// buffer di bytes. Ogni canale avrà 4 bytes di dati tali che:
		/// 1byte LOW LSBs1
		/// 1byte HIGH LSBS2
		/// 1byte LOW LSBB2
		/// 1byte HIGH LSBB2
		/// 
		/// Infine pone alle variabili a1 e b1 i valori calcolati per ogni uscita
		/// </summary>
		/// <returns></returns>
		private bool Calculate(ref byte[] buffer,ref float[] a,ref float[] b)
		{
			// Fits y = a·x + b through the points (measured, sample) of each channel. For example,
			// measured 2.1 and 8.1 against samples 2 and 8 give a = 6/6 = 1 and b = 2 − 2.1 =
			// −0.1.
			buffer = new byte[m_dactotune.Count*4];
			a = new float[m_dactotune.Count];
			b = new float[m_dactotune.Count];
			byte[] bytes = new byte[2];
			int index = 0;
			for(int c = 0;c<m_dactotune.Count;c++)
			{
				try
				{
					a[c] = (m_samples[c,1]-m_samples[c,0])/(m_measuredvalues[c,1]-m_measuredvalues[c,0]);
					b[c] = (m_samples[c,0] - a[c] *m_measuredvalues[c,0]);
					// Gain is stored as its deviation from 1, scaled by 65536, so a = 1 gives 0.
					short ss = (short)Math.Round(((a[c]-1)*65536));
					// Offset is scaled by 65536/10, so b = −0.1 gives Math.Round(−655.36) = −655.
					short bb = (short)Math.Round(((b[c])*65536/10));
					// BitConverter follows machine byte order, which puts the low byte first on
					// little-endian hosts, matching the low/high layout described above.
					bytes = BitConverter.GetBytes(ss);
					buffer[index++] = bytes[0];
					buffer[index++] = bytes[1];
					bytes = BitConverter.GetBytes(bb);
					buffer[index++] = bytes[0];
					buffer[index++] = bytes[1];
				}
				catch
				{
					// Any exception stops at once and returns false. The arrays stay allocated,
					// with later channels left at zero.
					return false;
				}
			}
			return true;
		}
		
		/// <summary>
		/// Costruttore
		/// </summary>
		public UIDACCompactTuning(ArrayList dactotune,SmartBoard board)
		{
			InitializeComponent();
			this.Cursor = Cursors.WaitCursor;
			panVals.Visible = false;
			m_oldcorrect = board.AO_EnableCorrect;

			m_startadindex = 0;
			// Rows are sized by board.DACs.Count while the text boxes use m_dactotune.Count. A box
			// past the last row throws in btnNext_Click and is marked red.
			m_samples = new float[board.DACs.Count,2];
			m_measuredvalues = new float[board.DACs.Count,2];
			m_sampleUM = new string[board.DACs.Count];

			
			for(int s=0;s<board.DACs.Count;s++)
			{
				m_samples[s,0] = 2;
				m_samples[s,1] = 8;
				m_sampleUM[s] = "Volt";
			}


			m_tempaddressplc = new DDCCompact();
			Closing += new System.ComponentModel.CancelEventHandler(this.UIDACRemoteTuning_Closing);
			m_dactotune = dactotune;
			m_board = board;
			if(m_board.Remote)
				m_slot = m_board.RemoteSlot;
			else
				m_slot = m_board.Slot;

			this.Text += " " + m_board.Name;
			m_textboxes = new ExTextBox[m_dactotune.Count];
			int top = 0;
			// One label and one text box per selected output, stacked 10 px apart inside panVals.
			// Input is limited to 6 characters by the ANALOG_CUT_DIGIT filter.
			for(int c=0;c<m_dactotune.Count;c++)
			{
				Label lbl = new Label();
				ExTextBox tb = new ExTextBox();
				m_textboxes[c] = tb;
				lbl.Text = (m_dactotune[c] as DAC).Name + " - Misura Rilevata (V)";
				tb.Size =  new Size(100,20);
				tb.ReadOnly = false;
				tb.Enabled = true;
				tb.TextAlign = HorizontalAlignment.Left;
				tb.Filter = ExTextBox.Filters.ANALOG_CUT_DIGIT;
				tb.MaxLength = 6;
				tb.Location = new Point(160,top);
				lbl.Location = new Point(10,top);
				lbl.Size = new Size(150,20);
				lbl.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
				panVals.Controls.Add(tb);
				panVals.Controls.Add(lbl);
				top += tb.Height + 10;
			}
			
			m_sampleindex = 0;
			this.Cursor = Cursors.Arrow;

			try
			{
				// The channel stays open until UIDACRemoteTuning_Closing closes it.
				App.Channel.Open(App.ConnectionType);
				if(App.Channel.PingBoard((byte)m_slot))
				{
					//disattivazioni
					m_board.AOWDTEnabled = false;
					// Correction and watchdog are switched off, register 43 is rewritten from
					// AOFarmBuffer and the board is reset. Closing repeats these steps with both
					// switched back on.
					m_board.CorrectionAOEnabled = false;
					App.Channel.WriteRegisterSS((byte)m_slot,43,m_board.AOFarmBuffer,true);
					m_board.Reset();

					byte[] bb = new byte[]{0xFF};
					App.Channel.WriteRam((byte)m_slot,m_tempaddressplc.INTERNAL_AOSWAREA_ADDRESS,bb);

					// Outputs start at 0 V before the welcome page appears.
					SetDAC(0);
					State = States.WELCOME;
				}
				else
					State = States.COMM_ERROR;
			}
			catch
			{
				// Any exception, including one from Open, shows the communication-error page.
				State = States.COMM_ERROR;
			}
		}

		/// <summary>
		/// Riattiva correzione e watchdog delle uscite e chiude il canale
		/// </summary>
		private void UIDACRemoteTuning_Closing(object sender, System.ComponentModel.CancelEventArgs e)
		{
			try
			{
				// Errors while restoring are swallowed so that closing is never blocked; finally
				// closes the channel in every case.
				m_board.CorrectionAOEnabled = true;
				m_board.AOWDTEnabled = true;
				App.Channel.WriteRegisterSS((byte)m_slot,43,m_board.AOFarmBuffer,true);
				m_board.Reset();
			}
			catch
			{
			}
			finally
			{
				App.Channel.Close();
			}
		}

		/// <summary>
		/// Manda il comando al dac
		/// </summary>
		/// <param name="output">10 V massimi</param>
		private void SetDAC(float output)
		{
			// Scales 0–10 V onto 0–0xFFFF. For example, 2 V gives 0.2·65535 ≈ 13107, truncated by
			// the cast. The same value goes to every selected output.
			byte[] b = BitConverter.GetBytes((ushort)((output/10.0f)*0xFFFF));			
			for(int c=0;c<m_dactotune.Count;c++)
			{
				// The output number comes from the DAC name: "AO.3" gives 2 and a RAM offset of 4,
				// two bytes per output. A name that is not numeric throws FormatException, which
				// callers turn into COMM_ERROR.
				int addchannel = int.Parse((m_dactotune[c] as DAC).Name.Replace("AO.",""))-1;
				App.Channel.WriteRam((byte)m_slot,m_tempaddressplc.INTERNAL_AOAREA_ADDRESS+(addchannel*2),b);
				// Pauses 25 ms after each output write.
				System.Threading.Thread.Sleep(25);
			}
		}
		
		#region Codice generato da Progettazione Windows Form
		/// <summary>
		/// Pulire le risorse in uso.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if(disposing)
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Metodo necessario per il supporto della finestra di progettazione. Non modificare
		/// il contenuto del metodo con l'editor di codice.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIDACRemoteTuning));
			this.pictureBox1 = new System.Windows.Forms.PictureBox();
			this.lblTitle = new System.Windows.Forms.Label();
			this.lblDescription = new System.Windows.Forms.Label();
			this.panBottom = new RalroVio.Controls.TitleBar();
			this.btnClose = new RalroVio.Controls.exButton();
			this.btnPrevious = new RalroVio.Controls.exButton();
			this.btnNext = new RalroVio.Controls.exButton();
			this.tmrPolling = new System.Windows.Forms.Timer(this.components);
			this.panVals = new System.Windows.Forms.Panel();
			this.lblresults = new System.Windows.Forms.Label();
			((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
			this.panBottom.SuspendLayout();
			this.panVals.SuspendLayout();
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
			this.panBottom.Angle = 45F;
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
			this.panBottom.VTextAlign = RalroVio.Controls.VerticalAlignment.Middle;
			// 
			// btnClose
			// 
			this.btnClose.BackColor = System.Drawing.Color.Red;
			this.btnClose.ButtonBorderColor = System.Drawing.Color.FromArgb(((System.Byte)(112)), ((System.Byte)(112)), ((System.Byte)(112)));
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
			this.btnPrevious.ButtonBorderColor = System.Drawing.Color.FromArgb(((System.Byte)(112)), ((System.Byte)(112)), ((System.Byte)(112)));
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
			this.btnNext.ButtonBorderColor = System.Drawing.Color.FromArgb(((System.Byte)(112)), ((System.Byte)(112)), ((System.Byte)(112)));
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
			// 
			// panVals
			// 
			this.panVals.Controls.Add(this.lblresults);
			resources.ApplyResources(this.panVals, "panVals");
			this.panVals.Name = "panVals";
			// 
			// lblresults
			// 
			resources.ApplyResources(this.lblresults, "lblresults");
			this.lblresults.Name = "lblresults";
			// 
			// UIDACRemoteTuning
			// 
			resources.ApplyResources(this, "$this");
			this.BackColor = System.Drawing.SystemColors.Window;
			this.ControlBox = false;
			this.Controls.Add(this.panVals);
			this.Controls.Add(this.lblDescription);
			this.Controls.Add(this.lblTitle);
			this.Controls.Add(this.panBottom);
			this.Controls.Add(this.pictureBox1);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.Name = "UIDACRemoteTuning";
			((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
			this.panBottom.ResumeLayout(false);
			this.panVals.ResumeLayout(false);
			this.panVals.PerformLayout();
			this.ResumeLayout(false);

		}
		#endregion

		private void btnNext_Click(object sender, System.EventArgs e)
		{
			// Going from the prompt to tuning writes the voltage first; the entry boxes are then
			// cleared and reset to black.
			if(State == States.INSERT_SAMPLE)
			{
				//prima imposto il dac e poi
				State = States.SAMPLE_TUNING;

				for(int c=0;c<m_textboxes.Length;c++)
				{
					m_textboxes[c].Text = "";
					m_textboxes[c].ForeColor = Color.Black;
				}
			}
			else if(State == States.SAMPLE_TUNING)
			{
				//leggo i valori delle textbox
				for(int c=0;c<m_textboxes.Length;c++)
				{
					try
					{
						float f = 0f;
						m_textboxes[c].ForeColor = Color.Black;
						// Parsing uses the invariant culture, so the decimal separator must be
						// '.'. A value counts only if it lies within 0.3 of the target: for 2 V,
						// 1.8 is kept and 2.35 is rejected. On a rejected or unparsable box,
						// values from earlier boxes are already stored, and the step does not
						// advance.
						f = float.Parse(m_textboxes[c].Text,System.Globalization.NumberFormatInfo.InvariantInfo);
						if(Math.Abs(f-m_samples[0,m_sampleindex]) < 0.3f)
							m_measuredvalues[c,m_sampleindex] = f;
						else
						{
							m_textboxes[c].ForeColor = Color.Red;
							return;
						}
					}
					catch
					{
						m_textboxes[c].ForeColor = Color.Red;
						return;
					}
				}
				// GetUpperBound(1) is 1 for two samples. After sample 0 the wizard moves to sample
				// 1, and after sample 1 State++ moves from SAMPLE_TUNING (3) to SAMPLE_CALCULUS
				// (4).
				if(m_sampleindex < m_samples.GetUpperBound(1))
				{
					m_sampleindex++;
					State = States.INSERT_SAMPLE;
				}
				else
				{
					State++;
				}
			}
			else if((int)State < MAX_STATES)
				State++;
		}

		private void btnPrevious_Click(object sender, System.EventArgs e)
		{
			// From the second prompt, Back returns to tuning of sample 0 and rewrites its voltage.
			// The final State-- takes SAMPLE_CALCULUS back to SAMPLE_TUNING, which rewrites the
			// last sample.
			if(State == States.INSERT_SAMPLE)
			{
				if(m_sampleindex > 0)
				{
					m_sampleindex--;
					State = States.SAMPLE_TUNING;
				}
				else if(m_sampleindex == 0)
				{
					State = States.WELCOME;
				}
			}
			else if(State == States.SAMPLE_TUNING)
			{
				State = States.INSERT_SAMPLE;
			}
			else if((int)State > 0)
				State--;
		}

		private void btnClose_Click(object sender, System.EventArgs e)
		{
			Cursor = Cursors.WaitCursor;
			// OK is returned only from SAMPLE_CALCULUS, even after a failed calculation; every
			// other state gives Cancel. Setting DialogResult closes a modal form, which runs the
			// Closing handler.
			if(State == States.SAMPLE_CALCULUS)
			{
				this.DialogResult = DialogResult.OK;
			}
			else
				this.DialogResult = DialogResult.Cancel;
		}
	}
}
