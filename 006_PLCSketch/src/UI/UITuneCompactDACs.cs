
/*
 * Shows the gain and offset corrections of a board's analog outputs, decoded from the board's
 * AOFarmBuffer, and keeps that buffer in step with the hardware. FillAB turns the buffer into one
 * list row per DAC. btnStartTune_Click runs a tuning dialog on the checked rows and copies the
 * results back into the buffer. btnWrite_Click adds a CRC and sends the buffer to register 43 of
 * the board's slot, and btnCheck_Click reads that register back and compares it. FillAB is called
 * again after any change to the buffer, so the list always shows its current contents.
 */
using RalroVio.Controls;


using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Threading;
using System.Timers;
using System.Windows.Forms;



namespace PLCSketch.UI
{
    /// <summary>
    /// Tuning and download of the analog output corrections of a compact board.
    /// </summary>
    public class UITuneCompactDACs : System.Windows.Forms.Form
    {
        #region Attributi

        private System.ComponentModel.IContainer components;

        private TitleBar panBottom;
        private exButton btnClose;
        private exButton btnStartTune;
        /// <summary>
        /// m_board.Slot is cached in m_slot by the constructor and used for ping and read; the
        /// download writes to m_board.Slot directly.
        /// </summary>
        private PLC m_plc;
        public SmartBoard m_board;
        int m_slot;
        private exButton btnWrite;
        private UIGraph m_Graph;
        private ListView lswDACs;

        #endregion

        private ColumnHeader colChannel;
        private ColumnHeader colCorrection;
        private ColumnHeader colA;
        private exButton btnCheck;

        private Checker chkDisableCorrection;
        private Checker chkWdt;
        private ColumnHeader colB;   

        #region Costruttori

        public UITuneCompactDACs(PLC plc, SmartBoard board)
        {
            InitializeComponent();

            m_plc = plc;
            m_board = board;

            m_slot = m_board.Slot;

            // m_board must be assigned before this call, because FillAB reads its DACs and
            // AOFarmBuffer.
            FillAB();

            this.Text += " - " + plc.ToString();

            // The ItemCheck handler is attached only at Load, so check changes made before the
            // form is shown do not toggle btnStartTune.
            this.Load += new EventHandler(UITuneADCs_Load);

            // The checkbox shows the inverse of the board flag: checked means correction disabled.
            chkDisableCorrection.Checked = !m_board.CorrectionAOEnabled;
            // m_plc must be a DDCCompact here; the `as` casts give null otherwise, and the method
            // calls would then throw.
            chkWdt.Checked = (m_plc as DDCCompact).IsSlave() || (m_plc as DDCCompact).IsStandAlone();
        }

        private void UITuneADCs_Load(object sender, EventArgs e)
        {
            this.lswDACs.ItemCheck += new ItemCheckEventHandler(lswADCs_ItemCheck);
        }

        private void FillAB()
        {
            // Rebuilds all rows from scratch, so it can be called again after any buffer change
            // without duplicating rows.
            lswDACs.Items.Clear();

            byte[] buffer = m_board.AOFarmBuffer;

            // Byte 0 of the buffer is skipped; DAC z's entry is the four bytes at 1 + 4z: a 16-bit
            // A, then a 16-bit B.
            int i = 1;

            for (int z = 0; z < m_board.DACs.Count; z++)
            {
                // Four cells in column order: channel name, correction formula, raw A, raw B.
                ListViewItem.ListViewSubItem[] subItems = new ListViewItem.ListViewSubItem[] { new ListViewItem.ListViewSubItem(), null, null, null };
                subItems[0].Text = (m_board.DACs[z] as DAC).Name;
                subItems[1] = new ListViewItem.ListViewSubItem();
                subItems[2] = new ListViewItem.ListViewSubItem();
                subItems[3] = new ListViewItem.ListViewSubItem();

                ListViewItem lvi = new ListViewItem(subItems, 0);
                // The DAC object is kept in Tag so btnStartTune_Click can pass the checked DACs to
                // the tuning dialog.
                lvi.Tag = m_board.DACs[z];
                lswDACs.Items.Add(lvi);

                short A = BitConverter.ToInt16(buffer, i);
                short B = BitConverter.ToInt16(buffer, 2 + i);

                // A is a gain delta in units of 1/65536 and B an offset in the same units; e.g. A
                // = -6554 gives rA ≈ 0.900, and B = 3277 gives rB ≈ 0.05.
                float rA = 1f + A / 65536f;
                float rB = B / 65536f;

                // Terms that are zero are dropped from the text, e.g. A = -6554 with B = 0 shows
                // "Y=0.900X", and both zero shows "Y=X".
                if (B == 0 && A == 0)
                    lswDACs.Items[z].SubItems[1].Text = "Y=X";
                else if (A == 0)
                    lswDACs.Items[z].SubItems[1].Text = string.Format("Y=X+{0}", rB);
                else if (B == 0)
                    lswDACs.Items[z].SubItems[1].Text = string.Format("Y={0:0.000}X", rA);
                else
                    lswDACs.Items[z].SubItems[1].Text = string.Format("Y={0:0.000}X+{1}", rA, rB);

                // The raw register values are shown next to the formula.
                lswDACs.Items[z].SubItems[2].Text = A.ToString();
                lswDACs.Items[z].SubItems[3].Text = B.ToString();

                // Moves to the next DAC's four-byte entry.
                i += 4;
            }

        #endregion

        }

