/*
 * A modal wizard that walks the user through associating and configuring the expansion boards of a
 * PLC, one bus slot at a time. The State property setter is the only place that lays out the
 * images, labels and buttons for each step. The button handlers do the channel and CPU work for
 * the current step and then assign the next state. BoardIndex is reset on the unmount step and
 * advances every time the insert step is entered, so it picks which slot is looked up and
 * addressed. Close resets the PLC only if CPU preparation succeeded, and always closes
 * App.Channel.
 */
using System;
using System.Windows.Forms;
using RalroVio.Controls;
using System.Runtime.CompilerServices;

namespace PLCSketch.UI
{
    /// <summary>
    /// Visualizza la finestra di configurazione e comunicazione con la CPU
    /// </summary>
    public class UIBoardPlugAndPlay : Form
    {
        PictureBox pictureBox1;
        private System.ComponentModel.IContainer components;
        private Label lblDescription;
        /// <summary>
        /// Set to true only after PrepareDDCCompactForBypass returns without throwing;
        /// btnClose_Click reads it to decide whether m_plc.Reset must run.
        /// </summary>
        private bool cpuprepared;
        private exButton btnNext;
        private exButton btnPrevious;
        private exButton btnClose;
        private TitleBar panBottom;
        /// <summary>
        /// PLC given to the constructor; its Code is sent over App.Channel and its
        /// Boards.boardslist is searched for the board in the current slot.
        /// </summary>
        private PLC m_plc;
        private Label lblTitle;
        private PictureBox imgAllBoards;
        private PictureBox imgInsert;
        private PictureBox imgBoardRecognized;
        private Label lblBoardInfo;
        /// <summary>
        /// Current slot number. It is set to 0 on entering UNMOUNT_ALLBOARDS and incremented on
        /// each entry into INSERT_BOARD, so the first board handled is slot 1. It is used both for
        /// the lookup in boardslist and as the slot byte sent to ReadRegisterSSByCPU.
        /// </summary>
        private int BoardIndex;
        private exButton btnSkip;

        /// <summary>
        /// Pre-increments and returns the new value: from 0 it returns 1, from 1 it returns 2.
        /// </summary>
        private int NextBoard()
        {
            BoardIndex++;
            return BoardIndex;
        }

        /// <summary>
        /// Values 1 to 4 are the wizard steps; 5 to 7 are error screens that hide btnNext and
        /// btnSkip, leaving only Indietro and Chiudi.
        /// </summary>
        private enum States
        {
            /// <summary>
            /// Mostra un messaggio di benvenuto con istruzioni per procedere alla configurazione tramite uso dei tasti avanti
            /// </summary>
            WELCOME = 1,
            /// <summary>
            /// Scollegare tutte le shcede dal PLC, mostrando un immagine 
            /// </summary>
            UNMOUNT_ALLBOARDS = 2,
            /// <summary>
            /// Shows the insert image, the slot information and the Salta button for the slot
            /// BoardIndex reaches on entry.
            /// </summary>
            INSERT_BOARD = 3,
            /// <summary>
            /// Messaggio di inserimento della scheda configurata
            /// </summary>
            CONFIGURED_BOARD = 4,
            /// <summary>
            /// Visualizza messaggio di errore preparazione CPU e chiude la finestra
            /// </summary>
            ERROR_CANNOTPREPARE = 5,
            /// <summary>
            /// Visualizza messaggio di errore, cannot open channel e chiude la finestra
            /// </summary>
            ERROR_CANNOTOPENCHANNEL = 6,
            /// <summary>
            /// Visualizza messaggio di errore, Non puoi configurare la scheda trovata su questo PLC
            /// </summary>
            ERROR_CANNOTCONFIGURE = 7,

        }



        const int MAX_STATES = 4;
        /// <summary>
        /// The constructor assigns WELCOME again through the property, because only the setter lays
        /// out the controls.
        /// </summary>
        private States m_state = States.WELCOME;


