/*
 * Guides the user through calibrating a board's analog outputs as a wizard dialog. Two reference
 * voltages are driven onto every selected DAC in turn, the user types the output measured for each
 * DAC, and a gain and offset per output are computed and packed into a CRC-terminated byte table
 * exposed as BinTable. The constructor opens the channel, turns off the board's output correction,
 * resets and pings the board, and then enters WELCOME or COMM_ERROR. The State setter rebuilds the
 * screen and starts the hardware work: SetDAC on entering SAMPLE_TUNING and Calculate on entering
 * SAMPLE_CALCULUS. The Next and Previous handlers move through the wizard by assigning State, and
 * closing the form restores correction and closes the channel.
 */
using System;
using System.Collections;
using System.Drawing;
using System.ComponentModel;
using System.Data;
using System.Text;
using System.Windows.Forms;
using System.IO.Ports;

using CalvoRix;
using RalroVio;
using LorleLor;
using LorleLor.Protocols;
using RalroVio.Controls;

namespace PLCSketch.UI
{
    public class UIDACRemoteTuning : Form
    {
        /// <summary>
        /// The numeric values matter because btnNext_Click and btnPrevious_Click step the state
        /// with ++ and --, so WELCOME (1) → INSERT_SAMPLE (2) → SAMPLE_TUNING (3) → SAMPLE_CALCULUS
        /// (4) must stay consecutive; OTHER_ERROR sits far outside that range.
        /// </summary>
        private enum States
        {           
            COMM_ERROR = 0, /*Errore comunicazione*/
            WELCOME = 1, /*Pagina di benvenuto*/
            INSERT_SAMPLE = 2, /*Inserimento campioni*/
            SAMPLE_TUNING = 3, /*Misure in campioni*/
            SAMPLE_CALCULUS = 4, /*Calcolo coefficienti*/
            OTHER_ERROR = 100 /*Errore di altro tipo*/
        }

        #region Fields

        PictureBox pictureBox1;
        private IContainer components;
        /// <summary>
        /// Holds the packed coefficient table (4 bytes per DAC plus a 2-byte CRC) after a
        /// successful calculation; entering WELCOME resets it to null.
        /// </summary>
        public byte[] BinTable;
        private Label lblDescription;
        
        /// <summary>
        /// List of DAC objects being calibrated; its order fixes the row order of m_samples,
        /// m_measuredvalues, m_textboxes and the entries in BinTable.
        /// </summary>
        private ArrayList m_dactotune;

        private exButton btnNext;
        private exButton btnPrevious;
        private exButton btnClose;
        private Label lblTitle;
        private UIDACRemoteTuning.States m_state;

        /*Variabili inerenti alla calibrazione dei DAC*/
        //se vero indica i DAC sono tarati
        bool m_oldcorrect;
        //indice campione attuale
        int m_sampleindex;
        //massimo numero di campioni possibili
        int m_maxsamples;
        //Campioni dati in uscita
        float[,] m_samples;
        //Valori di uscita misurati
        float[,] m_measuredvalues;
        //Unità di misura dei campioni
        string[] m_sampleUM;
        //PLC temporaneo
        StandAlonePLC m_tempaddressplc;
        //scheda in analisi (per la calibrazione)
        BoardBase m_board;
        //Textbox dove l'utente digiterà i dati letti nei campioni
        ExTextBox[] m_textboxes;
        private bool m_firstread;
        private bool m_stable;
        //indice a cui comincia la lettura
        int m_startadindex;

        //numero di slot utilizzato per il protocollo
        int m_slot;

        /// <summary>
        /// Value in millivolts according to its own comment.
        /// </summary>
        private const int MAX_DEVIATION = 36; //mv

        /// <summary>
        /// Upper bound for the forward ++ step: State is incremented only while its numeric value
        /// is below 4, so Next never goes past SAMPLE_CALCULUS.
        /// </summary>
        private const int MAX_STATES = 4;

