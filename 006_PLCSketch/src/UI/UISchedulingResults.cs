/*
 * Builds a read-only report of a PLC's scheduling results in one dialog. The constructor first
 * calls InitializeComponent, then reads the PLC object it is given and fills four views. It lists
 * one task row per scheduled entry and writes a text summary of execution times, memory areas,
 * variables and bus current, plus per-board configuration buffers for DDCCompact. It also decodes
 * fixed-size RS485 and I2C records from the settings' exchange buffer into two message lists.
 * Everything is filled once, inside a single try block, so any exception stops filling and leaves
 * an error marker after the partial text.
 */
using System.ComponentModel;
using System.Windows.Forms;


namespace PLCSketch.UI
{
	/// <summary>
	/// Dialog whose content is fixed at construction; nothing refreshes it later, so a changed PLC
	/// needs a new instance.
	/// </summary>
	public class UISchedulingResults : System.Windows.Forms.Form
	{
		/// <summary>
		/// Container created in InitializeComponent that owns imlTask; Dispose releases it.
		/// </summary>
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.ColumnHeader colName;
		private System.Windows.Forms.ColumnHeader colType;
		private RalroVio.Controls.TitleBar panBottom;
		/// <summary>
		/// Task list; the constructor adds sub-items in the same order as the fourteen columns
		/// registered for it in InitializeComponent, so adding, removing or reordering a column
		/// means changing both places.
		/// </summary>
		private System.Windows.Forms.ListView lswTasks;
		private System.Windows.Forms.ColumnHeader colT;
		private System.Windows.Forms.ColumnHeader colCGFAddr;
		private System.Windows.Forms.ColumnHeader colSPAddr;
		private System.Windows.Forms.ColumnHeader colWBAddr;
		private System.Windows.Forms.ColumnHeader colBWBAddr;
		protected RalroVio.Controls.exButton btnClose;
		private System.Windows.Forms.TextBox txtResults;
		private System.Windows.Forms.ColumnHeader colEntryPoint;
		private System.Windows.Forms.ColumnHeader colTypeList;
		private System.Windows.Forms.ColumnHeader colProgPosition;
		private System.Windows.Forms.ColumnHeader ColCycle;
		/// <summary>
		/// Small-image list shared by all three list views; task rows index it by RunMode, and
		/// three image slots are set up.
		/// </summary>
		private System.Windows.Forms.ImageList imlTask;
		private System.Windows.Forms.ColumnHeader colProgName;
		private System.Windows.Forms.ColumnHeader colTPLC;
		/// <summary>
		/// RS485 message list, using columnHeader1 to columnHeader8 plus columnHeader17 as its nine
		/// columns.
		/// </summary>
		private System.Windows.Forms.ListView lst485Messages;
		private System.Windows.Forms.ColumnHeader columnHeader1;
		private System.Windows.Forms.ColumnHeader columnHeader2;
		private System.Windows.Forms.ColumnHeader columnHeader3;
		private System.Windows.Forms.ColumnHeader columnHeader4;
		private System.Windows.Forms.ColumnHeader columnHeader5;
		private System.Windows.Forms.ColumnHeader columnHeader6;
		private System.Windows.Forms.ColumnHeader columnHeader7;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.ColumnHeader columnHeader8;
		/// <summary>
		/// I2C message list, using columnHeader9 to columnHeader16 as its eight columns, in the
		/// order 9, 10, 11, 12, 14, 15, 16, 13.
		/// </summary>
		private System.Windows.Forms.ListView lstI2CMessages;
		private System.Windows.Forms.ColumnHeader columnHeader9;
		private System.Windows.Forms.ColumnHeader columnHeader10;
		private System.Windows.Forms.ColumnHeader columnHeader11;
		private System.Windows.Forms.ColumnHeader columnHeader12;
		private System.Windows.Forms.ColumnHeader columnHeader13;
		private System.Windows.Forms.ColumnHeader columnHeader14;
		private System.Windows.Forms.ColumnHeader columnHeader15;
		private System.Windows.Forms.ColumnHeader columnHeader16;
		private System.Windows.Forms.ColumnHeader columnHeader17;
		private System.Windows.Forms.ColumnHeader colConfigBuffer;