        /// <summary>
        /// Assigning a value always reruns the layout, even if it equals the current one. Assigning
        /// INSERT_BOARD also advances BoardIndex, so every assignment of it moves on to the next
        /// slot.
        /// </summary>
        private States State
        {
            get
            { return m_state; }
            set
            {
                m_state = value;
                switch (m_state)
                {
                    case States.WELCOME:
                        {
                            imgAllBoards.Visible = false;
                            imgInsert.Visible = false;
                            imgBoardRecognized.Visible = false;
                            lblBoardInfo.Visible = false;
                            btnNext.Visible = true;
                            btnSkip.Visible = false;
                            lblTitle.Text = "Benvenuto nel processo di Associazione";
                            lblDescription.Text = "Premendo in pulsante Avanti si inzierà il processo di associazione e configurazione automatica delle schede di espansione.";

                            break;
                        }
                    case States.UNMOUNT_ALLBOARDS:
                        {
                            // Resetting here means any return to this step, including Indietro
                            // from INSERT_BOARD or CONFIGURED_BOARD, restarts numbering so the
                            // next insert step is slot 1.
                            BoardIndex = 0;
                            imgAllBoards.Visible = true;
                            imgInsert.Visible = false;
                            imgBoardRecognized.Visible = false;
                            lblBoardInfo.Visible = false;
                            btnNext.Visible = true;
                            btnSkip.Visible = false;
                            lblTitle.Text = "Togli le schede dal BUS";
                            lblDescription.Text = "Smontare tutte le schede di espansione dal bus, lasciare soltanto la CPU.";

                            break;
                        }
                    case States.INSERT_BOARD:
                        {
                            imgAllBoards.Visible = false;
                            imgInsert.Visible = true;
                            imgBoardRecognized.Visible = true;
                            //contatore scheda
                            int index = NextBoard();
                            lblBoardInfo.Visible = true;

                            bool found = false;
                            SmartBoard board = null;
                            // The loop starts at index 1, so element 0 is never matched. The first
                            // board whose Slot equals BoardIndex is shown.
                            for (int i = 1; i < m_plc.Boards.boardslist.Count; i++)
                            {
                                if ((m_plc.Boards.boardslist[i] as SmartBoard).Slot == BoardIndex)
                                {
                                    // scheda trovata
                                    found = true;
                                    board = m_plc.Boards.boardslist[i] as SmartBoard;
                                    break;
                                }
                            }

                            btnNext.Visible = true;
                            btnSkip.Visible = true;

                            if (found)
                            {
                                // X2 prints the slot as two hex digits: slot 10 appears as "0A".
                                lblBoardInfo.Text = string.Format("Scheda {0} - codice {1:X2}", board.Name,
                                    board.Slot);
                                // The bitmap is fetched from GraphPlc.ImagesResource using the
                                // board's Image value as the resource name.
                                var resObject = GraphPlc.ImagesResource.GetObject(board.Image);
                                var bmp = (System.Drawing.Bitmap) resObject;
                                imgBoardRecognized.Image = bmp;
                            }
                            else 
                            {
                                // For an unknown slot imgBoardRecognized.Image is not changed
                                // here, so it keeps whatever image was assigned last.
                                lblBoardInfo.Text = string.Format("Scheda Sconosciuta - codice {0:X2}", BoardIndex);
                            }
                            lblTitle.Text = "Inserisci la scheda";
                            lblDescription.Text = "Inserire solo la scheda da configurare sul bus e premere il pulsante Avanti, per riconoscere e configurare in modo automatico la scheda.";

                            break;
                        }
                    case States.CONFIGURED_BOARD:
                        {
                            imgAllBoards.Visible = false;
                            imgInsert.Visible = false;
                            imgBoardRecognized.Visible = false;
                            lblBoardInfo.Visible = false;
                            btnNext.Visible = true;
                            btnSkip.Visible = false;
                            lblTitle.Text = "Scheda Riconosciuta e configurata";
                            lblDescription.Text = "La scheda è stata riconosciuta e configurata, premere avanti per riconoscere una nuova scheda altrimenti premere Fine. ";
                            imgBoardRecognized.Visible = false;
                            lblBoardInfo.Visible = false;

                            // Forces a repaint of the form after several controls were hidden.
                            this.Invalidate();

                            break;
                        }

                    // Like the other two error states it hides Avanti and Salta. Indietro's
                    // default branch leads from here back to WELCOME.
                    case States.ERROR_CANNOTPREPARE:
                        {
                            imgAllBoards.Visible = false;
                            imgInsert.Visible = false;
                            imgBoardRecognized.Visible = false;
                            lblBoardInfo.Visible = false;
                            btnNext.Visible = false;
                            btnSkip.Visible = false;
                            lblTitle.Text = "Errore - CPU";
                            lblDescription.Text = "Non è stato possibile configurare la CPU per l'accesso alle schede di espensione.";
                            break;

                        }
                    case States.ERROR_CANNOTOPENCHANNEL:
                        {
                            imgAllBoards.Visible = false;
                            imgInsert.Visible = false;
                            btnSkip.Visible = false;
                            imgBoardRecognized.Visible = false;
                            lblBoardInfo.Visible = false;
                            btnNext.Visible = false;
                            lblTitle.Text = "Errore - Impossibile aprire canale";
                            lblDescription.Text = "Non è stato possibile aprire il canale di comunicazione.";

                            break;
                        }

                    case States.ERROR_CANNOTCONFIGURE:
                        {
                            imgAllBoards.Visible = false;
                            imgInsert.Visible = false;
                            imgBoardRecognized.Visible = false;
                            btnSkip.Visible = false;
                            lblBoardInfo.Visible = false;
                            lblTitle.Text = "Errore - Scheda";
                            btnNext.Visible = false;
                            lblDescription.Text = "Non è stato possibile configurare la scheda di espansione.";
                            break;
                        }
                }
            }
        }