        private TitleBar panBottom;
        private Timer tmrPolling;
        /*Fine Variabili inerenti alla Calibrazione delle uscite analogiche*/
        #endregion
        #region Properties
        private UIDACRemoteTuning.States State
        {
            // Reading returns the stored value; all UI and hardware side effects happen only in
            // the setter.
            get { return m_state; }
            set
            {
                // Stored before the switch, so a nested assignment inside a case (SAMPLE_TUNING
                // falling back to COMM_ERROR) overwrites it and wins.
                m_state = value;
                switch (m_state)
                {
                    case States.WELCOME:
                        BinTable = null;
                        lblresults.Visible = false;
                        panVals.Visible = false;
                        tmrPolling.Stop();
                        lblDescription.Visible = true;
                        lblTitle.Text = "Benvenuto nel processo di taratura";
                        lblDescription.Text = "Inizio del processo di taratura delle uscite analogiche. Attraverso le finestre che seguiranno sarà richiesto di effettuare alcune operazioni sulle uscite analogiche del DDC, ciò al fine di effettuare la taratura.\n"
                        +"Saranno parte del processo di taratura:";
                        btnNext.Enabled = true;
                        btnPrevious.Enabled = false;
                        btnClose.Caption = "Chiudi";
                        btnClose.Enabled = true;
                        Invalidate();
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
                        Invalidate();
                        break;
                    case States.OTHER_ERROR:
                        lblresults.Visible = false;
                        panVals.Visible = false;
                        tmrPolling.Stop();
                        lblDescription.Visible = true;
                        lblTitle.Text = "Errore di Handshake con la scheda";
                        lblDescription.Text = "La scheda risponde ai comandi ma non riesce ad effettuare l'operazione di reset.";
                        btnNext.Enabled = false;
                        btnPrevious.Enabled = false;
                        btnClose.Caption = "Chiudi";
                        btnClose.Enabled = true;
                        Invalidate();
                        break;
                    case States.INSERT_SAMPLE:
                        lblresults.Visible = false;
                        panVals.Visible = false;
                        // Only row 0 of m_samples is shown because SetDAC writes the same value to
                        // every output, so the title uses the first DAC's nominal value and unit.
                        lblTitle.Text = string.Format("Campione numero {0} ({1:##0.0##} {2})", m_sampleindex + 1, m_samples[0, m_sampleindex], m_sampleUM[0]);
                        lblDescription.Text = "Ora sarà applicato il seguente campione alle uscite, effettuare la misura della tensione effettiva in uscita e premere Avanti per inserire il valore misurato.";
                        btnNext.Enabled = true;
                        btnPrevious.Enabled = true;
                        btnClose.Caption = "Chiudi";
                        btnClose.Enabled = true;
                        Invalidate();
                        break;
                    case States.SAMPLE_TUNING:
                        lblresults.Visible = false;
                        panVals.Visible = true;
                        Invalidate();
                        lblDescription.Visible = true;
                        // Drives the current nominal sample onto every DAC; any failure switches
                        // the wizard to COMM_ERROR, and the break leaves the outer switch so the
                        // tuning texts below are not applied over the error screen.
                        try
                        {
                            //Setta l'uscita
                            SetDAC(m_samples[0, m_sampleindex],m_protocol);
                        }
                        catch
                        {
                            State = States.COMM_ERROR;
                            break;
                        }
                        
                        Invalidate();
                        //Fisso il risultato sullo schermo
                        lblTitle.Text = string.Format("Misura in corso con {0:##0.0##} {1}....", m_samples[0, m_sampleindex], m_sampleUM[0]);
                        lblDescription.Text = "Effettuare la misura delle uscite e riportarle nelle caselle di testo sottostanti.";
                        btnNext.Enabled = true;
                        btnPrevious.Enabled = true;
                        btnClose.Caption = "Chiudi";
                        btnClose.Enabled = true;
                        Invalidate();
                        break;
                    case States.SAMPLE_CALCULUS:
                        panVals.Visible = false;
                        lblDescription.Visible = true;
                        byte[] tempbuffer = null; float [] a = null; float [] b = null;
                        // Calculate fills the buffer and the two coefficient arrays through ref;
                        // they are only used if it returns true.
                        if (Calculate(ref tempbuffer,ref a,ref b) == true)
                        {
                        lblTitle.Text = "Calcolo dei coefficienti di taratura....";
                        lblDescription.Text = "I coefficienti di taratura per ogni uscita analogica sono rappresentati dala seguente formula.";
                        btnNext.Enabled = false;
                        btnPrevious.Enabled = true;
                        btnClose.Caption = "Fine";
                        btnClose.Enabled = true;
                        lblresults.Text = "";
                        for (int i = 0; i < a.Length; i++)
                        {
                            lblresults.Text += string.Format("{0}: y={1:0.000}x+{2}\r\n",(m_dactotune[i] as DAC).Name,a[i],b[i]);
                            // Exact float comparisons choose the shortest form: gain exactly 1
                            // with offset 0 prints Y=X, gain 1 prints only the offset, and offset
                            // 0 prints only the gain.
                            if (b[i] == 0 && a[i] == 1)
                                lblresults.Text += "Y=X\r\n";
                            else if (a[i] == 1)
                                lblresults.Text += string.Format("Y=X+{0}\r\n",b[i]);
                            else if (b[i] == 0)
                                lblresults.Text += string.Format("Y={0:0.000}X\r\n",a[i]);
                            else
                                lblresults.Text += string.Format("Y={0:0.000}X+{1}\r\n",a[i],b[i]);
                        }
                        lblresults.Visible = true;
                        lblresults.Update();
                        // Publishes the coefficient table only on success; on the failure branch
                        // BinTable keeps whatever it held before.
                        BinTable = tempbuffer;
                        Invalidate();
                        }
                        else 
                        {   
                            lblTitle.Text = "Coefficienti di taratura errati....";
                            lblDescription.Text = "I coefficienti di taratura sono errati a causa di problemi di misura o sulla scheda.";
                            btnNext.Enabled = false;
                            btnPrevious.Enabled = true;
                            btnClose.Caption = "Fine";
                            btnClose.Enabled = true;
                            Invalidate();
                        }
                        break;
                }
            }
        }
        #endregion
        #region Private Methods
        /// <summary>
        /// Computes, for each DAC, the line y = a·x + b through the two (measured, nominal) points,
        /// so that a measured output maps back to the requested value. Example: nominal 2 and 8 V
        /// measured as 1.9 and 8.1 gives a = 6 / 6.2 ≈ 0.9677 and b = 2 − 0.9677·1.9 ≈ 0.161. Any
        /// exception in the loop makes it return false.
        /// </summary>
        private bool Calculate(ref byte[] buffer, ref float[] a, ref float[] b)
        {
            // Layout is two 16-bit words per DAC (gain, then offset), followed by a 2-byte CRC at
            // the end.
            buffer = new byte[m_dactotune.Count * 4 + 2];
            a = new float[m_dactotune.Count];
            b = new float[m_dactotune.Count];
            byte[] wordBytes = new byte[2];
            int index = 0;
            for (int i = 0; i < m_dactotune.Count; i++)
            {
                try
                {
                    a[i] = (m_samples[i, 1] - m_samples[i, 0]) / (m_measuredvalues[i, 1] - m_measuredvalues[i, 0]);
                    b[i] = m_samples[i, 0] - a[i] * m_measuredvalues[i, 0];
                    // Gain is stored as its deviation from 1 scaled by 65536; for a ≈ 0.9677, (a −
                    // 1)·65536 ≈ −2114.
                    short aInt16 = (short)Math.Round((a[i] - 1) * 65536);
                    // Offset is scaled by 65536/10, so b ≈ 0.161 V becomes round(1055.2) = 1055.
                    short bInt16 = (short)Math.Round(b[i] * 65536 / 10);
                    // BitConverter uses the machine's byte order, which is low byte first on
                    // little-endian hosts.
                    wordBytes = BitConverter.GetBytes(aInt16);
                    buffer[index++] = wordBytes[0];
                    buffer[index++] = wordBytes[1];
                    wordBytes = BitConverter.GetBytes(bInt16);
                    buffer[index++] = wordBytes[0];
                    buffer[index++] = wordBytes[1];
                }
                catch
                {
                    return false;
                }
            }
            // CRC covers every byte except the last two, which are then filled with the CRC low
            // byte first and high byte second.
            ushort CRC16 = Modbus.CRC16(buffer, buffer.Length - 2);
            buffer[buffer.Length - 2] = (byte)(CRC16 & 0xFF);
            buffer[buffer.Length - 1] = (byte)((CRC16 & 0xFF00) >> 8);
            return true;
        }
        #endregion
        #region Constructors
        BoardProtocol m_protocol;
        /// <summary>
        /// Must call InitializeComponent first, because the State setter used at the end of this
        /// constructor touches lblresults, panVals and the buttons. Each DAC gets the two nominal
        /// samples 2 V and 8 V.
        /// </summary>
        public UIDACRemoteTuning(ref ArrayList dactotune, BoardBase board,BoardProtocol protocol)
        {
            InitializeComponent();
            m_protocol = protocol;
            //Opero una prima inizializzazione
            this.Cursor = Cursors.WaitCursor;
            panVals.Visible = false;
            m_oldcorrect = board.AO_EnableCorrect;
            m_startadindex = 0;
            m_samples = new float[dactotune.Count,2];
            m_measuredvalues = new float[dactotune.Count,2];
            m_sampleUM = new string[dactotune.Count];
            for(int i = 0;i<dactotune.Count;i++)
            {
                m_samples[i,0] = 2;
                m_samples[i,1] = 8;
                m_sampleUM[i] = "Volt";
            }
            m_tempaddressplc = new StandAlonePLC();
            this.Closing += new System.ComponentModel.CancelEventHandler(UIDACRemoteTuning_Closing);
            m_dactotune = dactotune;
            m_board = board;
            // Remote boards are addressed by their remote slot and local boards by their own slot;
            // m_slot is then used as the address for every memory write.
            if (m_board.Remote)
                m_slot = m_board.RemoteSlot;
            else
                m_slot = m_board.Slot;
            this.Text = this.Text + " " + m_board.Name;

            m_textboxes = new ExTextBox[m_dactotune.Count];
            int position = 0;
            // Adds one label and one input box per DAC to panVals, stacking the rows vertically by
            // the box height plus 10 pixels.
            for (int i = 0; i < m_dactotune.Count; i++)
            {
                Label nome = new Label();
                ExTextBox dato = new ExTextBox();
                m_textboxes[i] = dato;
                nome.Text = (m_dactotune[i] as DAC).Name+" - Misura Rilevata (V)";
                dato.Size = new Size(100, 20);
                dato.ReadOnly = false;
                dato.Enabled = true;
                dato.TextAlign = HorizontalAlignment.Left;
                dato.Filter = ExTextBox.Filters.ANALOG_CUT_DIGIT;
                dato.MaxLength = 6;
                dato.Location = new Point(160, position);
                nome.Location = new Point(10, position);
                nome.Size = new Size(150, 20);
                nome.TextAlign = ContentAlignment.MiddleLeft;
                panVals.Controls.Add(dato);
                panVals.Controls.Add(nome);
                position += dato.Height + 10;
            }
            m_sampleindex = 0;
            this.Cursor = Cursors.Arrow;
            // Any exception in the opening sequence (open, config write, reset, ping, writes) ends
            // in COMM_ERROR instead of propagating out of the constructor.
            try
            {
                //Procedo con l'inizializzazione delle schede
                App.Channel.Open(App.ConnectionType);
                //Disabilito la correzione della scheda per l'utilizzo come strumento
                m_board.AO_EnableCorrect = false;
                // Correction must be off before measuring, otherwise the board would already apply
                // old coefficients to the raw values being calibrated; the config write and reset
                // make the change take effect.
                m_board.WriteConfigAOBuffer(protocol);
                System.Threading.Thread.Sleep(100);
                m_board.ResetBoard(protocol);
                // Waits one second after the reset before pinging, giving the board time to
                // restart.
                System.Threading.Thread.Sleep(1000);
                //Controllo il funzionamento di base della scheda
                if (m_protocol == null)
                {
                    // With no protocol object, the shared App.Channel is used for both the ping
                    // and the writes.
                    if (App.Channel.PingBoard((byte)m_slot) == true)
                    {
                        //Impongo come SW area la massima area di scrittura
                        byte[] sw = new byte[1] { 255 };
                        System.Threading.Thread.Sleep(100);
                        // Writes 255 into the analog output software-area byte, which its comment
                        // describes as the largest write area.
                        App.Channel.WriteRam((byte)m_slot, m_tempaddressplc.AOSWAREA_ADDRESS, sw);
                        System.Threading.Thread.Sleep(100);
                        // Starts with every output at 0 V before the welcome page is shown.
                        SetDAC(0f,m_protocol);
                        State = States.WELCOME;
                    }
                    else
                        State = States.COMM_ERROR;
                }
                else
                {
                    // With a protocol object the ping uses LocalRemoteSlot, while the memory
                    // writes below still use m_slot.
                    if (m_protocol.PingBoard(m_board.LocalRemoteSlot) == true)
                    {
                        //Impongo come SW area la massima area di scrittura
                        byte[] sw = new byte[1] { 255 };
                        System.Threading.Thread.Sleep(100);
                        m_protocol.WriteMemory((byte)m_slot, m_tempaddressplc.AOSWAREA_ADDRESS, sw.Length, sw, true);
                        System.Threading.Thread.Sleep(100);
                        SetDAC(0f,m_protocol);
                        State = States.WELCOME;
                    }
                    else
                        State = States.COMM_ERROR;
                }
            }
            catch
            {
                State = States.COMM_ERROR;
            }
        }
        #endregion
        #region Event Handling
        /// <summary>
        /// Runs on every close, whether via OK or Cancel. It restores output correction, rewrites
        /// the config, resets the board and clears the software-area byte, swallowing any error so
        /// the finally block still closes the channel.
        /// </summary>
        private void UIDACRemoteTuning_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            try
            {
                m_board.AO_EnableCorrect = true;
                m_board.WriteConfigAOBuffer(m_protocol);
                System.Threading.Thread.Sleep(100);
                m_board.ResetBoard(m_protocol);
                System.Threading.Thread.Sleep(500);
                if (m_protocol == null)
                {
                    byte[] sw = new byte[1] { 0 };
                    App.Channel.WriteRam((byte)m_slot, m_tempaddressplc.AOSWAREA_ADDRESS, sw);
                }
                else 
                {
                    byte[] sw = new byte[1] { 0 };
                    m_protocol.WriteMemory((byte)m_slot, m_tempaddressplc.AOSWAREA_ADDRESS, sw.Length, sw, true);
                }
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
        /// Converts a voltage in the 0–10 V range to a 16-bit raw value and writes it to every DAC
        /// being tuned. Example: 2 V gives (0.2 × 65535) = 13107 and 8 V gives 52428.
        /// </summary>
        private void SetDAC(float output, BoardProtocol protocol)
        {
            byte[] tempbuffer = BitConverter.GetBytes((ushort)((output / 10) * 0xFFFF));
            if (protocol == null)
            {
                for (int i = 0; i < m_dactotune.Count; i++)
                {
                    // The output number is parsed from a name such as "AO.3" (giving index 2), so
                    // each DAC must be named "AO." followed by its 1-based number or Int32.Parse
                    // throws.
                    int val = Int32.Parse((m_dactotune[i] as DAC).Name.Replace("AO.", "")) - 1;
                    // Each output has a 2-byte slot in the output area, hence the offset val * 2.
                    App.Channel.WriteRam((byte)m_slot, m_tempaddressplc.AOBAREA_ADDRESS + val * 2, tempbuffer);
                    System.Threading.Thread.Sleep(10);
                }
            }
            else 
            {
                for (int i = 0; i < m_dactotune.Count; i++)
                {
                    int val = Int32.Parse((m_dactotune[i] as DAC).Name.Replace("AO.", "")) - 1;
                    m_protocol.WriteMemory((byte)m_slot, m_tempaddressplc.AOBAREA_ADDRESS + val * 2, tempbuffer.Length, tempbuffer, true);
                    System.Threading.Thread.Sleep(10);
                }
            }
        }
        #endregion
        /// <summary>
        /// Standard disposal of the designer-created components container before the base Form
        /// cleanup.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the dialog's controls, applies their layout from the form's resources and wires
        /// the three button clicks; lblresults is created as a child of panVals.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new Container();
            ComponentResourceManager resources = new ComponentResourceManager(typeof(UIDACRemoteTuning));
            this.pictureBox1 = new PictureBox();
            this.lblTitle = new Label();
            this.lblDescription = new Label();
            this.panBottom = new TitleBar();
            this.btnClose = new exButton();
            this.btnPrevious = new exButton();
            this.btnNext = new exButton();
            this.tmrPolling = new Timer(this.components);
            this.panVals = new Panel();
            this.lblresults = new Label();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
            this.panBottom.SuspendLayout();
            this.panVals.SuspendLayout();
            this.SuspendLayout();

            this.pictureBox1.BackColor = SystemColors.InactiveCaption;
            resources.ApplyResources(this.pictureBox1, "pictureBox1");
            this.pictureBox1.Name = "pictureBox1";
            this.pictureBox1.TabStop = false;

            resources.ApplyResources(this.lblTitle, "lblTitle");
            this.lblTitle.Name = "lblTitle";

            resources.ApplyResources(this.lblDescription, "lblDescription");
            this.lblDescription.Name = "lblDescription";

            this.panBottom.Angle = 45F;
            this.panBottom.Border = true;
            this.panBottom.BorderColor = SystemColors.ControlDarkDark;
            this.panBottom.Controls.Add(this.btnClose);
            this.panBottom.Controls.Add(this.btnPrevious);
            this.panBottom.Controls.Add(this.btnNext);
            resources.ApplyResources(this.panBottom, "panBottom");
            this.panBottom.EndColor = SystemColors.ControlLightLight;
            this.panBottom.ForeColor = Color.White;
            this.panBottom.HTextAlign = HorizontalAlignment.Left;
            this.panBottom.Name = "panBottom";
            this.panBottom.StartColor = SystemColors.ActiveBorder;
            this.panBottom.Title = null;
            this.panBottom.VTextAlign = VerticalAlignment.Top;

            this.btnClose.BackColor = Color.Red;
            this.btnClose.ButtonBorderColor = Color.FromArgb(112, 112, 112);
            this.btnClose.ButtonEndColor = Color.FromArgb(192, 192, 255);
            this.btnClose.ButtonStartColor = Color.FromArgb(0, 0, 192);
            this.btnClose.Caption = "Chiudi";
            this.btnClose.Cursor = Cursors.Hand;
            this.btnClose.DialogResult = DialogResult.None;
            this.btnClose.ForeColor = Color.White;
            this.btnClose.Image = null;
            resources.ApplyResources(this.btnClose, "btnClose");
            this.btnClose.Name = "btnClose";
            this.btnClose.Radius = 9;
            this.btnClose.TrasparentColor = Color.Purple;
            this.btnClose.Click += new System.EventHandler(this.btnClose_Click);

            this.btnPrevious.BackColor = Color.Red;
            this.btnPrevious.ButtonBorderColor = Color.FromArgb(112, 112, 112);
            this.btnPrevious.ButtonEndColor = Color.FromArgb(192, 192, 255);
            this.btnPrevious.ButtonStartColor = Color.FromArgb(0, 0, 192);
            this.btnPrevious.Caption = "<<Indietro";
            this.btnPrevious.Cursor = Cursors.Hand;
            this.btnPrevious.DialogResult = DialogResult.None;
            this.btnPrevious.ForeColor = Color.White;
            this.btnPrevious.Image = null;
            resources.ApplyResources(this.btnPrevious, "btnPrevious");
            this.btnPrevious.Name = "btnPrevious";
            this.btnPrevious.Radius = 9;
            this.btnPrevious.TrasparentColor = Color.Purple;
            this.btnPrevious.Click += new System.EventHandler(this.btnPrevious_Click);

            this.btnNext.BackColor = Color.Red;
            this.btnNext.ButtonBorderColor = Color.FromArgb(112, 112, 112);
            this.btnNext.ButtonEndColor = Color.FromArgb(192, 192, 255);
            this.btnNext.ButtonStartColor = Color.FromArgb(0, 0, 192);
            this.btnNext.Caption = "Avanti>>";
            this.btnNext.Cursor = Cursors.Hand;
            this.btnNext.DialogResult = DialogResult.None;
            this.btnNext.ForeColor = Color.White;
            this.btnNext.Image = null;
            resources.ApplyResources(this.btnNext, "btnNext");
            this.btnNext.Name = "btnNext";
            this.btnNext.Radius = 9;
            this.btnNext.TrasparentColor = Color.Purple;
            this.btnNext.Click += new System.EventHandler(this.btnNext_Click);

            this.tmrPolling.Interval = 500;

            this.panVals.Controls.Add(this.lblresults);
            resources.ApplyResources(this.panVals, "panVals");
            this.panVals.Name = "panVals";

            resources.ApplyResources(this.lblresults, "lblresults");
            this.lblresults.Name = "lblresults";

            resources.ApplyResources(this, "$this");
            this.BackColor = SystemColors.Window;
            this.ControlBox = false;
            this.Controls.Add(this.panVals);
            this.Controls.Add(this.lblDescription);
            this.Controls.Add(this.lblTitle);
            this.Controls.Add(this.panBottom);
            this.Controls.Add(this.pictureBox1);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.Name = "UIDACRemoteTuning";
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
            this.panBottom.ResumeLayout(false);
            this.panVals.ResumeLayout(false);
            this.panVals.PerformLayout();
            this.ResumeLayout(false);
        }
        /// <summary>
        /// Advances the wizard. In INSERT_SAMPLE it applies the sample by entering SAMPLE_TUNING
        /// and clears the input boxes. In SAMPLE_TUNING it validates and stores the readings. In
        /// any other state it simply steps State forward.
        /// </summary>
        private void btnNext_Click(object sender, EventArgs e)
        {
            if (State == States.INSERT_SAMPLE)
            {
                // Assigned before clearing the boxes; the SAMPLE_TUNING setter drives the DACs,
                // and a communication failure there switches to COMM_ERROR before the boxes are
                // reset.
                State = States.SAMPLE_TUNING;
                for (int i = 0; i < m_textboxes.Length; i++)
                {
                    m_textboxes[i].Text = "";
                    m_textboxes[i].ForeColor = Color.Black;
                }
            }
            else if (State == States.SAMPLE_TUNING)
            {
                for (int i = 0; i < m_textboxes.Length; i++)
                {
                    try
                    {
                        float f = 0;
                        m_textboxes[i].ForeColor = Color.Black;
                        // Parsing uses the invariant culture, so a dot is the decimal separator
                        // regardless of regional settings.
                        f = float.Parse(m_textboxes[i].Text,System.Globalization.NumberFormatInfo.InvariantInfo);
                        // A reading is accepted only within 0.3 of the nominal sample: for 2 V,
                        // 2.25 is stored but 2.35 turns the box red. This also keeps the two
                        // readings far enough apart that Calculate never divides by zero.
                        if (Math.Abs(f - m_samples[0,m_sampleindex]) < 0.3)
                            m_measuredvalues[i,m_sampleindex] = f;
                        else
                        {
                            m_textboxes[i].ForeColor = Color.Red;
                            // Stops at the first bad box, so readings from earlier boxes are
                            // already stored but the sample index does not advance.
                            return;
                        }
                     
                    }
                    catch
                    {                        
                        m_textboxes[i].ForeColor = Color.Red;
                        return;
                    }
                }
                // The upper bound of the sample dimension is 1, so sample 0 leads to INSERT_SAMPLE
                // for sample 1, and after sample 1 the wizard steps from SAMPLE_TUNING (3) to
                // SAMPLE_CALCULUS (4).
                if (m_sampleindex < m_samples.GetUpperBound(1))
                {
                    m_sampleindex++;
                    State = States.INSERT_SAMPLE;
                }
                else
                {
                        //Ho finito i campioni si passa al calcolo dei coefficienti
                        if ((int)State < MAX_STATES)
                            State++;
                }
            }
            else
            {
                if ((int)State < MAX_STATES)
                    State++;
            }
        }

