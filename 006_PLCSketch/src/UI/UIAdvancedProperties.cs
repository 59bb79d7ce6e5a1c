/*
 * Edits one board's advanced configuration in a modal dialog. The constructor clones the board's
 * byte buffers, shows only the tabs and buffer rows that fit the board's concrete type, and then
 * calls Fill to copy board properties into the controls. Store copies the controls back into the
 * board and is run both by OK and before a write; Cancel assigns the cloned buffers back. The read
 * and write buttons can set a CPU as proxy through a BoardProtocol, transfer each checked buffer
 * in a fixed order that stops at the first failure, and then reset the proxy. Other handlers show
 * the DAC tune table as gain and offset, import and export ADC tune files, and read or write a
 * five-byte firmware version block.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using System.IO;
using RalroVio.Controls;

namespace PLCSketch.UI
{
    /// <summary>
    /// Dialog form bound to one PLC and one board for its whole life. All control state is loaded
    /// by Fill and written back by Store, and both of them branch on which tab pages are present.
    /// </summary>
    public class UIAdvancedProperties : Form
    {
        private System.ComponentModel.IContainer components;
        /// <summary>
        /// Handles to the rows of lswSelectedBuffers, taken by index in the constructor so they can
        /// later be removed, re-added and tested for Checked by reference, whatever their position
        /// in the list.
        /// </summary>
        private ListViewItem itmConfigDevice;
        private ListViewItem itmConfigSchedule;
        private ListViewItem itmConfigCTIBusProtocol;
        private ListViewItem itmCTIBusProtocolI2c;
        private ListViewItem itmConfigCOM;
        private ListViewItem itmDI;
        private ListViewItem itmDO;
        private ListViewItem itmDAC;
        private ListViewItem itmADC;
        private ListViewItem itmDACTune;
        private RalroVio.Controls.TitleBar panBottom;
        protected RalroVio.Controls.exButton btnOK;
        protected RalroVio.Controls.exButton btnCancel;
        protected RalroVio.Controls.exButton btnMessages;
        private Label label5;
        private RalroVio.Controls.SelectBox cmbSWCode;
        private Label label3;
        protected RalroVio.Controls.exButton btnWriteConfiguration;
        protected RalroVio.Controls.exButton btnReadConfiguration;
        private TabControl tab;
        private TabPage tabGeneral;
        private TabPage tabDO;
        private Label label2;
        private RalroVio.Controls.SelectBox cmbDOUpdates;
        internal RalroVio.Controls.ExTextBox txtDO485OK;
        internal RalroVio.Controls.ExTextBox txtDOI2COK;
        private Label label9;
        private TabPage tabTune;
        protected RalroVio.Controls.exButton btnTune;
        protected RalroVio.Controls.exButton btnExport;
        protected RalroVio.Controls.exButton btnImport;
        internal RalroVio.Controls.ExTextBox txtSN;
        private Label label13;
        private RalroVio.Controls.Checker chkBridge;
        private TabPage tabCom;
        private RalroVio.Controls.SelectBox cmbBaudRate;
        private Label lblBaudRate;
        private RalroVio.Controls.SelectBox cmbTimeoutRX;
        private Label lblTimeoutRX;
        private RalroVio.Controls.SelectBox cmbAddressLen;
        private Label label4;
        internal RalroVio.Controls.ExTextBox txtWriteProtectionMask;
        private Label label14;
        private RalroVio.Controls.SelectBox cmbTimeoutBeforeListen;
        private Label label15;
        private RalroVio.Controls.SelectBox cmbTimeoutBeforeResponse;
        private Label label16;
        private RalroVio.Controls.SelectBox cmbHiBankEEPROMMirror;
        private Label label17;
        internal RalroVio.Controls.ExTextBox txtWriteAddressWDT1;
        private Label label18;
        internal RalroVio.Controls.ExTextBox txtWriteAddressWDT3;
        internal RalroVio.Controls.ExTextBox txtWriteAddressWDT2;
        private TabPage tabPage1;
        private Label label1;
        private RalroVio.Controls.SelectBox cmbAddressable;
        private Label label19;
        private RalroVio.Controls.SelectBox cmbCode;
        internal RalroVio.Controls.ExTextBox txtDefaultAddress;
        private TabPage tabScheduler;
        private RalroVio.Controls.Checker chkSaveBackupWorkBufferElement0;
        private RalroVio.Controls.Checker chkSaveBackuponRTC;
        private RalroVio.Controls.Checker chkRunFromMasterCPU;
        private RalroVio.Controls.Checker chkClearBackupWorkbuffer;
        private RalroVio.Controls.Checker chkStoreBoolBackupWorkBufferElement0;
        private RalroVio.Controls.Checker chkClearAlarmsTrace;        
        private GroupBox groupBox2;
        private GroupBox groupBox1;
        private TabPage tabRW;
        private ListView lswSelectedBuffers;
        private ColumnHeader columnHeader1;
        /// <summary>
        /// Board being edited. Store writes its properties, the read and write buttons move its
        /// buffers to and from the device, and Cancel puts its original buffers back.
        /// </summary>
        private BoardBase m_board;
        private GroupBox grpADC;
        private GroupBox grpDAC;
        protected RalroVio.Controls.exButton btnTuneDAC;
        private ListView lswDACs;
        private ColumnHeader colChannel;
        private ColumnHeader colCorrection;
        private ColumnHeader colA;
        private ColumnHeader colB;
        private PLC m_plc;
        /// <summary>
        /// Clones of the board's buffers taken on entry, before anything in the dialog changes
        /// them. Cancel assigns these arrays back as they are, so they must not be modified while
        /// the dialog is open.
        /// </summary>
        private byte[] m_backupTargetbuffer;
        private byte[] m_backupConfigSchedule;
        private byte[] m_backupComBuffer;
        private byte[] m_backupCoreBuffer;
        private byte[] m_backupProtocolBuffer1;
        private byte[] m_backupProtocolBuffer2;
        private byte[] m_backupConfigurationBuffer;
        private ColumnHeader columnHeader2;
        private Checker chkPrecode0;
        private Checker chkRTCExists;
        internal ExTextBox txtCycleProgrammable;
        private Label label21;
        private Label label20;
        private SelectBox cmbProgramStartupDelay;
        private Label label6;
        private SelectBox cmbPLCCycle;
        private Checker chkIsProgrammable;
        private Label label22;
        internal ExTextBox txtDiagnosticMask3;
        internal ExTextBox txtDiagnosticMask2;
        internal ExTextBox txtDiagnosticMask1;
        private TabPage tabDI;
        private TabPage tabADC;
        private Checker chkEnableCorrect;
        private TabPage tabDAC;
        internal ExTextBox txtAO485OK;
        private Label label23;
        internal ExTextBox txtAOI2COK;
        private Label label26;
        private Label label29;
        private SelectBox cmbAOUpdates;
        private Label label7;
        private Label label8;
        internal ExTextBox txtDO_NDataOK;
        private SelectBox cmbDO_TimeoutActive;
        private Label label10;
        private SelectBox cmbDI_FilterTime;
        private Label label11;
        private Checker chkDI_FilterEnabled;
        private Checker chkAO_EnableCorrect;
        internal ExTextBox txtAO_NDataOK;
        private Label label24;
        private SelectBox cmbAO_TimeoutActive;
        private Label label12;
        private Label label25;        
        private SelectBox cmbDutyOff;
        private SelectBox cmbDutyOn;
        private SelectBox cmbMulDutyOff;
        private SelectBox cmbMulDutyOn;
        private Label label27;
        private Checker chkRunNotLF;
        private TabPage tabFirmware;
        internal ExTextBox txtTargetVer;
        internal ExTextBox txtCoreSubVer;
        internal ExTextBox txtCoreVer;
        protected RalroVio.Controls.exButton btnReadFirmware;
        protected RalroVio.Controls.exButton btnWriteFirmwareVersion;
        private Label label30;
        private Label label28;
        private Label label31;
        /// <summary>
        /// Code passed to the BoardProtocol constructors in the read and write handlers. It is 127
        /// for an ML_COMBoard and the PLC code otherwise. When a code is chosen in cmbRWCode it is
        /// overwritten with the board's RemoteSlot, and it is used afterwards to restore Slot and
        /// RemoteSlot.
        /// </summary>
        private byte m_tmpplccode;
        internal ExTextBox txtCRC;
        private byte[] m_backupInfoBuffer;
        private Label label32;
        private SelectBox cmbRWCode;

        /// <summary>
        /// Board Slot saved before the ML_COMBoard branch replaces it. OK and Cancel both write it
        /// back so the board leaves the dialog with its own slot.
        /// </summary>
        private int m_tmpsaveremotecode;
        /// <summary>
        /// Order matters here. The buffers are cloned first, then the slot is adjusted, the
        /// controls are built, the tabs and rows are pruned by board type, and Fill runs last,
        /// because Fill decides which sections to load by checking which tabs are still present.
        /// </summary>
        public UIAdvancedProperties(PLC plc, BoardBase board)
        {
            // The clones are taken before the ML_COMBoard branch writes CoreBuffer[0]. Cancel
            // therefore restores the value the buffer had before that write.
            m_backupTargetbuffer = (Byte[])board.TargetBuffer.Clone();
            m_backupConfigSchedule = (Byte[])board.ConfigSchedule.Clone();
            m_backupComBuffer = (Byte[])board.ComBuffer.Clone();
            m_backupCoreBuffer = (Byte[])board.CoreBuffer.Clone();
            m_backupProtocolBuffer1 = (Byte[])board.ProtocolBuffer1.Clone();
            m_backupProtocolBuffer2 = (Byte[])board.ProtocolBuffer2.Clone();
            m_backupInfoBuffer = (Byte[])board.InfoBuffer.Clone();
            // For an ML_COMBoard the real slot is kept in m_tmpsaveremotecode and also copied into
            // SWCode, while Slot and the protocol code are both set to 127 for as long as the
            // dialog is open.
            if (board is ML_COMBoard)
            {
                m_tmpsaveremotecode = board.Slot;
                board.Slot = 127;
                board.CoreBuffer[0] = 1;
                m_tmpplccode = 127;
                board.SWCode = (byte)m_tmpsaveremotecode;
            }
            else
            {
                // For every other board, the protocols built by the read and write handlers
                // address the PLC's own code unless cmbRWCode picks another one.
                m_tmpplccode = (plc.Code);
            }    
            // Every control is created here, so no control field may be touched before this call.
            InitializeComponent();
            txtCoreVer.Filter = ExTextBox.Filters.UnsignedIntegers;
            txtCoreSubVer.Filter = ExTextBox.Filters.UnsignedIntegers;
            txtTargetVer.Filter = ExTextBox.Filters.UnsignedIntegers;
            txtCRC.Filter = ExTextBox.Filters.Hexadecimal;
            m_plc = plc;
            // A standalone PLC has its first board's Slot and RemoteSlot forced to the PLC code.
            // The cast uses as, so the first entry is expected to be a BoardBase.
            if (m_plc is StandAlonePLC)
            {
                (m_plc.Boards.boardslist[0] as BoardBase).Slot = m_plc.Code;
                (m_plc.Boards.boardslist[0] as BoardBase).RemoteSlot = m_plc.Code;
            }
                // The layout turns check boxes on for lswDACs. They are turned off here, even
                // though each DAC row is still given Checked = true further down.
                lswDACs.CheckBoxes = false;
            // These fixed indexes 0 to 9 follow the order in which InitializeComponent adds the
            // ten resource items. They must be read before any row is removed, because each
            // removal shifts the indexes that follow.
            itmConfigDevice = lswSelectedBuffers.Items[0];
            itmConfigSchedule = lswSelectedBuffers.Items[1];
            itmConfigCOM = lswSelectedBuffers.Items[2];
            itmConfigCTIBusProtocol = lswSelectedBuffers.Items[3];
            itmCTIBusProtocolI2c = lswSelectedBuffers.Items[4];
            itmDI = lswSelectedBuffers.Items[5];
            itmDO = lswSelectedBuffers.Items[6];
            itmADC = lswSelectedBuffers.Items[7];
            itmDAC = lswSelectedBuffers.Items[8];
            itmDACTune = lswSelectedBuffers.Items[9];
            // Each row gets a second, empty subitem. The read handler later writes OK or FAIL into
            // SubItems[1], so a row without one cannot take a status.
            ListViewItem.ListViewSubItem subitem;
            if (board is ML_COMBoard)
            {
                chkBridge.Checked = false;
                chkPrecode0.Visible = false;
                cmbCode.Enabled = true;
                cmbSWCode.Enabled = true;
                chkIsProgrammable.Enabled = false;
                chkRTCExists.Enabled = false;
                subitem = new ListViewItem.ListViewSubItem(itmConfigDevice, "");
                itmConfigDevice.SubItems.Add(subitem);
                subitem = new ListViewItem.ListViewSubItem(itmConfigCOM,"");
                itmConfigCOM.SubItems.Add(subitem);
                subitem = new ListViewItem.ListViewSubItem(itmConfigCTIBusProtocol, "");
                itmConfigCTIBusProtocol.SubItems.Add(subitem);
                subitem = new ListViewItem.ListViewSubItem(itmCTIBusProtocolI2c, "");
                itmCTIBusProtocolI2c.SubItems.Add(subitem);
                // At this point index 1 is still itmConfigSchedule, so this removes the schedule
                // row. The scheduler tab goes with it for an ML_COMBoard.
                lswSelectedBuffers.Items.RemoveAt(1);
                tab.TabPages.Remove(tabScheduler);
            }
            else
            {
                subitem = new ListViewItem.ListViewSubItem(itmConfigDevice, "");
                itmConfigDevice.SubItems.Add(subitem);
                subitem = new ListViewItem.ListViewSubItem(itmConfigSchedule, "");
                itmConfigSchedule.SubItems.Add(subitem);
                subitem = new ListViewItem.ListViewSubItem(itmConfigCOM, "");
                itmConfigCOM.SubItems.Add(subitem);
                subitem = new ListViewItem.ListViewSubItem(itmConfigCTIBusProtocol, "");
                itmConfigCTIBusProtocol.SubItems.Add(subitem);
                subitem = new ListViewItem.ListViewSubItem(itmCTIBusProtocolI2c, "");
                itmCTIBusProtocolI2c.SubItems.Add(subitem);
                subitem = new ListViewItem.ListViewSubItem(itmDI, "");
                itmDI.SubItems.Add(subitem);
                subitem = new ListViewItem.ListViewSubItem(itmDO, "");
                itmDO.SubItems.Add(subitem);
                subitem = new ListViewItem.ListViewSubItem(itmDAC, "");
                itmDAC.SubItems.Add(subitem);
                subitem = new ListViewItem.ListViewSubItem(itmADC, "");
                itmADC.SubItems.Add(subitem);
                subitem = new ListViewItem.ListViewSubItem(itmDACTune, "");
                itmDACTune.SubItems.Add(subitem);
                m_board = board;
            }
            FillCRC();
            // The caption shows the PLC code as two hex digits. For example, code 10 gives
            // "Utilizza la CPU 0AH come Bridge".
            chkBridge.Click +=new EventHandler(chkBridge_Click);
            // The bridge starts out checked. The ML_COMBoard check below, the standalone check,
            // and Fill for an ADC4Board each turn it off again.
            chkBridge.Checked = true;
            chkBridge.Caption = string.Format("Utilizza la CPU {0:X2}H come Bridge", plc.Code);
            if (board is ML_COMBoard)
            {
                chkBridge.Checked = false;
            }                
            m_board = board;
            // All type-specific tabs and rows are removed first and then re-added for the matching
            // board type. The order of the Add calls sets the tab order, and tabRW only comes back
            // for the board types that add it.
            tab.TabPages.Remove(tabDI);
            tab.TabPages.Remove(tabADC);
            tab.TabPages.Remove(tabDAC);
            tab.TabPages.Remove(tabDO);
            tab.TabPages.Remove(tabTune);
            tab.TabPages.Remove(tabFirmware); 
            tab.TabPages.Remove(tabRW);
            grpADC.Enabled = false;
            grpDAC.Enabled = false;
            lswSelectedBuffers.Items.Remove(itmDI);
            lswSelectedBuffers.Items.Remove(itmDO);
            lswSelectedBuffers.Items.Remove(itmADC);
            lswSelectedBuffers.Items.Remove(itmDAC);
            lswSelectedBuffers.Items.Remove(itmDACTune);
            // The chain is tested in this order, so a board that derives from more than one listed
            // type gets the first matching branch.
            if (board is IO22MIX)
            {
                tab.TabPages.Add(tabDO);
                tab.TabPages.Add(tabDI);
                tab.TabPages.Add(tabADC);
                tab.TabPages.Add(tabDAC);
                tab.TabPages.Add(tabTune);
                lswSelectedBuffers.Items.Add(itmDI);
                lswSelectedBuffers.Items.Add(itmDO);
                lswSelectedBuffers.Items.Add(itmADC);
                lswSelectedBuffers.Items.Add(itmDAC);
                lswSelectedBuffers.Items.Add(itmDACTune);
                // ADC tuning is enabled only when the PLC is not standalone. DAC tuning has no
                // such limit.
                grpADC.Enabled = !(plc is StandAlonePLC);
                grpDAC.Enabled = true;
                tab.TabPages.Add(tabRW);
            }
            else if (board is A2O2)
            {
                tab.TabPages.Add(tabDO);
                tab.TabPages.Add(tabADC);
                lswSelectedBuffers.Items.Add(itmDO);
                lswSelectedBuffers.Items.Add(itmADC);
                grpADC.Enabled = !(plc is StandAlonePLC);
                tab.TabPages.Add(tabRW);
            }
            else if (board is MLIO44 || board is MRIO44)
            {
                 tab.TabPages.Add(tabDO);
                tab.TabPages.Add(tabDI);
                lswSelectedBuffers.Items.Add(itmDI);
                lswSelectedBuffers.Items.Add(itmDO);
                tab.TabPages.Add(tabRW);
            }
            else if (board is DOBoard)
            {
                tab.TabPages.Add(tabDO);
                lswSelectedBuffers.Items.Add(itmDO);
                tab.TabPages.Add(tabRW);
            }
            else if (board is DIBoard)
            {
                tab.TabPages.Add(tabDI);
                lswSelectedBuffers.Items.Add(itmDI);
                tab.TabPages.Add(tabRW);
            }
            else if (board is ADCBoard)
            {
                // For an ADCBoard, tabADC is added and then removed again together with the
                // general, scheduler, COM and addressing pages, which leaves tabTune (and later
                // tabFirmware). Because tabADC is gone, Fill and Store skip their tabADC sections
                // for this board type.
                tab.TabPages.Add(tabADC);
                tab.TabPages.Add(tabTune);
                tab.TabPages.Remove(tabScheduler);
                tab.TabPages.Remove(tabGeneral);
                tab.TabPages.Remove(tabCom);
                tab.TabPages.Remove(tabPage1);
                tab.TabPages.Remove(tabADC);
                lswSelectedBuffers.Items.Clear();
                lswSelectedBuffers.Items.Add(itmADC);
                grpADC.Enabled = !(plc is StandAlonePLC);
                grpDAC.Enabled = false;
            }
            else if (board is DACBoard)
            {
                tab.TabPages.Add(tabDAC);
                tab.TabPages.Add(tabTune);
                lswSelectedBuffers.Items.Clear();
                lswSelectedBuffers.Items.Add(itmDAC);
                lswSelectedBuffers.Items.Add(itmDACTune);
                grpADC.Enabled = !(plc is StandAlonePLC);
                grpDAC.Enabled = true;                
            }
            // A standalone PLC never uses the bridge. Fill runs after this line and sets
            // btnMessages visible again.
            if (plc is StandAlonePLC)
            {
                chkBridge.Checked = false;
                chkBridge.Visible = false;
                btnMessages.Visible = false;
            }
            // The DAC table is built for every board except an ML_COMBoard. The tune button's
            // Click handler is wired here rather than in InitializeComponent.
            if (!(board is ML_COMBoard))
            {
                btnTuneDAC.Click += new EventHandler(btnTuneDAC_Click);
                if (board.DACs.Count > 0)
                {
                    int i = 0;
                    foreach (DAC dac in board.DACs)
                    {
                        // The four subitems fill the columns colChannel, colCorrection, colA and
                        // colB. The counter i is the DAC's position in board.DACs, which is the
                        // index GetFormula, Getabin and Getbbin expect and the row index FillAB
                        // uses.
                        ListViewItem.ListViewSubItem[] subitems = 
                    {
                            new ListViewItem.ListViewSubItem(),
                            new ListViewItem.ListViewSubItem(),
                            new ListViewItem.ListViewSubItem(),
                            new ListViewItem.ListViewSubItem()
                    };
                        subitems[0].Text = dac.Name;
                        subitems[1] = new ListViewItem.ListViewSubItem();
                        subitems[1].Text =board.GetFormula(i);
                        subitems[2] = new ListViewItem.ListViewSubItem();
                        subitems[2].Text = string.Format("{0}", board.Getabin(i));
                        subitems[3] = new ListViewItem.ListViewSubItem();
                        subitems[3].Text = string.Format("{0}", board.Getbbin(i));
                        // The 0 is the image index. Tag keeps the DAC object so btnTuneDAC_Click
                        // can pass the DACs to the tuning dialog.
                        ListViewItem item = new ListViewItem(subitems, 0);
                        item.Tag = dac;
                        item.Checked = true;
                        lswDACs.Items.Add(item);
                        i++;
                    }
                    // FillAB then overwrites columns 1 to 3 with values decoded from TargetBuffer,
                    // replacing the text set just above.
                    FillAB();
                }
            }
            // The firmware tab is added last on every path, so it is always the final page.
            tab.TabPages.Add(tabFirmware);
            Fill();
            // The handler is attached only after the rows are final. It is then called once with
            // null arguments, which it ignores, so the Read and Write buttons start in the right
            // state for the rows checked at start.
            lswSelectedBuffers.ItemChecked += new ItemCheckedEventHandler(lswSelectedBuffers_ItemChecked);
            lswSelectedBuffers_ItemChecked(null, null);
        }

        private void FillCRC()
        {
        }

        /// <summary>
        /// Opens the DAC tuning dialog for every row in lswDACs, checked or not. When it returns OK
        /// with a table, the table is copied into the board's TargetBuffer. bp stays null when the
        /// bridge is unchecked. Otherwise it is an RS485 protocol for a remote board or an I2C
        /// protocol for a local one, both built from the PLC code.
        /// </summary>
        private void btnTuneDAC_Click(object sender, EventArgs e)
        {
            BoardProtocol bp = null;
            ArrayList dacs = new ArrayList();
            if (this.chkBridge.Checked)
            {
                if (m_board.Remote)
                {
                    bp = new RS485BoardProtocol(m_board.PLC.Code);
                }
                else
                {
                    bp = new I2CBoardProtocol(m_board.PLC.Code);
                }
            }
            foreach (ListViewItem item in lswDACs.Items)
            {
                dacs.Add(item.Tag);
            }
                
            // With no DAC rows, nothing happens and the cursor is left as it was.
            if (dacs.Count > 0)
            {
                this.Cursor = Cursors.WaitCursor;
                UIDACRemoteTuning ut = new UIDACRemoteTuning(ref dacs, m_board, bp);
                bool connect = true;
                // On a standalone PLC the programs are started before the tuning dialog is shown.
                if (m_plc!=null && m_plc is StandAlonePLC && m_plc != null)
                {
                    m_plc.StartPrograms();
                }
                if (connect)
                {
                    if (ut.ShowDialog(this) == DialogResult.OK)
                    {
                        if (ut.BinTable!=null)
                        {
                            this.Cursor = Cursors.Arrow;
                            // BinTable must hold at least TargetDACTuneLen bytes, or Array.Copy
                            // throws. Only the tune window of TargetBuffer is replaced, and Cancel
                            // can still undo it because the backup was cloned in the constructor.
                            Array.Copy(ut.BinTable, 0, m_board.TargetBuffer, m_board.TargetDACTuneBegin, m_board.TargetDACTuneLen);
                            FillAB();
                        }
                    }
                    this.Cursor = Cursors.Arrow;
                }
            }
        }

        /// <summary>
        /// Decodes the DAC tune window of TargetBuffer into one formula row per DAC. Each DAC uses
        /// 4 bytes, a 16-bit a followed by a 16-bit b read with BitConverter's byte order. The gain
        /// is 1 + a/65536 and the offset is b/65536. The window must hold 4 × DACs.Count bytes, and
        /// lswDACs must have one row per DAC, in the same order.
        /// </summary>
        private void FillAB()
        {
            byte[] tmp = new byte[m_board.TargetDACTuneLen];
            Array.Copy(m_board.TargetBuffer, m_board.TargetDACTuneBegin, tmp, 0, m_board.TargetDACTuneLen);
            int idx = 0;
            for (int i = 0; i < m_board.DACs.Count; i++)
            {
                short a = BitConverter.ToInt16(tmp,idx);
                short b = BitConverter.ToInt16(tmp, 2+idx);
                float af = 1+a/65536.0F;
                float bf = b / 65536.0F;
                // The formula text depends on which terms are non-zero. For example, a = 3277 and
                // b = 0 gives a gain of 1.050 and the text "Y=1.050X". With a = 0 and b = -32768
                // the text is "Y=X+-0.5", and with both zero it is "Y=X".
                if (b == 0 && a == 0)
                {
                    lswDACs.Items[i].SubItems[1].Text = "Y=X";
                }
                else if (a == 0) 
                {
                    lswDACs.Items[i].SubItems[1].Text = string.Format("Y=X+{0}", bf);
                }
                else if (b == 0)
                {
                    lswDACs.Items[i].SubItems[1].Text = string.Format("Y={0:0.000}X", af);
                }
                else
                {
                    lswDACs.Items[i].SubItems[1].Text = string.Format("Y={0:0.000}X+{1}", af, bf);
                }
                // Columns 2 and 3 show the raw signed values, not the scaled ones.
                lswDACs.Items[i].SubItems[2].Text = a.ToString();
                lswDACs.Items[i].SubItems[3].Text = b.ToString();

                // Moves to the next DAC's 4-byte pair.
                idx += 4;
            }
        }

        /// <summary>
        /// The tune button is enabled only while at least one DAC row is checked.
        /// </summary>
        private void lswDACs_ItemChecked(object sender, ItemCheckedEventArgs e)
        {
            btnTuneDAC.Enabled = (lswDACs.CheckedItems.Count > 0);
        }

        /// <summary>
        /// Read and Write are enabled only while at least one buffer row is checked. Clicking the
        /// bridge check box also sets these buttons, and whichever handler runs last wins.
        /// </summary>
        private void lswSelectedBuffers_ItemChecked(object sender, ItemCheckedEventArgs e)
        {
            btnReadConfiguration.Enabled = btnWriteConfiguration.Enabled = (lswSelectedBuffers.CheckedItems.Count > 0);
        }

        /// <summary>
        /// Messages, Read and Write follow the bridge check box, whatever rows are checked.
        /// </summary>
        private void chkBridge_Click(object sender, EventArgs e)
        {
            btnMessages.Enabled = chkBridge.Checked;
            btnReadConfiguration.Enabled = chkBridge.Checked;
            btnWriteConfiguration.Enabled = chkBridge.Checked;
        }

        /// <summary>
        /// Copies board properties into the controls. It runs at the end of the constructor and
        /// again after a read. The items added to each SelectBox are boxed as byte, ushort or bool,
        /// and Store unboxes them with exactly those types. If the type changes on one side, it
        /// must change on the other, or the cast throws InvalidCastException.
        /// </summary>
        private void Fill()
        {
            txtSN.Filter = ExTextBox.Filters.UINTEGER_NUMBER;
            txtSN.MaxLength = 5;
            // The serial number is shown zero-padded to five digits. For example, 42 becomes
            // "00042".
            txtSN.Text = m_board.SerialNumber.ToString().PadLeft(5, '0');
            // General
            chkPrecode0.Checked = m_board.PrecodeMask;
            chkRTCExists.Checked = m_board.RTCChipExists;
            chkIsProgrammable.Checked = m_board.IsProgrammable;
            txtDiagnosticMask1.Filter = ExTextBox.Filters.Hexadecimal;
            txtDiagnosticMask1.MaxLength = 2;
            // Two hex digits keep each diagnostic mask within one byte, which Store converts with
            // Convert.ToByte.
            txtDiagnosticMask1.Value = m_board.MaskDiagnostic1;
            txtDiagnosticMask2.Filter = ExTextBox.Filters.Hexadecimal;
            txtDiagnosticMask2.Value = m_board.MaskDiagnostic2;
            txtDiagnosticMask2.MaxLength = 2;
            txtDiagnosticMask3.Filter = ExTextBox.Filters.Hexadecimal;
            txtDiagnosticMask3.Value = m_board.MaskDiagnostic3;
            txtDiagnosticMask3.MaxLength = 2;
            cmbAddressLen.AddItem(true, "3 bytes");
            cmbAddressLen.AddItem(false, "2 bytes");
            // True means 3-byte addressing and false means 2-byte.
            cmbAddressLen.SelectedItem = m_board.Address3Bytes;
            cmbAddressable.AddItem(true, Resources.ResStrings.STRING_YES);
            cmbAddressable.AddItem(false, Resources.ResStrings.STRING_NO);
            cmbAddressable.SelectedItem = m_board.AddressableMode;
            // Each baud rate label is paired with the byte that is stored in the board. Store
            // casts the selected item back to byte.
            cmbBaudRate.AddItem((byte)255, "2400 bit/s");
            cmbBaudRate.AddItem((byte)129, "4800 bit/s");
            cmbBaudRate.AddItem((byte)64, "9600 bit/s");
            cmbBaudRate.AddItem((byte)31, "19200 bit/s");
            cmbBaudRate.AddItem((byte)10, "57600 bit/s");            
            cmbTimeoutRX.AddItem((ushort)5, "5ms");
            cmbTimeoutRX.AddItem((ushort)10, "10ms");
            cmbTimeoutRX.AddItem((ushort)20, "20ms");
            cmbTimeoutRX.AddItem((ushort)50, "50ms");
            cmbTimeoutRX.AddItem((ushort)100, "100ms");
            cmbTimeoutRX.AddItem((ushort)500, "500ms");
            cmbTimeoutRX.AddItem((ushort)1000, "1 sec");
            cmbTimeoutRX.AddItem((ushort)2000, "2 sec");
            cmbTimeoutRX.AddItem((ushort)5000, "5 sec");
            cmbTimeoutRX.AddItem((ushort)10000, "10 sec");
            cmbTimeoutRX.AddItem((ushort)20000, "20 sec");
            cmbTimeoutRX.SelectedItem = m_board.TimeoutRX;
            cmbBaudRate.SelectedItem = m_board.BaudRate;
            chkSaveBackupWorkBufferElement0.Checked = m_board.SaveBackupWorkBufferElement0;
            chkSaveBackuponRTC.Checked = m_board.SaveBackuponRTC;
            chkRunFromMasterCPU.Checked = m_board.RunFromMasterCPU;
            chkClearBackupWorkbuffer.Checked = m_board.ClearBackupWorkbuffer;
            chkStoreBoolBackupWorkBufferElement0.Checked = m_board.StoreBoolBackupWorkBufferElement0;
            chkClearAlarmsTrace.Checked = m_board.ClearAlarmsTrace;
            txtCycleProgrammable.Value = m_board.CycleProgrammable;
            cmbPLCCycle.Clear();
            // The stored PLC cycle is the index code 0 to 3, not a number of milliseconds.
            cmbPLCCycle.AddItem((byte)0, "5ms");
            cmbPLCCycle.AddItem((byte)1, "10ms");
            cmbPLCCycle.AddItem((byte)2, "20ms");
            cmbPLCCycle.AddItem((byte)3, "50ms");
            cmbPLCCycle.SelectedItem = m_board.PLCCycle;
            chkRunNotLF.Checked = m_board.RunNotLF;
            cmbDutyOn.Clear();
            cmbDutyOn.AddItem((byte)0, "100 ms");
            cmbDutyOn.AddItem((byte)1, "1 sec");
            cmbDutyOn.AddItem((byte)2, "10 sec");
            cmbDutyOn.AddItem((byte)3, "20 sec");
            cmbDutyOn.SelectedItem = m_board.DutyCycleOn;
            cmbDutyOff.Clear();
            cmbDutyOff.AddItem((byte)0, "100 ms");
            cmbDutyOff.AddItem((byte)1, "1 sec");
            cmbDutyOff.AddItem((byte)2, "10 sec");
            cmbDutyOff.AddItem((byte)3, "20 sec");
            cmbDutyOff.SelectedItem = m_board.DutyCycleOff;
            cmbMulDutyOn.Clear();
            cmbMulDutyOff.Clear();
            // The stored multiplier is 0 to 15 and is shown as one more. For example, a stored 3
            // is shown as "x 4".
            for (byte i=0;i<16;i++)
            {
                cmbMulDutyOn.AddItem(i, "x " + (i+1).ToString());
                cmbMulDutyOff.AddItem(i, "x " + (i + 1).ToString());
            }
            cmbMulDutyOn.SelectedItem = m_board.MulDutyCycleOn;
            cmbMulDutyOff.SelectedItem = m_board.MulDutyCycleOff;
            cmbProgramStartupDelay.Clear();
            cmbProgramStartupDelay.AddItem((byte)0, "1 sec");
            cmbProgramStartupDelay.AddItem((byte)1, "5 sec");
            cmbProgramStartupDelay.AddItem((byte)2, "10 sec");
            cmbProgramStartupDelay.AddItem((byte)3, "30 sec");
            cmbProgramStartupDelay.SelectedItem = m_board.ProgramStartupDelay;
            cmbTimeoutBeforeListen.Clear();
            // Both pre-listen and pre-response delays are ushort milliseconds, and 0 is shown as
            // none.
            cmbTimeoutBeforeListen.AddItem((ushort)0, "Nessuno");
            cmbTimeoutBeforeListen.AddItem((ushort)1, "1ms");
            cmbTimeoutBeforeListen.AddItem((ushort)5, "5ms");
            cmbTimeoutBeforeListen.AddItem((ushort)10, "10ms");
            cmbTimeoutBeforeListen.AddItem((ushort)20, "20ms");
            cmbTimeoutBeforeListen.AddItem((ushort)50, "50ms");
            cmbTimeoutBeforeListen.AddItem((ushort)100, "100ms");
            cmbTimeoutBeforeListen.AddItem((ushort)500, "500ms");
            cmbTimeoutBeforeListen.AddItem((ushort)1000, "1 sec");
            cmbTimeoutBeforeListen.AddItem((ushort)2000, "2 sec");
            cmbTimeoutBeforeListen.AddItem((ushort)5000, "5 sec");
            cmbTimeoutBeforeListen.AddItem((ushort)10000, "10 sec");
            cmbTimeoutBeforeListen.AddItem((ushort)20000, "20 sec");
            cmbTimeoutBeforeListen.SelectedItem = m_board.TimeBeforeListen;
            cmbTimeoutBeforeResponse.Clear();
            cmbTimeoutBeforeResponse.AddItem((ushort)0, "Nessuno");
            cmbTimeoutBeforeResponse.AddItem((ushort)1, "1ms");
            cmbTimeoutBeforeResponse.AddItem((ushort)5, "5ms");
            cmbTimeoutBeforeResponse.AddItem((ushort)10, "10ms");
            cmbTimeoutBeforeResponse.AddItem((ushort)20, "20ms");
            cmbTimeoutBeforeResponse.AddItem((ushort)50, "50ms");
            cmbTimeoutBeforeResponse.AddItem((ushort)100, "100ms");
            cmbTimeoutBeforeResponse.AddItem((ushort)500, "500ms");
            cmbTimeoutBeforeResponse.AddItem((ushort)1000, "1 sec");
            cmbTimeoutBeforeResponse.AddItem((ushort)2000, "2 sec");
            cmbTimeoutBeforeResponse.AddItem((ushort)5000, "5 sec");
            cmbTimeoutBeforeResponse.AddItem((ushort)10000, "10 sec");
            cmbTimeoutBeforeResponse.AddItem((ushort)20000, "20 sec");
            cmbTimeoutBeforeResponse.SelectedItem = m_board.TimeBeforeResponse;
            cmbHiBankEEPROMMirror.Clear();
            // Only these two byte values can be chosen for the high bank mirror.
            cmbHiBankEEPROMMirror.AddItem((byte)255, "No Retain");
            cmbHiBankEEPROMMirror.AddItem((byte)2, "Retain");
            cmbHiBankEEPROMMirror.SelectedItem = m_board.HiBankEEPROMMirror;
            cmbCode.Clear();
            // True means the code comes from the dip switch and false means it comes from software
            // (SWCode).
            cmbCode.AddItem(true,"Dip Switch");
            cmbCode.AddItem(false,"Software");
            cmbCode.SelectedItem = m_board.CodeBySelector;
            txtWriteProtectionMask.Value = m_board.WriteProtectionMask;
            txtWriteProtectionMask.Filter = ExTextBox.Filters.Hexadecimal;
            txtWriteProtectionMask.MaxLength = 4;
            txtWriteAddressWDT1.Value = m_board.WriteAddressWDT1;
            txtWriteAddressWDT2.Value = m_board.WriteAddressWDT2;
            txtWriteAddressWDT3.Value = m_board.WriteAddressWDT3;
            txtWriteAddressWDT1.Filter = ExTextBox.Filters.Hexadecimal;
            txtWriteAddressWDT2.Filter = ExTextBox.Filters.Hexadecimal;
            txtWriteAddressWDT3.Filter = ExTextBox.Filters.Hexadecimal;
            txtWriteAddressWDT1.MaxLength = 4;
            txtWriteAddressWDT2.MaxLength = 4;
            txtWriteAddressWDT3.MaxLength = 4;
            // DO Parameters
            if (tab.Contains(tabDO))
            {
                // The active timeout is a byte from 0 to 31 seconds.
                for (byte i = 0; i <= 31; i++)
                {
                    cmbDO_TimeoutActive.AddItem(i, string.Format("{0} sec", i));
                }
                cmbDO_TimeoutActive.SelectedItem = m_board.DO_TimeoutActive;
                txtDO485OK.Filter = ExTextBox.Filters.UnsignedHexadecimal;
                txtDO485OK.MaxLength = 4;
                txtDOI2COK.Filter = ExTextBox.Filters.UnsignedHexadecimal;
                txtDOI2COK.MaxLength = 4;
                txtDO_NDataOK.Filter = ExTextBox.Filters.UnsignedHexadecimal;
                txtDO_NDataOK.MaxLength = 2;
                txtDOI2COK.Value = m_board.DO_I2COK;
                txtDO485OK.Value = m_board.DO_RS485OK;
                txtDO_NDataOK.Value = m_board.DO_NDataOK;
                cmbDOUpdates.AddItem(true, Resources.ResStrings.STRING_YES);
                cmbDOUpdates.AddItem(false, Resources.ResStrings.STRING_NO);
                cmbDOUpdates.SelectedItem = m_board.DO_CheckUpdates;
            }
            if (tab.Contains(tabDAC))
            {
                for (byte i = 0; i <= 31; i++)
                {
                    cmbAO_TimeoutActive.AddItem(i, string.Format("{0} sec", i));
                }
                cmbAO_TimeoutActive.SelectedItem = m_board.AO_TimeoutActive;
                txtAO485OK.Filter = ExTextBox.Filters.UnsignedHexadecimal;
                txtAO485OK.MaxLength = 4;
                txtAOI2COK.Filter = ExTextBox.Filters.UnsignedHexadecimal;
                txtAOI2COK.MaxLength = 4;
                txtAO_NDataOK.Filter = ExTextBox.Filters.UnsignedHexadecimal;
                txtAO_NDataOK.MaxLength = 2;
                txtAOI2COK.Value = m_board.AO_I2COK;
                txtAO485OK.Value = m_board.AO_RS485OK;
                txtAO_NDataOK.Value = m_board.AO_NDataOK;
                cmbAOUpdates.AddItem(true, Resources.ResStrings.STRING_YES);
                cmbAOUpdates.AddItem(false, Resources.ResStrings.STRING_NO);
                cmbAOUpdates.SelectedItem = m_board.AO_CheckUpdates;
                chkAO_EnableCorrect.Checked = m_board.AO_EnableCorrect;
            }
            if (tab.Contains(tabDI))
            {
                // The filter times are ushort milliseconds: 2 to 9, then steps of 10 up to 90, of
                // 100 up to 900, of 1000 up to 9000 (labelled in seconds), and of 10000 up to
                // 50000. After 50000 the counter becomes 60000, which still fits in a ushort, so
                // the loop ends. A bound near 65535 would wrap around instead.
                for (ushort tim = 2; tim <= 9; tim++)
                {
                    cmbDI_FilterTime.AddItem(tim, string.Format("{0} ms", tim));                    
                }
                for (ushort tim = 10; tim <= 90; tim+=10)
                {
                    cmbDI_FilterTime.AddItem(tim, string.Format("{0} ms", tim));
                }
                for (ushort tim = 100; tim <= 900; tim+=100)
                {
                    cmbDI_FilterTime.AddItem(tim, string.Format("{0} ms", tim));
                }
                for (ushort tim = 1000; tim <= 9000; tim+=1000)
                {
                    cmbDI_FilterTime.AddItem(tim, string.Format("{0} sec", tim/1000));
                }
                for (ushort tim = 10000; tim <= 50000; tim += 10000)
                {
                    cmbDI_FilterTime.AddItem(tim, string.Format("{0} sec", tim/1000));
                }
                cmbDI_FilterTime.SelectedItem = m_board.DI_FilterTime;
                chkDI_FilterEnabled.Checked = m_board.DI_FilterEnabled;
            }
            // Software codes run from 1 to 126 and are shown as two hex digits, from "01H" to
            // "7EH".
            for (byte i = 1; i < 127; i++)
            {
                cmbSWCode.AddItem(i, string.Format("{0:X2}H", i));
            }
            cmbRWCode.Clear();
            // Item 0 means "use the current code" and is boxed as int, while items 1 to 126 are
            // bytes. The read and write handlers unbox SelectedItem as byte only when
            // SelectedIndex is above 0, so item 0 is never cast.
            cmbRWCode.AddItem(0, string.Format("Codice attuale {0:X}H",m_board.LocalRemoteSlot));
            for (byte i = 1; i < 127; i++)
            {
                cmbRWCode.AddItem(i, string.Format("{0:X2}H", i));
            }
            cmbSWCode.SelectedItem = m_board.SWCode;
            txtDefaultAddress.Filter = ExTextBox.Filters.Hexadecimal;
            txtDefaultAddress.MaxLength = 2;
            txtDefaultAddress.Value = m_board.ReadAddressCode;
            if (m_board is ADCBoard)
            {
                ADCBoard b = m_board as ADCBoard;
                this.chkEnableCorrect.Checked = b.EnableCorrect;
            }
            // An ADC4Board cannot use the bridge, so it is unchecked and locked.
            if (m_board is ADC4Board)
            {
                chkBridge.Checked = false;
                this.chkBridge.Enabled = false;
            }
            // The messages button is made visible on every call, including for a standalone PLC.
            this.btnMessages.Visible = true;
        }

        /// <summary>
        /// Disposes the component container when it exists, then lets the form dispose its
        /// controls.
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
        /// Creates and lays out every control and sets the properties that never change.
        /// lswSelectedBuffers receives its ten rows from resources in the order Items to Items9,
        /// and the constructor's fixed indexes depend on that order.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PLCSketch.UI.UIAdvancedProperties));
            this.label5 = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.tab = new System.Windows.Forms.TabControl();
            this.tabGeneral = new System.Windows.Forms.TabPage();
            this.label22 = new System.Windows.Forms.Label();
            this.txtDiagnosticMask3 = new RalroVio.Controls.ExTextBox();
            this.txtDiagnosticMask2 = new RalroVio.Controls.ExTextBox();
            this.txtDiagnosticMask1 = new RalroVio.Controls.ExTextBox();
            this.chkIsProgrammable = new RalroVio.Controls.Checker();
            this.chkPrecode0 = new RalroVio.Controls.Checker();
            this.chkRTCExists = new RalroVio.Controls.Checker();
            this.cmbCode = new RalroVio.Controls.SelectBox();
            this.cmbSWCode = new RalroVio.Controls.SelectBox();
            this.tabScheduler = new System.Windows.Forms.TabPage();
            this.chkRunNotLF = new RalroVio.Controls.Checker();
            this.cmbMulDutyOff = new RalroVio.Controls.SelectBox();
            this.cmbMulDutyOn = new RalroVio.Controls.SelectBox();
            this.label27 = new System.Windows.Forms.Label();
            this.cmbDutyOff = new RalroVio.Controls.SelectBox();
            this.cmbDutyOn = new RalroVio.Controls.SelectBox();
            this.label25 = new System.Windows.Forms.Label();
            this.label21 = new System.Windows.Forms.Label();
            this.label20 = new System.Windows.Forms.Label();
            this.cmbProgramStartupDelay = new RalroVio.Controls.SelectBox();
            this.label6 = new System.Windows.Forms.Label();
            this.cmbPLCCycle = new RalroVio.Controls.SelectBox();
            this.txtCycleProgrammable = new RalroVio.Controls.ExTextBox();
            this.chkClearAlarmsTrace = new RalroVio.Controls.Checker();
            this.chkStoreBoolBackupWorkBufferElement0 = new RalroVio.Controls.Checker();
            this.chkClearBackupWorkbuffer = new RalroVio.Controls.Checker();
            this.chkRunFromMasterCPU = new RalroVio.Controls.Checker();
            this.chkSaveBackuponRTC = new RalroVio.Controls.Checker();
            this.chkSaveBackupWorkBufferElement0 = new RalroVio.Controls.Checker();
            this.tabCom = new System.Windows.Forms.TabPage();
            this.groupBox2 = new System.Windows.Forms.GroupBox();
            this.label4 = new System.Windows.Forms.Label();
            this.cmbAddressLen = new RalroVio.Controls.SelectBox();
            this.txtWriteAddressWDT3 = new RalroVio.Controls.ExTextBox();
            this.label14 = new System.Windows.Forms.Label();
            this.txtWriteAddressWDT2 = new RalroVio.Controls.ExTextBox();
            this.txtWriteProtectionMask = new RalroVio.Controls.ExTextBox();
            this.txtWriteAddressWDT1 = new RalroVio.Controls.ExTextBox();
            this.label15 = new System.Windows.Forms.Label();
            this.label18 = new System.Windows.Forms.Label();
            this.cmbTimeoutBeforeListen = new RalroVio.Controls.SelectBox();
            this.cmbHiBankEEPROMMirror = new RalroVio.Controls.SelectBox();
            this.label16 = new System.Windows.Forms.Label();
            this.label17 = new System.Windows.Forms.Label();
            this.cmbTimeoutBeforeResponse = new RalroVio.Controls.SelectBox();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.lblBaudRate = new System.Windows.Forms.Label();
            this.cmbBaudRate = new RalroVio.Controls.SelectBox();
            this.lblTimeoutRX = new System.Windows.Forms.Label();
            this.cmbTimeoutRX = new RalroVio.Controls.SelectBox();
            this.tabPage1 = new System.Windows.Forms.TabPage();
            this.txtDefaultAddress = new RalroVio.Controls.ExTextBox();
            this.label19 = new System.Windows.Forms.Label();
            this.cmbAddressable = new RalroVio.Controls.SelectBox();
            this.label1 = new System.Windows.Forms.Label();
            this.tabDI = new System.Windows.Forms.TabPage();
            this.cmbDI_FilterTime = new RalroVio.Controls.SelectBox();
            this.label11 = new System.Windows.Forms.Label();
            this.chkDI_FilterEnabled = new RalroVio.Controls.Checker();
            this.tabADC = new System.Windows.Forms.TabPage();
            this.chkEnableCorrect = new RalroVio.Controls.Checker();
            this.tabDO = new System.Windows.Forms.TabPage();
            this.cmbDO_TimeoutActive = new RalroVio.Controls.SelectBox();
            this.label10 = new System.Windows.Forms.Label();
            this.label8 = new System.Windows.Forms.Label();
            this.label7 = new System.Windows.Forms.Label();
            this.label9 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.cmbDOUpdates = new RalroVio.Controls.SelectBox();
            this.txtDO_NDataOK = new RalroVio.Controls.ExTextBox();
            this.txtDO485OK = new RalroVio.Controls.ExTextBox();
            this.txtDOI2COK = new RalroVio.Controls.ExTextBox();
            this.tabDAC = new System.Windows.Forms.TabPage();
            this.chkAO_EnableCorrect = new RalroVio.Controls.Checker();
            this.txtAO_NDataOK = new RalroVio.Controls.ExTextBox();
            this.label24 = new System.Windows.Forms.Label();
            this.cmbAO_TimeoutActive = new RalroVio.Controls.SelectBox();
            this.label12 = new System.Windows.Forms.Label();
            this.label23 = new System.Windows.Forms.Label();
            this.label26 = new System.Windows.Forms.Label();
            this.label29 = new System.Windows.Forms.Label();
            this.cmbAOUpdates = new RalroVio.Controls.SelectBox();
            this.txtAO485OK = new RalroVio.Controls.ExTextBox();
            this.txtAOI2COK = new RalroVio.Controls.ExTextBox();
            this.tabTune = new System.Windows.Forms.TabPage();
            this.grpDAC = new System.Windows.Forms.GroupBox();
            this.lswDACs = new System.Windows.Forms.ListView();
            this.colChannel = new System.Windows.Forms.ColumnHeader();
            this.colCorrection = new System.Windows.Forms.ColumnHeader();
            this.colA = new System.Windows.Forms.ColumnHeader();
            this.colB = new System.Windows.Forms.ColumnHeader();
            this.btnTuneDAC = new RalroVio.Controls.exButton();
            this.grpADC = new System.Windows.Forms.GroupBox();
            this.btnTune = new RalroVio.Controls.exButton();
            this.txtSN = new RalroVio.Controls.ExTextBox();
            this.label13 = new System.Windows.Forms.Label();
            this.btnImport = new RalroVio.Controls.exButton();
            this.btnExport = new RalroVio.Controls.exButton();
            this.tabRW = new System.Windows.Forms.TabPage();
            this.label32 = new System.Windows.Forms.Label();
            this.cmbRWCode = new RalroVio.Controls.SelectBox();
            this.lswSelectedBuffers = new System.Windows.Forms.ListView();
            this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader2 = new System.Windows.Forms.ColumnHeader();
            this.btnWriteConfiguration = new RalroVio.Controls.exButton();
            this.btnReadConfiguration = new RalroVio.Controls.exButton();
            this.btnMessages = new RalroVio.Controls.exButton();
            this.tabFirmware = new System.Windows.Forms.TabPage();
            this.label31 = new System.Windows.Forms.Label();
            this.txtCRC = new RalroVio.Controls.ExTextBox();
            this.label30 = new System.Windows.Forms.Label();
            this.label28 = new System.Windows.Forms.Label();
            this.txtTargetVer = new RalroVio.Controls.ExTextBox();
            this.txtCoreSubVer = new RalroVio.Controls.ExTextBox();
            this.txtCoreVer = new RalroVio.Controls.ExTextBox();
            this.btnWriteFirmwareVersion = new RalroVio.Controls.exButton();
            this.btnReadFirmware = new RalroVio.Controls.exButton();
            this.panBottom = new RalroVio.Controls.TitleBar();
            this.chkBridge = new RalroVio.Controls.Checker();
            this.btnOK = new RalroVio.Controls.exButton();
            this.btnCancel = new RalroVio.Controls.exButton();
            this.tab.SuspendLayout();
            this.tabGeneral.SuspendLayout();
            this.tabScheduler.SuspendLayout();
            this.tabCom.SuspendLayout();
            this.groupBox2.SuspendLayout();
            this.groupBox1.SuspendLayout();
            this.tabPage1.SuspendLayout();
            this.tabDI.SuspendLayout();
            this.tabADC.SuspendLayout();
            this.tabDO.SuspendLayout();
            this.tabDAC.SuspendLayout();
            this.tabTune.SuspendLayout();
            this.grpDAC.SuspendLayout();
            this.grpADC.SuspendLayout();
            this.tabRW.SuspendLayout();
            this.tabFirmware.SuspendLayout();
            this.panBottom.SuspendLayout();
            this.SuspendLayout();
            // 
            // label5
            // 
            resources.ApplyResources(this.label5, "label5");
            this.label5.Name = "label5";
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            // 
            // tab
            // 
            this.tab.Controls.Add(this.tabGeneral);
            this.tab.Controls.Add(this.tabScheduler);
            this.tab.Controls.Add(this.tabCom);
            this.tab.Controls.Add(this.tabPage1);
            this.tab.Controls.Add(this.tabDI);
            this.tab.Controls.Add(this.tabADC);
            this.tab.Controls.Add(this.tabDO);
            this.tab.Controls.Add(this.tabDAC);
            this.tab.Controls.Add(this.tabTune);
            this.tab.Controls.Add(this.tabRW);
            this.tab.Controls.Add(this.tabFirmware);
            resources.ApplyResources(this.tab, "tab");
            this.tab.Name = "tab";
            this.tab.SelectedIndex = 0;
            // 
            // tabGeneral
            // 
            this.tabGeneral.Controls.Add(this.label22);
            this.tabGeneral.Controls.Add(this.txtDiagnosticMask3);
            this.tabGeneral.Controls.Add(this.txtDiagnosticMask2);
            this.tabGeneral.Controls.Add(this.txtDiagnosticMask1);
            this.tabGeneral.Controls.Add(this.chkIsProgrammable);
            this.tabGeneral.Controls.Add(this.chkPrecode0);
            this.tabGeneral.Controls.Add(this.chkRTCExists);
            this.tabGeneral.Controls.Add(this.cmbCode);
            this.tabGeneral.Controls.Add(this.label5);
            this.tabGeneral.Controls.Add(this.cmbSWCode);
            this.tabGeneral.Controls.Add(this.label3);
            resources.ApplyResources(this.tabGeneral, "tabGeneral");
            this.tabGeneral.Name = "tabGeneral";
            this.tabGeneral.UseVisualStyleBackColor = true;
            // 
            // label22
            // 
            resources.ApplyResources(this.label22, "label22");
            this.label22.Name = "label22";
            // 
            // txtDiagnosticMask3
            // 
            this.txtDiagnosticMask3.AcceptsTab = true;
            this.txtDiagnosticMask3.BackColor = System.Drawing.SystemColors.Window;
            this.txtDiagnosticMask3.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtDiagnosticMask3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtDiagnosticMask3.Filter = RalroVio.Controls.ExTextBox.Filters.Hexadecimal;
            this.txtDiagnosticMask3.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtDiagnosticMask3, "txtDiagnosticMask3");
            this.txtDiagnosticMask3.Name = "txtDiagnosticMask3";
            this.txtDiagnosticMask3.TabStop = false;
            this.txtDiagnosticMask3.Value = ((object)(0));
            // 
            // txtDiagnosticMask2
            // 
            this.txtDiagnosticMask2.AcceptsTab = true;
            this.txtDiagnosticMask2.BackColor = System.Drawing.SystemColors.Window;
            this.txtDiagnosticMask2.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtDiagnosticMask2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtDiagnosticMask2.Filter = RalroVio.Controls.ExTextBox.Filters.Hexadecimal;
            this.txtDiagnosticMask2.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtDiagnosticMask2, "txtDiagnosticMask2");
            this.txtDiagnosticMask2.Name = "txtDiagnosticMask2";
            this.txtDiagnosticMask2.TabStop = false;
            this.txtDiagnosticMask2.Value = ((object)(0));
            // 
            // txtDiagnosticMask1
            // 
            this.txtDiagnosticMask1.AcceptsTab = true;
            this.txtDiagnosticMask1.BackColor = System.Drawing.SystemColors.Window;
            this.txtDiagnosticMask1.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtDiagnosticMask1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtDiagnosticMask1.Filter = RalroVio.Controls.ExTextBox.Filters.Hexadecimal;
            this.txtDiagnosticMask1.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtDiagnosticMask1, "txtDiagnosticMask1");
            this.txtDiagnosticMask1.Name = "txtDiagnosticMask1";
            this.txtDiagnosticMask1.TabStop = false;
            this.txtDiagnosticMask1.Value = ((object)(0));
            // 
            // chkIsProgrammable
            // 
            this.chkIsProgrammable.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chkIsProgrammable.Caption = "Attiva lo schedulatore";
            this.chkIsProgrammable.Checked = false;
            this.chkIsProgrammable.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkIsProgrammable.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkIsProgrammable, "chkIsProgrammable");
            this.chkIsProgrammable.Name = "chkIsProgrammable";
            this.chkIsProgrammable.TextAlign = System.Windows.Forms.HorizontalAlignment.Left;
            // 
            // chkPrecode0
            // 
            this.chkPrecode0.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chkPrecode0.Caption = "Scheda indirizzabile da 1 a 16 (0-F) senza parte alta (solo se RS485)";
            this.chkPrecode0.Checked = false;
            this.chkPrecode0.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkPrecode0.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkPrecode0, "chkPrecode0");
            this.chkPrecode0.Name = "chkPrecode0";
            this.chkPrecode0.TextAlign = System.Windows.Forms.HorizontalAlignment.Left;
            // 
            // chkRTCExists
            // 
            this.chkRTCExists.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chkRTCExists.Caption = "Chip RTC presente ";
            this.chkRTCExists.Checked = false;
            this.chkRTCExists.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkRTCExists.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkRTCExists, "chkRTCExists");
            this.chkRTCExists.Name = "chkRTCExists";
            this.chkRTCExists.TextAlign = System.Windows.Forms.HorizontalAlignment.Left;
            // 
            // cmbCode
            // 
            this.cmbCode.BackBorderColor = System.Drawing.Color.Black;
            this.cmbCode.BackColor = System.Drawing.SystemColors.Window;
            this.cmbCode.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbCode.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbCode.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbCode.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbCode.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbCode.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbCode.DrawBorder = true;
            this.cmbCode.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbCode, "cmbCode");
            this.cmbCode.MaxItems = 8;
            this.cmbCode.Name = "cmbCode";
            this.cmbCode.Radius = 0;
            this.cmbCode.SelectedIndex = -1;
            this.cmbCode.SelectedItem = null;
            // 
            // cmbSWCode
            // 
            this.cmbSWCode.BackBorderColor = System.Drawing.Color.Black;
            this.cmbSWCode.BackColor = System.Drawing.SystemColors.Window;
            this.cmbSWCode.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbSWCode.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbSWCode.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSWCode.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSWCode.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbSWCode.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbSWCode.DrawBorder = true;
            this.cmbSWCode.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbSWCode, "cmbSWCode");
            this.cmbSWCode.MaxItems = 8;
            this.cmbSWCode.Name = "cmbSWCode";
            this.cmbSWCode.Radius = 0;
            this.cmbSWCode.SelectedIndex = -1;
            this.cmbSWCode.SelectedItem = null;
            // 
            // tabScheduler
            // 
            this.tabScheduler.Controls.Add(this.chkRunNotLF);
            this.tabScheduler.Controls.Add(this.cmbMulDutyOff);
            this.tabScheduler.Controls.Add(this.cmbMulDutyOn);
            this.tabScheduler.Controls.Add(this.label27);
            this.tabScheduler.Controls.Add(this.cmbDutyOff);
            this.tabScheduler.Controls.Add(this.cmbDutyOn);
            this.tabScheduler.Controls.Add(this.label25);
            this.tabScheduler.Controls.Add(this.label21);
            this.tabScheduler.Controls.Add(this.label20);
            this.tabScheduler.Controls.Add(this.cmbProgramStartupDelay);
            this.tabScheduler.Controls.Add(this.label6);
            this.tabScheduler.Controls.Add(this.cmbPLCCycle);
            this.tabScheduler.Controls.Add(this.txtCycleProgrammable);
            this.tabScheduler.Controls.Add(this.chkClearAlarmsTrace);
            this.tabScheduler.Controls.Add(this.chkStoreBoolBackupWorkBufferElement0);
            this.tabScheduler.Controls.Add(this.chkClearBackupWorkbuffer);
            this.tabScheduler.Controls.Add(this.chkRunFromMasterCPU);
            this.tabScheduler.Controls.Add(this.chkSaveBackuponRTC);
            this.tabScheduler.Controls.Add(this.chkSaveBackupWorkBufferElement0);
            resources.ApplyResources(this.tabScheduler, "tabScheduler");
            this.tabScheduler.Name = "tabScheduler";
            this.tabScheduler.UseVisualStyleBackColor = true;
            // 
            // chkRunNotLF
            // 
            this.chkRunNotLF.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chkRunNotLF.Caption = "Al reset il programma è messo comunque in Run (Chip non LF)";
            this.chkRunNotLF.Checked = false;
            this.chkRunNotLF.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkRunNotLF.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkRunNotLF, "chkRunNotLF");
            this.chkRunNotLF.Name = "chkRunNotLF";
            this.chkRunNotLF.TextAlign = System.Windows.Forms.HorizontalAlignment.Left;
            // 
            // cmbMulDutyOff
            // 
            this.cmbMulDutyOff.BackBorderColor = System.Drawing.Color.Black;
            this.cmbMulDutyOff.BackColor = System.Drawing.SystemColors.Window;
            this.cmbMulDutyOff.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbMulDutyOff.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbMulDutyOff.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbMulDutyOff.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbMulDutyOff.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbMulDutyOff.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbMulDutyOff.DrawBorder = true;
            this.cmbMulDutyOff.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbMulDutyOff, "cmbMulDutyOff");
            this.cmbMulDutyOff.MaxItems = 8;
            this.cmbMulDutyOff.Name = "cmbMulDutyOff";
            this.cmbMulDutyOff.Radius = 0;
            this.cmbMulDutyOff.SelectedIndex = -1;
            this.cmbMulDutyOff.SelectedItem = null;
            // 
            // cmbMulDutyOn
            // 
            this.cmbMulDutyOn.BackBorderColor = System.Drawing.Color.Black;
            this.cmbMulDutyOn.BackColor = System.Drawing.SystemColors.Window;
            this.cmbMulDutyOn.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbMulDutyOn.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbMulDutyOn.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbMulDutyOn.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbMulDutyOn.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbMulDutyOn.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbMulDutyOn.DrawBorder = true;
            this.cmbMulDutyOn.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbMulDutyOn, "cmbMulDutyOn");
            this.cmbMulDutyOn.MaxItems = 8;
            this.cmbMulDutyOn.Name = "cmbMulDutyOn";
            this.cmbMulDutyOn.Radius = 0;
            this.cmbMulDutyOn.SelectedIndex = -1;
            this.cmbMulDutyOn.SelectedItem = null;
            // 
            // label27
            // 
            resources.ApplyResources(this.label27, "label27");
            this.label27.Name = "label27";
            // 
            // cmbDutyOff
            // 
            this.cmbDutyOff.BackBorderColor = System.Drawing.Color.Black;
            this.cmbDutyOff.BackColor = System.Drawing.SystemColors.Window;
            this.cmbDutyOff.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbDutyOff.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbDutyOff.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbDutyOff.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbDutyOff.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbDutyOff.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbDutyOff.DrawBorder = true;
            this.cmbDutyOff.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbDutyOff, "cmbDutyOff");
            this.cmbDutyOff.MaxItems = 8;
            this.cmbDutyOff.Name = "cmbDutyOff";
            this.cmbDutyOff.Radius = 0;
            this.cmbDutyOff.SelectedIndex = -1;
            this.cmbDutyOff.SelectedItem = null;
            // 
            // cmbDutyOn
            // 
            this.cmbDutyOn.BackBorderColor = System.Drawing.Color.Black;
            this.cmbDutyOn.BackColor = System.Drawing.SystemColors.Window;
            this.cmbDutyOn.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbDutyOn.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbDutyOn.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbDutyOn.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbDutyOn.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbDutyOn.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbDutyOn.DrawBorder = true;
            this.cmbDutyOn.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbDutyOn, "cmbDutyOn");
            this.cmbDutyOn.MaxItems = 8;
            this.cmbDutyOn.Name = "cmbDutyOn";
            this.cmbDutyOn.Radius = 0;
            this.cmbDutyOn.SelectedIndex = -1;
            this.cmbDutyOn.SelectedItem = null;
            // 
            // label25
            // 
            resources.ApplyResources(this.label25, "label25");
            this.label25.Name = "label25";
            // 
            // label21
            // 
            resources.ApplyResources(this.label21, "label21");
            this.label21.Name = "label21";
            // 
            // label20
            // 
            resources.ApplyResources(this.label20, "label20");
            this.label20.Name = "label20";
            // 
            // cmbProgramStartupDelay
            // 
            this.cmbProgramStartupDelay.BackBorderColor = System.Drawing.Color.Black;
            this.cmbProgramStartupDelay.BackColor = System.Drawing.SystemColors.Window;
            this.cmbProgramStartupDelay.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbProgramStartupDelay.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbProgramStartupDelay.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbProgramStartupDelay.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbProgramStartupDelay.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbProgramStartupDelay.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbProgramStartupDelay.DrawBorder = true;
            this.cmbProgramStartupDelay.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbProgramStartupDelay, "cmbProgramStartupDelay");
            this.cmbProgramStartupDelay.MaxItems = 8;
            this.cmbProgramStartupDelay.Name = "cmbProgramStartupDelay";
            this.cmbProgramStartupDelay.Radius = 0;
            this.cmbProgramStartupDelay.SelectedIndex = -1;
            this.cmbProgramStartupDelay.SelectedItem = null;
            // 
            // label6
            // 
            resources.ApplyResources(this.label6, "label6");
            this.label6.Name = "label6";
            // 
            // cmbPLCCycle
            // 
            this.cmbPLCCycle.BackBorderColor = System.Drawing.Color.Black;
            this.cmbPLCCycle.BackColor = System.Drawing.SystemColors.Window;
            this.cmbPLCCycle.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbPLCCycle.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbPLCCycle.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbPLCCycle.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbPLCCycle.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbPLCCycle.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbPLCCycle.DrawBorder = true;
            this.cmbPLCCycle.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbPLCCycle, "cmbPLCCycle");
            this.cmbPLCCycle.MaxItems = 8;
            this.cmbPLCCycle.Name = "cmbPLCCycle";
            this.cmbPLCCycle.Radius = 0;
            this.cmbPLCCycle.SelectedIndex = -1;
            this.cmbPLCCycle.SelectedItem = null;
            // 
            // txtCycleProgrammable
            // 
            this.txtCycleProgrammable.AcceptsTab = true;
            this.txtCycleProgrammable.BackColor = System.Drawing.SystemColors.Window;
            this.txtCycleProgrammable.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtCycleProgrammable.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtCycleProgrammable.Filter = RalroVio.Controls.ExTextBox.Filters.Hexadecimal;
            this.txtCycleProgrammable.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtCycleProgrammable, "txtCycleProgrammable");
            this.txtCycleProgrammable.Name = "txtCycleProgrammable";
            this.txtCycleProgrammable.TabStop = false;
            this.txtCycleProgrammable.Value = ((object)(0));
            // 
            // chkClearAlarmsTrace
            // 
            this.chkClearAlarmsTrace.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chkClearAlarmsTrace.Caption = "Azzera area trace allarmi al reset";
            this.chkClearAlarmsTrace.Checked = false;
            this.chkClearAlarmsTrace.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkClearAlarmsTrace.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkClearAlarmsTrace, "chkClearAlarmsTrace");
            this.chkClearAlarmsTrace.Name = "chkClearAlarmsTrace";
            this.chkClearAlarmsTrace.TextAlign = System.Windows.Forms.HorizontalAlignment.Left;
            // 
            // chkStoreBoolBackupWorkBufferElement0
            // 
            this.chkStoreBoolBackupWorkBufferElement0.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chkStoreBoolBackupWorkBufferElement0.Caption = "Salva su elemento 0 backupworkbuffer 5 bit area non volatile (bool)";
            this.chkStoreBoolBackupWorkBufferElement0.Checked = false;
            this.chkStoreBoolBackupWorkBufferElement0.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkStoreBoolBackupWorkBufferElement0.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkStoreBoolBackupWorkBufferElement0, "chkStoreBoolBackupWorkBufferElement0");
            this.chkStoreBoolBackupWorkBufferElement0.Name = "chkStoreBoolBackupWorkBufferElement0";
            this.chkStoreBoolBackupWorkBufferElement0.TextAlign = System.Windows.Forms.HorizontalAlignment.Left;
            // 
            // chkClearBackupWorkbuffer
            // 
            this.chkClearBackupWorkbuffer.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chkClearBackupWorkbuffer.Caption = "Azzera BackupWorkbuffer al reset";
            this.chkClearBackupWorkbuffer.Checked = false;
            this.chkClearBackupWorkbuffer.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkClearBackupWorkbuffer.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkClearBackupWorkbuffer, "chkClearBackupWorkbuffer");
            this.chkClearBackupWorkbuffer.Name = "chkClearBackupWorkbuffer";
            this.chkClearBackupWorkbuffer.TextAlign = System.Windows.Forms.HorizontalAlignment.Left;
            // 
            // chkRunFromMasterCPU
            // 
            this.chkRunFromMasterCPU.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chkRunFromMasterCPU.Caption = "Run affidato alla CPU master";
            this.chkRunFromMasterCPU.Checked = false;
            this.chkRunFromMasterCPU.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkRunFromMasterCPU.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkRunFromMasterCPU, "chkRunFromMasterCPU");
            this.chkRunFromMasterCPU.Name = "chkRunFromMasterCPU";
            this.chkRunFromMasterCPU.TextAlign = System.Windows.Forms.HorizontalAlignment.Left;
            // 
            // chkSaveBackuponRTC
            // 
            this.chkSaveBackuponRTC.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chkSaveBackuponRTC.Caption = "Salva Allarmi, Area non volatile e Area costanti su chip RTC";
            this.chkSaveBackuponRTC.Checked = false;
            this.chkSaveBackuponRTC.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkSaveBackuponRTC.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkSaveBackuponRTC, "chkSaveBackuponRTC");
            this.chkSaveBackuponRTC.Name = "chkSaveBackuponRTC";
            this.chkSaveBackuponRTC.TextAlign = System.Windows.Forms.HorizontalAlignment.Left;
            // 
            // chkSaveBackupWorkBufferElement0
            // 
            this.chkSaveBackupWorkBufferElement0.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chkSaveBackupWorkBufferElement0.Caption = "Salva elemento 0 del backupworkbuffer in caso di manca rete (solo in assenza chip " +
                "RTC)";
            this.chkSaveBackupWorkBufferElement0.Checked = false;
            this.chkSaveBackupWorkBufferElement0.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkSaveBackupWorkBufferElement0.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkSaveBackupWorkBufferElement0, "chkSaveBackupWorkBufferElement0");
            this.chkSaveBackupWorkBufferElement0.Name = "chkSaveBackupWorkBufferElement0";
            this.chkSaveBackupWorkBufferElement0.TextAlign = System.Windows.Forms.HorizontalAlignment.Left;
            // 
            // tabCom
            // 
            this.tabCom.Controls.Add(this.groupBox2);
            this.tabCom.Controls.Add(this.groupBox1);
            resources.ApplyResources(this.tabCom, "tabCom");
            this.tabCom.Name = "tabCom";
            this.tabCom.UseVisualStyleBackColor = true;
            // 
            // groupBox2
            // 
            this.groupBox2.Controls.Add(this.label4);
            this.groupBox2.Controls.Add(this.cmbAddressLen);
            this.groupBox2.Controls.Add(this.txtWriteAddressWDT3);
            this.groupBox2.Controls.Add(this.label14);
            this.groupBox2.Controls.Add(this.txtWriteAddressWDT2);
            this.groupBox2.Controls.Add(this.txtWriteProtectionMask);
            this.groupBox2.Controls.Add(this.txtWriteAddressWDT1);
            this.groupBox2.Controls.Add(this.label15);
            this.groupBox2.Controls.Add(this.label18);
            this.groupBox2.Controls.Add(this.cmbTimeoutBeforeListen);
            this.groupBox2.Controls.Add(this.cmbHiBankEEPROMMirror);
            this.groupBox2.Controls.Add(this.label16);
            this.groupBox2.Controls.Add(this.label17);
            this.groupBox2.Controls.Add(this.cmbTimeoutBeforeResponse);
            resources.ApplyResources(this.groupBox2, "groupBox2");
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.TabStop = false;
            // 
            // label4
            // 
            resources.ApplyResources(this.label4, "label4");
            this.label4.Name = "label4";
            // 
            // cmbAddressLen
            // 
            this.cmbAddressLen.BackBorderColor = System.Drawing.Color.Black;
            this.cmbAddressLen.BackColor = System.Drawing.SystemColors.Window;
            this.cmbAddressLen.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbAddressLen.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbAddressLen.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbAddressLen.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbAddressLen.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbAddressLen.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbAddressLen.DrawBorder = true;
            this.cmbAddressLen.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbAddressLen, "cmbAddressLen");
            this.cmbAddressLen.MaxItems = 8;
            this.cmbAddressLen.Name = "cmbAddressLen";
            this.cmbAddressLen.Radius = 0;
            this.cmbAddressLen.SelectedIndex = -1;
            this.cmbAddressLen.SelectedItem = null;
            // 
            // txtWriteAddressWDT3
            // 
            this.txtWriteAddressWDT3.AcceptsTab = true;
            this.txtWriteAddressWDT3.BackColor = System.Drawing.SystemColors.Window;
            this.txtWriteAddressWDT3.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtWriteAddressWDT3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtWriteAddressWDT3.Filter = RalroVio.Controls.ExTextBox.Filters.Hexadecimal;
            this.txtWriteAddressWDT3.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtWriteAddressWDT3, "txtWriteAddressWDT3");
            this.txtWriteAddressWDT3.Name = "txtWriteAddressWDT3";
            this.txtWriteAddressWDT3.TabStop = false;
            this.txtWriteAddressWDT3.Value = ((object)(0));
            // 
            // label14
            // 
            resources.ApplyResources(this.label14, "label14");
            this.label14.Name = "label14";
            // 
            // txtWriteAddressWDT2
            // 
            this.txtWriteAddressWDT2.AcceptsTab = true;
            this.txtWriteAddressWDT2.BackColor = System.Drawing.SystemColors.Window;
            this.txtWriteAddressWDT2.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtWriteAddressWDT2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtWriteAddressWDT2.Filter = RalroVio.Controls.ExTextBox.Filters.Hexadecimal;
            this.txtWriteAddressWDT2.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtWriteAddressWDT2, "txtWriteAddressWDT2");
            this.txtWriteAddressWDT2.Name = "txtWriteAddressWDT2";
            this.txtWriteAddressWDT2.TabStop = false;
            this.txtWriteAddressWDT2.Value = ((object)(0));
            // 
            // txtWriteProtectionMask
            // 
            this.txtWriteProtectionMask.AcceptsTab = true;
            this.txtWriteProtectionMask.BackColor = System.Drawing.SystemColors.Window;
            this.txtWriteProtectionMask.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtWriteProtectionMask.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtWriteProtectionMask.Filter = RalroVio.Controls.ExTextBox.Filters.Hexadecimal;
            this.txtWriteProtectionMask.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtWriteProtectionMask, "txtWriteProtectionMask");
            this.txtWriteProtectionMask.Name = "txtWriteProtectionMask";
            this.txtWriteProtectionMask.TabStop = false;
            this.txtWriteProtectionMask.Value = ((object)(0));
            // 
            // txtWriteAddressWDT1
            // 
            this.txtWriteAddressWDT1.AcceptsTab = true;
            this.txtWriteAddressWDT1.BackColor = System.Drawing.SystemColors.Window;
            this.txtWriteAddressWDT1.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtWriteAddressWDT1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtWriteAddressWDT1.Filter = RalroVio.Controls.ExTextBox.Filters.Hexadecimal;
            this.txtWriteAddressWDT1.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtWriteAddressWDT1, "txtWriteAddressWDT1");
            this.txtWriteAddressWDT1.Name = "txtWriteAddressWDT1";
            this.txtWriteAddressWDT1.TabStop = false;
            this.txtWriteAddressWDT1.Value = ((object)(0));
            // 
            // label15
            // 
            resources.ApplyResources(this.label15, "label15");
            this.label15.Name = "label15";
            // 
            // label18
            // 
            resources.ApplyResources(this.label18, "label18");
            this.label18.Name = "label18";
            // 
            // cmbTimeoutBeforeListen
            // 
            this.cmbTimeoutBeforeListen.BackBorderColor = System.Drawing.Color.Black;
            this.cmbTimeoutBeforeListen.BackColor = System.Drawing.SystemColors.Window;
            this.cmbTimeoutBeforeListen.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbTimeoutBeforeListen.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbTimeoutBeforeListen.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbTimeoutBeforeListen.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbTimeoutBeforeListen.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbTimeoutBeforeListen.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbTimeoutBeforeListen.DrawBorder = true;
            this.cmbTimeoutBeforeListen.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbTimeoutBeforeListen, "cmbTimeoutBeforeListen");
            this.cmbTimeoutBeforeListen.MaxItems = 8;
            this.cmbTimeoutBeforeListen.Name = "cmbTimeoutBeforeListen";
            this.cmbTimeoutBeforeListen.Radius = 0;
            this.cmbTimeoutBeforeListen.SelectedIndex = -1;
            this.cmbTimeoutBeforeListen.SelectedItem = null;
            // 
            // cmbHiBankEEPROMMirror
            // 
            this.cmbHiBankEEPROMMirror.BackBorderColor = System.Drawing.Color.Black;
            this.cmbHiBankEEPROMMirror.BackColor = System.Drawing.SystemColors.Window;
            this.cmbHiBankEEPROMMirror.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbHiBankEEPROMMirror.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbHiBankEEPROMMirror.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbHiBankEEPROMMirror.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbHiBankEEPROMMirror.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbHiBankEEPROMMirror.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbHiBankEEPROMMirror.DrawBorder = true;
            this.cmbHiBankEEPROMMirror.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbHiBankEEPROMMirror, "cmbHiBankEEPROMMirror");
            this.cmbHiBankEEPROMMirror.MaxItems = 8;
            this.cmbHiBankEEPROMMirror.Name = "cmbHiBankEEPROMMirror";
            this.cmbHiBankEEPROMMirror.Radius = 0;
            this.cmbHiBankEEPROMMirror.SelectedIndex = -1;
            this.cmbHiBankEEPROMMirror.SelectedItem = null;
            // 
            // label16
            // 
            resources.ApplyResources(this.label16, "label16");
            this.label16.Name = "label16";
            // 
            // label17
            // 
            resources.ApplyResources(this.label17, "label17");
            this.label17.Name = "label17";
            // 
            // cmbTimeoutBeforeResponse
            // 
            this.cmbTimeoutBeforeResponse.BackBorderColor = System.Drawing.Color.Black;
            this.cmbTimeoutBeforeResponse.BackColor = System.Drawing.SystemColors.Window;
            this.cmbTimeoutBeforeResponse.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbTimeoutBeforeResponse.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbTimeoutBeforeResponse.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbTimeoutBeforeResponse.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbTimeoutBeforeResponse.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbTimeoutBeforeResponse.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbTimeoutBeforeResponse.DrawBorder = true;
            this.cmbTimeoutBeforeResponse.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbTimeoutBeforeResponse, "cmbTimeoutBeforeResponse");
            this.cmbTimeoutBeforeResponse.MaxItems = 8;
            this.cmbTimeoutBeforeResponse.Name = "cmbTimeoutBeforeResponse";
            this.cmbTimeoutBeforeResponse.Radius = 0;
            this.cmbTimeoutBeforeResponse.SelectedIndex = -1;
            this.cmbTimeoutBeforeResponse.SelectedItem = null;
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.lblBaudRate);
            this.groupBox1.Controls.Add(this.cmbBaudRate);
            this.groupBox1.Controls.Add(this.lblTimeoutRX);
            this.groupBox1.Controls.Add(this.cmbTimeoutRX);
            resources.ApplyResources(this.groupBox1, "groupBox1");
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.TabStop = false;
            // 
            // lblBaudRate
            // 
            resources.ApplyResources(this.lblBaudRate, "lblBaudRate");
            this.lblBaudRate.Name = "lblBaudRate";
            // 
            // cmbBaudRate
            // 
            this.cmbBaudRate.BackBorderColor = System.Drawing.Color.Black;
            this.cmbBaudRate.BackColor = System.Drawing.SystemColors.Window;
            this.cmbBaudRate.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbBaudRate.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbBaudRate.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbBaudRate.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbBaudRate.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbBaudRate.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbBaudRate.DrawBorder = true;
            this.cmbBaudRate.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbBaudRate, "cmbBaudRate");
            this.cmbBaudRate.MaxItems = 8;
            this.cmbBaudRate.Name = "cmbBaudRate";
            this.cmbBaudRate.Radius = 0;
            this.cmbBaudRate.SelectedIndex = -1;
            this.cmbBaudRate.SelectedItem = null;
            // 
            // lblTimeoutRX
            // 
            resources.ApplyResources(this.lblTimeoutRX, "lblTimeoutRX");
            this.lblTimeoutRX.Name = "lblTimeoutRX";
            // 
            // cmbTimeoutRX
            // 
            this.cmbTimeoutRX.BackBorderColor = System.Drawing.Color.Black;
            this.cmbTimeoutRX.BackColor = System.Drawing.SystemColors.Window;
            this.cmbTimeoutRX.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbTimeoutRX.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbTimeoutRX.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbTimeoutRX.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbTimeoutRX.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbTimeoutRX.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbTimeoutRX.DrawBorder = true;
            this.cmbTimeoutRX.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbTimeoutRX, "cmbTimeoutRX");
            this.cmbTimeoutRX.MaxItems = 8;
            this.cmbTimeoutRX.Name = "cmbTimeoutRX";
            this.cmbTimeoutRX.Radius = 0;
            this.cmbTimeoutRX.SelectedIndex = -1;
            this.cmbTimeoutRX.SelectedItem = null;
            // 
            // tabPage1
            // 
            this.tabPage1.Controls.Add(this.txtDefaultAddress);
            this.tabPage1.Controls.Add(this.label19);
            this.tabPage1.Controls.Add(this.cmbAddressable);
            this.tabPage1.Controls.Add(this.label1);
            resources.ApplyResources(this.tabPage1, "tabPage1");
            this.tabPage1.Name = "tabPage1";
            this.tabPage1.UseVisualStyleBackColor = true;
            // 
            // txtDefaultAddress
            // 
            this.txtDefaultAddress.AcceptsTab = true;
            this.txtDefaultAddress.BackColor = System.Drawing.SystemColors.Window;
            this.txtDefaultAddress.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtDefaultAddress.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtDefaultAddress.Filter = RalroVio.Controls.ExTextBox.Filters.None;
            this.txtDefaultAddress.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtDefaultAddress, "txtDefaultAddress");
            this.txtDefaultAddress.Name = "txtDefaultAddress";
            this.txtDefaultAddress.TabStop = false;
            this.txtDefaultAddress.Value = "";
            // 
            // label19
            // 
            resources.ApplyResources(this.label19, "label19");
            this.label19.Name = "label19";
            // 
            // cmbAddressable
            // 
            this.cmbAddressable.BackBorderColor = System.Drawing.Color.Black;
            this.cmbAddressable.BackColor = System.Drawing.SystemColors.Window;
            this.cmbAddressable.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbAddressable.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbAddressable.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbAddressable.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbAddressable.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbAddressable.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbAddressable.DrawBorder = true;
            this.cmbAddressable.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbAddressable, "cmbAddressable");
            this.cmbAddressable.MaxItems = 8;
            this.cmbAddressable.Name = "cmbAddressable";
            this.cmbAddressable.Radius = 0;
            this.cmbAddressable.SelectedIndex = -1;
            this.cmbAddressable.SelectedItem = null;
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // tabDI
            // 
            this.tabDI.Controls.Add(this.cmbDI_FilterTime);
            this.tabDI.Controls.Add(this.label11);
            this.tabDI.Controls.Add(this.chkDI_FilterEnabled);
            resources.ApplyResources(this.tabDI, "tabDI");
            this.tabDI.Name = "tabDI";
            this.tabDI.UseVisualStyleBackColor = true;
            // 
            // cmbDI_FilterTime
            // 
            this.cmbDI_FilterTime.BackBorderColor = System.Drawing.Color.Black;
            this.cmbDI_FilterTime.BackColor = System.Drawing.SystemColors.Window;
            this.cmbDI_FilterTime.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbDI_FilterTime.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbDI_FilterTime.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbDI_FilterTime.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbDI_FilterTime.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbDI_FilterTime.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbDI_FilterTime.DrawBorder = true;
            this.cmbDI_FilterTime.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbDI_FilterTime, "cmbDI_FilterTime");
            this.cmbDI_FilterTime.MaxItems = 8;
            this.cmbDI_FilterTime.Name = "cmbDI_FilterTime";
            this.cmbDI_FilterTime.Radius = 0;
            this.cmbDI_FilterTime.SelectedIndex = -1;
            this.cmbDI_FilterTime.SelectedItem = null;
            // 
            // label11
            // 
            resources.ApplyResources(this.label11, "label11");
            this.label11.Name = "label11";
            // 
            // chkDI_FilterEnabled
            // 
            this.chkDI_FilterEnabled.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chkDI_FilterEnabled.Caption = "Filtra ingressi digitali";
            this.chkDI_FilterEnabled.Checked = false;
            this.chkDI_FilterEnabled.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkDI_FilterEnabled.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkDI_FilterEnabled, "chkDI_FilterEnabled");
            this.chkDI_FilterEnabled.Name = "chkDI_FilterEnabled";
            this.chkDI_FilterEnabled.TextAlign = System.Windows.Forms.HorizontalAlignment.Left;
            // 
            // tabADC
            // 
            this.tabADC.Controls.Add(this.chkEnableCorrect);
            resources.ApplyResources(this.tabADC, "tabADC");
            this.tabADC.Name = "tabADC";
            this.tabADC.UseVisualStyleBackColor = true;
            // 
            // chkEnableCorrect
            // 
            this.chkEnableCorrect.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chkEnableCorrect.Caption = "Abilita Correzioni Ingressi Analogici";
            this.chkEnableCorrect.Checked = false;
            this.chkEnableCorrect.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkEnableCorrect.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkEnableCorrect, "chkEnableCorrect");
            this.chkEnableCorrect.Name = "chkEnableCorrect";
            this.chkEnableCorrect.TextAlign = System.Windows.Forms.HorizontalAlignment.Left;
            // 
            // tabDO
            // 
            this.tabDO.Controls.Add(this.cmbDO_TimeoutActive);
            this.tabDO.Controls.Add(this.label10);
            this.tabDO.Controls.Add(this.label8);
            this.tabDO.Controls.Add(this.label7);
            this.tabDO.Controls.Add(this.label9);
            this.tabDO.Controls.Add(this.label2);
            this.tabDO.Controls.Add(this.cmbDOUpdates);
            this.tabDO.Controls.Add(this.txtDO_NDataOK);
            this.tabDO.Controls.Add(this.txtDO485OK);
            this.tabDO.Controls.Add(this.txtDOI2COK);
            resources.ApplyResources(this.tabDO, "tabDO");
            this.tabDO.Name = "tabDO";
            this.tabDO.UseVisualStyleBackColor = true;
            // 
            // cmbDO_TimeoutActive
            // 
            this.cmbDO_TimeoutActive.BackBorderColor = System.Drawing.Color.Black;
            this.cmbDO_TimeoutActive.BackColor = System.Drawing.SystemColors.Window;
            this.cmbDO_TimeoutActive.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbDO_TimeoutActive.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbDO_TimeoutActive.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbDO_TimeoutActive.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbDO_TimeoutActive.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbDO_TimeoutActive.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbDO_TimeoutActive.DrawBorder = true;
            this.cmbDO_TimeoutActive.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbDO_TimeoutActive, "cmbDO_TimeoutActive");
            this.cmbDO_TimeoutActive.MaxItems = 8;
            this.cmbDO_TimeoutActive.Name = "cmbDO_TimeoutActive";
            this.cmbDO_TimeoutActive.Radius = 0;
            this.cmbDO_TimeoutActive.SelectedIndex = -1;
            this.cmbDO_TimeoutActive.SelectedItem = null;
            // 
            // label10
            // 
            resources.ApplyResources(this.label10, "label10");
            this.label10.Name = "label10";
            // 
            // label8
            // 
            resources.ApplyResources(this.label8, "label8");
            this.label8.Name = "label8";
            // 
            // label7
            // 
            resources.ApplyResources(this.label7, "label7");
            this.label7.Name = "label7";
            // 
            // label9
            // 
            resources.ApplyResources(this.label9, "label9");
            this.label9.Name = "label9";
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // cmbDOUpdates
            // 
            this.cmbDOUpdates.BackBorderColor = System.Drawing.Color.Black;
            this.cmbDOUpdates.BackColor = System.Drawing.SystemColors.Window;
            this.cmbDOUpdates.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbDOUpdates.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbDOUpdates.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbDOUpdates.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbDOUpdates.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbDOUpdates.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbDOUpdates.DrawBorder = true;
            this.cmbDOUpdates.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbDOUpdates, "cmbDOUpdates");
            this.cmbDOUpdates.MaxItems = 8;
            this.cmbDOUpdates.Name = "cmbDOUpdates";
            this.cmbDOUpdates.Radius = 0;
            this.cmbDOUpdates.SelectedIndex = -1;
            this.cmbDOUpdates.SelectedItem = null;
            // 
            // txtDO_NDataOK
            // 
            this.txtDO_NDataOK.AcceptsTab = true;
            this.txtDO_NDataOK.BackColor = System.Drawing.SystemColors.Window;
            this.txtDO_NDataOK.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtDO_NDataOK.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtDO_NDataOK.Filter = RalroVio.Controls.ExTextBox.Filters.None;
            this.txtDO_NDataOK.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtDO_NDataOK, "txtDO_NDataOK");
            this.txtDO_NDataOK.Name = "txtDO_NDataOK";
            this.txtDO_NDataOK.TabStop = false;
            this.txtDO_NDataOK.Value = "";
            // 
            // txtDO485OK
            // 
            this.txtDO485OK.AcceptsTab = true;
            this.txtDO485OK.BackColor = System.Drawing.SystemColors.Window;
            this.txtDO485OK.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtDO485OK.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtDO485OK.Filter = RalroVio.Controls.ExTextBox.Filters.None;
            this.txtDO485OK.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtDO485OK, "txtDO485OK");
            this.txtDO485OK.Name = "txtDO485OK";
            this.txtDO485OK.TabStop = false;
            this.txtDO485OK.Value = "";
            // 
            // txtDOI2COK
            // 
            this.txtDOI2COK.AcceptsTab = true;
            this.txtDOI2COK.BackColor = System.Drawing.SystemColors.Window;
            this.txtDOI2COK.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtDOI2COK.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtDOI2COK.Filter = RalroVio.Controls.ExTextBox.Filters.None;
            this.txtDOI2COK.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtDOI2COK, "txtDOI2COK");
            this.txtDOI2COK.Name = "txtDOI2COK";
            this.txtDOI2COK.TabStop = false;
            this.txtDOI2COK.Value = "";
            // 
            // tabDAC
            // 
            this.tabDAC.Controls.Add(this.chkAO_EnableCorrect);
            this.tabDAC.Controls.Add(this.txtAO_NDataOK);
            this.tabDAC.Controls.Add(this.label24);
            this.tabDAC.Controls.Add(this.cmbAO_TimeoutActive);
            this.tabDAC.Controls.Add(this.label12);
            this.tabDAC.Controls.Add(this.label23);
            this.tabDAC.Controls.Add(this.label26);
            this.tabDAC.Controls.Add(this.label29);
            this.tabDAC.Controls.Add(this.cmbAOUpdates);
            this.tabDAC.Controls.Add(this.txtAO485OK);
            this.tabDAC.Controls.Add(this.txtAOI2COK);
            resources.ApplyResources(this.tabDAC, "tabDAC");
            this.tabDAC.Name = "tabDAC";
            this.tabDAC.UseVisualStyleBackColor = true;
            // 
            // chkAO_EnableCorrect
            // 
            this.chkAO_EnableCorrect.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chkAO_EnableCorrect.Caption = "Abilita Correzioni Uscite Analogiche";
            this.chkAO_EnableCorrect.Checked = false;
            this.chkAO_EnableCorrect.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkAO_EnableCorrect.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkAO_EnableCorrect, "chkAO_EnableCorrect");
            this.chkAO_EnableCorrect.Name = "chkAO_EnableCorrect";
            this.chkAO_EnableCorrect.TextAlign = System.Windows.Forms.HorizontalAlignment.Left;
            // 
            // txtAO_NDataOK
            // 
            this.txtAO_NDataOK.AcceptsTab = true;
            this.txtAO_NDataOK.BackColor = System.Drawing.SystemColors.Window;
            this.txtAO_NDataOK.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtAO_NDataOK.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtAO_NDataOK.Filter = RalroVio.Controls.ExTextBox.Filters.None;
            this.txtAO_NDataOK.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtAO_NDataOK, "txtAO_NDataOK");
            this.txtAO_NDataOK.Name = "txtAO_NDataOK";
            this.txtAO_NDataOK.TabStop = false;
            this.txtAO_NDataOK.Value = "";
            // 
            // label24
            // 
            resources.ApplyResources(this.label24, "label24");
            this.label24.Name = "label24";
            // 
            // cmbAO_TimeoutActive
            // 
            this.cmbAO_TimeoutActive.BackBorderColor = System.Drawing.Color.Black;
            this.cmbAO_TimeoutActive.BackColor = System.Drawing.SystemColors.Window;
            this.cmbAO_TimeoutActive.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbAO_TimeoutActive.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbAO_TimeoutActive.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbAO_TimeoutActive.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbAO_TimeoutActive.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbAO_TimeoutActive.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbAO_TimeoutActive.DrawBorder = true;
            this.cmbAO_TimeoutActive.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbAO_TimeoutActive, "cmbAO_TimeoutActive");
            this.cmbAO_TimeoutActive.MaxItems = 8;
            this.cmbAO_TimeoutActive.Name = "cmbAO_TimeoutActive";
            this.cmbAO_TimeoutActive.Radius = 0;
            this.cmbAO_TimeoutActive.SelectedIndex = -1;
            this.cmbAO_TimeoutActive.SelectedItem = null;
            // 
            // label12
            // 
            resources.ApplyResources(this.label12, "label12");
            this.label12.Name = "label12";
            // 
            // label23
            // 
            resources.ApplyResources(this.label23, "label23");
            this.label23.Name = "label23";
            // 
            // label26
            // 
            resources.ApplyResources(this.label26, "label26");
            this.label26.Name = "label26";
            // 
            // label29
            // 
            resources.ApplyResources(this.label29, "label29");
            this.label29.Name = "label29";
            // 
            // cmbAOUpdates
            // 
            this.cmbAOUpdates.BackBorderColor = System.Drawing.Color.Black;
            this.cmbAOUpdates.BackColor = System.Drawing.SystemColors.Window;
            this.cmbAOUpdates.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbAOUpdates.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbAOUpdates.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbAOUpdates.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbAOUpdates.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbAOUpdates.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbAOUpdates.DrawBorder = true;
            this.cmbAOUpdates.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbAOUpdates, "cmbAOUpdates");
            this.cmbAOUpdates.MaxItems = 8;
            this.cmbAOUpdates.Name = "cmbAOUpdates";
            this.cmbAOUpdates.Radius = 0;
            this.cmbAOUpdates.SelectedIndex = -1;
            this.cmbAOUpdates.SelectedItem = null;
            // 
            // txtAO485OK
            // 
            this.txtAO485OK.AcceptsTab = true;
            this.txtAO485OK.BackColor = System.Drawing.SystemColors.Window;
            this.txtAO485OK.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtAO485OK.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtAO485OK.Filter = RalroVio.Controls.ExTextBox.Filters.None;
            this.txtAO485OK.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtAO485OK, "txtAO485OK");
            this.txtAO485OK.Name = "txtAO485OK";
            this.txtAO485OK.TabStop = false;
            this.txtAO485OK.Value = "";
            // 
            // txtAOI2COK
            // 
            this.txtAOI2COK.AcceptsTab = true;
            this.txtAOI2COK.BackColor = System.Drawing.SystemColors.Window;
            this.txtAOI2COK.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtAOI2COK.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtAOI2COK.Filter = RalroVio.Controls.ExTextBox.Filters.None;
            this.txtAOI2COK.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtAOI2COK, "txtAOI2COK");
            this.txtAOI2COK.Name = "txtAOI2COK";
            this.txtAOI2COK.TabStop = false;
            this.txtAOI2COK.Value = "";
            // 
            // tabTune
            // 
            this.tabTune.Controls.Add(this.grpDAC);
            this.tabTune.Controls.Add(this.grpADC);
            resources.ApplyResources(this.tabTune, "tabTune");
            this.tabTune.Name = "tabTune";
            this.tabTune.UseVisualStyleBackColor = true;
            // 
            // grpDAC
            // 
            this.grpDAC.Controls.Add(this.lswDACs);
            this.grpDAC.Controls.Add(this.btnTuneDAC);
            resources.ApplyResources(this.grpDAC, "grpDAC");
            this.grpDAC.Name = "grpDAC";
            this.grpDAC.TabStop = false;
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
            // btnTuneDAC
            // 
            this.btnTuneDAC.BackColor = System.Drawing.SystemColors.Control;
            this.btnTuneDAC.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnTuneDAC.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnTuneDAC.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnTuneDAC.Caption = "Processo di Taratura DAC";
            this.btnTuneDAC.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnTuneDAC.DialogResult = System.Windows.Forms.DialogResult.None;
            this.btnTuneDAC.ForeColor = System.Drawing.Color.White;
            this.btnTuneDAC.Image = null;
            resources.ApplyResources(this.btnTuneDAC, "btnTuneDAC");
            this.btnTuneDAC.Name = "btnTuneDAC";
            this.btnTuneDAC.Radius = 8;
            this.btnTuneDAC.TrasparentColor = System.Drawing.Color.Purple;
            // 
            // grpADC
            // 
            this.grpADC.Controls.Add(this.btnTune);
            this.grpADC.Controls.Add(this.txtSN);
            this.grpADC.Controls.Add(this.label13);
            this.grpADC.Controls.Add(this.btnImport);
            this.grpADC.Controls.Add(this.btnExport);
            resources.ApplyResources(this.grpADC, "grpADC");
            this.grpADC.Name = "grpADC";
            this.grpADC.TabStop = false;
            // 
            // btnTune
            // 
            resources.ApplyResources(this.btnTune, "btnTune");
            this.btnTune.BackColor = System.Drawing.SystemColors.Control;
            this.btnTune.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnTune.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnTune.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnTune.Caption = "Processo di Taratura ADC";
            this.btnTune.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnTune.DialogResult = System.Windows.Forms.DialogResult.None;
            this.btnTune.ForeColor = System.Drawing.Color.White;
            this.btnTune.Image = null;
            this.btnTune.Name = "btnTune";
            this.btnTune.Radius = 8;
            this.btnTune.TrasparentColor = System.Drawing.Color.Purple;
            this.btnTune.Click += new System.EventHandler(this.btnTune_Click);
            // 
            // txtSN
            // 
            this.txtSN.AcceptsTab = true;
            this.txtSN.BackColor = System.Drawing.SystemColors.Window;
            this.txtSN.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtSN.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtSN.Filter = RalroVio.Controls.ExTextBox.Filters.None;
            this.txtSN.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtSN, "txtSN");
            this.txtSN.Name = "txtSN";
            this.txtSN.TabStop = false;
            this.txtSN.Value = "";
            // 
            // label13
            // 
            resources.ApplyResources(this.label13, "label13");
            this.label13.Name = "label13";
            // 
            // btnImport
            // 
            resources.ApplyResources(this.btnImport, "btnImport");
            this.btnImport.BackColor = System.Drawing.SystemColors.Control;
            this.btnImport.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnImport.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnImport.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnImport.Caption = "Carica Dati Taratura da Disco";
            this.btnImport.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnImport.DialogResult = System.Windows.Forms.DialogResult.None;
            this.btnImport.ForeColor = System.Drawing.Color.White;
            this.btnImport.Image = null;
            this.btnImport.Name = "btnImport";
            this.btnImport.Radius = 9;
            this.btnImport.TrasparentColor = System.Drawing.Color.Purple;
            this.btnImport.Click += new System.EventHandler(this.btnImport_Click);
            // 
            // btnExport
            // 
            resources.ApplyResources(this.btnExport, "btnExport");
            this.btnExport.BackColor = System.Drawing.SystemColors.Control;
            this.btnExport.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnExport.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnExport.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnExport.Caption = "Salva Dati Taratura su Disco";
            this.btnExport.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnExport.DialogResult = System.Windows.Forms.DialogResult.None;
            this.btnExport.ForeColor = System.Drawing.Color.White;
            this.btnExport.Image = null;
            this.btnExport.Name = "btnExport";
            this.btnExport.Radius = 9;
            this.btnExport.TrasparentColor = System.Drawing.Color.Purple;
            this.btnExport.Click += new System.EventHandler(this.btnExport_Click);
            // 
            // tabRW
            // 
            this.tabRW.Controls.Add(this.label32);
            this.tabRW.Controls.Add(this.cmbRWCode);
            this.tabRW.Controls.Add(this.lswSelectedBuffers);
            this.tabRW.Controls.Add(this.btnWriteConfiguration);
            this.tabRW.Controls.Add(this.btnReadConfiguration);
            this.tabRW.Controls.Add(this.btnMessages);
            resources.ApplyResources(this.tabRW, "tabRW");
            this.tabRW.Name = "tabRW";
            this.tabRW.UseVisualStyleBackColor = true;
            // 
            // label32
            // 
            resources.ApplyResources(this.label32, "label32");
            this.label32.Name = "label32";
            // 
            // cmbRWCode
            // 
            this.cmbRWCode.BackBorderColor = System.Drawing.Color.Black;
            this.cmbRWCode.BackColor = System.Drawing.SystemColors.Window;
            this.cmbRWCode.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbRWCode.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbRWCode.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbRWCode.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbRWCode.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbRWCode.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbRWCode.DrawBorder = true;
            this.cmbRWCode.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbRWCode, "cmbRWCode");
            this.cmbRWCode.MaxItems = 8;
            this.cmbRWCode.Name = "cmbRWCode";
            this.cmbRWCode.Radius = 0;
            this.cmbRWCode.SelectedIndex = -1;
            this.cmbRWCode.SelectedItem = null;
            // 
            // lswSelectedBuffers
            // 
            this.lswSelectedBuffers.CheckBoxes = true;
            this.lswSelectedBuffers.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader1,
            this.columnHeader2});
            this.lswSelectedBuffers.FullRowSelect = true;
            this.lswSelectedBuffers.GridLines = true;
            this.lswSelectedBuffers.Groups.AddRange(new System.Windows.Forms.ListViewGroup[] {
            ((System.Windows.Forms.ListViewGroup)(resources.GetObject("lswSelectedBuffers.Groups"))),
            ((System.Windows.Forms.ListViewGroup)(resources.GetObject("lswSelectedBuffers.Groups1")))});
            this.lswSelectedBuffers.Items.AddRange(new System.Windows.Forms.ListViewItem[] {
            ((System.Windows.Forms.ListViewItem)(resources.GetObject("lswSelectedBuffers.Items"))),
            ((System.Windows.Forms.ListViewItem)(resources.GetObject("lswSelectedBuffers.Items1"))),
            ((System.Windows.Forms.ListViewItem)(resources.GetObject("lswSelectedBuffers.Items2"))),
            ((System.Windows.Forms.ListViewItem)(resources.GetObject("lswSelectedBuffers.Items3"))),
            ((System.Windows.Forms.ListViewItem)(resources.GetObject("lswSelectedBuffers.Items4"))),
            ((System.Windows.Forms.ListViewItem)(resources.GetObject("lswSelectedBuffers.Items5"))),
            ((System.Windows.Forms.ListViewItem)(resources.GetObject("lswSelectedBuffers.Items6"))),
            ((System.Windows.Forms.ListViewItem)(resources.GetObject("lswSelectedBuffers.Items7"))),
            ((System.Windows.Forms.ListViewItem)(resources.GetObject("lswSelectedBuffers.Items8"))),
            ((System.Windows.Forms.ListViewItem)(resources.GetObject("lswSelectedBuffers.Items9")))});
            resources.ApplyResources(this.lswSelectedBuffers, "lswSelectedBuffers");
            this.lswSelectedBuffers.MultiSelect = false;
            this.lswSelectedBuffers.Name = "lswSelectedBuffers";
            this.lswSelectedBuffers.Scrollable = false;
            this.lswSelectedBuffers.UseCompatibleStateImageBehavior = false;
            this.lswSelectedBuffers.View = System.Windows.Forms.View.Details;
            // 
            // columnHeader1
            // 
            resources.ApplyResources(this.columnHeader1, "columnHeader1");
            // 
            // columnHeader2
            // 
            resources.ApplyResources(this.columnHeader2, "columnHeader2");
            // 
            // btnWriteConfiguration
            // 
            resources.ApplyResources(this.btnWriteConfiguration, "btnWriteConfiguration");
            this.btnWriteConfiguration.BackColor = System.Drawing.SystemColors.Control;
            this.btnWriteConfiguration.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnWriteConfiguration.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnWriteConfiguration.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnWriteConfiguration.Caption = "Scrivi";
            this.btnWriteConfiguration.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnWriteConfiguration.DialogResult = System.Windows.Forms.DialogResult.None;
            this.btnWriteConfiguration.ForeColor = System.Drawing.Color.White;
            this.btnWriteConfiguration.Image = null;
            this.btnWriteConfiguration.Name = "btnWriteConfiguration";
            this.btnWriteConfiguration.Radius = 8;
            this.btnWriteConfiguration.TrasparentColor = System.Drawing.Color.Purple;
            this.btnWriteConfiguration.Click += new System.EventHandler(this.btnWriteConfiguration_Click);
            // 
            // btnReadConfiguration
            // 
            resources.ApplyResources(this.btnReadConfiguration, "btnReadConfiguration");
            this.btnReadConfiguration.BackColor = System.Drawing.SystemColors.Control;
            this.btnReadConfiguration.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnReadConfiguration.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnReadConfiguration.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnReadConfiguration.Caption = "Leggi";
            this.btnReadConfiguration.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnReadConfiguration.DialogResult = System.Windows.Forms.DialogResult.None;
            this.btnReadConfiguration.ForeColor = System.Drawing.Color.White;
            this.btnReadConfiguration.Image = null;
            this.btnReadConfiguration.Name = "btnReadConfiguration";
            this.btnReadConfiguration.Radius = 8;
            this.btnReadConfiguration.TrasparentColor = System.Drawing.Color.Purple;
            this.btnReadConfiguration.Click += new System.EventHandler(this.btnReadConfiguration_Click);
            // 
            // btnMessages
            // 
            resources.ApplyResources(this.btnMessages, "btnMessages");
            this.btnMessages.BackColor = System.Drawing.SystemColors.Control;
            this.btnMessages.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnMessages.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnMessages.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnMessages.Caption = "Modo Messaggi";
            this.btnMessages.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnMessages.DialogResult = System.Windows.Forms.DialogResult.None;
            this.btnMessages.ForeColor = System.Drawing.Color.White;
            this.btnMessages.Image = null;
            this.btnMessages.Name = "btnMessages";
            this.btnMessages.Radius = 8;
            this.btnMessages.TrasparentColor = System.Drawing.Color.Purple;
            this.btnMessages.Click += new System.EventHandler(this.btnMessages_Click);
            // 
            // tabFirmware
            // 
            this.tabFirmware.Controls.Add(this.label31);
            this.tabFirmware.Controls.Add(this.txtCRC);
            this.tabFirmware.Controls.Add(this.label30);
            this.tabFirmware.Controls.Add(this.label28);
            this.tabFirmware.Controls.Add(this.txtTargetVer);
            this.tabFirmware.Controls.Add(this.txtCoreSubVer);
            this.tabFirmware.Controls.Add(this.txtCoreVer);
            this.tabFirmware.Controls.Add(this.btnWriteFirmwareVersion);
            this.tabFirmware.Controls.Add(this.btnReadFirmware);
            resources.ApplyResources(this.tabFirmware, "tabFirmware");
            this.tabFirmware.Name = "tabFirmware";
            this.tabFirmware.UseVisualStyleBackColor = true;
            // 
            // label31
            // 
            resources.ApplyResources(this.label31, "label31");
            this.label31.Name = "label31";
            // 
            // txtCRC
            // 
            this.txtCRC.AcceptsTab = true;
            this.txtCRC.BackColor = System.Drawing.SystemColors.Window;
            this.txtCRC.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtCRC.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtCRC.Filter = RalroVio.Controls.ExTextBox.Filters.Hexadecimal;
            resources.ApplyResources(this.txtCRC, "txtCRC");
            this.txtCRC.ForeColor = System.Drawing.SystemColors.WindowText;
            this.txtCRC.Name = "txtCRC";
            this.txtCRC.TabStop = false;
            this.txtCRC.Value = ((object)(0));
            // 
            // label30
            // 
            resources.ApplyResources(this.label30, "label30");
            this.label30.Name = "label30";
            // 
            // label28
            // 
            resources.ApplyResources(this.label28, "label28");
            this.label28.Name = "label28";
            // 
            // txtTargetVer
            // 
            this.txtTargetVer.AcceptsTab = true;
            this.txtTargetVer.BackColor = System.Drawing.SystemColors.Window;
            this.txtTargetVer.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtTargetVer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtTargetVer.Filter = RalroVio.Controls.ExTextBox.Filters.Hexadecimal;
            resources.ApplyResources(this.txtTargetVer, "txtTargetVer");
            this.txtTargetVer.ForeColor = System.Drawing.SystemColors.WindowText;
            this.txtTargetVer.Name = "txtTargetVer";
            this.txtTargetVer.TabStop = false;
            this.txtTargetVer.Value = ((object)(0));
            // 
            // txtCoreSubVer
            // 
            this.txtCoreSubVer.AcceptsTab = true;
            this.txtCoreSubVer.BackColor = System.Drawing.SystemColors.Window;
            this.txtCoreSubVer.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtCoreSubVer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtCoreSubVer.Filter = RalroVio.Controls.ExTextBox.Filters.Hexadecimal;
            resources.ApplyResources(this.txtCoreSubVer, "txtCoreSubVer");
            this.txtCoreSubVer.ForeColor = System.Drawing.SystemColors.WindowText;
            this.txtCoreSubVer.Name = "txtCoreSubVer";
            this.txtCoreSubVer.TabStop = false;
            this.txtCoreSubVer.Value = ((object)(0));
            // 
            // txtCoreVer
            // 
            this.txtCoreVer.AcceptsTab = true;
            this.txtCoreVer.BackColor = System.Drawing.SystemColors.Window;
            this.txtCoreVer.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtCoreVer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtCoreVer.Filter = RalroVio.Controls.ExTextBox.Filters.Hexadecimal;
            resources.ApplyResources(this.txtCoreVer, "txtCoreVer");
            this.txtCoreVer.ForeColor = System.Drawing.SystemColors.WindowText;
            this.txtCoreVer.Name = "txtCoreVer";
            this.txtCoreVer.TabStop = false;
            this.txtCoreVer.Value = ((object)(0));
            // 
            // btnWriteFirmwareVersion
            // 
            resources.ApplyResources(this.btnWriteFirmwareVersion, "btnWriteFirmwareVersion");
            this.btnWriteFirmwareVersion.BackColor = System.Drawing.SystemColors.Control;
            this.btnWriteFirmwareVersion.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnWriteFirmwareVersion.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnWriteFirmwareVersion.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnWriteFirmwareVersion.Caption = "Scrivi Versione Firmware";
            this.btnWriteFirmwareVersion.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnWriteFirmwareVersion.DialogResult = System.Windows.Forms.DialogResult.None;
            this.btnWriteFirmwareVersion.ForeColor = System.Drawing.Color.White;
            this.btnWriteFirmwareVersion.Image = null;
            this.btnWriteFirmwareVersion.Name = "btnWriteFirmwareVersion";
            this.btnWriteFirmwareVersion.Radius = 8;
            this.btnWriteFirmwareVersion.TrasparentColor = System.Drawing.Color.Purple;
            this.btnWriteFirmwareVersion.Click += new System.EventHandler(this.btnWriteFirmwareVersion_Click);
            // 
            // btnReadFirmware
            // 
            resources.ApplyResources(this.btnReadFirmware, "btnReadFirmware");
            this.btnReadFirmware.BackColor = System.Drawing.SystemColors.Control;
            this.btnReadFirmware.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnReadFirmware.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnReadFirmware.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnReadFirmware.Caption = "Leggi Versione Firmware";
            this.btnReadFirmware.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnReadFirmware.DialogResult = System.Windows.Forms.DialogResult.None;
            this.btnReadFirmware.ForeColor = System.Drawing.Color.White;
            this.btnReadFirmware.Image = null;
            this.btnReadFirmware.Name = "btnReadFirmware";
            this.btnReadFirmware.Radius = 8;
            this.btnReadFirmware.TrasparentColor = System.Drawing.Color.Purple;
            this.btnReadFirmware.Click += new System.EventHandler(this.btnReadFirmware_Click);
            // 
            // panBottom
            // 
            this.panBottom.Angle = 45F;
            this.panBottom.Border = true;
            this.panBottom.BorderColor = System.Drawing.SystemColors.ControlDarkDark;
            this.panBottom.Controls.Add(this.chkBridge);
            this.panBottom.Controls.Add(this.btnOK);
            this.panBottom.Controls.Add(this.btnCancel);
            resources.ApplyResources(this.panBottom, "panBottom");
            this.panBottom.EndColor = System.Drawing.SystemColors.ControlLightLight;
            this.panBottom.ForeColor = System.Drawing.Color.White;
            this.panBottom.HTextAlign = System.Windows.Forms.HorizontalAlignment.Left;
            this.panBottom.Name = "panBottom";
            this.panBottom.StartColor = System.Drawing.SystemColors.ActiveBorder;
            this.panBottom.Title = null;
            this.panBottom.VTextAlign = RalroVio.Controls.VerticalAlignment.Center;
            // 
            // chkBridge
            // 
            this.chkBridge.BackColor = System.Drawing.Color.Transparent;
            this.chkBridge.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chkBridge.Caption = "Utilizza CPU come bridge di bus";
            this.chkBridge.Checked = false;
            this.chkBridge.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkBridge.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkBridge, "chkBridge");
            this.chkBridge.Name = "chkBridge";
            this.chkBridge.TextAlign = System.Windows.Forms.HorizontalAlignment.Left;
            // 
            // btnOK
            // 
            resources.ApplyResources(this.btnOK, "btnOK");
            this.btnOK.BackColor = System.Drawing.SystemColors.Control;
            this.btnOK.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnOK.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnOK.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnOK.Caption = "Ok";
            this.btnOK.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOK.ForeColor = System.Drawing.Color.White;
            this.btnOK.Image = null;
            this.btnOK.Name = "btnOK";
            this.btnOK.Radius = 9;
            this.btnOK.TrasparentColor = System.Drawing.Color.Purple;
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            resources.ApplyResources(this.btnCancel, "btnCancel");
            this.btnCancel.BackColor = System.Drawing.SystemColors.Control;
            this.btnCancel.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnCancel.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnCancel.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnCancel.Caption = "Annulla";
            this.btnCancel.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.ForeColor = System.Drawing.Color.White;
            this.btnCancel.Image = null;
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Radius = 8;
            this.btnCancel.TrasparentColor = System.Drawing.Color.Purple;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // $this
            // 
            resources.ApplyResources(this, "$this");
            this.BackColor = System.Drawing.SystemColors.Window;
            this.Controls.Add(this.tab);
            this.Controls.Add(this.panBottom);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "UIAdvancedProperties";
            this.tab.ResumeLayout(false);
            this.tabGeneral.ResumeLayout(false);
            this.tabGeneral.PerformLayout();
            this.tabScheduler.ResumeLayout(false);
            this.tabScheduler.PerformLayout();
            this.tabCom.ResumeLayout(false);
            this.groupBox2.ResumeLayout(false);
            this.groupBox2.PerformLayout();
            this.groupBox1.ResumeLayout(false);
            this.tabPage1.ResumeLayout(false);
            this.tabPage1.PerformLayout();
            this.tabDI.ResumeLayout(false);
            this.tabADC.ResumeLayout(false);
            this.tabDO.ResumeLayout(false);
            this.tabDO.PerformLayout();
            this.tabDAC.ResumeLayout(false);
            this.tabDAC.PerformLayout();
            this.tabTune.ResumeLayout(false);
            this.grpDAC.ResumeLayout(false);
            this.grpADC.ResumeLayout(false);
            this.grpADC.PerformLayout();
            this.tabRW.ResumeLayout(false);
            this.tabFirmware.ResumeLayout(false);
            this.tabFirmware.PerformLayout();
            this.panBottom.ResumeLayout(false);
            this.ResumeLayout(false);
        }
        /// <summary>
        /// Copies the controls back into m_board and returns false at the first value that fails to
        /// convert, after showing an error. Properties assigned before the failure keep their new
        /// values. Every SelectBox read here must have a selection, because unboxing a null
        /// SelectedItem to a value type throws and these casts are not caught.
        /// </summary>
        private bool Store()
        {
            m_board.CodeBySelector = (bool)cmbCode.SelectedItem;
            m_board.SWCode = (byte)cmbSWCode.SelectedItem;
            m_board.Address3Bytes = (bool)cmbAddressLen.SelectedItem;
            m_board.PrecodeMask = chkPrecode0.Checked;
            m_board.IsProgrammable = chkIsProgrammable.Checked;
            try
            {
                // Convert.ToByte throws when the value exceeds 255 or cannot be converted. The
                // catch turns any such failure into a message and a false result.
                m_board.MaskDiagnostic1 = Convert.ToByte(txtDiagnosticMask1.Value);
                m_board.MaskDiagnostic2 = Convert.ToByte(txtDiagnosticMask2.Value);
                m_board.MaskDiagnostic3 = Convert.ToByte(txtDiagnosticMask3.Value);
            }
            catch
            {
                MessageBox.Show("Il Ciclo n-esimo deve essere espresso in esadecimale da 0000 a FFFF", Resources.ResStrings.CAPTION_EXPBOARDS, MessageBoxButtons.OK, MessageBoxIcon.Error);
                return false;
            }
            m_board.RTCChipExists = chkRTCExists.Checked;
            m_board.PLCCycle = (byte)cmbPLCCycle.SelectedItem;
            m_board.RunNotLF = chkRunNotLF.Checked;
            m_board.ProgramStartupDelay = (byte)cmbProgramStartupDelay.SelectedItem;
            m_board.DutyCycleOn = (byte)cmbDutyOn.SelectedItem;
            m_board.DutyCycleOff = (byte)cmbDutyOff.SelectedItem;
            m_board.MulDutyCycleOn = (byte)cmbMulDutyOn.SelectedItem;
            m_board.MulDutyCycleOff = (byte)cmbMulDutyOff.SelectedItem;
            m_board.BaudRate = (byte)cmbBaudRate.SelectedItem;
            m_board.AddressableMode = (bool)cmbAddressable.SelectedItem;
            m_board.TimeoutRX = (ushort)cmbTimeoutRX.SelectedItem;
            m_board.TimeBeforeListen = (ushort)cmbTimeoutBeforeListen.SelectedItem;
            m_board.TimeBeforeResponse = (ushort)cmbTimeoutBeforeResponse.SelectedItem;
            m_board.HiBankEEPROMMirror = (byte)cmbHiBankEEPROMMirror.SelectedItem;
            m_board.SaveBackupWorkBufferElement0 = chkSaveBackupWorkBufferElement0.Checked;
            m_board.SaveBackuponRTC = chkSaveBackuponRTC.Checked;
            m_board.RunFromMasterCPU = chkRunFromMasterCPU.Checked;
            m_board.ClearBackupWorkbuffer = chkClearBackupWorkbuffer.Checked;
            m_board.StoreBoolBackupWorkBufferElement0 = chkStoreBoolBackupWorkBufferElement0.Checked;
            m_board.ClearAlarmsTrace = chkClearAlarmsTrace.Checked;
            try
            {
                // A cycle value above 0xFFFF makes Convert.ToUInt16 throw, which lands in the
                // catch.
                m_board.CycleProgrammable = Convert.ToUInt16(txtCycleProgrammable.Value);
            }
            catch
            {
                MessageBox.Show("Il Ciclo n-esimo deve essere espresso in esadecimale da 0000 a FFFF", Resources.ResStrings.CAPTION_EXPBOARDS, MessageBoxButtons.OK, MessageBoxIcon.Error);
                return false;
            }
            try
            {
                m_board.WriteProtectionMask  = Convert.ToUInt16(txtWriteProtectionMask.Value);
            }
            catch
            {
                MessageBox.Show("La maschera di protezione deve essere espressa in esadecimale da 0000 a FFFF", Resources.ResStrings.CAPTION_EXPBOARDS, MessageBoxButtons.OK, MessageBoxIcon.Error);
                return false;
            }
            try
            {
                m_board.ReadAddressCode = Convert.ToByte(txtDefaultAddress.Value);
            }
            catch
            {
                MessageBox.Show("ReadAddressCode deve essere espresso in esadecimale da 00 a FF", Resources.ResStrings.CAPTION_EXPBOARDS, MessageBoxButtons.OK, MessageBoxIcon.Error);
                return false;
            }
            try
            {
                m_board.WriteAddressWDT1 = Convert.ToUInt16(txtWriteAddressWDT1.Value);
                m_board.WriteAddressWDT2 = Convert.ToUInt16(txtWriteAddressWDT2.Value);
                m_board.WriteAddressWDT3 = Convert.ToUInt16(txtWriteAddressWDT3.Value);
            }
            catch
            {
                MessageBox.Show("I valori di WriteAddressWDT devono essere espressi in esadecimale da 0000 a FFFF", Resources.ResStrings.CAPTION_EXPBOARDS, MessageBoxButtons.OK, MessageBoxIcon.Error);
                return false;
            }
            // The boxes are refilled from the board so they show the values as they were actually
            // stored.
            txtWriteAddressWDT1.Value = m_board.WriteAddressWDT1;
            txtWriteAddressWDT2.Value = m_board.WriteAddressWDT2;
            txtWriteAddressWDT3.Value = m_board.WriteAddressWDT3;
            // The DO and DAC values are stored only when their tabs are present, which matches the
            // sections Fill loaded. A failure in either block aborts Store with the earlier values
            // already applied.
            if (tab.TabPages.Contains(tabDO))
            {
                try
                {
                    m_board.DO_CheckUpdates = (bool)cmbDOUpdates.SelectedItem;
                    m_board.DO_TimeoutActive = (byte)cmbDO_TimeoutActive.SelectedItem;
                    m_board.DO_I2COK = Convert.ToUInt16(txtDOI2COK.Value);
                    m_board.DO_RS485OK = Convert.ToUInt16(txtDO485OK.Value);
                    m_board.DO_NDataOK = Convert.ToByte(txtDO_NDataOK.Value);
                    m_board.DO_RS485OK = Convert.ToUInt16(txtDO485OK.Value);
                }
                catch
                {
                    MessageBox.Show("I valori di timeout di DO non sono valori validi", Resources.ResStrings.CAPTION_EXPBOARDS, MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return false;
                }
            }
            if (tab.TabPages.Contains(tabDAC))
            {
                try
                {
                    m_board.AO_CheckUpdates = (bool)cmbAOUpdates.SelectedItem;
                    m_board.AO_TimeoutActive = (byte)cmbAO_TimeoutActive.SelectedItem;
                    m_board.AO_I2COK = Convert.ToUInt16(txtAOI2COK.Value);
                    m_board.AO_RS485OK = Convert.ToUInt16(txtAO485OK.Value);
                    m_board.AO_NDataOK = Convert.ToByte(txtAO_NDataOK.Value);
                    m_board.AO_RS485OK = Convert.ToUInt16(txtAO485OK.Value);
                    m_board.AO_EnableCorrect = chkAO_EnableCorrect.Checked;
                }
                catch
                {
                    MessageBox.Show("I valori di timeout DAC non sono valori validi", Resources.ResStrings.CAPTION_EXPBOARDS, MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return false;
                }
            }
            if (tab.Contains(tabDI))
            {
                m_board.DI_FilterTime = (ushort)cmbDI_FilterTime.SelectedItem;
                m_board.DI_FilterEnabled = chkDI_FilterEnabled.Checked;
            }
            // The as-cast yields null for a board that is not an ADCBoard, so every board type
            // that keeps tabADC has to derive from ADCBoard for this line to work.
            if (tab.Contains(tabADC))
            {
                (m_board as ADCBoard).EnableCorrect = chkEnableCorrect.Checked;
            }
            if (m_board is ADCBoard)
            {
                // txtSN.Value must box a uint for this unboxing cast. The value is then converted
                // to int.
                m_board.SerialNumber = Convert.ToInt32((uint)txtSN.Value);
            }
            return true;
        }

        /// <summary>
        /// The real slot is restored before Store runs. The dialog result is set to OK only when
        /// Store succeeds, so bad input leaves the dialog open with the board partly updated.
        /// </summary>
        private void btnOK_Click(object sender, EventArgs e)
        {
            if (m_board is ML_COMBoard)
            {
                m_board.Slot  = m_tmpsaveremotecode;
            }                
            if (Store())
            {
                this.DialogResult = DialogResult.OK;               
            }
            
        }

        /// <summary>
        /// Restores the slot and assigns the cloned arrays back, which discards every change made
        /// to those buffers in the dialog, including DAC tune bytes copied into TargetBuffer and
        /// data read from the device.
        /// </summary>
        private void btnCancel_Click(object sender, EventArgs e)
        {
            if (m_board is ML_COMBoard)
            {
                m_board.Slot = m_tmpsaveremotecode;
            }
            m_board.TargetBuffer = m_backupTargetbuffer;
            m_board.ConfigSchedule = m_backupConfigSchedule;
            m_board.ComBuffer = m_backupComBuffer;
            m_board.CoreBuffer = m_backupCoreBuffer;
            m_board.ProtocolBuffer1 = m_backupProtocolBuffer1;
            m_board.ProtocolBuffer2 = m_backupProtocolBuffer2;
            m_board.InfoBuffer = m_backupInfoBuffer;
            this.DialogResult = DialogResult.Cancel;
        }

        /// <summary>
        /// Opens the channel for as long as the modal debug dialog is shown. The first argument is
        /// true for a local board, and the slot passed is RemoteSlot for a remote board or Slot for
        /// a local one.
        /// </summary>
        private void btnMessages_Click(object sender, EventArgs e)
        {
            App.Channel.Open(App.ConnectionType);
            UIDebugBoard dbg = new UIDebugBoard(!m_board.Remote, m_board.PLC.Code, (m_board.Remote) ? (byte)m_board.RemoteSlot : (byte)m_board.Slot);
            dbg.ShowDialog(this);
            App.Channel.Close();
        }
        /// <summary>
        /// After confirmation, reads each checked buffer from the board in a fixed order: device,
        /// COM, both protocol buffers, scheduler, DAC, ADC, DO, then DI. Each read writes OK or
        /// FAIL into its row from the test flag, and the chain stops at the first read that returns
        /// false. Fill then reloads the controls from the updated board.
        /// </summary>
        private void btnReadConfiguration_Click(object sender, EventArgs e)
        {
            if (MessageBox.Show(Resources.ResStrings.QUESTION_READ_BOARDCONFIGURATION, Resources.ResStrings.CAPTION_EXPBOARDS, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
            {
                // If another code is chosen, the old RemoteSlot is kept in m_tmpplccode and the
                // board is pointed at the chosen code. For example, with RemoteSlot 0x12 and "05H"
                // chosen, the reads go to slot 5, the protocol below is built for 0x12, and
                // afterwards Slot and RemoteSlot are both 0x12.
                if (cmbRWCode.SelectedIndex > 0)
                {                    
                    m_tmpplccode = (byte)m_board.RemoteSlot;
                    m_board.RemoteSlot = (byte)cmbRWCode.SelectedItem;
                    m_board.Slot = (byte)cmbRWCode.SelectedItem;
                }
                this.Cursor = Cursors.WaitCursor;

                BoardProtocol bp = null;
                bool result = false;
                bool bridge; 
                // A standalone PLC never uses the bridge, whatever the check box shows.
                if (m_plc is StandAlonePLC)
                {
                    bridge = false;
                }
                else
                {
                    bridge = this.chkBridge.Checked;
                }
                // Without a bridge no proxy step runs, so the chain starts as successful.
                result = true;
                if (bridge)
                {
                    // The channel is opened only for the proxy command and closed again before the
                    // buffer reads. The protocol is I2C for a local board and RS485 for a remote
                    // one, both addressed by m_tmpplccode.
                    App.Channel.Open(App.ConnectionType);
                    if (!m_board.Remote)
                    {
                        bp = new I2CBoardProtocol(m_tmpplccode);
                    }
                    else
                    {
                        bp = new RS485BoardProtocol(m_tmpplccode);
                    }
                    result = bp.SetCPUAsProxy();
                    App.Channel.Close();
                }
                bool test = false;
                if (result && itmConfigDevice.Checked)
                {
                    result = m_board.ReadCoreConfiguration(bridge, out test);
                    itmConfigDevice.SubItems[1].Text = test ? "OK" : "FAIL";
                }
                if (result && itmConfigCOM.Checked)
                {
                    result = m_board.ReadComBufferConfiguration(bridge, out test);
                    itmConfigCOM.SubItems[1].Text = test ? "OK" : "FAIL";
                }
                if (result && itmConfigCTIBusProtocol.Checked)
                {
                    result = m_board.ReadProtocolBuffer1Configuration(bridge, out test);
                    itmConfigCTIBusProtocol.SubItems[1].Text = test ? "OK" : "FAIL";
                }
                if (result && itmCTIBusProtocolI2c.Checked)
                {
                    result = m_board.ReadProtocolBuffer2Configuration(bridge, out test);
                    itmCTIBusProtocolI2c.SubItems[1].Text = test ? "OK" : "FAIL";
                }
                if (result && itmConfigSchedule.Checked)
                {
                    result = m_board.ReadConfigSchedulerConfiguration(bridge, out test);
                    itmConfigSchedule.SubItems[1].Text = test ? "OK" : "FAIL";
                }
                if (result && itmDAC.Checked)
                {
                    result = m_board.ReadAConfigAOBuffer(bridge, out test);
                    itmDAC.SubItems[1].Text = test ? "OK" : "FAIL";
                }
                if (result && itmADC.Checked)
                {
                    result = m_board.ReadAConfigAIBuffer(bridge, out test);
                    itmADC.SubItems[1].Text = test ? "OK" : "FAIL";
                }

                if (result && itmDO.Checked)
                {
                    result = m_board.ReadAConfigDOBuffer(bridge, out test);
                    itmDO.SubItems[1].Text = test ? "OK" : "FAIL";
                }

                if (result && itmDI.Checked)
                {
                    result = m_board.ReadAConfigDIBuffer(bridge, out test);
                    itmDI.SubItems[1].Text = test ? "OK" : "FAIL";
                }
                // The proxy is released, and the CPU reset, only when every earlier step
                // succeeded. bp is non-null whenever bridge is true.
                if (result)
                {
                    App.Channel.Open(App.ConnectionType);
                    if (bridge)
                    {
                        result = bp.ResetCPUAsProxy() && bp.ResetCPU();
                    }
                    App.Channel.Close();
                }

                this.Cursor = Cursors.Arrow;

                if (result)
                {
                    MessageBox.Show(Resources.ResStrings.MESSAGE_READSUCCESSFULLY_BOARDCONFIGURATION, Resources.ResStrings.CAPTION_EXPBOARDS, MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
                else
                {
                    MessageBox.Show(Resources.ResStrings.ERROR_CANNOTREAD_BOARDCONFIGURATION, Resources.ResStrings.CAPTION_EXPBOARDS, MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
                // Both Slot and RemoteSlot are set from m_tmpplccode, which holds the RemoteSlot
                // saved before the read.
                if (cmbRWCode.SelectedIndex > 0)
                {
                    m_board.Slot = m_board.RemoteSlot = m_tmpplccode;
                }
                Fill();
            }
        }

        /// <summary>
        /// Store runs only after the user confirms, because &amp;&amp; stops early, and nothing is
        /// sent if Store fails. The write order is device, COM, both protocol buffers, scheduler,
        /// ADC, DAC, DI, DO, then the DAC tune table. The chain stops at the first false, and no
        /// per-row status is shown.
        /// </summary>
        private void btnWriteConfiguration_Click(object sender, EventArgs e)
        {
            if (MessageBox.Show(Resources.ResStrings.QUESTION_WRITE_BOARDCONFIGURATION, Resources.ResStrings.CAPTION_EXPBOARDS, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes && Store())
            {
                // The slot is switched the same way as in the read handler. The old RemoteSlot is
                // kept in m_tmpplccode and used for the protocol and for the restore at the end.
                if (cmbRWCode.SelectedIndex > 0)
                {
                    m_tmpplccode = (byte)m_board.RemoteSlot;
                    m_board.RemoteSlot = (byte)cmbRWCode.SelectedItem;
                    m_board.Slot = (byte)cmbRWCode.SelectedItem;
                }
                this.Cursor = Cursors.WaitCursor;
                bool result = false;
                bool bridge;
                if (m_plc is StandAlonePLC)
                {
                    bridge = false;
                }
                else
                {
                    bridge = this.chkBridge.Checked;
                }
                
                BoardProtocol bp = null;
                result = true;
                if (bridge)
                {
                    App.Channel.Open(App.ConnectionType);
                    if (!m_board.Remote)
                    {
                        bp = new I2CBoardProtocol(m_tmpplccode);
                    }
                    else
                    {
                        bp = new RS485BoardProtocol(m_tmpplccode);
                    }
                    result = bp.SetCPUAsProxy();
                    App.Channel.Close();
                }
                if (result && itmConfigDevice.Checked)
                {
                    result = m_board.WriteCoreConfiguration(bridge);
                }
                if (result && itmConfigCOM.Checked)
                {
                    result = m_board.WriteComBufferConfiguration(bridge);
                }
                if (result && itmConfigCTIBusProtocol.Checked)
                {
                    result = m_board.WriteProtocolBuffer1Configuration(bridge);
                }
                if (result && itmCTIBusProtocolI2c.Checked)
                {
                    result = m_board.WriteProtocolBuffer2Configuration(bridge);
                }
                if (result && itmConfigSchedule.Checked)
                {
                    result = m_board.WriteConfigSchedulerConfiguration(bridge);
                }
                if (result && itmADC.Checked)
                {
                    result = m_board.WriteConfigAIBuffer(bridge);
                }
                if (result && itmDAC.Checked)
                {
                    result = m_board.WriteConfigAOBuffer(bridge);
                }
                if (result && itmDI.Checked)
                {
                    result = m_board.WriteConfigDIBuffer(bridge);
                }
                if (result && itmDO.Checked)
                {
                    result = m_board.WriteConfigDOBuffer(bridge);
                }
                
                if (result && itmDACTune.Checked)
                {
                    result = m_board.WriteDACTable(bridge);
                }
                // Unlike a read, a successful write ends by releasing the proxy and resetting only
                // the board at LocalRemoteSlot, not the CPU.
                if (result)
                {
                    App.Channel.Open(App.ConnectionType);
                    if (bridge)
                    {
                        result = bp.ResetCPUAsProxy() && bp.ResetBoard(m_board.LocalRemoteSlot);
                    }
                    App.Channel.Close();
                }

                this.Cursor = Cursors.Arrow;

                if (result)
                {
                    MessageBox.Show(Resources.ResStrings.MESSAGE_WRITESUCCESSFULLY_BOARDCONFIGURATION, Resources.ResStrings.CAPTION_EXPBOARDS, MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
                else
                {
                    MessageBox.Show(Resources.ResStrings.ERROR_CANNOTWRITE_BOARDCONFIGURATION, Resources.ResStrings.CAPTION_EXPBOARDS, MessageBoxButtons.OK, MessageBoxIcon.Error);
                }


                if (cmbRWCode.SelectedIndex > 0)
                {
                    m_board.Slot = m_board.RemoteSlot = m_tmpplccode;
                }
            }
        }

        /// <summary>
        /// Collects the ADC settings that belong to this board and opens the ADC tuning dialog.
        /// PLC.Settings.ADCsSettings is indexed in step with PLC.Boards.ADCs, so i counts every ADC
        /// on the PLC. For example, with owners [A, B, B] and this board B, entries 1 and 2 are
        /// passed. The cast throws unless m_board is an ADCBoard.
        /// </summary>
        private void btnTune_Click(object sender, EventArgs e)
        {
            ArrayList adcsexport = new ArrayList();
            PLC plc = m_board.PLC;
            int i = 0;
            foreach (ADC adc in m_board.PLC.Boards.ADCs)
            {
                if (adc.Board == m_board)
                {
                    adcsexport.Add(plc.Settings.ADCsSettings[i]);
                }
                i++;
            }
            UITuneADCs ut = new UITuneADCs(plc, adcsexport, (ADCBoard)m_board, chkBridge.Checked);
            ut.ShowDialog(this);
        }

        /// <summary>
        /// After the import, the serial text is refreshed with the same five-digit padding Fill
        /// uses.
        /// </summary>
        private void btnImport_Click(object sender, EventArgs e)
        {
            ImportBoard(m_board);
            txtSN.Text = m_board.SerialNumber.ToString().PadLeft(5, '0');
        }
        /// <summary>
        /// Replaces the board's ADC settings, in order, with those from a chosen .tun file, keeping
        /// each existing setting's Name. The serial number is set before the loop. If the file has
        /// fewer settings than the board has ADCs, the indexing throws part way, the catch shows
        /// the error, and the earlier replacements stay in place.
        /// </summary>
        public static void ImportBoard(Board board)
        {
            string nomescheda = board.Name;
            try
            {
                OpenFileDialog fd = new OpenFileDialog();
                fd.Title = App.Resources.GetString("CAPTION_IMPORTTUNEBOARD");
                fd.InitialDirectory = App.LastADCTunePath;
                fd.Filter = App.Resources.GetString("STRING_TUNEFILES") + "(*.tun)|*.tun";

                if (fd.ShowDialog() == DialogResult.OK)
                {
                    FileInfo fi = new FileInfo(fd.FileName);
                    // From here on, messages name the file rather than the board.
                    nomescheda = Path.GetFileNameWithoutExtension(fd.FileName);

                    App.LastADCTunePath = Path.GetDirectoryName(fd.FileName);
                    ADCSettingsContainer adcs = null;
                    adcs = ADCSettingsContainer.Load(fd.FileName);
                    // A file that fails to load is routed to the error message through the catch.
                    if (adcs == null)
                    {
                        throw new Exception();
                    }

                    int i = 0;
                    int j = 0;
                    board.SerialNumber = adcs.SerialNumber;
                    // i indexes all of the PLC's settings and j indexes only the file's settings,
                    // so the file's first setting goes to this board's first ADC.
                    foreach (ADC adc in board.PLC.Boards.ADCs)
                    {
                        if (adc.Board == board)
                        {
                            string nom = ((ADCSetting)board.PLC.Settings.ADCsSettings[i]).Name;
                            board.PLC.Settings.ADCsSettings[i] = adcs.ADCSettings[j];
                            ((ADCSetting)board.PLC.Settings.ADCsSettings[i]).Name = nom;
                            j++;
                        }
                        i++;

                    }

                    MessageBox.Show(String.Format(App.Resources.GetString("MESSAGE_TUNEIMPORTED"), nomescheda), App.Resources.GetString("CAPTION_IMPORTTUNEBOARD"), MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
            }
            catch
            {
                MessageBox.Show(String.Format(App.Resources.GetString("MESSAGE_CANNOTIMPORTTUNE"), nomescheda), App.Resources.GetString("CAPTION_IMPORTTUNEBOARD"), MessageBoxButtons.OK, MessageBoxIcon.Error);
            }

        }
        /// <summary>
        /// Saves clones of this board's ADC settings, together with the serial number, as a .tun
        /// file. The default file name looks like "Name (SN 00042)". Any exception, including an
        /// unboxing failure on txtSN.Value, ends the export without a message.
        /// </summary>
        private void btnExport_Click(object sender, EventArgs e)
        {
            try
            {
                SaveFileDialog sd = new SaveFileDialog();
                sd.Title = App.Resources.GetString("CAPTION_EXPORTTUNEBOARD");
                sd.InitialDirectory = App.LastADCTunePath;
                sd.Filter = App.Resources.GetString("STRING_TUNEFILES") + "(*.tun)|*.tun";
                sd.FileName = m_board.Name + " (SN " + ((uint)txtSN.Value).ToString().PadLeft(5, '0') + ")";
                if (sd.ShowDialog(this) == DialogResult.OK)
                {
                    FileInfo fi = new FileInfo(sd.FileName);
                    string nomescheda = Path.GetFileNameWithoutExtension(fi.Name);
                    App.LastADCTunePath = Path.GetDirectoryName(fi.FullName);

                    ADCSettingsContainer adcs = new ADCSettingsContainer();
                    adcs.SerialNumber = Convert.ToInt32((uint)txtSN.Value);

                    int i = 0;
                    // The same parallel indexing as btnTune_Click selects only this board's
                    // settings.
                    foreach (ADC adc in m_board.PLC.Boards.ADCs)
                    {
                        if (adc.Board == m_board)
                        {
                            ADCSetting tun = new ADCSetting();
                            tun = (ADCSetting)((ADCSetting)m_board.PLC.Settings.ADCsSettings[i]).Clone();
                            adcs.ADCSettings.Add(tun);
                        }
                        i++;
                    }
                    if (adcs.Save(sd.FileName))
                    {
                        MessageBox.Show(String.Format(App.Resources.GetString("MESSAGE_TUNESAVED"), nomescheda), App.Resources.GetString("CAPTION_EXPORTTUNEBOARD"), MessageBoxButtons.OK, MessageBoxIcon.Information);
                    }
                    else
                    {
                        MessageBox.Show(String.Format(App.Resources.GetString("MESSAGE_CANNOTEXPORTTUNE"), nomescheda), App.Resources.GetString("CAPTION_EXPORTTUNEBOARD"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }

                }
            }
            catch
            {
                
            }
        }

        /// <summary>
        /// Reads the firmware block and shows it. The CRC is shown as four hex digits, for example
        /// 0x1A2B becomes "1A2B". On failure the boxes are left unchanged and no message is shown.
        /// </summary>
        private void btnReadFirmware_Click(object sender, EventArgs e)
        {
            ushort crc;
            byte ver, subver, targetver;
            bool bridge;
            if (m_plc is StandAlonePLC)
            {
                bridge = false;
            }
            else
            {
                bridge = chkBridge.Checked;
            }
            if (ReadFirmwareonfiguration(bridge, out crc, out ver, out subver, out targetver))
            {
                txtCoreVer.Text = ver.ToString();
                txtCoreSubVer.Text = subver.ToString();
                txtTargetVer.Text = targetver.ToString();
                txtCRC.Text = string.Format("{0:X4}",crc);
            }
        }
        /// <summary>
        /// Packs the version fields into five bytes (ver, subver, targetver, CRC low, CRC high) and
        /// writes them to address 0x7F00. For example, CRC 0x1A2B gives tmp[3] = 0x2B and tmp[4] =
        /// 0x1A. ReadFirmwareonfiguration expects exactly this layout.
        /// </summary>
        public bool WriteFirmwareConfiguration(bool useproxy, ushort crc, byte ver, byte subver, byte targetver)
        {
            byte[] tmp = new byte[5];
            tmp[0] = ver;
            tmp[1] = subver;
            tmp[2] = targetver;
            tmp[3] = (byte)((crc) & 0xFF);
            tmp[4] = (byte)((crc & 0xFF00)>>8);
            return m_board.WriteConfiguration(tmp, tmp.Length, 0x7F00, useproxy);
        }
        /// <summary>
        /// The outputs are zeroed first so they are defined even when the read fails. Shift binds
        /// tighter than |, so 0x2B | 0x1A &lt;&lt; 8 gives 0x1A2B.
        /// </summary>
        public bool ReadFirmwareonfiguration(bool useproxy, out ushort crc, out byte ver, out byte subver, out byte targetver)
        {
            crc = 0;
            ver = 0;
            subver = 0;
            targetver = 0;
            byte[] tmp = new byte[5];
            bool result = m_board.ReadConfiguration(ref tmp, tmp.Length, 0x7F00, useproxy);
            if (result)
            {
                ver = tmp[0];
                subver = tmp[1];
                targetver = tmp[2];
                crc = (ushort)(tmp[3] | tmp[4] << 8);
            }
            return result;
        }

        /// <summary>
        /// The unboxing casts need txtCoreVer, txtCoreSubVer and txtTargetVer to box bytes and
        /// txtCRC to box an int, or they throw outside any catch. The int is cut to its low 16 bits
        /// in the default unchecked context, so 0x12345 would be written as 0x2345.
        /// </summary>
        private void btnWriteFirmwareVersion_Click(object sender, EventArgs e)
        {
            if (MessageBox.Show(Resources.ResStrings.QUESTION_WRITE_FIRMWAREVER, Resources.ResStrings.CAPTION_EXPBOARDS, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
            {
                bool bridge;
                if (m_plc is StandAlonePLC)
                {
                    bridge = false;
                }
                else
                {
                    bridge = chkBridge.Checked;
                }
                byte ver = (byte)txtCoreVer.Value;
                byte subver = (byte)txtCoreSubVer.Value;
                byte targetver = (byte)txtTargetVer.Value;
                ushort crc = (ushort)(int)txtCRC.Value;
                if (WriteFirmwareConfiguration(bridge, crc, ver, subver, targetver))
                {
                    MessageBox.Show(Resources.ResStrings.MESSAGE_WRITESUCCESSFULLY_FIRMWAREVER, Resources.ResStrings.CAPTION_EXPBOARDS, MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
                else
                {
                    MessageBox.Show(Resources.ResStrings.ERROR_CANNOTWRITE_FIRMWAREVER, Resources.ResStrings.CAPTION_EXPBOARDS, MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }
        }

        
    }
}
