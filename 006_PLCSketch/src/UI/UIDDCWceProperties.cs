/*
 * Edits the runtime settings of a DDCWce controller object: scan cycle and start-up delay, NVRAM
 * auto-save, four serial ports, Modbus TCP, per-board Ethernet addresses, and options that only
 * some subclasses have. The constructor reads each value from the object into SelectBox and
 * ExTextBox controls. btnOK_Click writes them back and closes with OK, while btnCancel_Click
 * closes without that final write. Network fields show one board at a time: m_currentnetworkindex
 * records which board, and SaveIP and FillIP swap the shown values when the board selection
 * changes. The item values added in the constructor must keep the exact boxed types that
 * btnOK_Click unboxes.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using RalroVio.Controls;

namespace PLCSketch.UI
{
	/// <summary>
	/// Modal properties form bound to the one DDCWce instance passed to the constructor; it writes
	/// straight into that instance and keeps no separate copy of the old values.
	/// </summary>
	public class UIDDCWceProperties : Form
	{
		/// <summary>
		/// Index of the network board whose addresses are currently in the text boxes; SaveIP uses
		/// it so edits go back to that board rather than to a newly selected one.
		/// </summary>
		private int m_currentnetworkindex;
		/// <summary>
		/// Designer container for components; InitializeComponent never assigns it, which is why
		/// Dispose checks it for null.
		/// </summary>
		private System.ComponentModel.IContainer components;
		private RalroVio.Controls.TitleBar panBottom;
		protected RalroVio.Controls.exButton btnOK;
		protected RalroVio.Controls.exButton btnCancel;
		private TabControl tab;
		private TabPage tabScheduler;
		/// <summary>
		/// Controller being edited; the Get calls in FillIP and the Set calls in SaveIP and
		/// btnOK_Click all go through this reference.
		/// </summary>
		private DDCWce m_plc;
		private Label label20;
		private SelectBox cmbProgramStartupDelay;
		private Label label6;
		private TabPage tabSerial1;
		private SelectBox cmbSerial1Protocols;
		private Label label7;
		private SelectBox cmbSerial1StopBits;
		private Label label5;
		private SelectBox cmbSerial1Parity;
		private Label label3;
		private SelectBox cmbSerial1BaudRate;
		private Label label4;
		private SelectBox cmbSerial1COM;
		private Label label2;
		private TabPage tabSerial2;
		private TabPage tabSerial3;
		private TabPage tabSerial4;
		private Label label1;
		private Label label8;
		private Label label9;
		private Label label10;
		private Label label11;
		private SelectBox cmbSerial2Protocols;
		private SelectBox cmbSerial2StopBits;
		private SelectBox cmbSerial2Parity;
		private SelectBox cmbSerial2BaudRate;
		private SelectBox cmbSerial2COM;
		private Label label17;
		private Label label18;
		private Label label19;
		private Label label21;
		private Label label22;
		private SelectBox cmbSerial3Protocols;
		private SelectBox cmbSerial3StopBits;
		private SelectBox cmbSerial3Parity;
		private SelectBox cmbSerial3BaudRate;
		private SelectBox cmbSerial3COM;
		private Label label12;
		private Label label13;
		private Label label14;
		private Label label15;
		private Label label16;
		private SelectBox cmbSerial4Protocols;
		private SelectBox cmbSerial4StopBits;
		private SelectBox cmbSerial4Parity;
		private SelectBox cmbSerial4BaudRate;
		private SelectBox cmbSerial4COM;
		private TabPage tabModbus;
		private SelectBox cmbModbusMaxClients;
		private Label label25;
		private Label label24;
		private SelectBox cmbModbusTCPEnabled;
		private Label label23;
		internal ExTextBox txtModbusTCPPort;
		private TabPage tabDDCWce;
		private SelectBox cmbI2CSpeed;
		private Label lblI2CSpeed;
		private TabPage tabNetwork;
		private Label label27;
		private ExTextBox txtDNSS3;
		private Label label43;
		private ExTextBox txtDNSS2;
		private Label label44;
		private ExTextBox txtDNSS1;
		private Label label45;
		private ExTextBox txtDNSS0;
		private Label label46;
		private ExTextBox txtDNSP3;
		private Label label39;
		private ExTextBox txtDNSP2;
		private Label label40;
		private ExTextBox txtDNSP1;
		private Label label41;
		private ExTextBox txtDNSP0;
		private Label label42;
		private ExTextBox txtGW3;
		private Label label35;
		private ExTextBox txtGW2;
		private Label label36;
		private ExTextBox txtGW1;
		private Label label37;
		private ExTextBox txtGW0;
		private Label label38;
		private ExTextBox txtMask3;
		private Label label31;
		private ExTextBox txtMask2;
		private Label label32;
		private ExTextBox txtMask1;
		private Label label33;
		private ExTextBox txtMask0;
		private Label label34;
		private ExTextBox txtIP3;
		private Label label30;
		private ExTextBox txtIP2;
		private Label label29;
		private ExTextBox txtIP1;
		private Label label28;
		private ExTextBox txtIP0;
		private SelectBox cmbEnableNetwork;
		private Label label49;
		private SelectBox cmbEnableDHCP;
		private Label label48;
		private SelectBox cmbNetworkBoard;
		private Label label47;
		private TabPage tabPage1;
		private SelectBox cmbAutoSaveNVRAM;
		private Label label50;
        private SelectBox cmbEnableCincozeInternalIO;
        private Label lblEnableCincozeInternalIO;
        private SelectBox cmbSerialIODelay;
        private Label lblSerialIODelay;
        private SelectBox cmbPLCCycle;

		public UIDDCWceProperties(DDCWce plc)
		{
			//
			// Necessario per il supporto di Progettazione Windows Form
			//
			InitializeComponent();

			// Stored before any box is filled because FillIP and the event handlers read m_plc,
			// while the rest of the constructor uses the plc parameter.
			m_plc=plc;
			cmbAutoSaveNVRAM.Clear();
			cmbAutoSaveNVRAM.AddItem(true,PLCSketch.Resources.ResStrings.STRING_YES);
			cmbAutoSaveNVRAM.AddItem(false,PLCSketch.Resources.ResStrings.STRING_NO);
			// Selection is made by item value, so the bool read from AutoSaveNVRAM picks the YES
			// or NO entry; btnOK_Click unboxes it back with a (bool) cast.
			cmbAutoSaveNVRAM.SelectedItem=m_plc.AutoSaveNVRAM;

			cmbPLCCycle.Clear();
		    // Values are microseconds, matching the us suffix of PLCCycleus: 5000 is shown as 5
		    // ms. They are uint literals because btnOK_Click unboxes with (uint), and unboxing
		    // throws when the boxed type differs.
		    cmbPLCCycle.AddItem(5000u, "5 ms");
		    cmbPLCCycle.AddItem(10000u, "10 ms");
		    cmbPLCCycle.AddItem(20000u, "20 ms");
		    cmbPLCCycle.AddItem(50000u, "50 ms");
		    cmbPLCCycle.SelectedItem=plc.PLCCycleus;

			cmbProgramStartupDelay.Clear();
			// Same microsecond scale as the cycle: 1000000 is shown as 1 sec, and 0 means the
			// program starts with no delay.
			cmbProgramStartupDelay.AddItem(0u,"Immediato");
			cmbProgramStartupDelay.AddItem(1000000u,"1 sec");
			cmbProgramStartupDelay.AddItem(2000000u,"2 sec");
			cmbProgramStartupDelay.AddItem(5000000u,"5 sec");
			cmbProgramStartupDelay.AddItem(10000000u,"10 sec");
			cmbProgramStartupDelay.AddItem(20000000u,"20 sec");
			cmbProgramStartupDelay.AddItem(30000000u,"30 sec");
			cmbProgramStartupDelay.SelectedItem=plc.PLCRunDelayus;


            // These locals are shared by all four ports; each GetSerial call overwrites them
            // before that port's boxes are filled.
            byte b_com, b_stopbits, b_parity, b_protocol;
		    uint ui_speed;

            //Serial 0
			plc.GetSerial(0,out b_com,out ui_speed,out b_stopbits,out b_parity,out b_protocol);
			// Controller port index 0 is shown on the Serial1 tab, so indices run one below the
			// control names here and in btnOK_Click. Protocol codes are 0 disabled, 1 Modbus RTU
			// slave and 2 master, going by the resource strings.
			cmbSerial1Protocols.AddItem((byte)0,PLCSketch.Resources.ResStrings.STRING_PROTOCOL_DISABLE);
			cmbSerial1Protocols.AddItem((byte)1,PLCSketch.Resources.ResStrings.STRING_PROTOCOL_SLAVE_MODBUSRTU);
			cmbSerial1Protocols.AddItem((byte)2,PLCSketch.Resources.ResStrings.STRING_PROTOCOL_MASTER);
			cmbSerial1Protocols.SelectedItem=b_protocol;

			// COM codes are zero-based: byte 0 is shown as COM1 and 8 as COM9. The (byte) casts
			// keep each item unboxable by the (byte) casts in btnOK_Click.
			cmbSerial1COM.AddItem((byte)0,"COM1");
			cmbSerial1COM.AddItem((byte)1,"COM2");
			cmbSerial1COM.AddItem((byte)2,"COM3");
			cmbSerial1COM.AddItem((byte)3,"COM4");
			cmbSerial1COM.AddItem((byte)4,"COM5");
			cmbSerial1COM.AddItem((byte)5,"COM6");
			cmbSerial1COM.AddItem((byte)6,"COM7");
			cmbSerial1COM.AddItem((byte)7,"COM8");
			cmbSerial1COM.AddItem((byte)8,"COM9");
            cmbSerial1COM.SelectedItem = b_com;

			// Each baud rate is stored as its bits-per-second number, typed uint, so the ui_speed
			// read from the controller selects the entry with the same rate.
			cmbSerial1BaudRate.AddItem((uint)110,"110");
			cmbSerial1BaudRate.AddItem((uint)300,"300");
			cmbSerial1BaudRate.AddItem((uint)600,"600");
			cmbSerial1BaudRate.AddItem((uint)1200,"1200");
			cmbSerial1BaudRate.AddItem((uint)2400,"2400");
			cmbSerial1BaudRate.AddItem((uint)4800,"4800");
			cmbSerial1BaudRate.AddItem((uint)9600,"9600");
			cmbSerial1BaudRate.AddItem((uint)14400,"14400");
			cmbSerial1BaudRate.AddItem((uint)19200,"19200");
			cmbSerial1BaudRate.AddItem((uint)38400,"38400");
			cmbSerial1BaudRate.AddItem((uint)56000,"56000");
			cmbSerial1BaudRate.AddItem((uint)57600,"57600");
			cmbSerial1BaudRate.AddItem((uint)115200,"115200");
			cmbSerial1BaudRate.AddItem((uint)128000,"128000");
			cmbSerial1BaudRate.AddItem((uint)256000,"256000");
            cmbSerial1BaudRate.SelectedItem = ui_speed;

			// Parity codes 0 to 4 map to None, Odd, Even, Mark and Space, in that order.
			cmbSerial1Parity.AddItem((byte)0,"None");
			cmbSerial1Parity.AddItem((byte)1,"Odd");
			cmbSerial1Parity.AddItem((byte)2,"Even");
			cmbSerial1Parity.AddItem((byte)3,"Mark");
			cmbSerial1Parity.AddItem((byte)4,"Space");
			cmbSerial1Parity.SelectedItem=b_parity;

			// Stop-bit codes 0, 1 and 2 stand for 1, 1.5 and 2 stop bits.
			cmbSerial1StopBits.AddItem((byte)0,"1");
			cmbSerial1StopBits.AddItem((byte)1,"1.5");
			cmbSerial1StopBits.AddItem((byte)2,"2");
            cmbSerial1StopBits.SelectedItem = b_stopbits;

            //Serial 1
			plc.GetSerial(1,out b_com,out ui_speed,out b_stopbits,out b_parity,out b_protocol);
			// Controller port index 1 fills the Serial2 tab with the same item lists and codes as
			// the first port.
			cmbSerial2Protocols.AddItem((byte)0,PLCSketch.Resources.ResStrings.STRING_PROTOCOL_DISABLE);
			cmbSerial2Protocols.AddItem((byte)1,PLCSketch.Resources.ResStrings.STRING_PROTOCOL_SLAVE_MODBUSRTU);
			cmbSerial2Protocols.AddItem((byte)2,PLCSketch.Resources.ResStrings.STRING_PROTOCOL_MASTER);
			cmbSerial2Protocols.SelectedItem=b_protocol;

			cmbSerial2COM.AddItem((byte)0,"COM1");
			cmbSerial2COM.AddItem((byte)1,"COM2");
			cmbSerial2COM.AddItem((byte)2,"COM3");
			cmbSerial2COM.AddItem((byte)3,"COM4");
			cmbSerial2COM.AddItem((byte)4,"COM5");
			cmbSerial2COM.AddItem((byte)5,"COM6");
			cmbSerial2COM.AddItem((byte)6,"COM7");
			cmbSerial2COM.AddItem((byte)7,"COM8");
			cmbSerial2COM.AddItem((byte)8,"COM9");
            cmbSerial2COM.SelectedItem = b_com;

			cmbSerial2BaudRate.AddItem((uint)110,"110");
			cmbSerial2BaudRate.AddItem((uint)300,"300");
			cmbSerial2BaudRate.AddItem((uint)600,"600");
			cmbSerial2BaudRate.AddItem((uint)1200,"1200");
			cmbSerial2BaudRate.AddItem((uint)2400,"2400");
			cmbSerial2BaudRate.AddItem((uint)4800,"4800");
			cmbSerial2BaudRate.AddItem((uint)9600,"9600");
			cmbSerial2BaudRate.AddItem((uint)14400,"14400");
			cmbSerial2BaudRate.AddItem((uint)19200,"19200");
			cmbSerial2BaudRate.AddItem((uint)38400,"38400");
			cmbSerial2BaudRate.AddItem((uint)56000,"56000");
			cmbSerial2BaudRate.AddItem((uint)57600,"57600");
			cmbSerial2BaudRate.AddItem((uint)115200,"115200");
			cmbSerial2BaudRate.AddItem((uint)128000,"128000");
			cmbSerial2BaudRate.AddItem((uint)256000,"256000");
            cmbSerial2BaudRate.SelectedItem = ui_speed;

			cmbSerial2Parity.AddItem((byte)0,"None");
			cmbSerial2Parity.AddItem((byte)1,"Odd");
			cmbSerial2Parity.AddItem((byte)2,"Even");
			cmbSerial2Parity.AddItem((byte)3,"Mark");
			cmbSerial2Parity.AddItem((byte)4,"Space");
			cmbSerial2Parity.SelectedItem=b_parity;

			cmbSerial2StopBits.AddItem((byte)0,"1");
			cmbSerial2StopBits.AddItem((byte)1,"1.5");
			cmbSerial2StopBits.AddItem((byte)2,"2");
            cmbSerial2StopBits.SelectedItem = b_stopbits;

            //Serial 2
			plc.GetSerial(2,out b_com,out ui_speed,out b_stopbits,out b_parity,out b_protocol);
			// Controller port index 2 fills the Serial3 tab.
			cmbSerial3Protocols.AddItem((byte)0,PLCSketch.Resources.ResStrings.STRING_PROTOCOL_DISABLE);
			cmbSerial3Protocols.AddItem((byte)1,PLCSketch.Resources.ResStrings.STRING_PROTOCOL_SLAVE_MODBUSRTU);
			cmbSerial3Protocols.AddItem((byte)2,PLCSketch.Resources.ResStrings.STRING_PROTOCOL_MASTER);
			cmbSerial3Protocols.SelectedItem=b_protocol;

			cmbSerial3COM.AddItem((byte)0,"COM1");
			cmbSerial3COM.AddItem((byte)1,"COM2");
			cmbSerial3COM.AddItem((byte)2,"COM3");
			cmbSerial3COM.AddItem((byte)3,"COM4");
			cmbSerial3COM.AddItem((byte)4,"COM5");
			cmbSerial3COM.AddItem((byte)5,"COM6");
			cmbSerial3COM.AddItem((byte)6,"COM7");
			cmbSerial3COM.AddItem((byte)7,"COM8");
			cmbSerial3COM.AddItem((byte)8,"COM9");
            cmbSerial3COM.SelectedItem = b_com;

			cmbSerial3BaudRate.AddItem((uint)110,"110");
			cmbSerial3BaudRate.AddItem((uint)300,"300");
			cmbSerial3BaudRate.AddItem((uint)600,"600");
			cmbSerial3BaudRate.AddItem((uint)1200,"1200");
			cmbSerial3BaudRate.AddItem((uint)2400,"2400");
			cmbSerial3BaudRate.AddItem((uint)4800,"4800");
			cmbSerial3BaudRate.AddItem((uint)9600,"9600");
			cmbSerial3BaudRate.AddItem((uint)14400,"14400");
			cmbSerial3BaudRate.AddItem((uint)19200,"19200");
			cmbSerial3BaudRate.AddItem((uint)38400,"38400");
			cmbSerial3BaudRate.AddItem((uint)56000,"56000");
			cmbSerial3BaudRate.AddItem((uint)57600,"57600");
			cmbSerial3BaudRate.AddItem((uint)115200,"115200");
			cmbSerial3BaudRate.AddItem((uint)128000,"128000");
			cmbSerial3BaudRate.AddItem((uint)256000,"256000");
            cmbSerial3BaudRate.SelectedItem = ui_speed;

			cmbSerial3Parity.AddItem((byte)0,"None");
			cmbSerial3Parity.AddItem((byte)1,"Odd");
			cmbSerial3Parity.AddItem((byte)2,"Even");
			cmbSerial3Parity.AddItem((byte)3,"Mark");
			cmbSerial3Parity.AddItem((byte)4,"Space");
			cmbSerial3Parity.SelectedItem=b_parity;

			cmbSerial3StopBits.AddItem((byte)0,"1");
			cmbSerial3StopBits.AddItem((byte)1,"1.5");
			cmbSerial3StopBits.AddItem((byte)2,"2");
            cmbSerial3StopBits.SelectedItem = b_stopbits;

            //Serial 3
			plc.GetSerial(3,out b_com,out ui_speed,out b_stopbits,out b_parity,out b_protocol);
			// Controller port index 3 fills the Serial4 tab, the last port the form handles.
			cmbSerial4Protocols.AddItem((byte)0,PLCSketch.Resources.ResStrings.STRING_PROTOCOL_DISABLE);
			cmbSerial4Protocols.AddItem((byte)1,PLCSketch.Resources.ResStrings.STRING_PROTOCOL_SLAVE_MODBUSRTU);
			cmbSerial4Protocols.AddItem((byte)2,PLCSketch.Resources.ResStrings.STRING_PROTOCOL_MASTER);
			cmbSerial4Protocols.SelectedItem=b_protocol;

			cmbSerial4COM.AddItem((byte)0,"COM1");
			cmbSerial4COM.AddItem((byte)1,"COM2");
			cmbSerial4COM.AddItem((byte)2,"COM3");
			cmbSerial4COM.AddItem((byte)3,"COM4");
			cmbSerial4COM.AddItem((byte)4,"COM5");
			cmbSerial4COM.AddItem((byte)5,"COM6");
			cmbSerial4COM.AddItem((byte)6,"COM7");
			cmbSerial4COM.AddItem((byte)7,"COM8");
			cmbSerial4COM.AddItem((byte)8,"COM9");
            cmbSerial4COM.SelectedItem = b_com;

			cmbSerial4BaudRate.AddItem((uint)110,"110");
			cmbSerial4BaudRate.AddItem((uint)300,"300");
			cmbSerial4BaudRate.AddItem((uint)600,"600");
			cmbSerial4BaudRate.AddItem((uint)1200,"1200");
			cmbSerial4BaudRate.AddItem((uint)2400,"2400");
			cmbSerial4BaudRate.AddItem((uint)4800,"4800");
			cmbSerial4BaudRate.AddItem((uint)9600,"9600");
			cmbSerial4BaudRate.AddItem((uint)14400,"14400");
			cmbSerial4BaudRate.AddItem((uint)19200,"19200");
			cmbSerial4BaudRate.AddItem((uint)38400,"38400");
			cmbSerial4BaudRate.AddItem((uint)56000,"56000");
			cmbSerial4BaudRate.AddItem((uint)57600,"57600");
			cmbSerial4BaudRate.AddItem((uint)115200,"115200");
			cmbSerial4BaudRate.AddItem((uint)128000,"128000");
			cmbSerial4BaudRate.AddItem((uint)256000,"256000");
            cmbSerial4BaudRate.SelectedItem = ui_speed;

			cmbSerial4Parity.AddItem((byte)0,"None");
			cmbSerial4Parity.AddItem((byte)1,"Odd");
			cmbSerial4Parity.AddItem((byte)2,"Even");
			cmbSerial4Parity.AddItem((byte)3,"Mark");
			cmbSerial4Parity.AddItem((byte)4,"Space");
			cmbSerial4Parity.SelectedItem=b_parity;

			cmbSerial4StopBits.AddItem((byte)0,"1");
			cmbSerial4StopBits.AddItem((byte)1,"1.5");
			cmbSerial4StopBits.AddItem((byte)2,"2");
            cmbSerial4StopBits.SelectedItem = b_stopbits;

			//Modbus
			for(ushort i=1;i<=32;i++)
				cmbModbusMaxClients.AddItem(i,i.ToString());
			// The loop variable is a ushort, so the items 1 to 32 are boxed ushorts and match the
			// (ushort) unboxing in btnOK_Click.
			cmbModbusMaxClients.SelectedItem=plc.ModbusTCPMaxClients;

			cmbModbusTCPEnabled.AddItem(false,PLCSketch.Resources.ResStrings.STRING_NO);
			cmbModbusTCPEnabled.AddItem(true,PLCSketch.Resources.ResStrings.STRING_YES);
			cmbModbusTCPEnabled.SelectedItem=plc.ModbusTCPEnabled;

			// The filter set here overrides the None filter from the designer before the text is
			// filled from ModbusTCPTCPPort.
			txtModbusTCPPort.Filter=ExTextBox.Filters.USHORT_NUMBER;
			txtModbusTCPPort.Text=plc.ModbusTCPTCPPort.ToString();

			// All subclass-only rows start hidden, and the type tests below reveal the ones that
			// apply to this controller.
			cmbEnableCincozeInternalIO.Visible=false;
			lblEnableCincozeInternalIO.Visible=false;

			cmbI2CSpeed.Visible=false;
			lblI2CSpeed.Visible=false;

			cmbSerialIODelay.Visible=false;
			lblSerialIODelay.Visible=false;
            
            // This chain fills at most one of the Cincoze or ModuloWce rows, testing DDCCincoze
            // first; btnOK_Click tests in the same order, so it reads back only the box that was
            // filled.
            if(plc is DDCCincoze)
			{
				cmbEnableCincozeInternalIO.Visible=true;
				lblEnableCincozeInternalIO.Visible=true;

				cmbEnableCincozeInternalIO.AddItem(false,PLCSketch.Resources.ResStrings.STRING_NO);
				cmbEnableCincozeInternalIO.AddItem(true,PLCSketch.Resources.ResStrings.STRING_YES);
				cmbEnableCincozeInternalIO.SelectedItem=((DDCCincoze)plc).CincozeIOEnabled;
			}
			else if(plc is DDCModuloWce)
			{
				cmbI2CSpeed.Visible=true;
				lblI2CSpeed.Visible=true;

				cmbI2CSpeed.AddItem(false,PLCSketch.Resources.ResStrings.STRING_NO);
				cmbI2CSpeed.AddItem(true,PLCSketch.Resources.ResStrings.STRING_YES);
				cmbI2CSpeed.SelectedItem=((DDCModuloWce)plc).I2C400kHz;
			}
			else tabDDCWce.Hide();

			// Tested on its own rather than as part of the chain above, so the serial IO timeout
			// row can appear together with either of those rows.
			if(plc is DDCX)
			{
				//Serial IO Timeout
				cmbSerialIODelay.AddItem((ushort)0,"Nessuno");
				cmbSerialIODelay.AddItem((ushort)10,"10ms");
				cmbSerialIODelay.AddItem((ushort)20,"20ms");
				cmbSerialIODelay.AddItem((ushort)50,"50ms");
				cmbSerialIODelay.AddItem((ushort)100,"100ms");
				cmbSerialIODelay.AddItem((ushort)200,"200ms");
				cmbSerialIODelay.AddItem((ushort)250,"250ms");
				cmbSerialIODelay.AddItem((ushort)300,"300ms");
				cmbSerialIODelay.AddItem((ushort)400,"400ms");
				cmbSerialIODelay.AddItem((ushort)500,"500ms");
				cmbSerialIODelay.AddItem((ushort)600,"600ms");
				cmbSerialIODelay.AddItem((ushort)800,"800ms");
				cmbSerialIODelay.AddItem((ushort)1000,"1 sec");
				cmbSerialIODelay.AddItem((ushort)2000,"2 sec");
				cmbSerialIODelay.AddItem((ushort)5000,"5 sec");
				// Items are ushort milliseconds, from 0 shown as none up to 5000 shown as 5 sec,
				// which is within ushort's 65535 limit and matches the UInt16 unboxing in
				// btnOK_Click.
				cmbSerialIODelay.SelectedItem=((DDCX)plc).SerialIOTimeout;

				cmbSerialIODelay.Visible=true;
				lblSerialIODelay.Visible=true;
			}

			// Board items are boxed ints 0 and 1; later code reads only SelectedIndex from this
			// box and uses it directly as the board index.
			cmbNetworkBoard.AddItem(0,"ETH 0");
			cmbNetworkBoard.AddItem(1,"ETH 1");
			cmbNetworkBoard.SelectIndexChanged+=new RalroVio.Controls.SelectBox.SelectIndexChangedDelegate(cmbNetworkBoard_SelectIndexChanged);
			cmbNetworkBoard.SelectedItem=0;
			// Set to 0 to match the selection just made and the board FillIP loads below, so the
			// first SaveIP after a board change writes the shown fields back to board 0.
			m_currentnetworkindex=0;
			// The DHCP and network-enable boxes need their items before FillIP runs, because
			// FillIP selects them by the bool values read for the board.
			cmbEnableDHCP.AddItem(false,PLCSketch.Resources.ResStrings.STRING_NO);
			cmbEnableDHCP.AddItem(true,PLCSketch.Resources.ResStrings.STRING_YES);
			cmbEnableNetwork.AddItem(false,PLCSketch.Resources.ResStrings.STRING_NO);
			cmbEnableNetwork.AddItem(true,PLCSketch.Resources.ResStrings.STRING_YES);
			// Loads the selected board, index 0, into the address fields and flag boxes.
			FillIP(cmbNetworkBoard.SelectedIndex);
		}

        /// <summary>
        /// Order matters: the shown values are saved to the old board before m_currentnetworkindex
        /// moves, and then the new board is loaded. Swapping the first two calls would write the
        /// old board's edits onto the new board. These writes reach m_plc at once, so Cancel does
        /// not undo them.
        /// </summary>
        private void cmbNetworkBoard_SelectIndexChanged(object sender, EventArgs e)
        {
            SaveIP(m_currentnetworkindex);
            m_currentnetworkindex = cmbNetworkBoard.SelectedIndex;
            FillIP(m_currentnetworkindex);
        }
        /// <summary>
        /// Writes the shown board back into m_plc one octet per call, from the box ending in 0 at
        /// position 0 to the box ending in 3 at position 3. For example, a mask entered as 255,
        /// 255, 255, 0 becomes four SetMask calls with those bytes. Each Value is unboxed as byte,
        /// and both bool boxes must have a selection.
        /// </summary>
        private void SaveIP(int index)
        {
            m_plc.SetIP(index, 0, (byte)txtIP0.Value);
            m_plc.SetIP(index, 1, (byte)txtIP1.Value);
            m_plc.SetIP(index, 2, (byte)txtIP2.Value);
            m_plc.SetIP(index, 3, (byte)txtIP3.Value);
            m_plc.SetMask(index, 0, (byte)txtMask0.Value);
            m_plc.SetMask(index, 1, (byte)txtMask1.Value);
            m_plc.SetMask(index, 2, (byte)txtMask2.Value);
            m_plc.SetMask(index, 3, (byte)txtMask3.Value);
            m_plc.SetGateway(index, 0, (byte)txtGW0.Value);
            m_plc.SetGateway(index, 1, (byte)txtGW1.Value);
            m_plc.SetGateway(index, 2, (byte)txtGW2.Value);
            m_plc.SetGateway(index, 3, (byte)txtGW3.Value);
            m_plc.SetDNSP(index, 0, (byte)txtDNSP0.Value);
            m_plc.SetDNSP(index, 1, (byte)txtDNSP1.Value);
            m_plc.SetDNSP(index, 2, (byte)txtDNSP2.Value);
            m_plc.SetDNSP(index, 3, (byte)txtDNSP3.Value);
            m_plc.SetDNSS(index, 0, (byte)txtDNSS0.Value);
            m_plc.SetDNSS(index, 1, (byte)txtDNSS1.Value);
            m_plc.SetDNSS(index, 2, (byte)txtDNSS2.Value);
            m_plc.SetDNSS(index, 3, (byte)txtDNSS3.Value);
            m_plc.SetDHCP(index, (bool)cmbEnableDHCP.SelectedItem);
            m_plc.SetNetworkToRuntime(index, (bool)cmbEnableNetwork.SelectedItem);
        }
        /// <summary>
        /// Inverse of SaveIP: reads the two flags and the five four-octet groups for the given
        /// board and puts them into the controls, selecting the bool boxes by value.
        /// </summary>
        private void FillIP(int index)
        {
            cmbEnableDHCP.SelectedItem = m_plc.GetDHCP(index);
            cmbEnableNetwork.SelectedItem = m_plc.GetNetworkToRuntime(index);
            txtIP0.Value = m_plc.GetIP(index, 0);
            txtIP1.Value = m_plc.GetIP(index, 1);
            txtIP2.Value = m_plc.GetIP(index, 2);
            txtIP3.Value = m_plc.GetIP(index, 3);
            txtMask0.Value = m_plc.GetMask(index, 0);
            txtMask1.Value = m_plc.GetMask(index, 1);
            txtMask2.Value = m_plc.GetMask(index, 2);
            txtMask3.Value = m_plc.GetMask(index, 3);
            txtGW0.Value = m_plc.GetGateway(index, 0);
            txtGW1.Value = m_plc.GetGateway(index, 1);
            txtGW2.Value = m_plc.GetGateway(index, 2);
            txtGW3.Value = m_plc.GetGateway(index, 3);
            txtDNSP0.Value = m_plc.GetDNSP(index, 0);
            txtDNSP1.Value = m_plc.GetDNSP(index, 1);
            txtDNSP2.Value = m_plc.GetDNSP(index, 2);
            txtDNSP3.Value = m_plc.GetDNSP(index, 3);
            txtDNSS0.Value = m_plc.GetDNSS(index, 0);
            txtDNSS1.Value = m_plc.GetDNSS(index, 1);
            txtDNSS2.Value = m_plc.GetDNSS(index, 2);
            txtDNSS3.Value = m_plc.GetDNSS(index, 3);
        }

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// The null check is required because InitializeComponent never creates components.
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			// Runs whether or not disposing is true, so the Form base still releases its own
			// resources and its child controls.
			base.Dispose( disposing );
		}

		#region Codice generato da Progettazione Windows Form
		/// <summary>
		/// Metodo necessario per il supporto della finestra di progettazione. Non modificare
		/// il contenuto del metodo con l'editor di codice.
		/// </summary>
		private void InitializeComponent()
		{
		    System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PLCSketch.UI.UIDDCWceProperties));
            this.tab = new System.Windows.Forms.TabControl();
            this.tabScheduler = new System.Windows.Forms.TabPage();
            this.label20 = new System.Windows.Forms.Label();
            this.cmbProgramStartupDelay = new RalroVio.Controls.SelectBox();
            this.label6 = new System.Windows.Forms.Label();
            this.cmbPLCCycle = new RalroVio.Controls.SelectBox();
            this.tabNetwork = new System.Windows.Forms.TabPage();
            this.cmbEnableNetwork = new RalroVio.Controls.SelectBox();
            this.label49 = new System.Windows.Forms.Label();
            this.cmbEnableDHCP = new RalroVio.Controls.SelectBox();
            this.label48 = new System.Windows.Forms.Label();
            this.cmbNetworkBoard = new RalroVio.Controls.SelectBox();
            this.label47 = new System.Windows.Forms.Label();
            this.txtDNSS3 = new RalroVio.Controls.ExTextBox();
            this.label43 = new System.Windows.Forms.Label();
            this.txtDNSS2 = new RalroVio.Controls.ExTextBox();
            this.label44 = new System.Windows.Forms.Label();
            this.txtDNSS1 = new RalroVio.Controls.ExTextBox();
            this.label45 = new System.Windows.Forms.Label();
            this.txtDNSS0 = new RalroVio.Controls.ExTextBox();
            this.label46 = new System.Windows.Forms.Label();
            this.txtDNSP3 = new RalroVio.Controls.ExTextBox();
            this.label39 = new System.Windows.Forms.Label();
            this.txtDNSP2 = new RalroVio.Controls.ExTextBox();
            this.label40 = new System.Windows.Forms.Label();
            this.txtDNSP1 = new RalroVio.Controls.ExTextBox();
            this.label41 = new System.Windows.Forms.Label();
            this.txtDNSP0 = new RalroVio.Controls.ExTextBox();
            this.label42 = new System.Windows.Forms.Label();
            this.txtGW3 = new RalroVio.Controls.ExTextBox();
            this.label35 = new System.Windows.Forms.Label();
            this.txtGW2 = new RalroVio.Controls.ExTextBox();
            this.label36 = new System.Windows.Forms.Label();
            this.txtGW1 = new RalroVio.Controls.ExTextBox();
            this.label37 = new System.Windows.Forms.Label();
            this.txtGW0 = new RalroVio.Controls.ExTextBox();
            this.label38 = new System.Windows.Forms.Label();
            this.txtMask3 = new RalroVio.Controls.ExTextBox();
            this.label31 = new System.Windows.Forms.Label();
            this.txtMask2 = new RalroVio.Controls.ExTextBox();
            this.label32 = new System.Windows.Forms.Label();
            this.txtMask1 = new RalroVio.Controls.ExTextBox();
            this.label33 = new System.Windows.Forms.Label();
            this.txtMask0 = new RalroVio.Controls.ExTextBox();
            this.label34 = new System.Windows.Forms.Label();
            this.txtIP3 = new RalroVio.Controls.ExTextBox();
            this.label30 = new System.Windows.Forms.Label();
            this.txtIP2 = new RalroVio.Controls.ExTextBox();
            this.label29 = new System.Windows.Forms.Label();
            this.txtIP1 = new RalroVio.Controls.ExTextBox();
            this.label28 = new System.Windows.Forms.Label();
            this.txtIP0 = new RalroVio.Controls.ExTextBox();
            this.label27 = new System.Windows.Forms.Label();
            this.tabPage1 = new System.Windows.Forms.TabPage();
            this.cmbAutoSaveNVRAM = new RalroVio.Controls.SelectBox();
            this.label50 = new System.Windows.Forms.Label();
            this.tabDDCWce = new System.Windows.Forms.TabPage();
            this.cmbEnableCincozeInternalIO = new RalroVio.Controls.SelectBox();
            this.lblEnableCincozeInternalIO = new System.Windows.Forms.Label();
            this.cmbI2CSpeed = new RalroVio.Controls.SelectBox();
            this.lblI2CSpeed = new System.Windows.Forms.Label();
            this.tabModbus = new System.Windows.Forms.TabPage();
            this.txtModbusTCPPort = new RalroVio.Controls.ExTextBox();
            this.cmbModbusMaxClients = new RalroVio.Controls.SelectBox();
            this.label25 = new System.Windows.Forms.Label();
            this.label24 = new System.Windows.Forms.Label();
            this.cmbModbusTCPEnabled = new RalroVio.Controls.SelectBox();
            this.label23 = new System.Windows.Forms.Label();
            this.tabSerial1 = new System.Windows.Forms.TabPage();
            this.cmbSerial1Protocols = new RalroVio.Controls.SelectBox();
            this.label7 = new System.Windows.Forms.Label();
            this.cmbSerial1StopBits = new RalroVio.Controls.SelectBox();
            this.label5 = new System.Windows.Forms.Label();
            this.cmbSerial1Parity = new RalroVio.Controls.SelectBox();
            this.label3 = new System.Windows.Forms.Label();
            this.cmbSerial1BaudRate = new RalroVio.Controls.SelectBox();
            this.label4 = new System.Windows.Forms.Label();
            this.cmbSerial1COM = new RalroVio.Controls.SelectBox();
            this.label2 = new System.Windows.Forms.Label();
            this.tabSerial2 = new System.Windows.Forms.TabPage();
            this.label1 = new System.Windows.Forms.Label();
            this.label8 = new System.Windows.Forms.Label();
            this.label9 = new System.Windows.Forms.Label();
            this.label10 = new System.Windows.Forms.Label();
            this.label11 = new System.Windows.Forms.Label();
            this.cmbSerial2Protocols = new RalroVio.Controls.SelectBox();
            this.cmbSerial2StopBits = new RalroVio.Controls.SelectBox();
            this.cmbSerial2Parity = new RalroVio.Controls.SelectBox();
            this.cmbSerial2BaudRate = new RalroVio.Controls.SelectBox();
            this.cmbSerial2COM = new RalroVio.Controls.SelectBox();
            this.tabSerial3 = new System.Windows.Forms.TabPage();
            this.label17 = new System.Windows.Forms.Label();
            this.label18 = new System.Windows.Forms.Label();
            this.label19 = new System.Windows.Forms.Label();
            this.label21 = new System.Windows.Forms.Label();
            this.label22 = new System.Windows.Forms.Label();
            this.cmbSerial3Protocols = new RalroVio.Controls.SelectBox();
            this.cmbSerial3StopBits = new RalroVio.Controls.SelectBox();
            this.cmbSerial3Parity = new RalroVio.Controls.SelectBox();
            this.cmbSerial3BaudRate = new RalroVio.Controls.SelectBox();
            this.cmbSerial3COM = new RalroVio.Controls.SelectBox();
            this.tabSerial4 = new System.Windows.Forms.TabPage();
            this.label12 = new System.Windows.Forms.Label();
            this.label13 = new System.Windows.Forms.Label();
            this.label14 = new System.Windows.Forms.Label();
            this.label15 = new System.Windows.Forms.Label();
            this.label16 = new System.Windows.Forms.Label();
            this.cmbSerial4Protocols = new RalroVio.Controls.SelectBox();
            this.cmbSerial4StopBits = new RalroVio.Controls.SelectBox();
            this.cmbSerial4Parity = new RalroVio.Controls.SelectBox();
            this.cmbSerial4BaudRate = new RalroVio.Controls.SelectBox();
            this.cmbSerial4COM = new RalroVio.Controls.SelectBox();
            this.panBottom = new RalroVio.Controls.TitleBar();
            this.btnOK = new RalroVio.Controls.exButton();
            this.btnCancel = new RalroVio.Controls.exButton();
            this.cmbSerialIODelay = new RalroVio.Controls.SelectBox();
            this.lblSerialIODelay = new System.Windows.Forms.Label();
            this.tab.SuspendLayout();
            this.tabScheduler.SuspendLayout();
            this.tabNetwork.SuspendLayout();
            this.tabPage1.SuspendLayout();
            this.tabDDCWce.SuspendLayout();
            this.tabModbus.SuspendLayout();
            this.tabSerial1.SuspendLayout();
            this.tabSerial2.SuspendLayout();
            this.tabSerial3.SuspendLayout();
            this.tabSerial4.SuspendLayout();
            this.panBottom.SuspendLayout();
            this.SuspendLayout();
            // 
            // tab
            // 
            resources.ApplyResources(this.tab, "tab");
            this.tab.Controls.Add(this.tabScheduler);
            this.tab.Controls.Add(this.tabNetwork);
            this.tab.Controls.Add(this.tabPage1);
            this.tab.Controls.Add(this.tabDDCWce);
            this.tab.Controls.Add(this.tabModbus);
            this.tab.Controls.Add(this.tabSerial1);
            this.tab.Controls.Add(this.tabSerial2);
            this.tab.Controls.Add(this.tabSerial3);
            this.tab.Controls.Add(this.tabSerial4);
            this.tab.Name = "tab";
            this.tab.SelectedIndex = 0;
            // 
            // tabScheduler
            // 
            this.tabScheduler.Controls.Add(this.label20);
            this.tabScheduler.Controls.Add(this.cmbProgramStartupDelay);
            this.tabScheduler.Controls.Add(this.label6);
            this.tabScheduler.Controls.Add(this.cmbPLCCycle);
            resources.ApplyResources(this.tabScheduler, "tabScheduler");
            this.tabScheduler.Name = "tabScheduler";
            this.tabScheduler.UseVisualStyleBackColor = true;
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
            // tabNetwork
            // 
            this.tabNetwork.Controls.Add(this.cmbEnableNetwork);
            this.tabNetwork.Controls.Add(this.label49);
            this.tabNetwork.Controls.Add(this.cmbEnableDHCP);
            this.tabNetwork.Controls.Add(this.label48);
            this.tabNetwork.Controls.Add(this.cmbNetworkBoard);
            this.tabNetwork.Controls.Add(this.label47);
            this.tabNetwork.Controls.Add(this.txtDNSS3);
            this.tabNetwork.Controls.Add(this.label43);
            this.tabNetwork.Controls.Add(this.txtDNSS2);
            this.tabNetwork.Controls.Add(this.label44);
            this.tabNetwork.Controls.Add(this.txtDNSS1);
            this.tabNetwork.Controls.Add(this.label45);
            this.tabNetwork.Controls.Add(this.txtDNSS0);
            this.tabNetwork.Controls.Add(this.label46);
            this.tabNetwork.Controls.Add(this.txtDNSP3);
            this.tabNetwork.Controls.Add(this.label39);
            this.tabNetwork.Controls.Add(this.txtDNSP2);
            this.tabNetwork.Controls.Add(this.label40);
            this.tabNetwork.Controls.Add(this.txtDNSP1);
            this.tabNetwork.Controls.Add(this.label41);
            this.tabNetwork.Controls.Add(this.txtDNSP0);
            this.tabNetwork.Controls.Add(this.label42);
            this.tabNetwork.Controls.Add(this.txtGW3);
            this.tabNetwork.Controls.Add(this.label35);
            this.tabNetwork.Controls.Add(this.txtGW2);
            this.tabNetwork.Controls.Add(this.label36);
            this.tabNetwork.Controls.Add(this.txtGW1);
            this.tabNetwork.Controls.Add(this.label37);
            this.tabNetwork.Controls.Add(this.txtGW0);
            this.tabNetwork.Controls.Add(this.label38);
            this.tabNetwork.Controls.Add(this.txtMask3);
            this.tabNetwork.Controls.Add(this.label31);
            this.tabNetwork.Controls.Add(this.txtMask2);
            this.tabNetwork.Controls.Add(this.label32);
            this.tabNetwork.Controls.Add(this.txtMask1);
            this.tabNetwork.Controls.Add(this.label33);
            this.tabNetwork.Controls.Add(this.txtMask0);
            this.tabNetwork.Controls.Add(this.label34);
            this.tabNetwork.Controls.Add(this.txtIP3);
            this.tabNetwork.Controls.Add(this.label30);
            this.tabNetwork.Controls.Add(this.txtIP2);
            this.tabNetwork.Controls.Add(this.label29);
            this.tabNetwork.Controls.Add(this.txtIP1);
            this.tabNetwork.Controls.Add(this.label28);
            this.tabNetwork.Controls.Add(this.txtIP0);
            this.tabNetwork.Controls.Add(this.label27);
            resources.ApplyResources(this.tabNetwork, "tabNetwork");
            this.tabNetwork.Name = "tabNetwork";
            this.tabNetwork.UseVisualStyleBackColor = true;
            // 
            // cmbEnableNetwork
            // 
            this.cmbEnableNetwork.BackBorderColor = System.Drawing.Color.Black;
            this.cmbEnableNetwork.BackColor = System.Drawing.SystemColors.Window;
            this.cmbEnableNetwork.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbEnableNetwork.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbEnableNetwork.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbEnableNetwork.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbEnableNetwork.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbEnableNetwork.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbEnableNetwork.DrawBorder = true;
            this.cmbEnableNetwork.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbEnableNetwork, "cmbEnableNetwork");
            this.cmbEnableNetwork.MaxItems = 8;
            this.cmbEnableNetwork.Name = "cmbEnableNetwork";
            this.cmbEnableNetwork.Radius = 0;
            this.cmbEnableNetwork.SelectedIndex = -1;
            this.cmbEnableNetwork.SelectedItem = null;
            // 
            // label49
            // 
            resources.ApplyResources(this.label49, "label49");
            this.label49.Name = "label49";
            // 
            // cmbEnableDHCP
            // 
            this.cmbEnableDHCP.BackBorderColor = System.Drawing.Color.Black;
            this.cmbEnableDHCP.BackColor = System.Drawing.SystemColors.Window;
            this.cmbEnableDHCP.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbEnableDHCP.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbEnableDHCP.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbEnableDHCP.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbEnableDHCP.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbEnableDHCP.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbEnableDHCP.DrawBorder = true;
            this.cmbEnableDHCP.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbEnableDHCP, "cmbEnableDHCP");
            this.cmbEnableDHCP.MaxItems = 8;
            this.cmbEnableDHCP.Name = "cmbEnableDHCP";
            this.cmbEnableDHCP.Radius = 0;
            this.cmbEnableDHCP.SelectedIndex = -1;
            this.cmbEnableDHCP.SelectedItem = null;
            // 
            // label48
            // 
            resources.ApplyResources(this.label48, "label48");
            this.label48.Name = "label48";
            // 
            // cmbNetworkBoard
            // 
            this.cmbNetworkBoard.BackBorderColor = System.Drawing.Color.Black;
            this.cmbNetworkBoard.BackColor = System.Drawing.SystemColors.Window;
            this.cmbNetworkBoard.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbNetworkBoard.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbNetworkBoard.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbNetworkBoard.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbNetworkBoard.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbNetworkBoard.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbNetworkBoard.DrawBorder = true;
            this.cmbNetworkBoard.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbNetworkBoard, "cmbNetworkBoard");
            this.cmbNetworkBoard.MaxItems = 8;
            this.cmbNetworkBoard.Name = "cmbNetworkBoard";
            this.cmbNetworkBoard.Radius = 0;
            this.cmbNetworkBoard.SelectedIndex = -1;
            this.cmbNetworkBoard.SelectedItem = null;
            // 
            // label47
            // 
            resources.ApplyResources(this.label47, "label47");
            this.label47.Name = "label47";
            // 
            // txtDNSS3
            // 
            this.txtDNSS3.BorderColor = System.Drawing.Color.Empty;
            this.txtDNSS3.Filter = RalroVio.Controls.ExTextBox.Filters.BYTE_NUMBER;
            resources.ApplyResources(this.txtDNSS3, "txtDNSS3");
            this.txtDNSS3.Name = "txtDNSS3";
            this.txtDNSS3.Value = ((byte)(0));
            // 
            // label43
            // 
            resources.ApplyResources(this.label43, "label43");
            this.label43.Name = "label43";
            // 
            // txtDNSS2
            // 
            this.txtDNSS2.BorderColor = System.Drawing.Color.Empty;
            this.txtDNSS2.Filter = RalroVio.Controls.ExTextBox.Filters.BYTE_NUMBER;
            resources.ApplyResources(this.txtDNSS2, "txtDNSS2");
            this.txtDNSS2.Name = "txtDNSS2";
            this.txtDNSS2.Value = ((byte)(0));
            // 
            // label44
            // 
            resources.ApplyResources(this.label44, "label44");
            this.label44.Name = "label44";
            // 
            // txtDNSS1
            // 
            this.txtDNSS1.BorderColor = System.Drawing.Color.Empty;
            this.txtDNSS1.Filter = RalroVio.Controls.ExTextBox.Filters.BYTE_NUMBER;
            resources.ApplyResources(this.txtDNSS1, "txtDNSS1");
            this.txtDNSS1.Name = "txtDNSS1";
            this.txtDNSS1.Value = ((byte)(0));
            // 
            // label45
            // 
            resources.ApplyResources(this.label45, "label45");
            this.label45.Name = "label45";
            // 
            // txtDNSS0
            // 
            this.txtDNSS0.BorderColor = System.Drawing.Color.Empty;
            this.txtDNSS0.Filter = RalroVio.Controls.ExTextBox.Filters.BYTE_NUMBER;
            resources.ApplyResources(this.txtDNSS0, "txtDNSS0");
            this.txtDNSS0.Name = "txtDNSS0";
            this.txtDNSS0.Value = ((byte)(0));
            // 
            // label46
            // 
            resources.ApplyResources(this.label46, "label46");
            this.label46.Name = "label46";
            // 
            // txtDNSP3
            // 
            this.txtDNSP3.BorderColor = System.Drawing.Color.Empty;
            this.txtDNSP3.Filter = RalroVio.Controls.ExTextBox.Filters.BYTE_NUMBER;
            resources.ApplyResources(this.txtDNSP3, "txtDNSP3");
            this.txtDNSP3.Name = "txtDNSP3";
            this.txtDNSP3.Value = ((byte)(0));
            // 
            // label39
            // 
            resources.ApplyResources(this.label39, "label39");
            this.label39.Name = "label39";
            // 
            // txtDNSP2
            // 
            this.txtDNSP2.BorderColor = System.Drawing.Color.Empty;
            this.txtDNSP2.Filter = RalroVio.Controls.ExTextBox.Filters.BYTE_NUMBER;
            resources.ApplyResources(this.txtDNSP2, "txtDNSP2");
            this.txtDNSP2.Name = "txtDNSP2";
            this.txtDNSP2.Value = ((byte)(0));
            // 
            // label40
            // 
            resources.ApplyResources(this.label40, "label40");
            this.label40.Name = "label40";
            // 
            // txtDNSP1
            // 
            this.txtDNSP1.BorderColor = System.Drawing.Color.Empty;
            this.txtDNSP1.Filter = RalroVio.Controls.ExTextBox.Filters.BYTE_NUMBER;
            resources.ApplyResources(this.txtDNSP1, "txtDNSP1");
            this.txtDNSP1.Name = "txtDNSP1";
            this.txtDNSP1.Value = ((byte)(0));
            // 
            // label41
            // 
            resources.ApplyResources(this.label41, "label41");
            this.label41.Name = "label41";
            // 
            // txtDNSP0
            // 
            this.txtDNSP0.BorderColor = System.Drawing.Color.Empty;
            this.txtDNSP0.Filter = RalroVio.Controls.ExTextBox.Filters.BYTE_NUMBER;
            resources.ApplyResources(this.txtDNSP0, "txtDNSP0");
            this.txtDNSP0.Name = "txtDNSP0";
            this.txtDNSP0.Value = ((byte)(0));
            // 
            // label42
            // 
            resources.ApplyResources(this.label42, "label42");
            this.label42.Name = "label42";
            // 
            // txtGW3
            // 
            this.txtGW3.BorderColor = System.Drawing.Color.Empty;
            this.txtGW3.Filter = RalroVio.Controls.ExTextBox.Filters.BYTE_NUMBER;
            resources.ApplyResources(this.txtGW3, "txtGW3");
            this.txtGW3.Name = "txtGW3";
            this.txtGW3.Value = ((byte)(0));
            // 
            // label35
            // 
            resources.ApplyResources(this.label35, "label35");
            this.label35.Name = "label35";
            // 
            // txtGW2
            // 
            this.txtGW2.BorderColor = System.Drawing.Color.Empty;
            this.txtGW2.Filter = RalroVio.Controls.ExTextBox.Filters.BYTE_NUMBER;
            resources.ApplyResources(this.txtGW2, "txtGW2");
            this.txtGW2.Name = "txtGW2";
            this.txtGW2.Value = ((byte)(0));
            // 
            // label36
            // 
            resources.ApplyResources(this.label36, "label36");
            this.label36.Name = "label36";
            // 
            // txtGW1
            // 
            this.txtGW1.BorderColor = System.Drawing.Color.Empty;
            this.txtGW1.Filter = RalroVio.Controls.ExTextBox.Filters.BYTE_NUMBER;
            resources.ApplyResources(this.txtGW1, "txtGW1");
            this.txtGW1.Name = "txtGW1";
            this.txtGW1.Value = ((byte)(0));
            // 
            // label37
            // 
            resources.ApplyResources(this.label37, "label37");
            this.label37.Name = "label37";
            // 
            // txtGW0
            // 
            this.txtGW0.BorderColor = System.Drawing.Color.Empty;
            this.txtGW0.Filter = RalroVio.Controls.ExTextBox.Filters.BYTE_NUMBER;
            resources.ApplyResources(this.txtGW0, "txtGW0");
            this.txtGW0.Name = "txtGW0";
            this.txtGW0.Value = ((byte)(0));
            // 
            // label38
            // 
            resources.ApplyResources(this.label38, "label38");
            this.label38.Name = "label38";
            // 
            // txtMask3
            // 
            this.txtMask3.BorderColor = System.Drawing.Color.Empty;
            this.txtMask3.Filter = RalroVio.Controls.ExTextBox.Filters.BYTE_NUMBER;
            resources.ApplyResources(this.txtMask3, "txtMask3");
            this.txtMask3.Name = "txtMask3";
            this.txtMask3.Value = ((byte)(0));
            // 
            // label31
            // 
            resources.ApplyResources(this.label31, "label31");
            this.label31.Name = "label31";
            // 
            // txtMask2
            // 
            this.txtMask2.BorderColor = System.Drawing.Color.Empty;
            this.txtMask2.Filter = RalroVio.Controls.ExTextBox.Filters.BYTE_NUMBER;
            resources.ApplyResources(this.txtMask2, "txtMask2");
            this.txtMask2.Name = "txtMask2";
            this.txtMask2.Value = ((byte)(0));
            // 
            // label32
            // 
            resources.ApplyResources(this.label32, "label32");
            this.label32.Name = "label32";
            // 
            // txtMask1
            // 
            this.txtMask1.BorderColor = System.Drawing.Color.Empty;
            this.txtMask1.Filter = RalroVio.Controls.ExTextBox.Filters.BYTE_NUMBER;
            resources.ApplyResources(this.txtMask1, "txtMask1");
            this.txtMask1.Name = "txtMask1";
            this.txtMask1.Value = ((byte)(0));
            // 
            // label33
            // 
            resources.ApplyResources(this.label33, "label33");
            this.label33.Name = "label33";
            // 
            // txtMask0
            // 
            this.txtMask0.BorderColor = System.Drawing.Color.Empty;
            this.txtMask0.Filter = RalroVio.Controls.ExTextBox.Filters.BYTE_NUMBER;
            resources.ApplyResources(this.txtMask0, "txtMask0");
            this.txtMask0.Name = "txtMask0";
            this.txtMask0.Value = ((byte)(0));
            // 
            // label34
            // 
            resources.ApplyResources(this.label34, "label34");
            this.label34.Name = "label34";
            // 
            // txtIP3
            // 
            this.txtIP3.BorderColor = System.Drawing.Color.Empty;
            this.txtIP3.Filter = RalroVio.Controls.ExTextBox.Filters.BYTE_NUMBER;
            resources.ApplyResources(this.txtIP3, "txtIP3");
            this.txtIP3.Name = "txtIP3";
            this.txtIP3.Value = ((byte)(0));
            // 
            // label30
            // 
            resources.ApplyResources(this.label30, "label30");
            this.label30.Name = "label30";
            // 
            // txtIP2
            // 
            this.txtIP2.BorderColor = System.Drawing.Color.Empty;
            this.txtIP2.Filter = RalroVio.Controls.ExTextBox.Filters.BYTE_NUMBER;
            resources.ApplyResources(this.txtIP2, "txtIP2");
            this.txtIP2.Name = "txtIP2";
            this.txtIP2.Value = ((byte)(0));
            // 
            // label29
            // 
            resources.ApplyResources(this.label29, "label29");
            this.label29.Name = "label29";
            // 
            // txtIP1
            // 
            this.txtIP1.BorderColor = System.Drawing.Color.Empty;
            this.txtIP1.Filter = RalroVio.Controls.ExTextBox.Filters.BYTE_NUMBER;
            resources.ApplyResources(this.txtIP1, "txtIP1");
            this.txtIP1.Name = "txtIP1";
            this.txtIP1.Value = ((byte)(0));
            // 
            // label28
            // 
            resources.ApplyResources(this.label28, "label28");
            this.label28.Name = "label28";
            // 
            // txtIP0
            // 
            this.txtIP0.BorderColor = System.Drawing.Color.Empty;
            this.txtIP0.Filter = RalroVio.Controls.ExTextBox.Filters.BYTE_NUMBER;
            resources.ApplyResources(this.txtIP0, "txtIP0");
            this.txtIP0.Name = "txtIP0";
            this.txtIP0.Value = ((byte)(0));
            // 
            // label27
            // 
            resources.ApplyResources(this.label27, "label27");
            this.label27.Name = "label27";
            // 
            // tabPage1
            // 
            this.tabPage1.Controls.Add(this.cmbAutoSaveNVRAM);
            this.tabPage1.Controls.Add(this.label50);
            resources.ApplyResources(this.tabPage1, "tabPage1");
            this.tabPage1.Name = "tabPage1";
            this.tabPage1.UseVisualStyleBackColor = true;
            // 
            // cmbAutoSaveNVRAM
            // 
            this.cmbAutoSaveNVRAM.BackBorderColor = System.Drawing.Color.Black;
            this.cmbAutoSaveNVRAM.BackColor = System.Drawing.SystemColors.Window;
            this.cmbAutoSaveNVRAM.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbAutoSaveNVRAM.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbAutoSaveNVRAM.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbAutoSaveNVRAM.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbAutoSaveNVRAM.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbAutoSaveNVRAM.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbAutoSaveNVRAM.DrawBorder = true;
            this.cmbAutoSaveNVRAM.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbAutoSaveNVRAM, "cmbAutoSaveNVRAM");
            this.cmbAutoSaveNVRAM.MaxItems = 8;
            this.cmbAutoSaveNVRAM.Name = "cmbAutoSaveNVRAM";
            this.cmbAutoSaveNVRAM.Radius = 0;
            this.cmbAutoSaveNVRAM.SelectedIndex = -1;
            this.cmbAutoSaveNVRAM.SelectedItem = null;
            // 
            // label50
            // 
            resources.ApplyResources(this.label50, "label50");
            this.label50.Name = "label50";
            // 
            // tabDDCWce
            // 
            this.tabDDCWce.Controls.Add(this.cmbSerialIODelay);
            this.tabDDCWce.Controls.Add(this.lblSerialIODelay);
            this.tabDDCWce.Controls.Add(this.cmbEnableCincozeInternalIO);
            this.tabDDCWce.Controls.Add(this.lblEnableCincozeInternalIO);
            this.tabDDCWce.Controls.Add(this.cmbI2CSpeed);
            this.tabDDCWce.Controls.Add(this.lblI2CSpeed);
            resources.ApplyResources(this.tabDDCWce, "tabDDCWce");
            this.tabDDCWce.Name = "tabDDCWce";
            this.tabDDCWce.UseVisualStyleBackColor = true;
            // 
            // cmbEnableCincozeInternalIO
            // 
            this.cmbEnableCincozeInternalIO.BackBorderColor = System.Drawing.Color.Black;
            this.cmbEnableCincozeInternalIO.BackColor = System.Drawing.SystemColors.Window;
            this.cmbEnableCincozeInternalIO.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbEnableCincozeInternalIO.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbEnableCincozeInternalIO.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbEnableCincozeInternalIO.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbEnableCincozeInternalIO.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbEnableCincozeInternalIO.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbEnableCincozeInternalIO.DrawBorder = true;
            this.cmbEnableCincozeInternalIO.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbEnableCincozeInternalIO, "cmbEnableCincozeInternalIO");
            this.cmbEnableCincozeInternalIO.MaxItems = 8;
            this.cmbEnableCincozeInternalIO.Name = "cmbEnableCincozeInternalIO";
            this.cmbEnableCincozeInternalIO.Radius = 0;
            this.cmbEnableCincozeInternalIO.SelectedIndex = -1;
            this.cmbEnableCincozeInternalIO.SelectedItem = null;
            // 
            // lblEnableCincozeInternalIO
            // 
            resources.ApplyResources(this.lblEnableCincozeInternalIO, "lblEnableCincozeInternalIO");
            this.lblEnableCincozeInternalIO.Name = "lblEnableCincozeInternalIO";
            // 
            // cmbI2CSpeed
            // 
            this.cmbI2CSpeed.BackBorderColor = System.Drawing.Color.Black;
            this.cmbI2CSpeed.BackColor = System.Drawing.SystemColors.Window;
            this.cmbI2CSpeed.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbI2CSpeed.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbI2CSpeed.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbI2CSpeed.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbI2CSpeed.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbI2CSpeed.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbI2CSpeed.DrawBorder = true;
            this.cmbI2CSpeed.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbI2CSpeed, "cmbI2CSpeed");
            this.cmbI2CSpeed.MaxItems = 8;
            this.cmbI2CSpeed.Name = "cmbI2CSpeed";
            this.cmbI2CSpeed.Radius = 0;
            this.cmbI2CSpeed.SelectedIndex = -1;
            this.cmbI2CSpeed.SelectedItem = null;
            // 
            // lblI2CSpeed
            // 
            resources.ApplyResources(this.lblI2CSpeed, "lblI2CSpeed");
            this.lblI2CSpeed.Name = "lblI2CSpeed";
            // 
            // tabModbus
            // 
            this.tabModbus.Controls.Add(this.txtModbusTCPPort);
            this.tabModbus.Controls.Add(this.cmbModbusMaxClients);
            this.tabModbus.Controls.Add(this.label25);
            this.tabModbus.Controls.Add(this.label24);
            this.tabModbus.Controls.Add(this.cmbModbusTCPEnabled);
            this.tabModbus.Controls.Add(this.label23);
            resources.ApplyResources(this.tabModbus, "tabModbus");
            this.tabModbus.Name = "tabModbus";
            this.tabModbus.UseVisualStyleBackColor = true;
            // 
            // txtModbusTCPPort
            // 
            this.txtModbusTCPPort.AcceptsTab = true;
            this.txtModbusTCPPort.BackColor = System.Drawing.SystemColors.Window;
            this.txtModbusTCPPort.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtModbusTCPPort.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtModbusTCPPort.Filter = RalroVio.Controls.ExTextBox.Filters.None;
            this.txtModbusTCPPort.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtModbusTCPPort, "txtModbusTCPPort");
            this.txtModbusTCPPort.Name = "txtModbusTCPPort";
            this.txtModbusTCPPort.TabStop = false;
            this.txtModbusTCPPort.Value = "";
            // 
            // cmbModbusMaxClients
            // 
            this.cmbModbusMaxClients.BackBorderColor = System.Drawing.Color.Black;
            this.cmbModbusMaxClients.BackColor = System.Drawing.SystemColors.Window;
            this.cmbModbusMaxClients.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbModbusMaxClients.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbModbusMaxClients.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbModbusMaxClients.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbModbusMaxClients.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbModbusMaxClients.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbModbusMaxClients.DrawBorder = true;
            this.cmbModbusMaxClients.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbModbusMaxClients, "cmbModbusMaxClients");
            this.cmbModbusMaxClients.MaxItems = 8;
            this.cmbModbusMaxClients.Name = "cmbModbusMaxClients";
            this.cmbModbusMaxClients.Radius = 0;
            this.cmbModbusMaxClients.SelectedIndex = -1;
            this.cmbModbusMaxClients.SelectedItem = null;
            // 
            // label25
            // 
            resources.ApplyResources(this.label25, "label25");
            this.label25.Name = "label25";
            // 
            // label24
            // 
            resources.ApplyResources(this.label24, "label24");
            this.label24.Name = "label24";
            // 
            // cmbModbusTCPEnabled
            // 
            this.cmbModbusTCPEnabled.BackBorderColor = System.Drawing.Color.Black;
            this.cmbModbusTCPEnabled.BackColor = System.Drawing.SystemColors.Window;
            this.cmbModbusTCPEnabled.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbModbusTCPEnabled.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbModbusTCPEnabled.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbModbusTCPEnabled.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbModbusTCPEnabled.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbModbusTCPEnabled.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbModbusTCPEnabled.DrawBorder = true;
            this.cmbModbusTCPEnabled.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbModbusTCPEnabled, "cmbModbusTCPEnabled");
            this.cmbModbusTCPEnabled.MaxItems = 8;
            this.cmbModbusTCPEnabled.Name = "cmbModbusTCPEnabled";
            this.cmbModbusTCPEnabled.Radius = 0;
            this.cmbModbusTCPEnabled.SelectedIndex = -1;
            this.cmbModbusTCPEnabled.SelectedItem = null;
            // 
            // label23
            // 
            resources.ApplyResources(this.label23, "label23");
            this.label23.Name = "label23";
            // 
            // tabSerial1
            // 
            this.tabSerial1.Controls.Add(this.cmbSerial1Protocols);
            this.tabSerial1.Controls.Add(this.label7);
            this.tabSerial1.Controls.Add(this.cmbSerial1StopBits);
            this.tabSerial1.Controls.Add(this.label5);
            this.tabSerial1.Controls.Add(this.cmbSerial1Parity);
            this.tabSerial1.Controls.Add(this.label3);
            this.tabSerial1.Controls.Add(this.cmbSerial1BaudRate);
            this.tabSerial1.Controls.Add(this.label4);
            this.tabSerial1.Controls.Add(this.cmbSerial1COM);
            this.tabSerial1.Controls.Add(this.label2);
            resources.ApplyResources(this.tabSerial1, "tabSerial1");
            this.tabSerial1.Name = "tabSerial1";
            this.tabSerial1.UseVisualStyleBackColor = true;
            // 
            // cmbSerial1Protocols
            // 
            this.cmbSerial1Protocols.BackBorderColor = System.Drawing.Color.Black;
            this.cmbSerial1Protocols.BackColor = System.Drawing.SystemColors.Window;
            this.cmbSerial1Protocols.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbSerial1Protocols.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbSerial1Protocols.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSerial1Protocols.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSerial1Protocols.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbSerial1Protocols.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbSerial1Protocols.DrawBorder = true;
            this.cmbSerial1Protocols.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbSerial1Protocols, "cmbSerial1Protocols");
            this.cmbSerial1Protocols.MaxItems = 8;
            this.cmbSerial1Protocols.Name = "cmbSerial1Protocols";
            this.cmbSerial1Protocols.Radius = 0;
            this.cmbSerial1Protocols.SelectedIndex = -1;
            this.cmbSerial1Protocols.SelectedItem = null;
            // 
            // label7
            // 
            resources.ApplyResources(this.label7, "label7");
            this.label7.Name = "label7";
            // 
            // cmbSerial1StopBits
            // 
            this.cmbSerial1StopBits.BackBorderColor = System.Drawing.Color.Black;
            this.cmbSerial1StopBits.BackColor = System.Drawing.SystemColors.Window;
            this.cmbSerial1StopBits.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbSerial1StopBits.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbSerial1StopBits.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSerial1StopBits.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSerial1StopBits.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbSerial1StopBits.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbSerial1StopBits.DrawBorder = true;
            this.cmbSerial1StopBits.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbSerial1StopBits, "cmbSerial1StopBits");
            this.cmbSerial1StopBits.MaxItems = 8;
            this.cmbSerial1StopBits.Name = "cmbSerial1StopBits";
            this.cmbSerial1StopBits.Radius = 0;
            this.cmbSerial1StopBits.SelectedIndex = -1;
            this.cmbSerial1StopBits.SelectedItem = null;
            // 
            // label5
            // 
            resources.ApplyResources(this.label5, "label5");
            this.label5.Name = "label5";
            // 
            // cmbSerial1Parity
            // 
            this.cmbSerial1Parity.BackBorderColor = System.Drawing.Color.Black;
            this.cmbSerial1Parity.BackColor = System.Drawing.SystemColors.Window;
            this.cmbSerial1Parity.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbSerial1Parity.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbSerial1Parity.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSerial1Parity.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSerial1Parity.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbSerial1Parity.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbSerial1Parity.DrawBorder = true;
            this.cmbSerial1Parity.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbSerial1Parity, "cmbSerial1Parity");
            this.cmbSerial1Parity.MaxItems = 8;
            this.cmbSerial1Parity.Name = "cmbSerial1Parity";
            this.cmbSerial1Parity.Radius = 0;
            this.cmbSerial1Parity.SelectedIndex = -1;
            this.cmbSerial1Parity.SelectedItem = null;
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            // 
            // cmbSerial1BaudRate
            // 
            this.cmbSerial1BaudRate.BackBorderColor = System.Drawing.Color.Black;
            this.cmbSerial1BaudRate.BackColor = System.Drawing.SystemColors.Window;
            this.cmbSerial1BaudRate.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbSerial1BaudRate.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbSerial1BaudRate.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSerial1BaudRate.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSerial1BaudRate.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbSerial1BaudRate.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbSerial1BaudRate.DrawBorder = true;
            this.cmbSerial1BaudRate.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbSerial1BaudRate, "cmbSerial1BaudRate");
            this.cmbSerial1BaudRate.MaxItems = 8;
            this.cmbSerial1BaudRate.Name = "cmbSerial1BaudRate";
            this.cmbSerial1BaudRate.Radius = 0;
            this.cmbSerial1BaudRate.SelectedIndex = -1;
            this.cmbSerial1BaudRate.SelectedItem = null;
            // 
            // label4
            // 
            resources.ApplyResources(this.label4, "label4");
            this.label4.Name = "label4";
            // 
            // cmbSerial1COM
            // 
            this.cmbSerial1COM.BackBorderColor = System.Drawing.Color.Black;
            this.cmbSerial1COM.BackColor = System.Drawing.SystemColors.Window;
            this.cmbSerial1COM.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbSerial1COM.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbSerial1COM.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSerial1COM.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSerial1COM.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbSerial1COM.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbSerial1COM.DrawBorder = true;
            this.cmbSerial1COM.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbSerial1COM, "cmbSerial1COM");
            this.cmbSerial1COM.MaxItems = 8;
            this.cmbSerial1COM.Name = "cmbSerial1COM";
            this.cmbSerial1COM.Radius = 0;
            this.cmbSerial1COM.SelectedIndex = -1;
            this.cmbSerial1COM.SelectedItem = null;
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // tabSerial2
            // 
            this.tabSerial2.Controls.Add(this.label1);
            this.tabSerial2.Controls.Add(this.label8);
            this.tabSerial2.Controls.Add(this.label9);
            this.tabSerial2.Controls.Add(this.label10);
            this.tabSerial2.Controls.Add(this.label11);
            this.tabSerial2.Controls.Add(this.cmbSerial2Protocols);
            this.tabSerial2.Controls.Add(this.cmbSerial2StopBits);
            this.tabSerial2.Controls.Add(this.cmbSerial2Parity);
            this.tabSerial2.Controls.Add(this.cmbSerial2BaudRate);
            this.tabSerial2.Controls.Add(this.cmbSerial2COM);
            resources.ApplyResources(this.tabSerial2, "tabSerial2");
            this.tabSerial2.Name = "tabSerial2";
            this.tabSerial2.UseVisualStyleBackColor = true;
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // label8
            // 
            resources.ApplyResources(this.label8, "label8");
            this.label8.Name = "label8";
            // 
            // label9
            // 
            resources.ApplyResources(this.label9, "label9");
            this.label9.Name = "label9";
            // 
            // label10
            // 
            resources.ApplyResources(this.label10, "label10");
            this.label10.Name = "label10";
            // 
            // label11
            // 
            resources.ApplyResources(this.label11, "label11");
            this.label11.Name = "label11";
            // 
            // cmbSerial2Protocols
            // 
            this.cmbSerial2Protocols.BackBorderColor = System.Drawing.Color.Black;
            this.cmbSerial2Protocols.BackColor = System.Drawing.SystemColors.Window;
            this.cmbSerial2Protocols.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbSerial2Protocols.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbSerial2Protocols.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSerial2Protocols.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSerial2Protocols.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbSerial2Protocols.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbSerial2Protocols.DrawBorder = true;
            this.cmbSerial2Protocols.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbSerial2Protocols, "cmbSerial2Protocols");
            this.cmbSerial2Protocols.MaxItems = 8;
            this.cmbSerial2Protocols.Name = "cmbSerial2Protocols";
            this.cmbSerial2Protocols.Radius = 0;
            this.cmbSerial2Protocols.SelectedIndex = -1;
            this.cmbSerial2Protocols.SelectedItem = null;
            // 
            // cmbSerial2StopBits
            // 
            this.cmbSerial2StopBits.BackBorderColor = System.Drawing.Color.Black;
            this.cmbSerial2StopBits.BackColor = System.Drawing.SystemColors.Window;
            this.cmbSerial2StopBits.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbSerial2StopBits.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbSerial2StopBits.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSerial2StopBits.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSerial2StopBits.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbSerial2StopBits.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbSerial2StopBits.DrawBorder = true;
            this.cmbSerial2StopBits.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbSerial2StopBits, "cmbSerial2StopBits");
            this.cmbSerial2StopBits.MaxItems = 8;
            this.cmbSerial2StopBits.Name = "cmbSerial2StopBits";
            this.cmbSerial2StopBits.Radius = 0;
            this.cmbSerial2StopBits.SelectedIndex = -1;
            this.cmbSerial2StopBits.SelectedItem = null;
            // 
            // cmbSerial2Parity
            // 
            this.cmbSerial2Parity.BackBorderColor = System.Drawing.Color.Black;
            this.cmbSerial2Parity.BackColor = System.Drawing.SystemColors.Window;
            this.cmbSerial2Parity.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbSerial2Parity.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbSerial2Parity.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSerial2Parity.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSerial2Parity.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbSerial2Parity.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbSerial2Parity.DrawBorder = true;
            this.cmbSerial2Parity.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbSerial2Parity, "cmbSerial2Parity");
            this.cmbSerial2Parity.MaxItems = 8;
            this.cmbSerial2Parity.Name = "cmbSerial2Parity";
            this.cmbSerial2Parity.Radius = 0;
            this.cmbSerial2Parity.SelectedIndex = -1;
            this.cmbSerial2Parity.SelectedItem = null;
            // 
            // cmbSerial2BaudRate
            // 
            this.cmbSerial2BaudRate.BackBorderColor = System.Drawing.Color.Black;
            this.cmbSerial2BaudRate.BackColor = System.Drawing.SystemColors.Window;
            this.cmbSerial2BaudRate.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbSerial2BaudRate.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbSerial2BaudRate.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSerial2BaudRate.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSerial2BaudRate.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbSerial2BaudRate.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbSerial2BaudRate.DrawBorder = true;
            this.cmbSerial2BaudRate.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbSerial2BaudRate, "cmbSerial2BaudRate");
            this.cmbSerial2BaudRate.MaxItems = 8;
            this.cmbSerial2BaudRate.Name = "cmbSerial2BaudRate";
            this.cmbSerial2BaudRate.Radius = 0;
            this.cmbSerial2BaudRate.SelectedIndex = -1;
            this.cmbSerial2BaudRate.SelectedItem = null;
            // 
            // cmbSerial2COM
            // 
            this.cmbSerial2COM.BackBorderColor = System.Drawing.Color.Black;
            this.cmbSerial2COM.BackColor = System.Drawing.SystemColors.Window;
            this.cmbSerial2COM.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbSerial2COM.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbSerial2COM.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSerial2COM.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSerial2COM.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbSerial2COM.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbSerial2COM.DrawBorder = true;
            this.cmbSerial2COM.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbSerial2COM, "cmbSerial2COM");
            this.cmbSerial2COM.MaxItems = 8;
            this.cmbSerial2COM.Name = "cmbSerial2COM";
            this.cmbSerial2COM.Radius = 0;
            this.cmbSerial2COM.SelectedIndex = -1;
            this.cmbSerial2COM.SelectedItem = null;
            // 
            // tabSerial3
            // 
            this.tabSerial3.Controls.Add(this.label17);
            this.tabSerial3.Controls.Add(this.label18);
            this.tabSerial3.Controls.Add(this.label19);
            this.tabSerial3.Controls.Add(this.label21);
            this.tabSerial3.Controls.Add(this.label22);
            this.tabSerial3.Controls.Add(this.cmbSerial3Protocols);
            this.tabSerial3.Controls.Add(this.cmbSerial3StopBits);
            this.tabSerial3.Controls.Add(this.cmbSerial3Parity);
            this.tabSerial3.Controls.Add(this.cmbSerial3BaudRate);
            this.tabSerial3.Controls.Add(this.cmbSerial3COM);
            resources.ApplyResources(this.tabSerial3, "tabSerial3");
            this.tabSerial3.Name = "tabSerial3";
            this.tabSerial3.UseVisualStyleBackColor = true;
            // 
            // label17
            // 
            resources.ApplyResources(this.label17, "label17");
            this.label17.Name = "label17";
            // 
            // label18
            // 
            resources.ApplyResources(this.label18, "label18");
            this.label18.Name = "label18";
            // 
            // label19
            // 
            resources.ApplyResources(this.label19, "label19");
            this.label19.Name = "label19";
            // 
            // label21
            // 
            resources.ApplyResources(this.label21, "label21");
            this.label21.Name = "label21";
            // 
            // label22
            // 
            resources.ApplyResources(this.label22, "label22");
            this.label22.Name = "label22";
            // 
            // cmbSerial3Protocols
            // 
            this.cmbSerial3Protocols.BackBorderColor = System.Drawing.Color.Black;
            this.cmbSerial3Protocols.BackColor = System.Drawing.SystemColors.Window;
            this.cmbSerial3Protocols.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbSerial3Protocols.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbSerial3Protocols.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSerial3Protocols.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSerial3Protocols.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbSerial3Protocols.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbSerial3Protocols.DrawBorder = true;
            this.cmbSerial3Protocols.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbSerial3Protocols, "cmbSerial3Protocols");
            this.cmbSerial3Protocols.MaxItems = 8;
            this.cmbSerial3Protocols.Name = "cmbSerial3Protocols";
            this.cmbSerial3Protocols.Radius = 0;
            this.cmbSerial3Protocols.SelectedIndex = -1;
            this.cmbSerial3Protocols.SelectedItem = null;
            // 
            // cmbSerial3StopBits
            // 
            this.cmbSerial3StopBits.BackBorderColor = System.Drawing.Color.Black;
            this.cmbSerial3StopBits.BackColor = System.Drawing.SystemColors.Window;
            this.cmbSerial3StopBits.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbSerial3StopBits.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbSerial3StopBits.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSerial3StopBits.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSerial3StopBits.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbSerial3StopBits.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbSerial3StopBits.DrawBorder = true;
            this.cmbSerial3StopBits.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbSerial3StopBits, "cmbSerial3StopBits");
            this.cmbSerial3StopBits.MaxItems = 8;
            this.cmbSerial3StopBits.Name = "cmbSerial3StopBits";
            this.cmbSerial3StopBits.Radius = 0;
            this.cmbSerial3StopBits.SelectedIndex = -1;
            this.cmbSerial3StopBits.SelectedItem = null;
            // 
            // cmbSerial3Parity
            // 
            this.cmbSerial3Parity.BackBorderColor = System.Drawing.Color.Black;
            this.cmbSerial3Parity.BackColor = System.Drawing.SystemColors.Window;
            this.cmbSerial3Parity.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbSerial3Parity.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbSerial3Parity.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSerial3Parity.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSerial3Parity.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbSerial3Parity.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbSerial3Parity.DrawBorder = true;
            this.cmbSerial3Parity.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbSerial3Parity, "cmbSerial3Parity");
            this.cmbSerial3Parity.MaxItems = 8;
            this.cmbSerial3Parity.Name = "cmbSerial3Parity";
            this.cmbSerial3Parity.Radius = 0;
            this.cmbSerial3Parity.SelectedIndex = -1;
            this.cmbSerial3Parity.SelectedItem = null;
            // 
            // cmbSerial3BaudRate
            // 
            this.cmbSerial3BaudRate.BackBorderColor = System.Drawing.Color.Black;
            this.cmbSerial3BaudRate.BackColor = System.Drawing.SystemColors.Window;
            this.cmbSerial3BaudRate.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbSerial3BaudRate.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbSerial3BaudRate.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSerial3BaudRate.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSerial3BaudRate.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbSerial3BaudRate.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbSerial3BaudRate.DrawBorder = true;
            this.cmbSerial3BaudRate.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbSerial3BaudRate, "cmbSerial3BaudRate");
            this.cmbSerial3BaudRate.MaxItems = 8;
            this.cmbSerial3BaudRate.Name = "cmbSerial3BaudRate";
            this.cmbSerial3BaudRate.Radius = 0;
            this.cmbSerial3BaudRate.SelectedIndex = -1;
            this.cmbSerial3BaudRate.SelectedItem = null;
            // 
            // cmbSerial3COM
            // 
            this.cmbSerial3COM.BackBorderColor = System.Drawing.Color.Black;
            this.cmbSerial3COM.BackColor = System.Drawing.SystemColors.Window;
            this.cmbSerial3COM.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbSerial3COM.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbSerial3COM.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSerial3COM.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSerial3COM.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbSerial3COM.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbSerial3COM.DrawBorder = true;
            this.cmbSerial3COM.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbSerial3COM, "cmbSerial3COM");
            this.cmbSerial3COM.MaxItems = 8;
            this.cmbSerial3COM.Name = "cmbSerial3COM";
            this.cmbSerial3COM.Radius = 0;
            this.cmbSerial3COM.SelectedIndex = -1;
            this.cmbSerial3COM.SelectedItem = null;
            // 
            // tabSerial4
            // 
            this.tabSerial4.Controls.Add(this.label12);
            this.tabSerial4.Controls.Add(this.label13);
            this.tabSerial4.Controls.Add(this.label14);
            this.tabSerial4.Controls.Add(this.label15);
            this.tabSerial4.Controls.Add(this.label16);
            this.tabSerial4.Controls.Add(this.cmbSerial4Protocols);
            this.tabSerial4.Controls.Add(this.cmbSerial4StopBits);
            this.tabSerial4.Controls.Add(this.cmbSerial4Parity);
            this.tabSerial4.Controls.Add(this.cmbSerial4BaudRate);
            this.tabSerial4.Controls.Add(this.cmbSerial4COM);
            resources.ApplyResources(this.tabSerial4, "tabSerial4");
            this.tabSerial4.Name = "tabSerial4";
            this.tabSerial4.UseVisualStyleBackColor = true;
            // 
            // label12
            // 
            resources.ApplyResources(this.label12, "label12");
            this.label12.Name = "label12";
            // 
            // label13
            // 
            resources.ApplyResources(this.label13, "label13");
            this.label13.Name = "label13";
            // 
            // label14
            // 
            resources.ApplyResources(this.label14, "label14");
            this.label14.Name = "label14";
            // 
            // label15
            // 
            resources.ApplyResources(this.label15, "label15");
            this.label15.Name = "label15";
            // 
            // label16
            // 
            resources.ApplyResources(this.label16, "label16");
            this.label16.Name = "label16";
            // 
            // cmbSerial4Protocols
            // 
            this.cmbSerial4Protocols.BackBorderColor = System.Drawing.Color.Black;
            this.cmbSerial4Protocols.BackColor = System.Drawing.SystemColors.Window;
            this.cmbSerial4Protocols.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbSerial4Protocols.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbSerial4Protocols.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSerial4Protocols.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSerial4Protocols.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbSerial4Protocols.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbSerial4Protocols.DrawBorder = true;
            this.cmbSerial4Protocols.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbSerial4Protocols, "cmbSerial4Protocols");
            this.cmbSerial4Protocols.MaxItems = 8;
            this.cmbSerial4Protocols.Name = "cmbSerial4Protocols";
            this.cmbSerial4Protocols.Radius = 0;
            this.cmbSerial4Protocols.SelectedIndex = -1;
            this.cmbSerial4Protocols.SelectedItem = null;
            // 
            // cmbSerial4StopBits
            // 
            this.cmbSerial4StopBits.BackBorderColor = System.Drawing.Color.Black;
            this.cmbSerial4StopBits.BackColor = System.Drawing.SystemColors.Window;
            this.cmbSerial4StopBits.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbSerial4StopBits.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbSerial4StopBits.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSerial4StopBits.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSerial4StopBits.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbSerial4StopBits.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbSerial4StopBits.DrawBorder = true;
            this.cmbSerial4StopBits.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbSerial4StopBits, "cmbSerial4StopBits");
            this.cmbSerial4StopBits.MaxItems = 8;
            this.cmbSerial4StopBits.Name = "cmbSerial4StopBits";
            this.cmbSerial4StopBits.Radius = 0;
            this.cmbSerial4StopBits.SelectedIndex = -1;
            this.cmbSerial4StopBits.SelectedItem = null;
            // 
            // cmbSerial4Parity
            // 
            this.cmbSerial4Parity.BackBorderColor = System.Drawing.Color.Black;
            this.cmbSerial4Parity.BackColor = System.Drawing.SystemColors.Window;
            this.cmbSerial4Parity.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbSerial4Parity.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbSerial4Parity.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSerial4Parity.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSerial4Parity.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbSerial4Parity.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbSerial4Parity.DrawBorder = true;
            this.cmbSerial4Parity.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbSerial4Parity, "cmbSerial4Parity");
            this.cmbSerial4Parity.MaxItems = 8;
            this.cmbSerial4Parity.Name = "cmbSerial4Parity";
            this.cmbSerial4Parity.Radius = 0;
            this.cmbSerial4Parity.SelectedIndex = -1;
            this.cmbSerial4Parity.SelectedItem = null;
            // 
            // cmbSerial4BaudRate
            // 
            this.cmbSerial4BaudRate.BackBorderColor = System.Drawing.Color.Black;
            this.cmbSerial4BaudRate.BackColor = System.Drawing.SystemColors.Window;
            this.cmbSerial4BaudRate.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbSerial4BaudRate.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbSerial4BaudRate.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSerial4BaudRate.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSerial4BaudRate.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbSerial4BaudRate.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbSerial4BaudRate.DrawBorder = true;
            this.cmbSerial4BaudRate.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbSerial4BaudRate, "cmbSerial4BaudRate");
            this.cmbSerial4BaudRate.MaxItems = 8;
            this.cmbSerial4BaudRate.Name = "cmbSerial4BaudRate";
            this.cmbSerial4BaudRate.Radius = 0;
            this.cmbSerial4BaudRate.SelectedIndex = -1;
            this.cmbSerial4BaudRate.SelectedItem = null;
            // 
            // cmbSerial4COM
            // 
            this.cmbSerial4COM.BackBorderColor = System.Drawing.Color.Black;
            this.cmbSerial4COM.BackColor = System.Drawing.SystemColors.Window;
            this.cmbSerial4COM.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbSerial4COM.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbSerial4COM.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSerial4COM.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSerial4COM.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbSerial4COM.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbSerial4COM.DrawBorder = true;
            this.cmbSerial4COM.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbSerial4COM, "cmbSerial4COM");
            this.cmbSerial4COM.MaxItems = 8;
            this.cmbSerial4COM.Name = "cmbSerial4COM";
            this.cmbSerial4COM.Radius = 0;
            this.cmbSerial4COM.SelectedIndex = -1;
            this.cmbSerial4COM.SelectedItem = null;
            // 
            // panBottom
            // 
            this.panBottom.Angle = 45F;
            this.panBottom.Border = true;
            this.panBottom.BorderColor = System.Drawing.SystemColors.ControlDarkDark;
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
            // cmbSerialIODelay
            // 
            this.cmbSerialIODelay.BackBorderColor = System.Drawing.Color.Black;
            this.cmbSerialIODelay.BackColor = System.Drawing.SystemColors.Window;
            this.cmbSerialIODelay.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbSerialIODelay.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbSerialIODelay.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSerialIODelay.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSerialIODelay.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.cmbSerialIODelay.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.cmbSerialIODelay.DrawBorder = true;
            this.cmbSerialIODelay.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbSerialIODelay, "cmbSerialIODelay");
            this.cmbSerialIODelay.MaxItems = 8;
            this.cmbSerialIODelay.Name = "cmbSerialIODelay";
            this.cmbSerialIODelay.Radius = 0;
            this.cmbSerialIODelay.SelectedIndex = -1;
            this.cmbSerialIODelay.SelectedItem = null;
            // 
            // lblSerialIODelay
            // 
            resources.ApplyResources(this.lblSerialIODelay, "lblSerialIODelay");
            this.lblSerialIODelay.Name = "lblSerialIODelay";
            // 
            // UIDDCWceProperties
            // 
            resources.ApplyResources(this, "$this");
            this.BackColor = System.Drawing.SystemColors.Window;
            this.Controls.Add(this.tab);
            this.Controls.Add(this.panBottom);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "UIDDCWceProperties";
            this.tab.ResumeLayout(false);
            this.tabScheduler.ResumeLayout(false);
            this.tabNetwork.ResumeLayout(false);
            this.tabNetwork.PerformLayout();
            this.tabPage1.ResumeLayout(false);
            this.tabDDCWce.ResumeLayout(false);
            this.tabModbus.ResumeLayout(false);
            this.tabModbus.PerformLayout();
            this.tabSerial1.ResumeLayout(false);
            this.tabSerial2.ResumeLayout(false);
            this.tabSerial3.ResumeLayout(false);
            this.tabSerial4.ResumeLayout(false);
            this.panBottom.ResumeLayout(false);
            this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Copies the controls back to m_plc in the same order the constructor read them. Each cast
		/// unboxes SelectedItem, so every box must hold a selection whose boxed type matches its
		/// AddItem calls, or the cast throws before the remaining settings are written.
		/// </summary>
		private void btnOK_Click(object sender,EventArgs e)
		{
			m_plc.PLCCycleus=(uint)cmbPLCCycle.SelectedItem;
			m_plc.PLCRunDelayus=(uint)cmbProgramStartupDelay.SelectedItem;
			m_plc.AutoSaveNVRAM=(bool)cmbAutoSaveNVRAM.SelectedItem;

			// The Serial1 tab goes to controller port 0, mirroring the GetSerial indexing in the
			// constructor.
			byte b_com=(byte)cmbSerial1COM.SelectedItem;
			byte b_parity=(byte)cmbSerial1Parity.SelectedItem;
			byte b_stopbits=(byte)cmbSerial1StopBits.SelectedItem;
			byte b_protocol=(byte)cmbSerial1Protocols.SelectedItem;
			uint ui_speed=(uint)cmbSerial1BaudRate.SelectedItem;
			m_plc.SetSerial(0,b_com,ui_speed,b_stopbits,b_parity,b_protocol);

			b_com=(byte)cmbSerial2COM.SelectedItem;
			b_parity=(byte)cmbSerial2Parity.SelectedItem;
			b_stopbits=(byte)cmbSerial2StopBits.SelectedItem;
			b_protocol=(byte)cmbSerial2Protocols.SelectedItem;
			ui_speed=(uint)cmbSerial2BaudRate.SelectedItem;
			m_plc.SetSerial(1,b_com,ui_speed,b_stopbits,b_parity,b_protocol);

			b_com=(byte)cmbSerial3COM.SelectedItem;
			b_parity=(byte)cmbSerial3Parity.SelectedItem;
			b_stopbits=(byte)cmbSerial3StopBits.SelectedItem;
			b_protocol=(byte)cmbSerial3Protocols.SelectedItem;
			ui_speed=(uint)cmbSerial3BaudRate.SelectedItem;
			m_plc.SetSerial(2,b_com,ui_speed,b_stopbits,b_parity,b_protocol);

			b_com=(byte)cmbSerial4COM.SelectedItem;
			b_parity=(byte)cmbSerial4Parity.SelectedItem;
			b_stopbits=(byte)cmbSerial4StopBits.SelectedItem;
			b_protocol=(byte)cmbSerial4Protocols.SelectedItem;
			ui_speed=(uint)cmbSerial4BaudRate.SelectedItem;
			m_plc.SetSerial(3,b_com,ui_speed,b_stopbits,b_parity,b_protocol);

			// The Modbus settings use the same bool and ushort item types that the constructor
			// added.
			m_plc.ModbusTCPEnabled=(bool)cmbModbusTCPEnabled.SelectedItem;
			m_plc.ModbusTCPMaxClients=(ushort)cmbModbusMaxClients.SelectedItem;
			// If Value does not unbox to ushort, the catch stores 502, the standard Modbus TCP
			// port, instead of failing the whole save.
			try
			{
				m_plc.ModbusTCPTCPPort=(ushort)txtModbusTCPPort.Value;
			}
			catch
			{
				m_plc.ModbusTCPTCPPort=502;
			}

			// Same type order as the constructor, so only the box that was filled and shown is
			// read, and a DDCCincoze never reaches the ModuloWce branch.
			if(m_plc is DDCCincoze)
			{
				((DDCCincoze)m_plc).CincozeIOEnabled=(bool)cmbEnableCincozeInternalIO.SelectedItem;
			}
			else if(m_plc is DDCModuloWce)
			{
				((DDCModuloWce)m_plc).I2C400kHz=(bool)cmbI2CSpeed.SelectedItem;
			}
			// Saves only the board now shown; the handler already saved the other board when the
			// user switched away from it.
			SaveIP(m_currentnetworkindex);

			// DDCX is checked separately, as in the constructor, so the timeout is saved whichever
			// branch above ran.
			if(m_plc is DDCX)
			{
				((DDCX)m_plc).SerialIOTimeout=(UInt16)cmbSerialIODelay.SelectedItem;
			}

			// Setting DialogResult on a modal form closes it. btnOK also has DialogResult.OK set
			// in the designer.
			DialogResult=DialogResult.OK;
		}

		private void btnCancel_Click(object sender,EventArgs e)
		{
			// Only the writes in btnOK_Click are skipped; values that SaveIP wrote during board
			// switches stay in m_plc.
			DialogResult=DialogResult.Cancel;
		}
	}
}