        /// <summary>
        /// Steps back one screen. From the first sample it returns to WELCOME; from a later sample
        /// it reapplies the previous sample's output. From SAMPLE_TUNING it goes back to the
        /// confirmation screen, and from SAMPLE_CALCULUS the -- lands on SAMPLE_TUNING for the last
        /// sample.
        /// </summary>
        private void btnPrevious_Click(object sender, EventArgs e)
        {
            if (State == States.INSERT_SAMPLE)
            {
                if (m_sampleindex > 0)
                {
                    // Goes straight into SAMPLE_TUNING so the previous sample is driven onto the
                    // outputs again and can be re-entered.
                    m_sampleindex--;
                    //Reinserisco un campione già digitato
                    State = States.SAMPLE_TUNING;
                    return;
                }
                else if (m_sampleindex == 0)
                {
                    State = States.WELCOME;
                    return;
                }
            }
            if (State == States.SAMPLE_TUNING)
            {
                State = States.INSERT_SAMPLE;
            }
            else
            {
                // Comparing with 0 (COMM_ERROR) keeps the decrement from going below the lowest
                // state.
                if (State != 0)
                    State--;
            }
        }

        /// <summary>
        /// Setting DialogResult on a modal form closes it, which triggers
        /// UIDACRemoteTuning_Closing. OK is reported only from SAMPLE_CALCULUS, and every other
        /// state reports Cancel.
        /// </summary>
        private void btnClose_Click(object sender, EventArgs e)
        {
            Cursor = Cursors.WaitCursor;
            if (State == States.SAMPLE_CALCULUS)
            {
                DialogResult = DialogResult.OK;
            }
            else
            {
                DialogResult = DialogResult.Cancel;
            }
        }

        /// <summary>
        /// Created in InitializeComponent; the SAMPLE_CALCULUS state fills it with one formula pair
        /// per DAC.
        /// </summary>
        private Label lblresults;
        /// <summary>
        /// Holds the per-DAC measurement rows added by the constructor; it is shown only while in
        /// SAMPLE_TUNING.
        /// </summary>
        private Panel panVals;
    }
}