        #region Display

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Codice generato da Progettazione Windows Form

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UITuneCompactDACs));
            this.lswDACs = new System.Windows.Forms.ListView();
            this.colChannel = new System.Windows.Forms.ColumnHeader();
            this.colCorrection = new System.Windows.Forms.ColumnHeader();
            this.colA = new System.Windows.Forms.ColumnHeader();
            this.colB = new System.Windows.Forms.ColumnHeader();
            this.chkWdt = new RalroVio.Controls.Checker();
            this.chkDisableCorrection = new RalroVio.Controls.Checker();
            this.panBottom = new RalroVio.Controls.TitleBar();
            this.btnCheck = new RalroVio.Controls.exButton();
            this.btnWrite = new RalroVio.Controls.exButton();
            this.btnStartTune = new RalroVio.Controls.exButton();
            this.btnClose = new RalroVio.Controls.exButton();
            this.panBottom.SuspendLayout();
            this.SuspendLayout();
            // 
            // lswDACs
            // 
            resources.ApplyResources(this.lswDACs, "lswDACs");
            this.lswDACs.AutoArrange = false;
            this.lswDACs.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lswDACs.CheckBoxes = true;
            this.lswDACs.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.colChannel,
            this.colCorrection,
            this.colA,
            this.colB});
            this.lswDACs.Cursor = System.Windows.Forms.Cursors.Arrow;
            this.lswDACs.FullRowSelect = true;
            this.lswDACs.GridLines = true;
            this.lswDACs.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            this.lswDACs.HideSelection = false;
            this.lswDACs.MultiSelect = false;
            this.lswDACs.Name = "lswDACs";
            this.lswDACs.UseCompatibleStateImageBehavior = false;
            this.lswDACs.View = System.Windows.Forms.View.Details;
            // 
            // colChannel
            // 
            resources.ApplyResources(this.colChannel, "colChannel");
            // 
            // colCorrection
            // 
            resources.ApplyResources(this.colCorrection, "colCorrection");
            // 
            // colA
            // 
            resources.ApplyResources(this.colA, "colA");
            // 
            // colB
            // 
            resources.ApplyResources(this.colB, "colB");
            // 
            // chkWdt
            // 
            this.chkWdt.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chkWdt.Caption = "Watch dog uscite analogiche attivo (Solo Slave e necessario download)";
            this.chkWdt.Checked = false;
            this.chkWdt.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkWdt.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkWdt, "chkWdt");
            this.chkWdt.Name = "chkWdt";
            this.chkWdt.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // chkDisableCorrection
            // 
            this.chkDisableCorrection.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chkDisableCorrection.Caption = "Disabilita correzione uscite analogiche in modo permanente (necessario download)";
            this.chkDisableCorrection.Checked = false;
            this.chkDisableCorrection.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkDisableCorrection.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkDisableCorrection, "chkDisableCorrection");
            this.chkDisableCorrection.Name = "chkDisableCorrection";
            this.chkDisableCorrection.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // panBottom
            // 
            this.panBottom.Angle = 45F;
            this.panBottom.Border = true;
            this.panBottom.BorderColor = System.Drawing.SystemColors.ControlDarkDark;
            this.panBottom.Controls.Add(this.btnCheck);
            this.panBottom.Controls.Add(this.btnWrite);
            this.panBottom.Controls.Add(this.btnStartTune);
            this.panBottom.Controls.Add(this.btnClose);
            resources.ApplyResources(this.panBottom, "panBottom");
            this.panBottom.EndColor = System.Drawing.SystemColors.ControlLightLight;
            this.panBottom.ForeColor = System.Drawing.Color.White;
            this.panBottom.HTextAlign = System.Windows.Forms.HorizontalAlignment.Left;
            this.panBottom.Name = "panBottom";
            this.panBottom.StartColor = System.Drawing.SystemColors.ActiveBorder;
            this.panBottom.Title = null;
            this.panBottom.VTextAlign = RalroVio.Controls.VerticalAlignment.Top;
            // 
            // btnCheck
            // 
            resources.ApplyResources(this.btnCheck, "btnCheck");
            this.btnCheck.BackColor = System.Drawing.SystemColors.Control;
            this.btnCheck.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnCheck.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnCheck.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnCheck.Caption = "Check Tarature";
            this.btnCheck.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnCheck.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCheck.ForeColor = System.Drawing.Color.White;
            this.btnCheck.Image = null;
            this.btnCheck.Name = "btnCheck";
            this.btnCheck.Radius = 8;
            this.btnCheck.TrasparentColor = System.Drawing.Color.Purple;
            this.btnCheck.Click += new System.EventHandler(this.btnCheck_Click);
            // 
            // btnWrite
            // 
            resources.ApplyResources(this.btnWrite, "btnWrite");
            this.btnWrite.BackColor = System.Drawing.SystemColors.Control;
            this.btnWrite.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnWrite.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnWrite.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnWrite.Caption = "Download";
            this.btnWrite.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnWrite.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnWrite.ForeColor = System.Drawing.Color.White;
            this.btnWrite.Image = null;
            this.btnWrite.Name = "btnWrite";
            this.btnWrite.Radius = 8;
            this.btnWrite.TrasparentColor = System.Drawing.Color.Purple;
            this.btnWrite.Click += new System.EventHandler(this.btnWrite_Click);
            // 
            // btnStartTune
            // 
            resources.ApplyResources(this.btnStartTune, "btnStartTune");
            this.btnStartTune.BackColor = System.Drawing.SystemColors.Control;
            this.btnStartTune.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnStartTune.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnStartTune.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnStartTune.Caption = "Inizia Taratura...";
            this.btnStartTune.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnStartTune.DialogResult = System.Windows.Forms.DialogResult.None;
            this.btnStartTune.ForeColor = System.Drawing.Color.White;
            this.btnStartTune.Image = null;
            this.btnStartTune.Name = "btnStartTune";
            this.btnStartTune.Radius = 8;
            this.btnStartTune.TrasparentColor = System.Drawing.Color.Purple;
            this.btnStartTune.Click += new System.EventHandler(this.btnStartTune_Click);
            // 
            // btnClose
            // 
            resources.ApplyResources(this.btnClose, "btnClose");
            this.btnClose.BackColor = System.Drawing.SystemColors.Control;
            this.btnClose.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnClose.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnClose.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnClose.Caption = "Ok";
            this.btnClose.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnClose.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnClose.ForeColor = System.Drawing.Color.White;
            this.btnClose.Image = null;
            this.btnClose.Name = "btnClose";
            this.btnClose.Radius = 9;
            this.btnClose.TrasparentColor = System.Drawing.Color.Purple;
            this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
            // 
            // UITuneCompactDACs
            // 
            resources.ApplyResources(this, "$this");
            this.BackColor = System.Drawing.SystemColors.Window;
            this.ControlBox = false;
            this.Controls.Add(this.chkWdt);
            this.Controls.Add(this.chkDisableCorrection);
            this.Controls.Add(this.lswDACs);
            this.Controls.Add(this.panBottom);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "UITuneCompactDACs";
            this.panBottom.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        #endregion

        #region Eventi

        private void btnClose_Click(object sender, System.EventArgs e)
        {
            // Closes the modal dialog with OK; nothing is sent to the board here.
            this.DialogResult = DialogResult.OK;
        }

        private void btnStartTune_Click(object sender, EventArgs e)
        {

            int numDACs = m_board.DACs.Count;

            this.Cursor = Cursors.WaitCursor;

            ArrayList DACsList = new ArrayList();

            // Tags are gathered in list order; the tuning dialog's BinTable is expected to follow
            // the same order, four bytes per DAC.
            foreach (ListViewItem lvi in lswDACs.Items)
                if (lvi.Checked)
                    DACsList.Add(lvi.Tag);

            UIDACCompactTuning tune = new UIDACCompactTuning(DACsList, m_board);

            // If the dialog is cancelled or returns no table, the buffer is left as it was and
            // only the checkboxes are refreshed below.
            if (tune.ShowDialog(this) == DialogResult.OK && tune.BinTable != null)
            {
                int offset = 1;
                int src = 0;
                // Each checked row i gets its own four bytes of BinTable, taken in DACsList order,
                // at offset 1 + 4i.
                // Unchecked rows keep their slot.
                for (int i = 0; i < m_board.DACs.Count; i++)
                {
                    if (lswDACs.Items[i].Checked)
                    {
                        // E.g. with three DACs and rows 0 and 2 checked, BinTable bytes 0–3 go to
                        // offset 1 and bytes 4–7 to offset 9.
                        Array.Copy(tune.BinTable, src, m_board.AOFarmBuffer, offset, 4);
                        src = src + 4;
                    }
                    offset = offset + 4;
                }


                // check
                int y = 1 + (numDACs * 4);

                // cod. op
                m_board.AOFarmBuffer[y++] = 0xE8;
                // The trailer starts right after the last DAC entry, at y = 1 + 4 × DAC count (41
                // for ten DACs), so the buffer must have room for these seven bytes.
                m_board.AOFarmBuffer[y++] = 0x03;

                // length
                m_board.AOFarmBuffer[y++] = 0x14;
                m_board.AOFarmBuffer[y++] = 0x00;

                // numero di canali
                m_board.AOFarmBuffer[y++] = 0x0A;
                m_board.AOFarmBuffer[y++] = 0x00;

                // precisione
                m_board.AOFarmBuffer[y++] = 0x01;

                // set
                m_board.AOWDTEnabled = m_board.IsSlave;
                // A new tuning always turns correction back on, and the watchdog follows whether
                // the board is a slave.
                m_board.CorrectionAOEnabled = true;

                // Redraws the rows so they show the newly copied values.
                FillAB();
            }

            // Runs whether or not tuning was accepted, so both checkboxes match the board state
            // afterwards.
            chkDisableCorrection.Checked = !m_board.CorrectionAOEnabled;
            chkWdt.Checked = m_board.IsSlave;

            this.Cursor = Cursors.Arrow;

        }

        /// <summary>
        /// ItemCheck fires before the state changes, so other rows still show their old Checked
        /// value. On uncheck, the loop re-enables the button only if some other row is still
        /// checked.
        /// </summary>
        private void lswADCs_ItemCheck(object sender, ItemCheckEventArgs e)
        {
            if (e.NewValue == CheckState.Checked)
            {
                btnStartTune.Enabled = true;
                // Checked rows get a light grey background; unchecked rows go back to the window
                // colour.
                lswDACs.Items[e.Index].BackColor = Color.FromArgb(246, 246, 246);
            }
            else
            {
                lswDACs.Items[e.Index].BackColor = System.Drawing.SystemColors.Window;
                btnStartTune.Enabled = false;
                foreach (ListViewItem item in lswDACs.Items)
                    if (item.Index != e.Index)
                        if (item.Checked)
                            btnStartTune.Enabled = true;
            }
            // Forces a repaint so the new row colour shows at once.
            lswDACs.Invalidate();
        }

        /// <summary>
        /// Returns true at the first checked row, and false when there are no checked rows or no
        /// rows at all.
        /// </summary>
        private bool IsADCChecked()
        {
            foreach (ListViewItem lvi in lswDACs.Items)
                if (lvi.Checked)
                    return true;

            return false;
        }

        #endregion

        /// <summary>
        /// The guard checks the DAC count of the whole PLC, not of this board; if it is zero
        /// nothing is sent, but finally still closes the channel.
        /// </summary>
        private void btnWrite_Click(object sender, EventArgs e)
        {
            Cursor = Cursors.WaitCursor;

            try
            {
                if (m_plc.Boards.DACs.Count > 0)
                {
                    App.Channel.Open(App.ConnectionType);

                    App.Channel.PingBoard((byte)m_slot);

                    // The checkbox states are written to the board before the buffer is read and
                    // sent.
                    m_board.AOWDTEnabled = chkWdt.Checked;
                    m_board.CorrectionAOEnabled = !chkDisableCorrection.Checked;

                    byte[] crc;
                    byte[] value = m_board.AOFarmBuffer;

                    // The CRC covers every byte but the last two, which are reserved for it.
                    crc = BitConverter.GetBytes(LorleLor.Protocols.Modbus.CRC16(value, value.Length - 2));

                    // value is the board's own buffer array, so the CRC bytes are also stored in
                    // the project buffer, low byte first as BitConverter returns them.
                    value[value.Length - 2] = crc[0];
                    value[value.Length - 1] = crc[1];

                    // The whole buffer goes to register 43 of the board's slot, the same register
                    // btnCheck_Click reads back.
                    App.Channel.WriteRegisterSS((byte)m_board.Slot, 43, value, true);

                    // Waits 300 ms after the write and before resetting the board.
                    Thread.Sleep(300);

                    // The message shown depends on whether the board reset succeeded.
                    if (m_board.Reset())
                    {
                        Cursor = Cursors.Arrow;

                        MessageBox.Show(App.Resources.GetString("MESSAGE_DOWNLOADCOMPLETED"), App.Resources.GetString("MESSAGE_CAPTION_DOWNLOADBOARD"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                    }
                    else
                    {
                        Cursor = Cursors.Arrow;

                        MessageBox.Show(App.Resources.GetString("MESSAGE_DOWNLOADFAILED"), App.Resources.GetString("MESSAGE_CAPTION_DOWNLOADBOARD"), MessageBoxButtons.OK, MessageBoxIcon.Stop);
                    }
                }
            }
            catch
            {
                // Any exception from opening, pinging, writing or resetting ends here with the
                // failure message.
                Cursor = Cursors.Arrow;

                MessageBox.Show(App.Resources.GetString("MESSAGE_DOWNLOADFAILED"), App.Resources.GetString("MESSAGE_CAPTION_DOWNLOADBOARD"), MessageBoxButtons.OK, MessageBoxIcon.Stop);
            }
            finally
            {
                // Runs on every path, including the one where the channel was never opened.
                App.Channel.Close();

                Cursor = Cursors.Arrow;
            }
        }



        private void lswADCs_SelectedIndexChanged_1(object sender, EventArgs e)
        {

        }

        private void btnCheck_Click(object sender, EventArgs e)
        {
            Cursor = Cursors.WaitCursor;

            string message = "";

            // The read buffer has the same length as the project buffer, so the two can be
            // compared byte by byte.
            byte[] read = new byte[m_board.AOFarmBuffer.Length];

            byte[] buffer = m_board.AOFarmBuffer;
            
            try
            {
                if (m_board.DACs.Count > 0)
                {
                    App.Channel.Open(App.ConnectionType);

                    // A failed ping is turned into an exception, so it reaches the catch and shows
                    // the read-failure message.
                    if (!App.Channel.PingBoard((byte)m_slot)) throw new Exception();

                        if  (App.Channel.ReadRegisterSS((byte)m_slot, 43, read.Length, ref read, true)) 
                        {
                            bool eq = true;

                            // The last two bytes hold the CRC and are left out of the comparison.
                            for (int i = 0; i < read.Length - 2; i++)
                            {
                                if (read[i] != buffer[i])
                                {
                                    eq = false;
                                    break;
                                }
                            }

                            if (eq)
                            {
                                message += "Tabella correzioni uguale a quella di progetto\n";
                            }
                            else
                            {
                                // On a mismatch the user chooses whether the board's table
                                // replaces the project's table.
                                if (MessageBox.Show(App.Resources.GetString("MESSAGE_CAPTION_RECOVERYBOARD"),
                                                    App.Resources.GetString("MESSAGE_CAPTION_READBOARD"),
                                                    MessageBoxButtons.YesNo,
                                                    MessageBoxIcon.Question) == DialogResult.Yes)
                                {
                                    // The read array, including its CRC bytes, becomes the board's
                                    // buffer, and FillAB redraws the rows from it.
                                    m_board.AOFarmBuffer = read;
                                    message += "Tabella correzioni recuperata e memorizzata nel progetto\n";
                                    FillAB();
                                }
                                else
                                {
                                    message += "Tabella correzioni diversa da quella di progetto\n";
                                }
                            }

                            Cursor = Cursors.Arrow;

                            // The message collects one line for the outcome and is shown after the
                            // comparison.
                            MessageBox.Show(message,
                                            App.Resources.GetString("MESSAGE_CAPTION_READBOARD"),
                                            MessageBoxButtons.OK,
                                            MessageBoxIcon.Information);

                        }
                        else
                        {
                            Cursor = Cursors.Arrow;

                            MessageBox.Show(App.Resources.GetString("MESSAGE_READBOARDFAILED"),
                                            App.Resources.GetString("MESSAGE_CAPTION_READBOARD"),
                                            MessageBoxButtons.OK,
                                            MessageBoxIcon.Stop);
                        }
                }

            }
            catch
            {
                Cursor = Cursors.Arrow;

                MessageBox.Show(App.Resources.GetString("MESSAGE_READBOARDFAILED"),
                                App.Resources.GetString("MESSAGE_CAPTION_READBOARD"),
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Stop);

            }
            finally
            {
                // The channel is closed on every path, also when the board has no DACs and it was
                // never opened.
                App.Channel.Close();

                Cursor = Cursors.Arrow;

            }
        }
    }
}