        /// <summary>
        /// Crea la finestra di dialogo, attraverso comandi diretti invia messaggi di modica della CPU
        /// </summary>
        /// <example> Si può utilizzare questo controllo come da esempio
        /// UIBoardPlugAndPlay form = new UIBoardPlugAndPlay(m_plc);
        /// form.ShowDialog(this);
        /// </example>
        /// <param name="plc"></param>
        public UIBoardPlugAndPlay(PLC plc)
        {
            // InitializeComponent must run before any State assignment, because the setter touches
            // the controls it creates. m_plc must be set before INSERT_BOARD is reached, since
            // that state reads its board list.
            InitializeComponent();
            m_plc = plc;
            State = States.WELCOME;
        }

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Only the designer container is disposed here.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIBoardPlugAndPlay));
            this.pictureBox1 = new System.Windows.Forms.PictureBox();
            this.lblTitle = new System.Windows.Forms.Label();
            this.lblDescription = new System.Windows.Forms.Label();
            this.panBottom = new RalroVio.Controls.TitleBar();
            this.btnClose = new RalroVio.Controls.exButton();
            this.btnPrevious = new RalroVio.Controls.exButton();
            this.btnNext = new RalroVio.Controls.exButton();
            this.imgAllBoards = new System.Windows.Forms.PictureBox();
            this.imgInsert = new System.Windows.Forms.PictureBox();
            this.imgBoardRecognized = new System.Windows.Forms.PictureBox();
            this.lblBoardInfo = new System.Windows.Forms.Label();
            this.btnSkip = new RalroVio.Controls.exButton();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
            this.panBottom.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.imgAllBoards)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.imgInsert)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.imgBoardRecognized)).BeginInit();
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
            this.panBottom.Controls.Add(this.btnSkip);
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
            this.panBottom.VTextAlign = RalroVio.Controls.VerticalAlignment.Bottom;
            // 
            // btnClose
            // 
            this.btnClose.BackColor = System.Drawing.Color.Red;
            this.btnClose.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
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
            this.btnPrevious.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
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
            this.btnNext.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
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
            // imgAllBoards
            // 
            this.imgAllBoards.BackColor = System.Drawing.SystemColors.InactiveCaption;
            resources.ApplyResources(this.imgAllBoards, "imgAllBoards");
            this.imgAllBoards.Name = "imgAllBoards";
            this.imgAllBoards.TabStop = false;
            // 
            // imgInsert
            // 
            this.imgInsert.BackColor = System.Drawing.SystemColors.InactiveCaption;
            resources.ApplyResources(this.imgInsert, "imgInsert");
            this.imgInsert.Name = "imgInsert";
            this.imgInsert.TabStop = false;
            // 
            // imgBoardRecognized
            // 
            this.imgBoardRecognized.BackColor = System.Drawing.SystemColors.InactiveCaption;
            resources.ApplyResources(this.imgBoardRecognized, "imgBoardRecognized");
            this.imgBoardRecognized.Name = "imgBoardRecognized";
            this.imgBoardRecognized.TabStop = false;
            // 
            // lblBoardInfo
            // 
            resources.ApplyResources(this.lblBoardInfo, "lblBoardInfo");
            this.lblBoardInfo.ForeColor = System.Drawing.Color.Gray;
            this.lblBoardInfo.Name = "lblBoardInfo";
            // 
            // btnSkip
            // 
            this.btnSkip.BackColor = System.Drawing.Color.Red;
            this.btnSkip.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnSkip.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnSkip.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnSkip.Caption = "Salta";
            this.btnSkip.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnSkip.DialogResult = System.Windows.Forms.DialogResult.None;
            this.btnSkip.ForeColor = System.Drawing.Color.White;
            this.btnSkip.Image = null;
            resources.ApplyResources(this.btnSkip, "btnSkip");
            this.btnSkip.Name = "btnSkip";
            this.btnSkip.Radius = 9;
            this.btnSkip.TrasparentColor = System.Drawing.Color.Purple;
            this.btnSkip.Click += new System.EventHandler(this.BtnSkip_Click);
            // 
            // UIBoardPlugAndPlay
            // 
            resources.ApplyResources(this, "$this");
            this.BackColor = System.Drawing.SystemColors.Window;
            this.ControlBox = false;
            this.Controls.Add(this.lblBoardInfo);
            this.Controls.Add(this.imgBoardRecognized);
            this.Controls.Add(this.imgInsert);
            this.Controls.Add(this.imgAllBoards);
            this.Controls.Add(this.lblDescription);
            this.Controls.Add(this.lblTitle);
            this.Controls.Add(this.panBottom);
            this.Controls.Add(this.pictureBox1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Name = "UIBoardPlugAndPlay";
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
            this.panBottom.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.imgAllBoards)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.imgInsert)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.imgBoardRecognized)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        /// <summary>
        /// Does the work tied to the current step and moves forward. Each branch reads State before
        /// changing it, so a branch runs at most once per click.
        /// </summary>
        private void btnNext_Click(object sender, System.EventArgs e)
        {
            switch (State)
            {
                case States.WELCOME:
                    // Apro il canale di comunicazione
                    try
                    {
                        // The channel is opened with App.ConnectionType. If Open returns false or
                        // throws, the channel error screen is shown. The inner try keeps a
                        // preparation failure from being reported as a channel error, and its
                        // return skips the move to UNMOUNT_ALLBOARDS.
                        if (App.Channel.Open(App.ConnectionType))
                        {
                            try
                            {
                                App.Channel.PrepareDDCCompactForBypass(m_plc.Code);
                                // The flag is set only after preparation succeeds, so Close will
                                // reset the PLC only when the CPU was actually prepared.
                                cpuprepared = true;
                            }
                            catch
                            {
                                State = States.ERROR_CANNOTPREPARE;
                                return;
                            }
                            State = States.UNMOUNT_ALLBOARDS;
                        }
                        else
                        {
                            State = States.ERROR_CANNOTOPENCHANNEL;
                        }
                    }
                    catch
                    {
                        State = States.ERROR_CANNOTOPENCHANNEL;
                    }
                    break;
                case States.UNMOUNT_ALLBOARDS:
                    // Banale
                    imgAllBoards.Visible = true;
                    imgInsert.Visible = false;
                    State = States.INSERT_BOARD; ;
                    break;
                case States.INSERT_BOARD:
                    imgInsert.Visible = false;
                    imgAllBoards.Visible = true;
                    new SmartBoard(m_plc, true);
                    // The configuration is written through the first element of the board list,
                    // reached by casting m_plc to DDCCompact. If the write returns false, the
                    // board error screen is shown.
                    if (((m_plc as DDCCompact).Boards.boardslist[0] as SmartBoard).WriteConfigurationAsSlave(true))
                    {
                        // A one-byte buffer for a read of register 12 at slot BoardIndex. Only the
                        // boolean result decides the next step. If the read fails, State is not
                        // assigned, so the screen and BoardIndex stay unchanged and Avanti can be
                        // pressed again for the same slot.
                        byte[] value = new byte[1];
                        if (App.Channel.ReadRegisterSSByCPU(m_plc.Code, (byte)BoardIndex, 12, 0, 1, ref value) == true)
                        {
                            State = States.CONFIGURED_BOARD;
                        }
                    }
                    else
                    {
                        State = States.ERROR_CANNOTCONFIGURE;
                        return;
                    }
                    break;
                // Entering INSERT_BOARD again advances BoardIndex to the next slot, e.g. from 1 to
                // 2.
                case States.CONFIGURED_BOARD:
                    // Torna scheda
                    imgAllBoards.Visible = false;
                    imgInsert.Visible = false;
                    State = States.INSERT_BOARD;
                    break;
                // Reached for the error states. It closes the channel and disables Avanti.
                default:
                    // Dovrei chiudere il PLC
                    App.Channel.Close();
                    btnNext.Enabled = false;
                    imgAllBoards.Visible = false;
                    imgInsert.Visible = false;
                    break;

            }

        }

        /// <summary>
        /// Steps backward. Going back from INSERT_BOARD or CONFIGURED_BOARD lands on
        /// UNMOUNT_ALLBOARDS, which resets the slot count. Returning to WELCOME does not close the
        /// channel; pressing Avanti there opens it and prepares the CPU again.
        /// </summary>
        private void btnPrevious_Click(object sender, System.EventArgs e)
        {
            switch (State)
            {
                case States.WELCOME:
                    // Banale;
                    State = States.WELCOME;
                    break;
                case States.UNMOUNT_ALLBOARDS:
                    // Torna indietro
                    State = States.WELCOME;
                    break;
                case States.INSERT_BOARD:
                    // Torna indietro
                    State = States.UNMOUNT_ALLBOARDS;
                    break;
                case States.CONFIGURED_BOARD:
                    // Torna indietro
                    State = States.UNMOUNT_ALLBOARDS;
                    break;
                default:
                    State = States.WELCOME;
                    break;


            }

        }

        /// <summary>
        /// The PLC is reset only when the CPU was prepared, but the channel is closed in every
        /// case. Setting DialogResult ends the modal ShowDialog loop and closes the form.
        /// </summary>
        private void btnClose_Click(object sender, System.EventArgs e)
        {
            if (cpuprepared)
            {
                m_plc.Reset();
            }
            App.Channel.Close();
            DialogResult = DialogResult.Cancel;
        }

        private void BtnSkip_Click(object sender, EventArgs e)
        {
            // Re-enters INSERT_BOARD, which advances BoardIndex to the next slot without writing
            // any configuration to the current one.
            State = States.INSERT_BOARD;
        }
    }
}