		/// <summary>
		/// Fills every view from plc in a fixed order: tasks, text summary, board buffers, RS485
		/// rows, I2C rows; totals gathered in the task loop feed the summary, so the loop must run
		/// first.
		/// </summary>
		public UISchedulingResults(PLC plc)
		{
			// Program names met so far, used only to move to the next row color the first time
			// each non-empty name appears.
			System.Collections.Specialized.StringCollection  Progr = new System.Collections.Specialized.StringCollection();
			//
			// Necessario per la gestione della finestra di progettazione
			//
			InitializeComponent();
			try
			{
				double TotProgTime = 0;
				double T = 0;
				// Task rows are colored by program, so consecutive tasks of one program share a
				// color.
				System.Drawing.Color[] RowBackColors = { 
														   System.Drawing.Color.LightYellow,
														   System.Drawing.Color.FromArgb(245,245,245),
														   System.Drawing.Color.White,
														   System.Drawing.Color.LightPink
													   };
				// Starting at the array length makes the first new program reset the index to 0;
				// rows before any named program use 4 % 4 = 0, LightYellow.
				int BackCl = RowBackColors.Length;
				int Counter = 1;
				lswTasks.ShowItemToolTips = true;
	
				// Byte totals summed over all tasks, later subtracted from each buffer's maximum
				// length to print free space.
				int TotSPLen = 0;
				int TotConfig = 0;
				int TotWBLen = 0;
				int TotBWBLen = 0;
				foreach(Schedulated s in plc.Scheduling)
				{
					if(s.ProgramName != "" && !Progr.Contains(s.ProgramName))
					{
						Progr.Add(s.ProgramName);
						if(BackCl == RowBackColors.Length)
						{
							BackCl = 0;
						}
						else
						{
							BackCl ++;
						}
					}
					TotConfig += s.ConfigurationBufferLen;
					TotSPLen += s.SetpointsBufferLen;
					TotWBLen += s.WorkingBufferLen;
					TotBWBLen += s.BackupWorkingBufferLen;
					System.Windows.Forms.ListViewItem item  = new System.Windows.Forms.ListViewItem();
					// RunMode doubles as the image index, and as the state image, so it must stay
					// within the images in imlTask.
					item.ImageIndex = s.RunMode;
					item.StateImageIndex = item.ImageIndex;
					item.BackColor = RowBackColors[BackCl %RowBackColors.Length];
					// Row number padded to three digits, for example the seventh task becomes "007
					// Name".
					item.Text = Counter.ToString().PadLeft(3,'0') + " " + s.Name;
					System.Windows.Forms.ListViewItem.ListViewSubItem Module = new System.Windows.Forms.ListViewItem.ListViewSubItem();
					// Drops the last five characters of the module type; a type string shorter
					// than five characters throws, which ends filling through the outer catch.
					string ModuleType = s.ModuleType.Substring(0,s.ModuleType.Length-5);
					// ISC as two hex digits before the trimmed type, for example ISC 10 gives
					// "(0AH) type".
					Module.Text = string.Format("({0:X2}H) {1}",s.ISC, ModuleType);
					item.SubItems.Add(Module);
					// RunMode 0 times the task from its cycle count and shows MultipleRun; any
					// other mode times it from its quantum and shows "-" in that column.
					if(s.RunMode==0)
					{
						T = plc.CalcTotalTimeByCycles(s.TimeToRun);
						Module = new System.Windows.Forms.ListViewItem.ListViewSubItem();
						Module.Text = string.Format("{0:0} us",T);
						item.SubItems.Add(Module);
						Module = new System.Windows.Forms.ListViewItem.ListViewSubItem();
						Module.Text = s.MultipleRun.ToString();
						item.SubItems.Add(Module);
					}
					else
					{
						Module = new System.Windows.Forms.ListViewItem.ListViewSubItem();
						T = plc.CalcTotalTimeByQuantum(s.QuantumTime);
						Module.Text = string.Format("{0:0} us",T);
						item.SubItems.Add(Module);
						Module = new System.Windows.Forms.ListViewItem.ListViewSubItem();
						Module.Text = "-";
						item.SubItems.Add(Module);
					}
					// TotProgTime accumulates microseconds, matching the "us" columns; the summary
					// divides it by 1000 to get milliseconds.
					TotProgTime += T ;
					Module = new System.Windows.Forms.ListViewItem.ListViewSubItem();
					// Period shown in ms: PLC cycle time times (Cycles + 1) times MultipleRun, for
					// example 10 ms with Cycles 1 and MultipleRun 2 gives "40.0 ms".
					Module.Text = string.Format("{0:0.0} ms",plc.LastPLCSchedulingTime*(s.Cycles+1) * s.MultipleRun);
					item.SubItems.Add(Module);
					Module = new System.Windows.Forms.ListViewItem.ListViewSubItem();
					// Address as six hex digits with the length in decimal, for example 0x1234 and
					// 16 give "001234H (16)"; the other buffer columns show "-" when their length
					// is 0.
					Module.Text = string.Format("{0:X6}H ({1})",s.ConfigurationBufferAddress, s.ConfigurationBufferLen);
					item.SubItems.Add(Module);
					Module = new System.Windows.Forms.ListViewItem.ListViewSubItem();
					if(s.SetpointsBufferLen>0)
						Module.Text = string.Format("{0:X6}H ({1})",s.SetpointsBufferAddress, s.SetpointsBufferLen);
					else
						Module.Text = "-";
					item.SubItems.Add(Module);
					Module = new System.Windows.Forms.ListViewItem.ListViewSubItem();
					if(s.WorkingBufferLen>0)
						Module.Text = string.Format("{0:X6}H ({1})",s.WorkingBufferAddress, s.WorkingBufferLen);
					else
						Module.Text = "-";
					item.SubItems.Add(Module);
					Module = new System.Windows.Forms.ListViewItem.ListViewSubItem();
					if(s.BackupWorkingBufferLen>0)
						Module.Text = string.Format("{0:X6}H ({1})",s.BackupWorkingBufferAddress, s.BackupWorkingBufferLen);
					else
						Module.Text = "-";
					item.SubItems.Add(Module);
					Module = new System.Windows.Forms.ListViewItem.ListViewSubItem();
					Module.Text = s.ProgramName;
					item.SubItems.Add(Module);
					Module = new System.Windows.Forms.ListViewItem.ListViewSubItem();
					Module.Text = string.Format("{0:X6}H",s.EntryPoint);
					item.SubItems.Add(Module);
					Module = new System.Windows.Forms.ListViewItem.ListViewSubItem();
					Module.Text = string.Format("{0:X6}H",s.ProgramPositionAddress);
					item.SubItems.Add(Module);
					Module = new System.Windows.Forms.ListViewItem.ListViewSubItem();
					Module.Text = string.Format("{0:X6}H",s.TypeListPosition);
					item.SubItems.Add(Module);
					Module = new System.Windows.Forms.ListViewItem.ListViewSubItem();
					// The parent block's configuration bytes as dash-separated hex, or "-" when
					// there is no parent block.
					if(s.ParentBlock!=null)
						Module.Text = System.BitConverter.ToString(s.ParentBlock.GetConfigurationBuffer());
					else
						Module.Text = "-";
					item.SubItems.Add(Module);
					lswTasks.Items.Add(item);
					Counter ++;		
				}
				// The summary is built by appending to txtResults.Text section by section, so the
				// order of these statements is the order of the report.
				txtResults.Text = "EXECUTION TIMES" ;
				txtResults.Text += "\r\n" ;
				txtResults.Text += "---------------------------------------------------------------------------------------------" ;
				txtResults.Text += "\r\n";
				
				txtResults.Text += string.Format("PLC Cycle        :{0}    ms (100%)",plc.LastPLCSchedulingTime) ;
				txtResults.Text += "\r\n";
				// DDCCompact PLCs skip the execution and free-time lines; otherwise, with a 10 ms
				// cycle and 2500 us of program time, this prints 2.500 ms (25.0%) and free 7.500
				// ms (75.0%).
				if(!(plc is PLCSketch.DDCCompact))
				{
					txtResults.Text += string.Format("Program Execution:{0:0.000} ms ({1:0.0}%)",TotProgTime/1000,(TotProgTime/1000/plc.LastPLCSchedulingTime)*100) ;
					txtResults.Text += "\r\n";
					txtResults.Text += string.Format("Free RTOS Time   :{0:0.000} ms ({1:0.0}%)",plc.LastPLCSchedulingTime-TotProgTime/1000,(plc.LastPLCSchedulingTime-TotProgTime/1000)/plc.LastPLCSchedulingTime*100) ;
					txtResults.Text += "\r\n";
				}
				txtResults.Text += "---------------------------------------------------------------------------------------------" ;
				txtResults.Text += "\r\n" ;
				txtResults.Text += "PROGRAMS MEMORY" ;
				txtResults.Text += "\r\n" ;
				txtResults.Text += "---------------------------------------------------------------------------------------------" ;
				txtResults.Text += "\r\n";
				// Format slots: {0} start, {1} last byte (start + MaxLength - 1), {2} last used
				// byte (start + used - 1), {3} free, {4} maximum; for example start 0x8000,
				// MaxLength 256, 32 used gives 008000H-0080FFH 008000H-00801FH (224/256 free
				// bytes), and an empty buffer replaces the used range with dashes.
				txtResults.Text += string.Format(TotSPLen>0 ? "Setpoints     :{0:X6}H-{1:X6}H  {0:X6}H-{2:X6}H ({3}/{4} free bytes)": "Setpoints     :{0:X6}H-{1:X6}H  --------------- ({3}/{4} free bytes)",
					plc.SetpointsBuffer.Address,plc.SetpointsBuffer.Address+plc.SetpointsBuffer.MaxLength-1,plc.SetpointsBuffer.Address+TotSPLen-1,plc.SetpointsBuffer.MaxLength-TotSPLen,plc.SetpointsBuffer.MaxLength);
				txtResults.Text += "\r\n";
				// DDCCompact reports its program area at the fixed address 0xFA00 with size
				// SIZE_CONFIGURATIONBUFFER, and only when its configuration buffer exists; the
				// line break is appended either way.
				if(plc is  DDCCompact)
				{
					if((plc as DDCCompact).ConfigurationBuffer !=null)
					{
					txtResults.Text += string.Format("Programs      :{0:X6}H-{1:X6}H ({2}/{3} free bytes)",
						0xFA00,0xFA00+(plc as DDCCompact).SIZE_CONFIGURATIONBUFFER,(plc as DDCCompact).SIZE_CONFIGURATIONBUFFER-(plc as DDCCompact).ConfigurationBuffer.Length,(plc as DDCCompact).SIZE_CONFIGURATIONBUFFER);
					}
					txtResults.Text += "\r\n";
				}
				else
				{
					// Other PLCs report the configuration area from the task totals; this format
					// prints only the free byte count, not the maximum.
					txtResults.Text += string.Format(TotConfig>0 ? "Configuration :{0:X6}H-{1:X6}H  {0:X6}H-{2:X6}H ({3} free bytes)": "Configuration :{0:X6}H-{1:X6}H  --------------- ({3} free bytes)",
					plc.ConfigurationBufferAddress,plc.ConfigurationBufferAddress +  plc.ConfigurationBufferMaxLen -1,plc.ConfigurationBufferAddress + TotConfig -1,plc.ConfigurationBufferMaxLen -TotConfig);
					txtResults.Text += "\r\n";
				}
				// Same layout as the setpoints line; when nothing is used, the format drops the
				// maximum, so argument {4} is passed but not printed.
				txtResults.Text += string.Format(TotWBLen>0 ? "Work Buffer   :{0:X6}H-{1:X6}H  {0:X6}H-{2:X6}H ({3}/{4} free bytes)": "Work Buffer   :{0:X6}H-{1:X6}H  --------------- ({3} free bytes)",
					plc.WorkBuffer.Address,plc.WorkBuffer.Address+plc.WorkBuffer.MaxLength-1,plc.WorkBuffer.Address+TotWBLen-1,plc.WorkBuffer.MaxLength-TotWBLen,plc.WorkBuffer.MaxLength);
				txtResults.Text += "\r\n";
				txtResults.Text += string.Format(TotBWBLen>0 ? "BK Work Buffer:{0:X6}H-{1:X6}H  {0:X6}H-{2:X6}H ({3}/{4} free bytes)": "BK Work Buffer:{0:X6}H-{1:X6}H  --------------- ({3}/{4} free bytes)",
					plc.BackupWorkBuffer.Address,plc.BackupWorkBuffer.Address+plc.BackupWorkBuffer.MaxLength-1,plc.BackupWorkBuffer.Address+TotBWBLen-1,plc.BackupWorkBuffer.MaxLength-TotBWBLen,plc.BackupWorkBuffer.MaxLength);
				txtResults.Text += "\r\n";
				txtResults.Text += "---------------------------------------------------------------------------------------------" ;
				txtResults.Text += "\r\n";
				txtResults.Text += "VARIABLES" ;
				txtResults.Text += "\r\n";
				txtResults.Text += "---------------------------------------------------------------------------------------------" ;
				txtResults.Text += "\r\n";
				// Byte areas report UsedSpace and FreeSpace in bytes, while the Bool areas below
				// report UsedBitSpace and FreeBitSpace counted in bools.
				txtResults.Text += string.Format("Volatile Variables        :{0:X6}H-{1:X6}H  ({2} used {3} free bytes)",
					plc.VVArea.Address,
					plc.VVArea.Address+plc.VVArea.MaxLength-1,
					plc.VVArea.UsedSpace(),
					plc.VVArea.FreeSpace() ) ;
				txtResults.Text += "\r\n";
				txtResults.Text += string.Format("Volatile Bool Variables   :{0:X6}H-{1:X6}H  ({2} used {3} free bools)",
					plc.VVBitArea.Address,
					plc.VVBitArea.Address+plc.VVBitArea.MaxLength-1,
					plc.VVBitArea.UsedBitSpace(),
					plc.VVBitArea.FreeBitSpace() ) ;
				txtResults.Text += "\r\n";
				txtResults.Text += string.Format("No Volatile Variables     :{0:X6}H-{1:X6}H  ({2} used {3} free bytes)",
					plc.NVVArea.Address,
					plc.NVVArea.Address+plc.NVVArea.MaxLength-1,
					plc.NVVArea.UsedSpace(),
					plc.NVVArea.FreeSpace() ) ;
				txtResults.Text += "\r\n";
				txtResults.Text += string.Format("No Volatile Bool Variables:{0:X6}H-{1:X6}H  ({2} used {3} free bools)",
					plc.NVVBitArea.Address,
					plc.NVVBitArea.Address+plc.NVVBitArea.MaxLength-1,
					plc.NVVBitArea.UsedBitSpace(),
					plc.NVVBitArea.FreeBitSpace()) ;
				txtResults.Text += "\r\n";
				txtResults.Text += string.Format("Constant                  :{0:X6}H-{1:X6}H  ({2} used {3} free bytes)",
					plc.CVArea.Address,
					plc.CVArea.Address+plc.CVArea.MaxLength-1,
					plc.CVArea.UsedSpace(),
					plc.CVArea.FreeSpace() ) ;
				txtResults.Text += "\r\n";
				txtResults.Text += string.Format("Constant Bool             :{0:X6}H-{1:X6}H  ({2} used {3} free bools)",
					plc.CVBitArea.Address,
					plc.CVBitArea.Address+plc.CVBitArea.MaxLength-1,
					plc.CVBitArea.UsedBitSpace(),
					plc.CVBitArea.FreeBitSpace()) ;
				txtResults.Text += "\r\n";
				txtResults.Text += string.Format("Wire Data                 :{0:X6}H-{1:X6}H  ({2} used {3} free bytes)",
					plc.VMArea.Address,
					plc.VMArea.Address+plc.VMArea.MaxLength-1,
					plc.VMArea.UsedSpace(),
					plc.VMArea.FreeSpace()) ;
				txtResults.Text += "\r\n";
				txtResults.Text += string.Format("Wire Bool Data            :{0:X6}H-{1:X6}H  ({2} used {3} free bools)",
					plc.VMBitArea.Address,
					plc.VMBitArea.Address+plc.VMBitArea.MaxLength-1,
					plc.VMBitArea.UsedBitSpace(),
					plc.VMBitArea.FreeBitSpace()) ;
				txtResults.Text += "\r\n";
				txtResults.Text += "---------------------------------------------------------------------------------------------" ;
				txtResults.Text += "\r\n";
				txtResults.Text += "ELECTRICAL" ;
				txtResults.Text += "\r\n";
				txtResults.Text += "---------------------------------------------------------------------------------------------" ;
				txtResults.Text += "\r\n";
				// A StandAlonePLC prints a single current line; every other PLC prints local and
				// remote bus current separately.
				if(plc is StandAlonePLC)
				{
					txtResults.Text += string.Format("Current       :{0:0} mA",plc.LocalBusCurrentmA()) ;
				}
				else
				{
					txtResults.Text += string.Format("Local Bus Current       :{0:0} mA",plc.LocalBusCurrentmA()) ;
					txtResults.Text += "\r\n";
					txtResults.Text += string.Format("Remote Bus Current      :{0:0} mA",plc.RemoteBusCurrentmA()) ;
				}
				txtResults.Text += "\r\n";
				txtResults.Text += "---------------------------------------------------------------------------------------------" + System.Environment.NewLine;

				// For DDCCompact, dumps each board's buffers as a tree: the first board in
				// boardslist is the root, and the rest are printed as slaves below it.
				if(plc is  DDCCompact)
				{
					txtResults.Text += "-------------------------------------------------------------------------------------------------------------" + System.Environment.NewLine;
					txtResults.Text += "CONFIGURATION BUFFERS" + System.Environment.NewLine;
					txtResults.Text += "-------------------------------------------------------------------------------------------------------------" + System.Environment.NewLine;
					// The first board is cast with as, so a first board that is not a SmartBoard
					// gives null, and the next access throws into the outer catch.
					SmartBoard sb = (plc as DDCCompact).Boards.boardslist[0] as SmartBoard;
					string Type = "Master";
					// A lone board is labelled "Autonoma" instead of "Master".
					if(plc.Boards.boardslist.Count==1)
						Type = "Autonoma";
					// Argument order gives "Master: PLCName 03" for slot 3.
					txtResults.Text += string.Format("{2}: {1} {0:X2}",sb.Slot, plc.Name,Type) + System.Environment.NewLine;
					txtResults.Text += "|  ConfigDevice (" + sb.ConfigDeviceBuffer.Length.ToString() + ")" + System.BitConverter.ToString(sb.ConfigDeviceBuffer)+ System.Environment.NewLine;
					txtResults.Text += "|  ComBuffer    (" + sb.ComBuffer.Length.ToString() + ")" + System.BitConverter.ToString(sb.ComBuffer) + System.Environment.NewLine;
					// DI and DO buffers are printed only if the board has such channels; the AO
					// and AI farm buffers also need a non-null buffer.
					if(sb.DIs.Count>0)
						txtResults.Text += "|  DIBuffer     (" + sb.DIBuffer.Length.ToString() + ")" + System.BitConverter.ToString(sb.DIBuffer) + System.Environment.NewLine;
					if(sb.DOs.Count>0)
						txtResults.Text += "|  DOBuffer     (" + sb.DOBuffer.Length.ToString() + ")" + System.BitConverter.ToString(sb.DOBuffer) + System.Environment.NewLine;
					if(sb.DACs.Count>0 && sb.AOFarmBuffer != null)
						txtResults.Text += "|  AOFarmBuffer (" + sb.AOFarmBuffer.Length.ToString() + ")" + System.BitConverter.ToString(sb.AOFarmBuffer)+ System.Environment.NewLine;
					if(sb.ADCs.Count>0 && sb.AIFarmBuffer!=null)
						txtResults.Text += "|  AIFarmBuffer (" + sb.AIFarmBuffer.Length.ToString() + ")" + System.BitConverter.ToString(sb.AIFarmBuffer)+ System.Environment.NewLine;

					// Count is used only to skip the first board, which was already printed as the
					// root.
					int Count = 0;
					if(plc.Boards.boardslist.Count>1)
						txtResults.Text += "|" + System.Environment.NewLine;
					// The foreach casts every entry to SmartBoard, so any other board type throws
					// into the outer catch.
					foreach(SmartBoard sb2 in plc.Boards.boardslist)
					{
						if(Count==0)
							Count ++;
						else
						{
							txtResults.Text += string.Format("|----Slave: {1} {0:X2}",sb2.Slot, sb2.Name) + System.Environment.NewLine;
							txtResults.Text += "     |--ConfigDevice (" + sb2.ConfigDeviceBuffer.Length.ToString() + ")" + System.BitConverter.ToString(sb2.ConfigDeviceBuffer) + System.Environment.NewLine;
							txtResults.Text += "     |--ComBuffer    (" + sb2.ComBuffer.Length.ToString() + ")" + System.BitConverter.ToString(sb2.ComBuffer) + System.Environment.NewLine;
							// COM boards have no I/O buffers here; they show CallsBuffer instead,
							// and only when it is not empty.
							if(!(sb2 is SmartBoardCOM))
							{
								if(sb2.DIs.Count>0)
									txtResults.Text += "     |--DIBuffer     (" + sb2.DIBuffer.Length.ToString() + ")" + System.BitConverter.ToString(sb2.DIBuffer) + System.Environment.NewLine;
								if(sb2.DOs.Count>0)
									txtResults.Text += "     |--DOBuffer     (" + sb2.DOBuffer.Length.ToString() + ")" + System.BitConverter.ToString(sb2.DOBuffer) + System.Environment.NewLine;
								if(sb2.DACs.Count>0 && sb2.AOFarmBuffer != null)
									txtResults.Text += "     |--AOFarmBuffer (" + sb2.AOFarmBuffer.Length.ToString() + ")" + System.BitConverter.ToString(sb2.AOFarmBuffer)+ System.Environment.NewLine;
								if(sb2.ADCs.Count>0 && sb2.AIFarmBuffer!=null)
									txtResults.Text += "     |--AIFarmBuffer (" + sb2.AIFarmBuffer.Length.ToString() + ")" + System.BitConverter.ToString(sb2.AIFarmBuffer)+ System.Environment.NewLine;
							}
							else if((sb2 as SmartBoardCOM).CallsBuffer.Length>0)
							{
								txtResults.Text += "     |--CallsBuffer  (" + (sb2 as SmartBoardCOM).CallsBuffer.Length.ToString() + ")" + System.BitConverter.ToString((sb2 as SmartBoardCOM).CallsBuffer) + System.Environment.NewLine;
							}

							Count ++;
						}
					}
					txtResults.Text += "-------------------------------------------------------------------------------------------------------------" + System.Environment.NewLine;
				}


				// Message rows alternate two colors.
				System.Drawing.Color[] ExRowBackColors = { 
															 System.Drawing.Color.LightYellow,
															 System.Drawing.Color.White
														 };
				// One 14-byte record buffer is reused for every RS485 row; each Array.Copy
				// overwrites all of it.
				byte[] msg = new byte[14];
				int c = 1;
				byte[] ExchangeAdd = new byte[4];
				// Starting from 2, BackCl never equals 1 again and only increments, so the modulo
				// alone alternates colors: first row 3 % 2 = 1 White, second 4 % 2 = 0
				// LightYellow.
				BackCl = ExRowBackColors.Length;
				for (int i=0;i<plc.Settings.ExchangeData.Buffer.Length;i+=14)
				{
					if(BackCl == ExRowBackColors.Length-1)
					{
						BackCl = 0;
					}
					else
					{
						BackCl ++;
					}
					// The count check comes before the copy, so at most RS485CMessages records are
					// read; with 3 messages, the records start at offsets 336, 350 and 364.
					if((c-1)>=plc.RS485CMessages)break;
					// RS485 records start at byte 336 of the exchange buffer; a copy that runs
					// past its end throws into the outer catch.
					System.Array.Copy(plc.Settings.ExchangeData.Buffer,336 + i,msg,0,14);
					System.Windows.Forms.ListViewItem item  = new System.Windows.Forms.ListViewItem();
					item.Text= c.ToString();
					item.BackColor = ExRowBackColors[BackCl %ExRowBackColors.Length];
					System.Windows.Forms.ListViewItem.ListViewSubItem Module = new System.Windows.Forms.ListViewItem.ListViewSubItem();
					// Byte 2 selects the kind: 65H is read and 67H is write; any other value
					// leaves the type blank and adds no address columns, so later values shift
					// left one column each.
					if(msg[2]==0x65)
						Module.Text = "Read  (Modbus 65H)";
					if(msg[2]==0x67)
						Module.Text = "Write (Modbus 67H)";

					item.SubItems.Add(Module);
					Module = new System.Windows.Forms.ListViewItem.ListViewSubItem();
					// Byte 1 is shown in hex and is also matched against remote boards' RemoteSlot
					// below.
					Module.Text =  string.Format("{0:X2}H",msg[1]);
					item.SubItems.Add(Module);
					if(msg[2]==0x65)
					{
						Module = new System.Windows.Forms.ListViewItem.ListViewSubItem();
						// Bytes 3 to 5 form a 24-bit value with a zero top byte; on a
						// little-endian host, bytes 12 34 56 read as 0x563412 and print "563412H".
						ExchangeAdd[0] = msg[3];
						ExchangeAdd[1] = msg[4];
						ExchangeAdd[2] = msg[5];
						ExchangeAdd[3] = 0;			
						Module.Text = string.Format("{0:X6}H",System.BitConverter.ToUInt32( ExchangeAdd,0));
						item.SubItems.Add(Module);
						Module = new System.Windows.Forms.ListViewItem.ListViewSubItem();
						ExchangeAdd[0] = msg[7];
						ExchangeAdd[1] = msg[8];
						ExchangeAdd[2] = msg[9];
						ExchangeAdd[3] = 0;			
						Module.Text = string.Format("{0:X6}H",System.BitConverter.ToUInt32( ExchangeAdd,0));
						item.SubItems.Add(Module);
					}
					// Write records show bytes 7 to 9 first and bytes 3 to 5 second, the reverse
					// of read records.
					if(msg[2]==0x67)
					{
						Module = new System.Windows.Forms.ListViewItem.ListViewSubItem();
						ExchangeAdd[0] = msg[7];
						ExchangeAdd[1] = msg[8];
						ExchangeAdd[2] = msg[9];
						ExchangeAdd[3] = 0;			
						Module.Text = string.Format("{0:X6}H",System.BitConverter.ToUInt32( ExchangeAdd,0));
						item.SubItems.Add(Module);
						Module = new System.Windows.Forms.ListViewItem.ListViewSubItem();
						ExchangeAdd[0] = msg[3];
						ExchangeAdd[1] = msg[4];
						ExchangeAdd[2] = msg[5];
						ExchangeAdd[3] = 0;			
						Module.Text = string.Format("{0:X6}H",System.BitConverter.ToUInt32( ExchangeAdd,0));
						item.SubItems.Add(Module);
					}
					Module = new System.Windows.Forms.ListViewItem.ListViewSubItem();
					// Byte 6 in decimal and hex, for example 20 gives "20(14H)".
					Module.Text =  string.Format("{0}({0:X2}H)",msg[6]);
					item.SubItems.Add(Module);
					Module = new System.Windows.Forms.ListViewItem.ListViewSubItem();
					Module.Text =  string.Format("{0:X2}H",msg[0]);
					item.SubItems.Add(Module);
					Module = new System.Windows.Forms.ListViewItem.ListViewSubItem();
					Module.Text =  "External Device";
					// Names the first remote board whose RemoteSlot equals byte 1, otherwise keeps
					// "External Device".
					foreach(Board device in plc.Boards)
					{
						if(device.Remote && msg[1]==device.RemoteSlot)
						{
							Module.Text = device.Name;
							break;
						}
					}
					item.SubItems.Add(Module);
					Module = new System.Windows.Forms.ListViewItem.ListViewSubItem();
					// Whole 14-byte record as dash-separated hex.
					Module.Text = System.BitConverter.ToString(msg);
					item.SubItems.Add(Module);
					c++;
					lst485Messages.Items.Add(item);
				}

				// I2C records are 11 bytes, start at offset 2 and are capped by I2CMessages; the
				// first three start at offsets 2, 13 and 24.
				msg = new byte[11];
				c = 1;
				BackCl = ExRowBackColors.Length;
				for (int i=0;i<plc.Settings.ExchangeData.Buffer.Length;i+=11)
				{
					if(BackCl == ExRowBackColors.Length-1)
					{
						BackCl = 0;
					}
					else
					{
						BackCl ++;
					}
					if((c-1)>=plc.I2CMessages)break;
					System.Array.Copy(plc.Settings.ExchangeData.Buffer,2 + i,msg,0,11);
					System.Windows.Forms.ListViewItem item  = new System.Windows.Forms.ListViewItem();
					item.Text= c.ToString();
					item.BackColor = ExRowBackColors[BackCl %ExRowBackColors.Length];
					System.Windows.Forms.ListViewItem.ListViewSubItem Module = new System.Windows.Forms.ListViewItem.ListViewSubItem();
					// Bit 0 of byte 1 picks read or write, and the upper seven bits are the
					// address shown next: 0xA1 gives "Read (I2C)" and "50H".
					if((msg[1] &1)==1)
						Module.Text = "Read (I2C)";
					else
						Module.Text = "Write (I2C)";

					item.SubItems.Add(Module);
					Module = new System.Windows.Forms.ListViewItem.ListViewSubItem();
					Module.Text =  string.Format("{0:X2}H",msg[1]>>1);
					item.SubItems.Add(Module);
					Module = new System.Windows.Forms.ListViewItem.ListViewSubItem();
					ExchangeAdd[0] = msg[3];
					ExchangeAdd[1] = msg[4];
					ExchangeAdd[2] = msg[5];
					ExchangeAdd[3] = 0;			
					Module.Text = string.Format("{0:X6}H",System.BitConverter.ToUInt32( ExchangeAdd,0));
					// When bit 1 of byte 0 is set, a second 24-bit value from bytes 6 to 8 is
					// appended after a slash.
					if((msg[0] &2)==2)
					{
						ExchangeAdd[0] = msg[6];
						ExchangeAdd[1] = msg[7];
						ExchangeAdd[2] = msg[8];
						ExchangeAdd[3] = 0;			
						Module.Text += "/" + string.Format("{0:X6}H",System.BitConverter.ToUInt32( ExchangeAdd,0));
					}
					item.SubItems.Add(Module);
					Module = new System.Windows.Forms.ListViewItem.ListViewSubItem();
					Module.Text =  string.Format("{0}({0:X2}H)",msg[2]);
					item.SubItems.Add(Module);
					Module = new System.Windows.Forms.ListViewItem.ListViewSubItem();
					Module.Text =  string.Format("{0:X2}H",msg[0]);
					item.SubItems.Add(Module);
					Module = new System.Windows.Forms.ListViewItem.ListViewSubItem();
					Module.Text =  "External Device";

					// Only local boards are matched, by Slot against the seven-bit address taken
					// from byte 1.
					foreach(Board device in plc.Boards)
					{
						if(device.Remote)continue;
						if((msg[1]>>1) ==device.Slot)
						{
							Module.Text = device.Name;
							break;
						}
					}
					item.SubItems.Add(Module);
					Module = new System.Windows.Forms.ListViewItem.ListViewSubItem();
					ExchangeAdd[0] = msg[7];
					ExchangeAdd[1] = msg[8];
					ExchangeAdd[2] = msg[9];
					ExchangeAdd[3] = 0;			
					// Whole 11-byte record as dash-separated hex.
					Module.Text = System.BitConverter.ToString(msg);
					item.SubItems.Add(Module);
					c++;
					lstI2CMessages.Items.Add(item);
				}
			}
			catch
			{
				// Any exception ends all filling: rows and text added so far stay, and this marker
				// is appended after them.
				txtResults.Text += "****************Error";
			}
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Releases the designer container, and with it the image list, only on explicit
			// disposal and not from finalization.
			if( disposing )
			{
				if (components != null) 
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
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UISchedulingResults));
			this.lswTasks = new System.Windows.Forms.ListView();
			this.colName = new System.Windows.Forms.ColumnHeader();
			this.colType = new System.Windows.Forms.ColumnHeader();
			this.colT = new System.Windows.Forms.ColumnHeader();
			this.colTPLC = new System.Windows.Forms.ColumnHeader();
			this.ColCycle = new System.Windows.Forms.ColumnHeader();
			this.colCGFAddr = new System.Windows.Forms.ColumnHeader();
			this.colSPAddr = new System.Windows.Forms.ColumnHeader();
			this.colWBAddr = new System.Windows.Forms.ColumnHeader();
			this.colBWBAddr = new System.Windows.Forms.ColumnHeader();
			this.colProgName = new System.Windows.Forms.ColumnHeader();
			this.colEntryPoint = new System.Windows.Forms.ColumnHeader();
			this.colProgPosition = new System.Windows.Forms.ColumnHeader();
			this.colTypeList = new System.Windows.Forms.ColumnHeader();
			this.colConfigBuffer = new System.Windows.Forms.ColumnHeader();
			this.imlTask = new System.Windows.Forms.ImageList(this.components);
			this.panBottom = new RalroVio.Controls.TitleBar();
			this.btnClose = new RalroVio.Controls.exButton();
			this.txtResults = new System.Windows.Forms.TextBox();
			this.lst485Messages = new System.Windows.Forms.ListView();
			this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader2 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader3 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader4 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader5 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader6 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader7 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader8 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader17 = new System.Windows.Forms.ColumnHeader();
			this.panel1 = new System.Windows.Forms.Panel();
			this.lstI2CMessages = new System.Windows.Forms.ListView();
			this.columnHeader9 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader10 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader11 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader12 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader14 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader15 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader16 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader13 = new System.Windows.Forms.ColumnHeader();
			this.panBottom.SuspendLayout();
			this.panel1.SuspendLayout();
			this.SuspendLayout();
			// 
			// lswTasks
			// 
			resources.ApplyResources(this.lswTasks, "lswTasks");
			this.lswTasks.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.lswTasks.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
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
			this.colTypeList,
			this.colConfigBuffer});
			this.lswTasks.FullRowSelect = true;
			this.lswTasks.GridLines = true;
			this.lswTasks.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
			this.lswTasks.HideSelection = false;
			this.lswTasks.MultiSelect = false;
			this.lswTasks.Name = "lswTasks";
			this.lswTasks.SmallImageList = this.imlTask;
			this.lswTasks.UseCompatibleStateImageBehavior = false;
			this.lswTasks.View = System.Windows.Forms.View.Details;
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
			// colConfigBuffer
			// 
			resources.ApplyResources(this.colConfigBuffer, "colConfigBuffer");
			// 
			// imlTask
			// 
			this.imlTask.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imlTask.ImageStream")));
			this.imlTask.TransparentColor = System.Drawing.Color.Purple;
			this.imlTask.Images.SetKeyName(0, "");
			this.imlTask.Images.SetKeyName(1, "");
			this.imlTask.Images.SetKeyName(2, "");
			// 
			// panBottom
			// 
			this.panBottom.Angle = 45;
			this.panBottom.Border = true;
			this.panBottom.BorderColor = System.Drawing.SystemColors.ControlDarkDark;
			this.panBottom.Controls.Add(this.btnClose);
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
			resources.ApplyResources(this.btnClose, "btnClose");
			this.btnClose.BackColor = System.Drawing.SystemColors.Control;
			this.btnClose.ButtonBorderColor = System.Drawing.Color.FromArgb(((System.Byte)(112)), ((System.Byte)(112)), ((System.Byte)(112)));
			this.btnClose.ButtonEndColor = System.Drawing.Color.FromArgb(((System.Byte)(192)), ((System.Byte)(192)), ((System.Byte)(255)));
			this.btnClose.ButtonStartColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(0)), ((System.Byte)(192)));
			this.btnClose.Caption = "Chiudi";
			this.btnClose.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnClose.DialogResult = System.Windows.Forms.DialogResult.Abort;
			this.btnClose.ForeColor = System.Drawing.Color.White;
			this.btnClose.Image = null;
			this.btnClose.Name = "btnClose";
			this.btnClose.Radius = 8;
			this.btnClose.TrasparentColor = System.Drawing.Color.Purple;
			this.btnClose.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// txtResults
			// 
			this.txtResults.AcceptsReturn = true;
			this.txtResults.AcceptsTab = true;
			resources.ApplyResources(this.txtResults, "txtResults");
			this.txtResults.BackColor = System.Drawing.Color.White;
			this.txtResults.Name = "txtResults";
			this.txtResults.ReadOnly = true;
			// 
			// lst485Messages
			// 
			resources.ApplyResources(this.lst485Messages, "lst485Messages");
			this.lst485Messages.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.lst485Messages.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
			this.columnHeader1,
			this.columnHeader2,
			this.columnHeader3,
			this.columnHeader4,
			this.columnHeader5,
			this.columnHeader6,
			this.columnHeader7,
			this.columnHeader8,
			this.columnHeader17});
			this.lst485Messages.FullRowSelect = true;
			this.lst485Messages.GridLines = true;
			this.lst485Messages.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
			this.lst485Messages.HideSelection = false;
			this.lst485Messages.MultiSelect = false;
			this.lst485Messages.Name = "lst485Messages";
			this.lst485Messages.SmallImageList = this.imlTask;
			this.lst485Messages.UseCompatibleStateImageBehavior = false;
			this.lst485Messages.View = System.Windows.Forms.View.Details;
			// 
			// columnHeader1
			// 
			resources.ApplyResources(this.columnHeader1, "columnHeader1");
			// 
			// columnHeader2
			// 
			resources.ApplyResources(this.columnHeader2, "columnHeader2");
			// 
			// columnHeader3
			// 
			resources.ApplyResources(this.columnHeader3, "columnHeader3");
			// 
			// columnHeader4
			// 
			resources.ApplyResources(this.columnHeader4, "columnHeader4");
			// 
			// columnHeader5
			// 
			resources.ApplyResources(this.columnHeader5, "columnHeader5");
			// 
			// columnHeader6
			// 
			resources.ApplyResources(this.columnHeader6, "columnHeader6");
			// 
			// columnHeader7
			// 
			resources.ApplyResources(this.columnHeader7, "columnHeader7");
			// 
			// columnHeader8
			// 
			resources.ApplyResources(this.columnHeader8, "columnHeader8");
			// 
			// columnHeader17
			// 
			resources.ApplyResources(this.columnHeader17, "columnHeader17");
			// 
			// panel1
			// 
			resources.ApplyResources(this.panel1, "panel1");
			this.panel1.BackColor = System.Drawing.SystemColors.Control;
			this.panel1.Controls.Add(this.lstI2CMessages);
			this.panel1.Controls.Add(this.lst485Messages);
			this.panel1.Name = "panel1";
			// 
			// lstI2CMessages
			// 
			resources.ApplyResources(this.lstI2CMessages, "lstI2CMessages");
			this.lstI2CMessages.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.lstI2CMessages.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
			this.columnHeader9,
			this.columnHeader10,
			this.columnHeader11,
			this.columnHeader12,
			this.columnHeader14,
			this.columnHeader15,
			this.columnHeader16,
			this.columnHeader13});
			this.lstI2CMessages.FullRowSelect = true;
			this.lstI2CMessages.GridLines = true;
			this.lstI2CMessages.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
			this.lstI2CMessages.HideSelection = false;
			this.lstI2CMessages.MultiSelect = false;
			this.lstI2CMessages.Name = "lstI2CMessages";
			this.lstI2CMessages.SmallImageList = this.imlTask;
			this.lstI2CMessages.UseCompatibleStateImageBehavior = false;
			this.lstI2CMessages.View = System.Windows.Forms.View.Details;
			// 
			// columnHeader9
			// 
			resources.ApplyResources(this.columnHeader9, "columnHeader9");
			// 
			// columnHeader10
			// 
			resources.ApplyResources(this.columnHeader10, "columnHeader10");
			// 
			// columnHeader11
			// 
			resources.ApplyResources(this.columnHeader11, "columnHeader11");
			// 
			// columnHeader12
			// 
			resources.ApplyResources(this.columnHeader12, "columnHeader12");
			// 
			// columnHeader14
			// 
			resources.ApplyResources(this.columnHeader14, "columnHeader14");
			// 
			// columnHeader15
			// 
			resources.ApplyResources(this.columnHeader15, "columnHeader15");
			// 
			// columnHeader16
			// 
			resources.ApplyResources(this.columnHeader16, "columnHeader16");
			// 
			// columnHeader13
			// 
			resources.ApplyResources(this.columnHeader13, "columnHeader13");
			// 
			// UISchedulingResults
			// 
			resources.ApplyResources(this, "$this");
			this.BackColor = System.Drawing.SystemColors.Window;
			this.Controls.Add(this.panel1);
			this.Controls.Add(this.txtResults);
			this.Controls.Add(this.panBottom);
			this.Controls.Add(this.lswTasks);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "UISchedulingResults";
			this.panBottom.ResumeLayout(false);
			this.panel1.ResumeLayout(false);
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion
		/// <summary>
		/// Click handler wired to btnClose in InitializeComponent; it sets the form's DialogResult
		/// to OK, and under ShowDialog that also closes the form.
		/// </summary>
		private void btnOK_Click(object sender, System.EventArgs e)
		{
			this.DialogResult = DialogResult.OK;
		}


	}
}
