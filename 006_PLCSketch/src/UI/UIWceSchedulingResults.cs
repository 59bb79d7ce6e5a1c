/*
 * Builds a read-only report of a PLC's computed scheduling. The constructor fills lswTasks with
 * one row per scheduled task, showing timing, buffer addresses and program data. It then writes a
 * text summary of cycle time, buffer and variable-area usage and bus currents. For a DDCModuloWce
 * it also decodes fixed-size I2C message records from the module's I2C buffer into lstI2CMessages.
 * The execution time and buffer lengths summed in the task loop feed the summary text, so the loop
 * must finish before the summary is written. InitializeComponent must run first because it creates
 * every control the constructor fills.
 */
using System;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace PLCSketch.UI
{
    public class UIWceSchedulingResults : Form
    {
        /// <summary>
        /// Owns imlTask and is disposed in Dispose when the form is disposed.
        /// </summary>
        private IContainer components;
        private ColumnHeader colName;
        private ColumnHeader colType;
        private RalroVio.Controls.TitleBar panBottom;
        private ListView lswTasks;
        private ColumnHeader colT;
        private ColumnHeader colCGFAddr;
        private ColumnHeader colSPAddr;
        private ColumnHeader colWBAddr;
        private ColumnHeader colBWBAddr;
        private TextBox txtResults;
        private ColumnHeader colEntryPoint;
        private ColumnHeader colTypeList;
        private ColumnHeader colProgPosition;
        private ColumnHeader ColCycle;
        /// <summary>
        /// Small image list for task rows, indexed by each task's RunMode; three images are
        /// registered in InitializeComponent.
        /// </summary>
        private ImageList imlTask;
        private ColumnHeader colProgName;
        private ColumnHeader colTPLC;
        private Panel panel1;
        private ListView lstI2CMessages;
        private ColumnHeader No;
        private ColumnHeader Op;
        private ColumnHeader Code;
        private ColumnHeader srcdst;
        private ColumnHeader Len;
        private ColumnHeader columnHeader16;
        private ColumnHeader Message;
        private ColumnHeader columnHeader10;
        private ColumnHeader Operazione;
        private ColumnHeader type;
        private ColumnHeader Reg;
        private ColumnHeader columnHeader11;
        private ColumnHeader columnHeader14;
        private ColumnHeader columnHeader2;
        private ColumnHeader StartBit;
        private ColumnHeader columnHeader12;
        private ColumnHeader columnHeader1;
		protected RalroVio.Controls.exButton btnClose;

        /// <summary>
        /// Does all the work at construction time: nothing is recomputed after the form is shown,
        /// so a changed plc needs a new form.
        /// </summary>
        public UIWceSchedulingResults(DDCWce plc)
        {
            // Distinct non-empty program names seen so far, so the row color advances only when a
            // program appears for the first time.
            StringCollection progs = new StringCollection();

            InitializeComponent();
            double totalTime = 0;
            double eTime = 0;
            // Row palette: consecutive tasks of the same program share one background color.
            Color[] vcolors = new Color[] { Color.Yellow, Color.FromArgb(245, 245, 245), Color.White, Color.LightPink };
            // Starting at vcolors.Length makes the first new program reset prgcol to 0; with four
            // colors the programs get indexes 0,1,2,3, then 4 (shown as 4%4=0), then 0 again.
            // Tasks with no program before any named one also get index 4%4=0, Yellow.
            int prgcol = vcolors.Length;
            int id = 1;
            lswTasks.ShowItemToolTips = true;
            // Per-buffer byte totals over all tasks; they size the used ranges and free bytes in
            // PROGRAMS MEMORY.
            int sbufLeng = 0;
            int cbufLeng = 0;
            int wbufLeng = 0;
            int bwbufLeng = 0;
            // Enumeration order sets the row numbering in id, starting at 1.
            foreach (Schedulated sched in plc.Scheduling)
            {
                /* Programma */
                if (sched.ProgramName != "" && !progs.Contains(sched.ProgramName))
                {
                    progs.Add(sched.ProgramName);
                    if (prgcol == vcolors.Length) prgcol = 0;
                    else prgcol++;
                }
                cbufLeng += sched.ConfigurationBufferLen;
                sbufLeng += sched.SetpointsBufferLen;
                wbufLeng += sched.WorkingBufferLen;
                bwbufLeng += sched.BackupWorkingBufferLen;
                ListViewItem item = new ListViewItem();
                // RunMode also picks the timing formula below; StateImageIndex repeats the same
                // image.
                item.ImageIndex = sched.RunMode;
                item.StateImageIndex = item.ImageIndex;
                item.BackColor = vcolors[prgcol % vcolors.Length];
                // Three-digit zero-padded number before the name, e.g. id 7 and name "PID" give
                // "007 PID".
                item.Text = id.ToString().PadLeft(3, '0') + " " + sched.Name;

                ListViewItem.ListViewSubItem tc = new ListViewItem.ListViewSubItem();
                // Drops the last five characters of ModuleType; a value shorter than five
                // characters makes Substring throw.
                string tps = sched.ModuleType.Substring(0, sched.ModuleType.Length - 5);
                // ISC as two uppercase hex digits, e.g. 10 gives "(0AH) " before the trimmed type.
                tc.Text = string.Format("({0:X2}H) {1}", sched.ISC, tps);
                item.SubItems.Add(tc);

                // RunMode 0 times the task from its cycle count and shows MultipleRun in the T
                // column; any other mode times it from its quantum and shows "-".
                if (sched.RunMode == 0)
                {
                    /* SchedulingTime */
                    eTime = plc.CalcTotalTimeByCycles(sched.TimeToRun);
                    tc = new ListViewItem.ListViewSubItem();
                    tc.Text = string.Format("{0:0} us", eTime);
                    item.SubItems.Add(tc);

                    /* T */
                    tc = new ListViewItem.ListViewSubItem();
                    tc.Text = sched.MultipleRun.ToString();
                    item.SubItems.Add(tc);
                }
                else
                {
                    /* SchedulingTime */
                    tc = new ListViewItem.ListViewSubItem();
                    eTime = plc.CalcTotalTimeByQuantum(sched.QuantumTime);
                    tc.Text = string.Format("{0:0} us", eTime);
                    item.SubItems.Add(tc);

                    /* T */
                    tc = new ListViewItem.ListViewSubItem();
                    tc.Text = "-";
                    item.SubItems.Add(tc);
                }
                // eTime is in microseconds (printed as "us"); the summary divides the total by
                // 1000 to get milliseconds.
                totalTime += eTime;

                /* PLCTime */
                tc = new ListViewItem.ListViewSubItem();
                // PLC time is the last scheduling time multiplied by (Cycles + 1) and MultipleRun,
                // e.g. 2 ms, Cycles 0, MultipleRun 3 gives "6.0 ms".
                tc.Text = string.Format("{0:0.0} ms", plc.LastPLCSchedulingTime * (sched.Cycles + 1) * sched.MultipleRun);
                item.SubItems.Add(tc);

                tc = new ListViewItem.ListViewSubItem();
                // The configuration buffer is always shown with address and length, even at length
                // 0; the three buffers below show "-" when their length is 0.
                tc.Text = string.Format("{0:X6}H ({1})", sched.ConfigurationBufferAddress, sched.ConfigurationBufferLen);
                item.SubItems.Add(tc);

                tc = new ListViewItem.ListViewSubItem();
                if (sched.SetpointsBufferLen > 0)
                {
                    tc.Text = string.Format("{0:X6}H ({1})", sched.SetpointsBufferAddress, sched.SetpointsBufferLen);
                }
                else
                {
                    tc.Text = "-";
                }
                item.SubItems.Add(tc);

                tc = new ListViewItem.ListViewSubItem();
                if (sched.WorkingBufferLen > 0)
                {
                    tc.Text = string.Format("{0:X6}H ({1})", sched.WorkingBufferAddress, sched.WorkingBufferLen);
                }
                else
                {
                    tc.Text = "-";
                }
                item.SubItems.Add(tc);

                tc = new ListViewItem.ListViewSubItem();
                if (sched.BackupWorkingBufferLen > 0)
                {
                    tc.Text = string.Format("{0:X6}H ({1})", sched.BackupWorkingBufferAddress, sched.BackupWorkingBufferLen);
                }
                else
                {
                    tc.Text = "-";
                }
                item.SubItems.Add(tc);

                /* Programma */
                tc = new ListViewItem.ListViewSubItem();
                tc.Text = sched.ProgramName;
                item.SubItems.Add(tc);

                /* EntryPoint */
                tc = new ListViewItem.ListViewSubItem();
                // X6 pads to at least six uppercase hex digits, e.g. 0x1A00 gives "001A00H".
                tc.Text = string.Format("{0:X6}H", sched.EntryPoint);
                item.SubItems.Add(tc);

                /* ProgPosition */
                tc = new ListViewItem.ListViewSubItem();
                tc.Text = string.Format("{0:X6}H", sched.ProgramPositionAddress);
                item.SubItems.Add(tc);

                /* TypeList */
                tc = new ListViewItem.ListViewSubItem();
                tc.Text = string.Format("{0:X6}H", sched.TypeListPosition);
                item.SubItems.Add(tc);

                /* Lista */
                lswTasks.Items.Add(item);
                id++;
            }
            /** Risultati **/
            txtResults.Text = "EXECUTION TIMES";
            txtResults.Text += "\r\n";
            txtResults.Text += "---------------------------------------------------------------------------------------------";
            txtResults.Text += "\r\n";
            // The PLC cycle is the 100% reference for the two percentages below.
            txtResults.Text += string.Format("PLC Cycle        :{0}    ms (100%)",
            plc.LastPLCSchedulingTime);
            txtResults.Text += "\r\n";
            // Example: totalTime 1500 us and a 2 ms cycle give "1.500 ms (75.0%)".
            txtResults.Text += string.Format("Program Execution:{0:0.000} ms ({1:0.0}%)",
            (totalTime / 1000),
            (totalTime / 1000) /
            (plc.LastPLCSchedulingTime) * 100);
            txtResults.Text += "\r\n";
            // Free time is the cycle minus program time, so the two percentages add up to 100;
            // with the example above it is 0.500 ms (25.0%).
            txtResults.Text += string.Format("Free RTOS Time   :{0:0.000} ms ({1:0.0}%)",
            (plc.LastPLCSchedulingTime) - (totalTime / 1000),
            ((plc.LastPLCSchedulingTime) - (totalTime / 1000)) /
            (plc.LastPLCSchedulingTime) * 100);
            txtResults.Text += "\r\n";
            txtResults.Text += "---------------------------------------------------------------------------------------------";
            txtResults.Text += "\r\n";
            txtResults.Text += "PROGRAMS MEMORY";
            txtResults.Text += "\r\n";
            txtResults.Text += "---------------------------------------------------------------------------------------------";
            txtResults.Text += "\r\n";
            // {0} is reused as the start of both the full range and the used range. Example:
            // address 0x1000, MaxLength 0x100, 0x20 used bytes give "001000H-0010FFH
            // 001000H-00101FH (224 free bytes)". With nothing used, the dashed template omits {2}
            // but still prints the free bytes.
            txtResults.Text += string.Format((sbufLeng > 0) ?
            "Setpoints     :{0:X6}H-{1:X6}H  {0:X6}H-{2:X6}H ({3} free bytes)" :
            "Setpoints     :{0:X6}H-{1:X6}H  --------------- ({3} free bytes)",
            plc.SetpointsBuffer.Address, plc.SetpointsBuffer.Address + plc.SetpointsBuffer.MaxLength - 1,
            plc.SetpointsBuffer.Address + sbufLeng - 1, plc.SetpointsBuffer.MaxLength - sbufLeng);
            txtResults.Text += "\r\n";
            // Same layout as the setpoints line, but the address and maximum length come straight
            // from plc fields rather than from a buffer object.
            txtResults.Text += string.Format((cbufLeng > 0) ?
            "Configuration :{0:X6}H-{1:X6}H  {0:X6}H-{2:X6}H ({3} free bytes)" :
            "Configuration :{0:X6}H-{1:X6}H  --------------- ({3} free bytes)",
            plc.ConfigurationBufferAddress, plc.ConfigurationBufferAddress + plc.ConfigurationBufferMaxLen - 1,
            plc.ConfigurationBufferAddress + cbufLeng - 1, plc.ConfigurationBufferMaxLen - cbufLeng);
            txtResults.Text += "\r\n";
            txtResults.Text += string.Format((wbufLeng > 0) ?
            "Work Buffer   :{0:X6}H-{1:X6}H  {0:X6}H-{2:X6}H ({3} free bytes)" :
            "Work Buffer   :{0:X6}H-{1:X6}H  --------------- ({3} free bytes)",
            plc.WorkBuffer.Address, plc.WorkBuffer.Address + plc.WorkBuffer.MaxLength - 1,
            plc.WorkBuffer.Address + wbufLeng - 1, plc.WorkBuffer.MaxLength - wbufLeng);
            txtResults.Text += "\r\n";
            txtResults.Text += string.Format((bwbufLeng > 0) ?
            "BK Work Buffer:{0:X6}H-{1:X6}H  {0:X6}H-{2:X6}H ({3} free bytes)" :
            "BK Work Buffer:{0:X6}H-{1:X6}H  --------------- ({3} free bytes)",
            plc.BackupWorkBuffer.Address, plc.BackupWorkBuffer.Address + plc.BackupWorkBuffer.MaxLength - 1,
            plc.BackupWorkBuffer.Address + bwbufLeng - 1, plc.BackupWorkBuffer.MaxLength - bwbufLeng);
            txtResults.Text += "\r\n";
            txtResults.Text += "---------------------------------------------------------------------------------------------";
            txtResults.Text += "\r\n";
            txtResults.Text += "VARIABLES";
            txtResults.Text += "\r\n";
            txtResults.Text += "---------------------------------------------------------------------------------------------";
            txtResults.Text += "\r\n";
            // Byte areas report UsedSpace/FreeSpace in bytes; the Bool lines use
            // UsedBitSpace/FreeBitSpace and count bools.
            txtResults.Text += string.Format("Volatile Variables        :{0:X6}H-{1:X6}H  ({2} used {3} free bytes)",
            plc.VVArea.Address, plc.VVArea.Address + plc.VVArea.MaxLength - 1, plc.VVArea.UsedSpace(), plc.VVArea.FreeSpace());
            txtResults.Text += "\r\n";
            txtResults.Text += string.Format("Volatile Bool Variables   :{0:X6}H-{1:X6}H  ({2} used {3} free bools)",
            plc.VVBitArea.Address, plc.VVBitArea.Address + plc.VVBitArea.MaxLength - 1, plc.VVBitArea.UsedBitSpace(), plc.VVBitArea.FreeBitSpace());
            txtResults.Text += "\r\n";
            txtResults.Text += string.Format("No Volatile Variables     :{0:X6}H-{1:X6}H  ({2} used {3} free bytes)",
            plc.NVVArea.Address, plc.NVVArea.Address + plc.NVVArea.MaxLength - 1, plc.NVVArea.UsedSpace(), plc.NVVArea.FreeSpace());
            txtResults.Text += "\r\n";
            txtResults.Text += string.Format("No Volatile Bool Variables:{0:X6}H-{1:X6}H  ({2} used {3} free bools)",
            plc.NVVBitArea.Address, plc.NVVBitArea.Address + plc.NVVBitArea.MaxLength - 1, plc.NVVBitArea.UsedBitSpace(), plc.NVVBitArea.FreeBitSpace());
            txtResults.Text += "\r\n";
            txtResults.Text += string.Format("Constant                  :{0:X6}H-{1:X6}H  ({2} used {3} free bytes)",
            plc.CVArea.Address, plc.CVArea.Address + plc.CVArea.MaxLength - 1, plc.CVArea.UsedSpace(), plc.CVArea.FreeSpace());
            txtResults.Text += "\r\n";
            txtResults.Text += string.Format("Constant Bool             :{0:X6}H-{1:X6}H  ({2} used {3} free bools)",
            plc.CVBitArea.Address, plc.CVBitArea.Address + plc.CVBitArea.MaxLength - 1, plc.CVBitArea.UsedBitSpace(), plc.CVBitArea.FreeBitSpace());
            txtResults.Text += "\r\n";
            txtResults.Text += string.Format("Wire Data                 :{0:X6}H-{1:X6}H  ({2} used {3} free bytes)",
            plc.VMArea.Address, plc.VMArea.Address + plc.VMArea.MaxLength - 1, plc.VMArea.UsedSpace(), plc.VMArea.FreeSpace());
            txtResults.Text += "\r\n";
            txtResults.Text += string.Format("Wire Bool Data            :{0:X6}H-{1:X6}H  ({2} used {3} free bools)",
            plc.VMBitArea.Address, plc.VMBitArea.Address + plc.VMBitArea.MaxLength - 1, plc.VMBitArea.UsedBitSpace(), plc.VMBitArea.FreeBitSpace());
            txtResults.Text += "\r\n";
            txtResults.Text += "---------------------------------------------------------------------------------------------";
            txtResults.Text += "\r\n";
            txtResults.Text += "ELECTRICAL";
            txtResults.Text += "\r\n";
            txtResults.Text += "---------------------------------------------------------------------------------------------";
            txtResults.Text += "\r\n";
            // Currents are rounded to whole milliamperes.
            txtResults.Text += string.Format("Local Bus Current       :{0:0} mA", plc.LocalBusCurrentmA());
            txtResults.Text += "\r\n";
            txtResults.Text += string.Format("Remote Bus Current      :{0:0} mA", plc.RemoteBusCurrentmA());
            txtResults.Text += "\r\n";
            txtResults.Text += "---------------------------------------------------------------------------------------------";

            /** Visualizzazione dei messaggi I2C **/
            vcolors = new Color[] { Color.LightYellow, Color.White };

            // m receives one 64-byte message record per iteration and is overwritten each time.
            byte[] m = new byte[64];
            // Scratch buffer for the four address bytes converted to a 32-bit value.
            byte[] uint32Bytes = new byte[4];
            // Only a DDCModuloWce exposes I2CBuffer and SIZE_I2CCONFIGURATION; other PLCs leave
            // the I2C list empty.
            if (plc is DDCModuloWce)
            {
                id = 1;
                prgcol = vcolors.Length;
                // Records start at offset 24 and are 64 bytes apart, stopping before
                // SIZE_I2CCONFIGURATION. Array.Copy throws if I2CBuffer is shorter than addr + 64.
                for (int addr = 24; addr < (plc as DDCModuloWce).SIZE_I2CCONFIGURATION; addr += 64)
                {
                    // Starting from 2, prgcol runs 3, 4, 5, and so on; the modulo at the BackColor
                    // line turns that into White for the first message, then LightYellow,
                    // alternating.
                    if (prgcol == vcolors.Length - 1) prgcol = 0;
                    else prgcol++;
                    // Stops after plc.I2CMessages records even if the configuration area has room
                    // for more; id - 1 is the count already listed.
                    if (id - 1 >= plc.I2CMessages) break;
                    Array.Copy((plc as DDCModuloWce).I2CBuffer, addr, m, 0, 64);

                    ListViewItem item = new ListViewItem();
                    item.Text = id.ToString();
                    item.BackColor = vcolors[prgcol % vcolors.Length];

                    ListViewItem.ListViewSubItem tc = new ListViewItem.ListViewSubItem();
                    // Bit 0 of byte 0 chooses read (1) or write (0).
                    if ((m[0] & 0x01) == 0x01) tc.Text = "Read (I2C)";
                    else tc.Text = "Write (I2C)";
                    item.SubItems.Add(tc);

                    tc = new ListViewItem.ListViewSubItem();
                    // Bits 1 to 3 of byte 0 give the transfer kind: 0 is byte and 2 is bit, with
                    // RX/TX following the read bit; unmatched values show "????".
                    if ((m[0] & 0x0E) == 0x00) tc.Text = ((m[0] & 0x01) == 0x01) ? "RX Byte" : "TX Byte";
                    else if ((m[0] & 0x0E) == 0x02) tc.Text = ((m[0] & 0x01) == 0x01) ? "RX Bit" : "TX Bit";
                    else if ((m[0] & 0x0E) == 0x22) tc.Text = "Set Reg";
                    else tc.Text = "????";
                    item.SubItems.Add(tc);

                    tc = new ListViewItem.ListViewSubItem();
                    // Byte 4 is shown as hex and is also matched against local board slots for the
                    // device column.
                    tc.Text = string.Format("{0:X2}H", m[4]);
                    item.SubItems.Add(tc);

                    tc = new ListViewItem.ListViewSubItem();
                    // When bits 1 to 4 of byte 0 are all set, bytes 5 and 6 form a register
                    // number, low byte first, e.g. 0x34, 0x12 gives "1234H"; otherwise the column
                    // shows "Default".
                    if ((m[0] & 0x01) == 0x10) tc.Text = string.Format("{0:X4}H", m[5] | (m[3] << 8));
                    else if ((m[0] & 0x1E) == 0x1E) tc.Text = string.Format("{0:X4}H", m[5] | (m[6] << 8));
                    else tc.Text = "Default";
                    item.SubItems.Add(tc);

                    tc = new ListViewItem.ListViewSubItem();
                    // Bytes 7 to 10 become a uint32 in the machine's byte order, little-endian on
                    // x86, so 00 10 00 00 shows "001000H".
                    uint32Bytes[0] = m[7];
                    uint32Bytes[1] = m[8];
                    uint32Bytes[2] = m[9];
                    uint32Bytes[3] = m[10];
                    tc.Text = string.Format("{0:X6}H", BitConverter.ToUInt32(uint32Bytes, 0));
                    item.SubItems.Add(tc);

                    tc = new ListViewItem.ListViewSubItem();
                    // The start bit in byte 13 applies only to bit transfers.
                    if ((m[0] & 0x0E) == 0x02) tc.Text = string.Format("{0}", m[13]);
                    else tc.Text = "-";
                    item.SubItems.Add(tc);

                    tc = new ListViewItem.ListViewSubItem();
                    // Bit transfers show byte 12 with byte 11 as the byte count in parentheses;
                    // other kinds show byte 11 alone.
                    if ((m[0] & 0x0E) == 0x02) tc.Text = string.Format("{0}({1} byte)", m[12], m[11]);
                    else tc.Text = string.Format("{0}", m[11]);
                    item.SubItems.Add(tc);

                    tc = new ListViewItem.ListViewSubItem();
                    tc.Text = "External Device";
                    // The first local board whose Slot equals byte 4 names the device; remote
                    // boards are skipped, and with no match the text stays "External Device".
                    foreach (Board board in plc.Boards)
                    {
                        if (!board.Remote && m[4] == board.Slot)
                        {
                            tc.Text = string.Format("{0:X2}H ", m[4]) + board.Name;
                            break;
                        }
                    }
                    item.SubItems.Add(tc);

                    tc = new ListViewItem.ListViewSubItem();
                    // The full 64-byte record as hex pairs separated by dashes, e.g. "01-00-...".
                    tc.Text = BitConverter.ToString(m);
                    item.SubItems.Add(tc);

                    id++;
                    lstI2CMessages.Items.Add(item);
                }
            }
        }

        /// <summary>
        /// Releases the components container (and so imlTask) only on explicit disposal, then lets
        /// Form release its own resources.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Creates the controls, applies sizes, positions and header texts from the form's resource
        /// file, and wires btnClose to btnOK_Click; layout is suspended during setup and resumed at
        /// the end.
        /// </summary>
        private void InitializeComponent()
        {
			this.components = new Container();
			ComponentResourceManager resources = new ComponentResourceManager(typeof(UIWceSchedulingResults));
			this.lswTasks = new ListView();
			this.colName = new ColumnHeader();
			this.colType = new ColumnHeader();
			this.colT = new ColumnHeader();
			this.colTPLC = new ColumnHeader();
			this.ColCycle = new ColumnHeader();
			this.colCGFAddr = new ColumnHeader();
			this.colSPAddr = new ColumnHeader();
			this.colWBAddr = new ColumnHeader();
			this.colBWBAddr = new ColumnHeader();
			this.colProgName = new ColumnHeader();
			this.colEntryPoint = new ColumnHeader();
			this.colProgPosition = new ColumnHeader();
			this.colTypeList = new ColumnHeader();
			this.imlTask = new ImageList(this.components);
			this.panBottom = new RalroVio.Controls.TitleBar();
			this.btnClose = new RalroVio.Controls.exButton();
			this.txtResults = new TextBox();
			this.panel1 = new Panel();
			this.lstI2CMessages = new ListView();
			this.No = new ColumnHeader();
			this.Op = new ColumnHeader();
			this.type = new ColumnHeader();
			this.Code = new ColumnHeader();
			this.Reg = new ColumnHeader();
			this.srcdst = new ColumnHeader();
			this.StartBit = new ColumnHeader();
			this.Len = new ColumnHeader();
			this.columnHeader16 = new ColumnHeader();
			this.Message = new ColumnHeader();
			this.columnHeader10 = new ColumnHeader();
			this.Operazione = new ColumnHeader();
			this.columnHeader11 = new ColumnHeader();
			this.columnHeader14 = new ColumnHeader();
			this.columnHeader2 = new ColumnHeader();
			this.columnHeader12 = new ColumnHeader();
			this.columnHeader1 = new ColumnHeader();
			this.panBottom.SuspendLayout();
			this.panel1.SuspendLayout();
			this.SuspendLayout();
			// 
			// lswTasks
			// 
			resources.ApplyResources(this.lswTasks, "lswTasks");
			this.lswTasks.BorderStyle = BorderStyle.FixedSingle;
			this.lswTasks.Columns.AddRange(new ColumnHeader[] {
            this.colName,
            this.colType,
            this.colT,
            this.colTPLC,
            this.ColCycle,
            this.colCGFAddr,
            this.colSPAddr,
            this.colWBAddr,
            this.colBWBAddr,
            this.colProgName,
            this.colEntryPoint,
            this.colProgPosition,
            this.colTypeList});
			this.lswTasks.FullRowSelect = true;
			this.lswTasks.GridLines = true;
			this.lswTasks.HeaderStyle = ColumnHeaderStyle.Nonclickable;
			this.lswTasks.MultiSelect = false;
			this.lswTasks.Name = "lswTasks";
			this.lswTasks.SmallImageList = this.imlTask;
			this.lswTasks.UseCompatibleStateImageBehavior = false;
			this.lswTasks.View = View.Details;
			// 
			// colName
			// 
			resources.ApplyResources(this.colName, "colName");
			// 
			// colType
			// 
			resources.ApplyResources(this.colType, "colType");
			// 
			// colT
			// 
			resources.ApplyResources(this.colT, "colT");
			// 
			// colTPLC
			// 
			resources.ApplyResources(this.colTPLC, "colTPLC");
			// 
			// ColCycle
			// 
			resources.ApplyResources(this.ColCycle, "ColCycle");
			// 
			// colCGFAddr
			// 
			resources.ApplyResources(this.colCGFAddr, "colCGFAddr");
			// 
			// colSPAddr
			// 
			resources.ApplyResources(this.colSPAddr, "colSPAddr");
			// 
			// colWBAddr
			// 
			resources.ApplyResources(this.colWBAddr, "colWBAddr");
			// 
			// colBWBAddr
			// 
			resources.ApplyResources(this.colBWBAddr, "colBWBAddr");
			// 
			// colProgName
			// 
			resources.ApplyResources(this.colProgName, "colProgName");
			// 
			// colEntryPoint
			// 
			resources.ApplyResources(this.colEntryPoint, "colEntryPoint");
			// 
			// colProgPosition
			// 
			resources.ApplyResources(this.colProgPosition, "colProgPosition");
			// 
			// colTypeList
			// 
			resources.ApplyResources(this.colTypeList, "colTypeList");
			// 
			// imlTask
			// 
			this.imlTask.ImageStream = ((ImageListStreamer)(resources.GetObject("imlTask.ImageStream")));
			this.imlTask.TransparentColor = Color.Purple;
			this.imlTask.Images.SetKeyName(0, "");
			this.imlTask.Images.SetKeyName(1, "");
			this.imlTask.Images.SetKeyName(2, "");
			// 
			// panBottom
			// 
			this.panBottom.Angle = 45F;
			this.panBottom.Border = true;
			this.panBottom.BorderColor = SystemColors.ControlDarkDark;
			this.panBottom.Controls.Add(this.btnClose);
			resources.ApplyResources(this.panBottom, "panBottom");
			this.panBottom.EndColor = SystemColors.ControlLightLight;
			this.panBottom.ForeColor = Color.White;
			this.panBottom.HTextAlign = HorizontalAlignment.Left;
			this.panBottom.Name = "panBottom";
			this.panBottom.StartColor = SystemColors.ActiveBorder;
			this.panBottom.Title = null;
			this.panBottom.VTextAlign = RalroVio.Controls.VerticalAlignment.Center;
			// 
			// btnClose
			// 
			resources.ApplyResources(this.btnClose, "btnClose");
			this.btnClose.BackColor = SystemColors.Control;
			this.btnClose.ButtonBorderColor = Color.FromArgb(112, 112, 112);
			this.btnClose.ButtonEndColor = Color.FromArgb(192, 192, 255);
			this.btnClose.ButtonStartColor = Color.FromArgb(0, 0, 192);
			this.btnClose.Caption = "Chiudi";
			this.btnClose.Cursor = Cursors.Hand;
			this.btnClose.DialogResult = DialogResult.Abort;
			this.btnClose.ForeColor = Color.White;
			this.btnClose.Image = null;
			this.btnClose.Name = "btnClose";
			this.btnClose.Radius = 8;
			this.btnClose.TrasparentColor = Color.Purple;
			this.btnClose.Click += new EventHandler(this.btnOK_Click);
			// 
			// txtResults
			// 
			resources.ApplyResources(this.txtResults, "txtResults");
			this.txtResults.BackColor = Color.White;
			this.txtResults.Name = "txtResults";
			this.txtResults.ReadOnly = true;
			// 
			// panel1
			// 
			resources.ApplyResources(this.panel1, "panel1");
			this.panel1.BackColor = SystemColors.Control;
			this.panel1.Controls.Add(this.lstI2CMessages);
			this.panel1.Name = "panel1";
			// 
			// lstI2CMessages
			// 
			resources.ApplyResources(this.lstI2CMessages, "lstI2CMessages");
			this.lstI2CMessages.BorderStyle = BorderStyle.FixedSingle;
			this.lstI2CMessages.Columns.AddRange(new ColumnHeader[] {
            this.No,
            this.Op,
            this.type,
            this.Code,
            this.Reg,
            this.srcdst,
            this.StartBit,
            this.Len,
            this.columnHeader16,
            this.Message});
			this.lstI2CMessages.FullRowSelect = true;
			this.lstI2CMessages.GridLines = true;
			this.lstI2CMessages.HeaderStyle = ColumnHeaderStyle.Nonclickable;
			this.lstI2CMessages.LargeImageList = this.imlTask;
			this.lstI2CMessages.MultiSelect = false;
			this.lstI2CMessages.Name = "lstI2CMessages";
			this.lstI2CMessages.SmallImageList = this.imlTask;
			this.lstI2CMessages.UseCompatibleStateImageBehavior = false;
			this.lstI2CMessages.View = View.Details;
			// 
			// No
			// 
			resources.ApplyResources(this.No, "No");
			// 
			// Op
			// 
			resources.ApplyResources(this.Op, "Op");
			// 
			// type
			// 
			resources.ApplyResources(this.type, "type");
			// 
			// Code
			// 
			resources.ApplyResources(this.Code, "Code");
			// 
			// Reg
			// 
			resources.ApplyResources(this.Reg, "Reg");
			// 
			// srcdst
			// 
			resources.ApplyResources(this.srcdst, "srcdst");
			// 
			// StartBit
			// 
			resources.ApplyResources(this.StartBit, "StartBit");
			// 
			// Len
			// 
			resources.ApplyResources(this.Len, "Len");
			// 
			// columnHeader16
			// 
			resources.ApplyResources(this.columnHeader16, "columnHeader16");
			// 
			// Message
			// 
			resources.ApplyResources(this.Message, "Message");
			// 
			// columnHeader10
			// 
			resources.ApplyResources(this.columnHeader10, "columnHeader10");
			// 
			// Operazione
			// 
			resources.ApplyResources(this.Operazione, "Operazione");
			// 
			// columnHeader11
			// 
			resources.ApplyResources(this.columnHeader11, "columnHeader11");
			// 
			// columnHeader14
			// 
			resources.ApplyResources(this.columnHeader14, "columnHeader14");
			// 
			// columnHeader2
			// 
			resources.ApplyResources(this.columnHeader2, "columnHeader2");
			// 
			// columnHeader12
			// 
			resources.ApplyResources(this.columnHeader12, "columnHeader12");
			// 
			// columnHeader1
			// 
			resources.ApplyResources(this.columnHeader1, "columnHeader1");
			// 
			// $this
			// 
			resources.ApplyResources(this, "$this");
			this.BackColor = SystemColors.Window;
			this.Controls.Add(this.panel1);
			this.Controls.Add(this.txtResults);
			this.Controls.Add(this.panBottom);
			this.Controls.Add(this.lswTasks);
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "UIWceSchedulingResults";
			this.panBottom.ResumeLayout(false);
			this.panel1.ResumeLayout(false);
			this.ResumeLayout(false);
			this.PerformLayout();

        }

        /// <summary>
        /// Setting DialogResult on a modally shown form closes it and returns OK to the caller of
        /// ShowDialog.
        /// </summary>
        private void btnOK_Click(object sender, EventArgs e)
        {
			this.DialogResult = DialogResult.OK;
        }

    }
}
