/*
 * Describes one PLC target for the designer and prepares its data. It packs runtime settings into
 * RTConfigurationBuffer at fixed byte offsets, builds the default variable set, adds boards while
 * keeping the per-channel ADC settings in step, and sends control bits over App.Channel. It also
 * produces the binary buffers and address layouts that are sent with a compiled program. The
 * constructor first allocates RTConfigurationBuffer and sets the limits and addresses, and only
 * then calls InitPLCWCe, which reads MaxAI, MaxDI, MaxDO, MaxAO, MaxAlarms and the *_MAXLEN
 * fields. The accessors and the buffer builders all share RTConfigurationBuffer, Boards, Settings
 * and Variables.
 */
namespace PLCSketch {
    using System;
    using System.IO;
    using System.Windows.Forms;
    using System.Collections;
    using LorleLor.Serialization;
    using SelriVo.Designer;
    using RalroVio.Controls;
	using System.Drawing;
	using LorleLor;
	using System.Text;
    /// <summary>
    /// Plc Informations Class
    /// </summary>
    [FileVersion("CFG_V01")]
    public class DDCWce : PLC {

        /// <summary>
        /// The numbers in BinSerializable tag each serialized field. DebugTaskState, the constants
        /// and the address/size fields carry no attribute and so get no tag.
        /// </summary>
        [BinSerializable(200)]
        public string ReservedString10;
        [BinSerializable(201)]
        public ushort ReservedShort10;
        /// <summary>
        /// Packed runtime configuration that the properties and Set/Get methods below read and
        /// write at fixed offsets: 0 cycle time, 4 run delay, 9 flag bits, 12 Modbus code, 16
        /// serial slots, 64 Modbus TCP block, 108 network interfaces. Every accessor indexes it
        /// directly, so it must be allocated before any of them is used.
        /// </summary>
        [BinSerializable(202)]
        public byte[] RTConfigurationBuffer;

        /// <summary>
        /// The constructor creates this, and InitPLCWCe then replaces it with a new allocator whose
        /// MaxLength is WORKBUFFER_MAXLEN.
        /// </summary>
        [BinSerializable(203)]
		public DynamicAllocator WorkBuffer;
        [BinSerializable(204)]
        public DynamicAllocator BackupWorkBuffer;
        /// <summary>
        /// Sized to SIZE_RS485CONFIGURATION (1024 bytes) in the constructor.
        /// </summary>
        [BinSerializable(205)]
        public byte[] RS485Buffer;
        public byte[] DebugTaskState;

        /// <summary>
        /// Each element must be an XExchangeIOVariable, because the lookups and the CalcExchange
        /// methods cast every element to that type in their foreach loops.
        /// </summary>
        [BinSerializable(210)]
        public ArrayList TXVariables;
        [BinSerializable(211)]
        public ArrayList RXVariables;
        /// <summary>
        /// Also the offset of the Modbus TCP block in RTConfigurationBuffer. The four 12-byte
        /// serial slots start at 16 and end just before it: 16 + 4 * 12 = 64.
        /// </summary>
        public const int IO_MESSAGE_LEN = 64;
        /// <summary>
        /// InitPLCWCe copies this into both MaxBusSlots and MaxRemoteSlots.
        /// </summary>
        public const int RS485_MAXMESSAGES = 62;

        /// <summary>
        /// Bit numbers inside the control byte at PROGRAM_START_ADDRESS. The constructor assigns
        /// them, and StopOS, Reset, Reboot and StopRuntime set them through SRBitMemory.
        /// </summary>
        public byte PROGRAM_RESET_BIT;
        public byte PROGRAM_RESETHARD_BIT;
        public byte PROGRAM_STOPRUNTIME_BIT;
        public byte PROGRAM_PROGRAMMINGMODE_BIT;

        /// <summary>
        /// These are instance fields, not constants. SIZE_RTCONFIGURATIONBUFFER is read only once,
        /// when the constructor allocates the buffer, so changing it later does not resize
        /// anything.
        /// </summary>
        public int ADDRESS_RTCONFIGURATIONBUFFER = 0x4000;
        public int SIZE_RTCONFIGURATIONBUFFER = 0x400;
        public int ADDRESS_SCHEDULERPROGRAMSLIST = 0x5000;
        public int SIZE_SCHEDULERPROGRAMSLIST = 0x200;
        public int ADDRESS_AICONFIGURATION = 0x10000;
        public int SIZE_AICONFIGURATION = 0x500;
        public int ADDRESS_ADCEUTABLES = 0x10500;
        public int SIZE_ADCEUTABLES = 0x1C00;
        public int ADDRESS_CONFIGURATIONBUFFER = 0x6000;
        public int SIZE_CONFIGURATIONBUFFER = 0x7FE0;
        public int ADDRESS_WORKBUFFER = 0x40000;
        /// <summary>
        /// 1024 * 16 = 16384, the same value the constructor gives WORKBUFFER_MAXLEN.
        /// </summary>
        public int SIZE_WORKBUFFER = 1024 * 16;
        public int ADDRESS_NVWORKBUFFER = 0xC00200;
        public int SIZE_NVWORKBUFFER = 1024 * 2;
        public int ADDRESS_CVAREA = 0x15000;
        public int SIZE_CVAREA = 0xFE0;
        public int SIZE_CVBITAREA = 0x20;
        public int ADDRESS_VMAREA = 0x60000;
        public int SIZE_VMAREA = 1024 * 32;
        public int SIZE_VMBITAREA = 4096;
        public int ADDRESS_DOTX = 0x30420;

        public int ADDRESS_VVAREA = 0x6A000;
        public int SIZE_VVAREA = 32768;
        public int SIZE_VVBITAREA = 4096;
        public int ADDRESS_NVVAREA = 0xC0A000;
        public int SIZE_NVVAREA = 0x7000;
        public int SIZE_NVVBITAREA = 0x1000;

        public int ADDRESS_SETPOINTBUFFER = 0xC01000;
        public int SIZE_SETPOINTBUFFER = 0x8000;
        public int ADDRESS_VERSIONBUFFER = 0xDFE0;
        public int SIZE_VERSIONBUFFER = 0x20;
        /// <summary>
        /// DIAGNOSTIC_ADDRESS is computed from this base plus 8.
        /// </summary>
        public int ADDRESS_TASKSTATE = 0x50000;
        /// <summary>
        /// GenerateClock2HMINode uses this as the address of the clock node.
        /// </summary>
        public int ADDRESS_CLOCK = 0x50100;
        public int ADDRESS_LOG = 0xC30A00;
        /// <summary>
        /// 12 * 30 * 10 = 3600 bytes.
        /// </summary>
        public int SIZE_LOG = (12 * 30 * 10); // max 12 messaggi + naome VData size.
        public int ADDRESS_RS485CONFIGURATION = 0x13400;
        public int SIZE_RS485CONFIGURATION = 1024;
        public int MAX_PROGRAMS = 500;

        /// <summary>
        /// Order matters here: the buffer allocation, the limits and the addresses must all be in
        /// place before InitPLCWCe runs on the last line.
        /// </summary>
        public DDCWce() {
            // This must come first, because the PLCCycleus, PLCRunDelayus, SetIP and SetSerial
            // calls below write straight into this array.
            RTConfigurationBuffer = new byte[SIZE_RTCONFIGURATIONBUFFER];

			// The cycle time of 10000 µs makes SchedulingMilliseconds report 10. The run delay of
			// 2000000 µs is two seconds.
			PLCCycleus = 10000;
			PLCRunDelayus = 2000000;
            TXVariables = new ArrayList();
            RXVariables = new ArrayList();

            // Interface 0 gets a static address, gateway and mask, with network-to-runtime off and
            // DHCP on. Its flag byte is at 108 and its IP octets at 112..115.
            SetIP(0, 0, 192);
            SetIP(0, 1, 168);
            SetIP(0, 2, 1);
            SetIP(0, 3, 180);
            SetGateway(0, 0, 192);
            SetGateway(0, 1, 168);
            SetGateway(0, 2, 1);
            SetGateway(0, 3, 1);
            SetMask(0, 0, 255);
            SetMask(0, 1, 255);
            SetMask(0, 2, 255);
            SetMask(0, 3, 0);
            SetNetworkToRuntime(0, false);
            SetDHCP(0, true);
            // Interface 1 uses the same layout shifted by 34 bytes: flag byte at 142, IP at
            // 146..149, mask at 152, gateway at 158. DHCP is off on this interface.
            SetIP(1, 0, 192);
            SetIP(1, 1, 168);
            SetIP(1, 2, 2);
            SetIP(1, 3, 180);
            SetGateway(1, 0, 192);
            SetGateway(1, 1, 168);
            SetGateway(1, 2, 2);
            SetGateway(1, 3, 1);
            SetMask(1, 0, 255);
            SetMask(1, 1, 255);
            SetMask(1, 2, 255);
            SetMask(1, 3, 0);
            SetNetworkToRuntime(1, false);
            SetDHCP(1, false);
            this.IPAddress = "192.168.1.180";

            // InitPLCWCe replaces both of these with new allocators that carry MaxLength limits.
            WorkBuffer = new DynamicAllocator();
			BackupWorkBuffer = new DynamicAllocator();

            // Sets bit 1 of configuration byte 9.
            AutoSaveNVRAM = true;
			// Fills the four serial slots at offsets 16, 28, 40 and 52 with COM ports 0 to 3 at
			// 9600 baud and stop bits and parity 0. Slots 0 and 1 get protocol 1, and slots 2 and
			// 3 get protocol 0.
			SetSerial(0, 0, 9600, 0, 0, 1);
			SetSerial(1, 1, 9600, 0, 0, 1);
			SetSerial(2, 2, 9600, 0, 0, 0);
			SetSerial(3, 3, 9600, 0, 0, 0);
			// These four writes fill the Modbus TCP block: the flag byte at 72 (bit 0 enabled set,
			// bit 1 firewall cleared), the port at 64..65 and the client limit at 66..67.
			ModbusFirewallEnabled = false;
			ModbusTCPEnabled = true;
			ModbusTCPTCPPort = 502;
			ModbusTCPMaxClients = 4;

            ReservedString10 = "";

			this.IPAddress = "";
			Port = 900;

            // InitPLCWCe's loops read these counts, so they must be set before it is called.
            MaxAlarms = 64;
			MaxDO = 128;
			MaxDI = 128;
            MaxAI = 64;
			MaxAO = 64;
            // Area di memoria per le variabili

			// Area con le caratteristiche ingegneristiche e binarie degli ingressi analogici
			AIEUAREA_ADDRESS = 0x30000;// H30000
			AOAREA_ADDRESS = 0x30080; // H30080
			AIBINAREA_ADDRESS = 0x30100; // H30100
			DIAREA_ADDRESS = 0x30400;// H30400
			DOAREA_ADDRESS = 0x30410; // H30410
			AOBAREA_ADDRESS = 0xC00030; // HC00030
			AOSWAREA_ADDRESS = 0xC00020; // HC00020
			DOBAREA_ADDRESS = 0xC00000; // HC00000
            DOSWAREA_ADDRESS = 0xC00010;		// in memoria non volatile
            // The control byte sits at PROGRAM_START_ADDRESS. Bit 0 starts the program, and bits 1
            // to 4 are the commands sent by Reset, StopRuntime, Reboot and StopOS.
            PROGRAM_START_ADDRESS = 0xC00100;
            PROGRAM_START_BIT = 0;
            PROGRAM_RESET_BIT = 1;
            PROGRAM_STOPRUNTIME_BIT = 2;
            PROGRAM_RESETHARD_BIT = 3;
            PROGRAM_PROGRAMMINGMODE_BIT = 4;


			// InitPLCWCe applies these as MaxLength limits. They equal SIZE_WORKBUFFER (16384),
			// SIZE_NVWORKBUFFER (2048) and SIZE_SETPOINTBUFFER (0x8000 = 32768).
			WORKBUFFER_MAXLEN = 16384;
			BACKUPWORKBUFFER_MAXLEN = 2048;
			SETPOINTSBUFFER_MAXLEN = 32768;

            // ReadAndFillDiagnostics reads the same byte and bit as GENERALALARM_ADDRESS and
            // GENERALALARM_BIT: ALARMSAREA_ADDRESS + 7, bit 7.
            ALARMSAREA_ADDRESS = 0xC30000; // HC30000
            GENERALALARM_ADDRESS = 0xC30007;
            GENERALALARM_BIT = 7;
			ALARMSTRACEAREA_ADDRESS = 0xC30010;
			
            // Each exchange area is 0x800 = 2048 bytes. CalcExchangeTXAddresses and
            // CalcExchangeRXAddresses place variables from these bases and check the totals
            // against these sizes.
            XRXAREA_ADDRESS = 0x5D000;	// H5D000
            XTXAREA_ADDRESS = 0x5D800; // H5D800
            XTXAREA_SIZE = 0x800;
            XRXAREA_SIZE = 0x800;
            // 0x50000 + 8 = 0x50008. ResetDiagnostic zeroes 8 bytes from here.
            DIAGNOSTIC_ADDRESS = ADDRESS_TASKSTATE + 8;
            BKDIAGNOSTICSTART_ADDRESS = 0xC00138;
            // 512 bytes, the same as SIZE_SCHEDULERPROGRAMSLIST (0x200).
            SchedulerProgramList = new byte[512];
			RS485Buffer = new byte[SIZE_RS485CONFIGURATION];
            // Runs last, because it reads MaxAI, MaxDI, MaxDO, MaxAO, MaxAlarms and the three
            // *_MAXLEN fields set above.
            InitPLCWCe();
        }

        /// <summary>
        /// Adds one board per call. A local board is inserted after the existing local boards, and
        /// the ADC settings after it are shifted to open a gap for its channels. A remote board is
        /// appended, and its channels take the settings that follow every other board's channels.
        /// The method then assigns a slot, refreshes every ADC from this PLC and copies matching
        /// variable remarks onto the new board's pins. It always returns true.
        /// </summary>
        protected bool AddBoard(Board newBoard) {
            // NOTA: acuisisce per ogni Board solo il nuov board presente, dovranno essere richiamata n-Volte per elettettuare l'acquisizione di n-Board.
            int LocalBoards = this.Boards.Count - RemoteBoards();
            int i;

            if (newBoard.Remote == false) {
                // bordo locale
                // Modifica tabelle di Work
                // adegua la tabella delle F.e. al range per compensazioni lineari
                // inserisce sulle posizioni iniziali i nuovi TAB o li aggiunge al fondo
                if (newBoard.ADCs.Count > 0) {
                    // start is the total ADC count of the local boards already in Boards, which is
                    // the settings index of the new board's first channel.
                    int start = 0;
                    // determina l'indice della prima tabella a partire dal fondo:
                    // deve contare le tab solo della prima parte
                    foreach (Board w in this.Boards) {
                        if ((w.ADCs.Count != 0) && (w.Remote == false)) {
                            start += w.ADCs.Count;
                        }
                    }
                    // Each pass moves the entries above start up by one, copying from the end down
                    // so that nothing is overwritten before it is read. After k passes the old
                    // entries from start onward sit k places higher, and the last k fall off the
                    // end. Example: with 64 settings, start = 8 and k = 4, old 8..59 land at
                    // 12..63 and old 60..63 are dropped. Only the listed fields move; Name stays
                    // with its position.
                    for (int i2 = 0; i2 < newBoard.ADCs.Count; i2++) {
                        for (i = Settings.ADCsSettings.Count - 1; i > (start); i--) {
                            ((ADCSetting)Settings.ADCsSettings[i]).a = ((ADCSetting)Settings.ADCsSettings[i - 1]).a;
                            ((ADCSetting)Settings.ADCsSettings[i]).b = ((ADCSetting)Settings.ADCsSettings[i - 1]).b;
                            ((ADCSetting)Settings.ADCsSettings[i]).Samples = ((ADCSetting)Settings.ADCsSettings[i - 1]).Samples;
                            ((ADCSetting)Settings.ADCsSettings[i]).Type = ((ADCSetting)Settings.ADCsSettings[i - 1]).Type;
                            ((ADCSetting)Settings.ADCsSettings[i]).MinSample = ((ADCSetting)Settings.ADCsSettings[i - 1]).MinSample;
                            ((ADCSetting)Settings.ADCsSettings[i]).MaxSample = ((ADCSetting)Settings.ADCsSettings[i - 1]).MaxSample;
                            ((ADCSetting)Settings.ADCsSettings[i]).AvgRemote = ((ADCSetting)Settings.ADCsSettings[i - 1]).AvgRemote;
                        }
                    }
                    // Overwrites the k opened slots, start..start+k-1, with each new ADC's
                    // hardware type and default values.
                    for (int i4 = 0; i4 < newBoard.ADCs.Count; i4++) {
                        ((ADCSetting)Settings.ADCsSettings[i4 + start]).Type = ((ADC)newBoard.ADCs[i4]).CompatibleHardwareType;
                        ((ADCSetting)Settings.ADCsSettings[i4 + start]).SetDefault();
                    }
                }
                // aggiunge il nuovo Board nel PLC:
                Boards.Insert(LocalBoards, newBoard);
            }
            else {
                // bordo remotabile
                int bb = 0;
                // bb is the ADC count of every other board, local and remote, so a remote board's
                // channels follow all existing channels. bb plus the new board's ADC count must
                // stay within Settings.ADCsSettings.Count, or the indexer throws.
                foreach (Board w in this.Boards) {
                    if ((w != newBoard) && (w.ADCs.Count != 0))
                        bb += w.ADCs.Count;
                }
                // configura ADC
                for (int i2 = 0; i2 < newBoard.ADCs.Count; i2++) {
                    ((ADCSetting)Settings.ADCsSettings[i2 + bb]).Type = ((ADC)newBoard.ADCs[i2]).CompatibleHardwareType;
                    ((ADCSetting)Settings.ADCsSettings[i2 + bb]).SetDefault();
                }
                // aggiunge il nuovo Board nel PLC in coda gia' presente
                Boards.Add(newBoard);
            }
            // Runs after the insertion, so the new board is already in the collection when names
            // and slots are assigned.
            Boards.AdjustName();
            if (newBoard.Remote == false)
                newBoard.Slot = Boards.NextAvailableSlot(newBoard);
            else
                newBoard.RemoteSlot = Boards.NextAvailableRemoteSlot(newBoard);

            // Covers the ADCs of every board, not only the new one.
            foreach (ADC adc in Boards.ADCs) {
                // fa riferimento ad una universale di riferimento conosciuta dal plc
                adc.FillVariableByEU(this);
            }
            // Setta i Remarks delle variabili allineandoli a quella del PLC
            ArrayList BoardsPins = new ArrayList();
            // Gathers all four pin kinds of the new board so that one loop can handle them.
            BoardsPins.AddRange(newBoard.ADCs);
            BoardsPins.AddRange(newBoard.DACs);
            BoardsPins.AddRange(newBoard.DIs);
            BoardsPins.AddRange(newBoard.DOs);
            foreach (IO pin in BoardsPins) {
                foreach (Variable v in this.Variables) {
                    if (v is IOVariable) {
                        // Matches by exact, case-sensitive name and copies only non-empty remarks.
                        // If several IOVariables share a name, the last one in Variables wins.
                        if ((v as IOVariable).Name == pin.Name) {
                            if ((v as IOVariable).Remark != "")
                                pin.Remark = (v as IOVariable).Remark;
                        }
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// Resets the PLC model to its defaults: scheduling limits, event lists, empty boards,
        /// memory-area allocators with fixed limits, settings, upload flags, and the full default
        /// variable set with running IDs. It discards any existing boards, variables and
        /// allocations.
        /// </summary>
        protected virtual void InitPLCWCe() {
            // init DDC paramters
            UniqueIDCounter = 0;
            // Both the local bus and the remote slot limits come from RS485_MAXMESSAGES, which is
            // 62.
            MaxBusSlots = RS485_MAXMESSAGES;
            // 27102006 corretto uso interno della variable MaxBusSlots
            MaxRemoteSlots = RS485_MAXMESSAGES;
            Area = "";
            PLCCompilerSettings = new PLCCompilerSettings();

            // init private wed7 real time parameters
            // init reset alarms
            Power = new ArrayList();
            // Five PowerEvent entries.
            Power.Add(new PowerEvent());
            Power.Add(new PowerEvent());
            Power.Add(new PowerEvent());
            Power.Add(new PowerEvent());
            Power.Add(new PowerEvent());

            // init ammontare degli allarmi di debug
            DebugAlarms = new ArrayList();
            // Always 64 debug alarm entries, regardless of MaxAlarms.
            for (int i = 0; i < 64; i++) {
                DebugAlarms.Add(new AllEvent());
            }
			Scheduling = new ArrayList();
			AdvancedUsername = "<ADVANCED_USERNAME>";
			AdvancedPassword = "<ADVANCED_PASSWORD>";
            Watches = new ArrayList();
			DownloadDate = System.DateTime.MinValue;
            FirstDebugTime = false;
            Remark = "";
            CompilerDiagnostic.Reset();
            Boards = new Boards();
            // The is test is also true for any type that derives from DDCModuloWce.
            if (this is DDCModuloWce)
                CPUType = CPUTypes.CPU_WCE;
            else
                CPUType = CPUTypes.CPU_BECKHOFF;
			// The limits come from the *_MAXLEN fields the constructor set: 2048 for the backup
			// buffer and 16384 for the work buffer.
			BackupWorkBuffer = new DynamicAllocator();
			BackupWorkBuffer.MaxLength = BACKUPWORKBUFFER_MAXLEN;// 1024*4 da utilizzare -size(FollowPlcLog)
			WorkBuffer = new DynamicAllocator();
			WorkBuffer.MaxLength = WORKBUFFER_MAXLEN;// Size Logico Workbuffer
           
			SetpointsBuffer = new DynamicAllocator();
			SetpointsBuffer.MaxLength = SETPOINTSBUFFER_MAXLEN;

			// GetConstantBuffer sizes its buffer as CVArea.MaxLength + CVBitArea.MaxLength, which
			// is 1024 + 1024 = 2048 with these values.
			CVArea = new DynamicAllocator();
			CVArea.MaxLength = 1024 * 1;
			VVArea = new DynamicAllocator();
			VVArea.MaxLength = 1024 * 1;
			SVArea = new DynamicAllocator();
			SVArea.MaxLength = 256; 
			NVVArea = new DynamicAllocator();
			NVVArea.MaxLength = 16 * 1; 
			VMArea = new DynamicAllocator();
			VMArea.MaxLength = 2048 * 1;
			
			ReservedArea1 = new DynamicAllocator(); 
			ReservedArea2 = new DynamicAllocator();
			ReservedArea3 = new DynamicAllocator();
			
			CVBitArea = new DynamicBitAllocator();
			CVBitArea.MaxLength = 1024 * 1;
			VVBitArea = new DynamicBitAllocator();
			VVBitArea.MaxLength = 1024 * 1;
            NVVBitArea = new DynamicBitAllocator();
			NVVBitArea.MaxLength =16*1;
			VMBitArea = new DynamicBitAllocator();
			VMBitArea.MaxLength = 2048 * 1;
			SVBitArea = new DynamicBitAllocator();
			SVBitArea.MaxLength = 256 * 1; 

            Master = false;
			// Settings must exist, with its back reference to this PLC, before the ADC settings
			// loop below adds to it.
			Settings = new PLCSettings();
			Settings.Plc = this;

			ProgramsFile = new ArrayList();
			ProgramsFileTypes = new ArrayList();
			m_variables = new ArrayList();

			Code = 1;
			OpenPrograms = new ArrayList();

			
			Upload = true;
            // il plc crea sempre il file di salvataggio dei programmi
			UploadPrograms = true;
			UploadField = true;
			UploadSetpoints =true;
			Settings.Upload = true;

            int type;
            // Allocazione variabili di I/O


            // Ingressi analogici ingegnerizzati firmware V1.1 0-10 V User Units
            type = 1;



            // AI ADC Settings
            for (int i = 0; i < MaxAI; i++) {
                ADCSetting ADCsSettings = new ADCSetting();
                Settings.ADCsSettings.Add(ADCsSettings);
                ADCsSettings.Name = AIEUAREA_STRING + (i + 1).ToString();
                ADCsSettings.Type = ADCSetting.ADCChannelType.INPUT_010V;
                ADCsSettings.SetDefault();
            }

			// Read-only digital inputs named DI.1 and up. With MaxDI = 128 they take IDs 1..128.
			for (int i = 0; i < MaxDI; i++) {
                IOVariable v = new IOVariable();
                v.Name = "DI." + (i + 1);
				v.Type = Pin.Types.BOOL;
				v.Address = v.Name;
				v.Readable = true;
				v.Writeable = false;
				v.ZeroText = "OFF";
				v.OneText = "ON";
				v.ID = type;
                type++;
				Variables.Add(v);
			}
			// Writable digital outputs, IDs 129..256.
			for (int i = 0; i < MaxDO; i++) {
                IOVariable v = new IOVariable();
                v.Name = "DO." + (i + 1);
				v.Type = Pin.Types.BOOL;
				v.Address = v.Name;
				v.Readable = true;
				v.Writeable = true;
				v.ZeroText = "OFF";
				v.OneText = "ON";
				v.ID = type;
                type++;
				Variables.Add(v);
			}
			// DOM outputs, IDs 257..384.
			for (int i = 0; i < MaxDO; i++) {
                IOVariable v = new IOVariable();
                v.Name = "DOM." + (i + 1);
				v.Type = Pin.Types.BOOL;
				v.Address = v.Name;
				v.Readable = true;
				v.Writeable = true;
				v.ZeroText = "OFF";
				v.OneText = "ON";
				v.ID = type;
                type++;
				Variables.Add(v);
			}
			// SWDO switches showing AUTO/MAN instead of OFF/ON, IDs 385..512.
			for (int i = 0; i < MaxDO; i++) {
                IOVariable v = new IOVariable();
                v.Name = "SWDO." + (i + 1);
				v.Type = Pin.Types.BOOL;
				v.Address = v.Name;
				v.Readable = true;
				v.Writeable = true;
				v.ZeroText = "AUTO";
				v.OneText = "MAN";
				v.ID = type;
                type++;
				Variables.Add(v);
			}
			//numintero
			for (int i = 0; i < MaxAI; i++) {
                // Read-only signed analog inputs limited to the Int16 range and shown with 2
                // digits, IDs 513..576.
                IOVariable v = new IOVariable();
                v.Name = "AI." + (i + 1);
				v.Type = Pin.Types.INT;
				v.Address = v.Name;
				v.Readable = true;
				v.Writeable = false;
				v.ID = type;
                type++;
				// limiti dell'area memoria cui va a scrivere il DDC (AIBIN)

				v.MinValue = Int16.MinValue;
				v.MaxValue = Int16.MaxValue;
				v.Digits = 2;
				Variables.Add(v);
			}
			// Analog outputs scaled to percent: a raw value of 32768 shows as 32768 / 655.35 ≈
			// 50.0 %, and writing 100 % gives 65535. IDs 577..640.
			for (int i = 0; i < MaxAO; i++) {
                IOVariable v = new IOVariable();
                v.Name = "AO." + (i + 1);
				v.Type = Pin.Types.UINT;
				v.Address = v.Name;
				v.Readable = true;
				v.Writeable = true;
				v.ID = type;
                type++;
				v.Formula = "Me/655.35";
				v.InvFormula = "Me*655.35";
				v.EU = "%";
				v.Digits = 1;
				v.MinValue = 0;
				v.MaxValue = UInt16.MaxValue;
				Variables.Add(v);
			}
			// AOD booleans, IDs 641..704.
			for (int i = 0; i < MaxAO; i++) {
                IOVariable v = new IOVariable();
                v.Name = "AOD." + (i + 1) ;
				v.Type = Pin.Types.BOOL;
				v.Address = v.Name;
				v.Readable = true;
				v.Writeable = true;
				v.ZeroText = "OFF";
				v.OneText = "ON";
				v.ID = type;
                type++;
				Variables.Add(v);
			}

			// Raw ADC readings, shown as percent with no inverse formula and not writable, IDs
			// 705..768.
			for (int i = 0; i < MaxAI; i++) {
                IOVariable v = new IOVariable();
                v.Name = "ADC." + (i + 1);
				v.Type = Pin.Types.UINT;
				v.Address = v.Name;
				v.Readable = true;
				v.Writeable = false;
				v.ID = type;
                type++;
				v.Formula = "Me/655.35";
				v.InvFormula = "";
				v.EU = "%";
				v.Digits = 1;
				v.MinValue = 0;
				v.MaxValue = UInt16.MaxValue;
				Variables.Add(v);
			}
			// <-- usecases 023
			// stessa cosa per le uscite

			for (int i = 0; i < MaxAO; i++) {
                // AOM outputs, scaled like AO, IDs 769..832.
                IOVariable v = new IOVariable();
                v.Name = "AOM." + (i + 1);
				v.Type = Pin.Types.UINT;
				v.Address = v.Name;
				v.Readable = true;
				v.Writeable = true;
				v.ID = type;
                type++;
				v.Formula = "Me/655.35";
				v.InvFormula = "Me*655.35";
				v.EU = "%";
				v.Digits = 1;
				v.MinValue = 0;
				v.MaxValue = UInt16.MaxValue;
				Variables.Add(v);
			}
			// SWAO AUTO/MAN switches, IDs 833..896.
			for (int i = 0; i < MaxAO; i++) {
                IOVariable v = new IOVariable();
                v.Name = "SWAO." + (i + 1) ;
				v.Type = Pin.Types.BOOL;
				v.Address = v.Name;
				v.Readable = true;
				v.Writeable = true;
				v.ZeroText = "AUTO";
				v.OneText = "MAN";
				v.ID = type;
                type++;
				Variables.Add(v);
			}

            #region Allocazione degli eventi
            // Allocazione degli eventi variabili di tipo boolean
            AlarmVariable s = null;
            // primo counts 0..7 and secondo advances every eight alarms, giving names
            // EV.secondo.primo. With MaxAlarms = 64 the IDs are 897..960.
            int primo = 0;
            int secondo = 0;
            for (int i = 0; i < MaxAlarms; i++) {
                s = new AlarmVariable();
                s.Name = "EV." + secondo.ToString() + "." + primo.ToString();
                s.Type = Pin.Types.BOOL;
                s.Address = s.Name;
                s.Readable = true;
                s.Writeable = true;
                s.ZeroText = "";
                s.OneText = "ALARM";
                s.ID = type;
                type++;
                Variables.Add(s);
                // Only the last alarm, EV.7.7 when MaxAlarms is 64, gets this remark.
                if (i == MaxAlarms - 1)
                    s.Remark = "System Alarm";
                // Example: i = 7 gives EV.0.7; primo then reaches 8 and wraps, so i = 8 gives
                // EV.1.0.
                primo++;
                if (primo == 8) {
                    primo = 0;
                    secondo++;
                }
            }
            #endregion Allocazione degli eventi
			// Variabili di sistema e costanti
			MemoryVariable sV;
			// Fourteen protected, read-only ROM constants follow, with IDs 961..974 under the
			// constructor's counts. Each is passed to Allocate before being added to Variables.
			// Because they are MemoryVariables, GetConstantBuffer writes their values into the
			// constant buffer.
			sV = new MemoryVariable();
			sV.Name = "True";
			sV.ID = type;
			type++;
			sV.MemoryType = Variable.MemoryTypes.ROM;
			sV.Readable = true;
			sV.Protected = true;
			sV.Writeable = false;
			sV.DefaultValue = "1";
			sV.Type = Pin.Types.BOOL;
			Allocate(sV);
			Variables.Add(sV);
			sV = new MemoryVariable();
			sV.ID =type;
			type++;
			sV.Name = "False";
			sV.Protected = true;
			sV.MemoryType = Variable.MemoryTypes.ROM;
			sV.Readable = true;
			sV.Writeable = false;
			sV.DefaultValue = "0";
			sV.Type = Pin.Types.BOOL;
			Allocate(sV);
			Variables.Add(sV);
			sV = new MemoryVariable();
			sV.Name = "Inverno";
			sV.ID = type;
			type++;
			sV.MemoryType = Variable.MemoryTypes.ROM;
			sV.Readable = true;
			sV.Protected = true;
			sV.Writeable = false;
			sV.DefaultValue = "1";
			sV.Type = Pin.Types.BOOL;
			Allocate(sV);
			Variables.Add(sV);
			sV = new MemoryVariable();
			sV.ID =type;
			type++;
			sV.Name = "Estate";
			sV.Protected = true;
			sV.MemoryType = Variable.MemoryTypes.ROM;
			sV.Readable = true;
			sV.Writeable = false;
			sV.DefaultValue = "0";
			sV.Type = Pin.Types.BOOL;
			Allocate(sV);
			Variables.Add(sV);
			sV = new MemoryVariable();
			sV.Name = "Caldo";
			sV.ID = type;
			type++;
			sV.MemoryType = Variable.MemoryTypes.ROM;
			sV.Readable = true;
			sV.Protected = true;
			sV.Writeable = false;
			sV.DefaultValue = "1";
			sV.Type = Pin.Types.BOOL;
			Allocate(sV);
			Variables.Add(sV);
			sV = new MemoryVariable();
			sV.ID =type;
			type++;
			sV.Name = "Freddo";
			sV.Protected = true;
			sV.MemoryType = Variable.MemoryTypes.ROM;
			sV.Readable = true;
			sV.Writeable = false;
			sV.DefaultValue = "0";
			sV.Type = Pin.Types.BOOL;
			Allocate(sV);
			Variables.Add(sV);
			sV = new MemoryVariable();
			sV.Name = "Inversa";
			sV.ID = type;
			type++;
			sV.MemoryType = Variable.MemoryTypes.ROM;
			sV.Readable = true;
			sV.Protected = true;
			sV.Writeable = false;
			sV.DefaultValue = "1";
			sV.Type = Pin.Types.BOOL;
			Allocate(sV);
			Variables.Add(sV);
			sV = new MemoryVariable();
			sV.ID =type;
			type++;
			sV.Name = "Diretta";
			sV.Protected = true;
			sV.MemoryType = Variable.MemoryTypes.ROM;
			sV.Readable = true;
			sV.Writeable = false;
			sV.DefaultValue = "0";
			sV.Type = Pin.Types.BOOL;
			Allocate(sV);
			Variables.Add(sV);
			sV = new MemoryVariable();
			// The six zero constants differ only in type: SINT, USINT, INT, UINT, DINT and UDINT.
			sV.Name = "ZeroB";
			sV.ID = type;
			type++;
			sV.MemoryType = Variable.MemoryTypes.ROM;
			sV.Readable = true;
			sV.Protected = true;
			sV.Writeable = false;
			sV.DefaultValue = "0";
			sV.Type = Pin.Types.SINT;
			Allocate(sV);
			Variables.Add(sV);
			sV = new MemoryVariable();
			sV.Name = "ZeroSB";
			sV.ID = type;
			type++;
			sV.MemoryType = Variable.MemoryTypes.ROM;
			sV.Readable = true;
			sV.Protected = true;
			sV.Writeable = false;
			sV.DefaultValue = "0";
			sV.Type = Pin.Types.USINT;
			Allocate(sV);
			Variables.Add(sV);
			sV = new MemoryVariable();
			sV.Name = "ZeroS";
			sV.ID =type;
            type++;
			sV.MemoryType = Variable.MemoryTypes.ROM;
			sV.Readable = true;
			sV.Protected = true;
			sV.Writeable = false;
			sV.DefaultValue = "0";
			sV.Type = Pin.Types.INT;
			Allocate(sV);
			Variables.Add(sV);
			sV = new MemoryVariable();
			sV.Name = "ZeroUS";
			sV.ID = type;
			type++;
			sV.MemoryType = Variable.MemoryTypes.ROM;
			sV.Readable = true;
			sV.Protected = true;
			sV.Writeable = false;
			sV.DefaultValue = "0";
			sV.Type = Pin.Types.UINT;
			Allocate(sV);
			Variables.Add(sV);
			sV = new MemoryVariable();
			sV.Name = "ZeroL";
			sV.ID = type;
			type++;
			sV.MemoryType = Variable.MemoryTypes.ROM;
			sV.Readable = true;
			sV.Protected = true;
			sV.Writeable = false;
			sV.DefaultValue = "0";
			sV.Type = Pin.Types.DINT;
			Allocate(sV);
			Variables.Add(sV);
			sV = new MemoryVariable();
			sV.Name = "ZeroUL";
			sV.ID = type;
			type++;
			sV.MemoryType = Variable.MemoryTypes.ROM;
			sV.Readable = true;
			sV.Protected = true;
			sV.Writeable = false;
			sV.DefaultValue = "0";
			sV.Type = Pin.Types.UDINT;
			Allocate(sV);
			Variables.Add(sV);
		}

		/// <summary>
		/// A linear search that returns the first variable with a matching ID, or null if there is
		/// none. The RX version works the same way on RXVariables.
		/// </summary>
		public Variable GetVariableTXByID(int ID) {
			foreach (XExchangeIOVariable v in TXVariables) 
				if (v.ID == ID) 
					return v;
			return null;
		}
		public Variable GetVariableRXByID(int ID) {
			foreach (XExchangeIOVariable v in RXVariables) 
				if (v.ID == ID) 
					return v;
			return null;
		}

        /// <summary>
        /// Compares names by upper-casing both sides, so the match ignores case. A null name throws
        /// at ToUpper.
        /// </summary>
        public XExchangeIOVariable GetVariableTXByName(string name) {
            string uuname = name.ToUpper();
            foreach (XExchangeIOVariable v in TXVariables)
                if (v.Name.ToUpper() == uuname)
                    return v;
            return null;
        }

        public XExchangeIOVariable GetVariableRXByName(string name) {
            string uuname = name.ToUpper();
            foreach (XExchangeIOVariable v in RXVariables)
                if (v.Name.ToUpper() == uuname)
                    return v;
            return null;
        }


		/// <summary>
		/// Definisce il tempo di ciclo del Runtime
		/// equivale al tempo di Dispatch dello scheduler (in us).
		/// </summary>
		public uint PLCCycleus {
			// Rebuilds bytes 0..3 into a uint in the machine's byte order, the same order the
			// setter writes.
			get {
                int addr = 0;
                return System.BitConverter.ToUInt32(new byte[] { RTConfigurationBuffer[addr], RTConfigurationBuffer[addr + 1], RTConfigurationBuffer[addr + 2], RTConfigurationBuffer[addr + 3] }, 0);
			}
			// Splits the value with BitConverter and stores its four bytes at offsets 0..3.
			set {
                byte[] tmp;
                int addr = 0;
                tmp = System.BitConverter.GetBytes(value);
                RTConfigurationBuffer[addr] = tmp[0];
                RTConfigurationBuffer[addr + 1] = tmp[1];
                RTConfigurationBuffer[addr + 2] = tmp[2];
                RTConfigurationBuffer[addr + 3] = tmp[3];
            }
		}

        public bool AutoSaveNVRAM {
            // Bit 1 (mask 0x02) of byte 9.
            get {
                if ((RTConfigurationBuffer[9] & 2) != 0)
                    return true;
                else
                    return false;
            }
            // Clearing uses the mask 0xFD, so the other bits of byte 9 are left as they are.
            set {
                if (value)
                    RTConfigurationBuffer[9] |= 2;
                else
                    RTConfigurationBuffer[9] &= (0xFF - 0x2);
            }
        }

		/// <summary>
		/// Definisce il tempo di avvio dei logici 
		/// </summary>
		public uint PLCRunDelayus {
			// The same encoding as PLCCycleus, at bytes 4..7.
			get {
                int addr = 4;
                return System.BitConverter.ToUInt32(new byte[] { RTConfigurationBuffer[addr], RTConfigurationBuffer[addr + 1], RTConfigurationBuffer[addr + 2], RTConfigurationBuffer[addr + 3] }, 0);
			}
			set {
                byte[] tmp;
                int addr = 4;
                tmp = System.BitConverter.GetBytes(value);
                RTConfigurationBuffer[addr] = tmp[0];
                RTConfigurationBuffer[addr + 1] = tmp[1];
                RTConfigurationBuffer[addr + 2] = tmp[2];
                RTConfigurationBuffer[addr + 3] = tmp[3];
            }
		}

        /// <summary>
        /// A single byte at offset 12, stored unchanged.
        /// </summary>
        public byte ModbusDDCCode {
            get {
                int addr = 12;
                return RTConfigurationBuffer[addr];
            }
            set {
                int addr = 12;
                RTConfigurationBuffer[addr] = value;
            }
        }

		/// <summary>
		/// Builds a runtime-only HMI node for the PLC clock at ADDRESS_CLOCK and adds it to the
		/// group. The node is tagged with this PLC's UniqueID.
		/// </summary>
		public override void GenerateClock2HMINode(ref HMINodeGroup group) {
            HMIClockNode n1 = new HMIClockNode();
            n1.Export = true;
            n1.Code = Code;
            n1.Address = ADDRESS_CLOCK;
            n1.Type = Pin.Types.TIME;
            n1.CanonicalType = Pin.Types.TIME;
            n1.AccessRights = HMI.AccessRights.Runtime | HMI.AccessRights.Only;
            n1.SamplingTime = 5000;
            n1.Name = "ClockTime";
            n1.Remark = App.Resources.GetString("STRING_HMICLOCK_REMARK");
            // 16 bytes: four 4-byte fields.
            n1.Len = 4 * 4;
			HMINode.HMIID_SetPLCCode(ref n1.HMIID, UniqueID);
            HMINode.HMIID_SetBlockCode(ref n1.HMIID, 0x820001);
			HMINode.HMIID_SetSubCode(ref n1.HMIID, 0);
            n1.Category = HMI.Categories.CLOCK;
            n1.Xaml = XamlCreator.GetParametrizedXaml(XamlCreator.ObjType.STRING, this.Remark);
            group.AddNode(n1);
        }

        #region Serial Funcions
        /// <summary>
        /// Slot n takes 12 bytes starting at 16 + n * 12. Example: n = 2 covers 40..51, with the
        /// baud rate at 42..45. The layout is the port, a zero byte, the baud rate, stop bits,
        /// parity, then four bytes whose first holds the protocol.
        /// </summary>
        public void SetSerial(int n, byte comport, uint baudrate, byte stopbits, byte parity, byte protocol ) {
            int addr;
            byte[] tmp;
            addr = 16 + n * 12;
            RTConfigurationBuffer[addr] = comport;
            // Byte 1 of the slot is always written as zero.
            RTConfigurationBuffer[addr + 1] = 0;

            tmp = BitConverter.GetBytes(baudrate);
            RTConfigurationBuffer[addr + 2] = tmp[0];
            RTConfigurationBuffer[addr + 3] = tmp[1];
            RTConfigurationBuffer[addr + 4] = tmp[2];
            RTConfigurationBuffer[addr + 5] = tmp[3];
            RTConfigurationBuffer[addr + 6] = stopbits;
            RTConfigurationBuffer[addr + 7] = parity;
            // Bytes 8..11 are cleared before the protocol is ORed into byte 8, so the new protocol
            // replaces the old one rather than merging with it.
            RTConfigurationBuffer[addr + 8] = 0;
            RTConfigurationBuffer[addr + 9] = 0;
            RTConfigurationBuffer[addr + 10] = 0;
            RTConfigurationBuffer[addr + 11] = 0;
            RTConfigurationBuffer[addr + 8] |= (protocol);

        }
        /// <summary>
        /// Reads back the layout SetSerial writes. Only the low four bits of byte 8 are returned as
        /// the protocol.
        /// </summary>
        public void  GetSerial(int n, out byte comport, out uint baudrate, out byte stopbits, out byte parity, out byte protocol) {
            int addr;
            addr = 16 + n * 12;
            comport = RTConfigurationBuffer[addr];
            baudrate = BitConverter.ToUInt32(new byte[] {RTConfigurationBuffer[addr + 2], RTConfigurationBuffer[addr + 3], RTConfigurationBuffer[addr + 4], RTConfigurationBuffer[addr + 5]}, 0);
            stopbits = RTConfigurationBuffer[addr + 6];
            parity = RTConfigurationBuffer[addr + 7];
            protocol = (byte)(RTConfigurationBuffer[addr + 8] & 0x0F);
            
        }
        #endregion
        #region ModbusTCP Serial Funcions
        public ushort ModbusTCPTCPPort {
            // Port stored in two bytes at 64..65.
            get {
                int addr = IO_MESSAGE_LEN;
                return System.BitConverter.ToUInt16(new byte[] { RTConfigurationBuffer[addr], RTConfigurationBuffer[addr + 1] }, 0);
            }
            set {
                byte[] tmp;
                int addr = IO_MESSAGE_LEN;
                tmp = System.BitConverter.GetBytes(value);
                RTConfigurationBuffer[addr] = tmp[0];
                RTConfigurationBuffer[addr + 1] = tmp[1];
            }
        }
        public ushort ModbusTCPMaxClients {
            // Client limit stored at 66..67, right after the port.
            get {
                int addr = IO_MESSAGE_LEN + 2;
                return System.BitConverter.ToUInt16(new byte[] { RTConfigurationBuffer[addr], RTConfigurationBuffer[addr + 1] }, 0);
            }
            set {
                byte[] tmp;
                int addr = IO_MESSAGE_LEN + 2;
                tmp = System.BitConverter.GetBytes(value);
                RTConfigurationBuffer[addr] = tmp[0];
                RTConfigurationBuffer[addr + 1] = tmp[1];
            }
        }


        public bool ModbusTCPEnabled {
            // Flag byte at 64 + 8 = 72, bit 0.
            get {
                if ((RTConfigurationBuffer[IO_MESSAGE_LEN + 2 + 2 + 2 + 2] & 0x01) != 0)
                    return true;
                else
                    return false;
            }
            set {
                if (value)
                    RTConfigurationBuffer[IO_MESSAGE_LEN + 2 + 2 + 2 + 2] |= 0x01; // Enabled
                else
                    RTConfigurationBuffer[IO_MESSAGE_LEN + 2 + 2 + 2 + 2] &= (0xFF - 0x01);
            }
        }

        public bool ModbusFirewallEnabled {
            // Shares byte 72 with ModbusTCPEnabled and uses bit 1, so the two flags can be set
            // independently.
            get {
                if ((RTConfigurationBuffer[IO_MESSAGE_LEN + 2 + 2 + 2 + 2] & 0x02) != 0)
                    return true;
                else
                    return false;
            }
            set {
                if (value)
                    RTConfigurationBuffer[IO_MESSAGE_LEN + 2 + 2 + 2 + 2] |= 0x02; // Enabled
                else
                    RTConfigurationBuffer[IO_MESSAGE_LEN + 2 + 2 + 2 + 2] &= (0xFF - 0x02);
            }
        }
        #endregion

        #region Ethernet Properties

        /// <summary>
        /// Each interface has a 34-byte block starting at 108, and its flag byte is the block's
        /// first byte. Example: index 1 uses byte 142. This bit is bit 0.
        /// </summary>
        public void SetNetworkToRuntime(int index, bool value) {
            if (value)
                RTConfigurationBuffer[108 + index * 34] |= 0x01;
            else
                RTConfigurationBuffer[108 + index * 34] &= (0xFF - 0x01);
        }

        public bool GetNetworkToRuntime(int index) {
            if ((RTConfigurationBuffer[108 + index * 34] & 0x01) != 0)
                return true;
            else
                return false;
        }

        /// <summary>
        /// Bit 1 of the same flag byte.
        /// </summary>
        public void SetDHCP(int index, bool value) {
            if (value)
                RTConfigurationBuffer[108 + index * 34] |= 0x02;
            else
                RTConfigurationBuffer[108 + index * 34] &= (0xFF - 0x02);
        }

        public bool GetDHCP(int index) {
            if ((RTConfigurationBuffer[108 + index * 34] & 0x02) != 0)
                return true;
            else
                return false;
        }


        /// <summary>
        /// The address blocks within an interface start at 112 (IP), 118 (mask), 124 (gateway), 130
        /// (primary DNS) and 136 (secondary DNS). Octets 0..3 fill four of each six-byte step.
        /// </summary>
        public byte GetIP(int index, int octet) {
            return RTConfigurationBuffer[112 + octet + index * 34];
        }
        public void SetIP(int index, int octet, byte value) {
            RTConfigurationBuffer[112 + octet + index * 34] = value;
        }
        public byte GetMask(int index, int octet) {
            return RTConfigurationBuffer[118 + octet + index * 34];
        }
        public void SetMask(int index, int octet, byte value) {
            RTConfigurationBuffer[118 + octet + index * 34] = value;
        }
        public byte GetGateway(int index, int octet) {
            return RTConfigurationBuffer[124 + octet + index * 34];
        }
        public void SetGateway(int index, int octet, byte value) {
            RTConfigurationBuffer[124 + octet + index * 34] = value;
        }
        public byte GetDNSP(int index, int octet) {
            return RTConfigurationBuffer[130 + octet + index * 34];
        }
        public void SetDNSP(int index, int octet, byte value) {
            RTConfigurationBuffer[130 + octet + index * 34] = value;
        }
        public byte GetDNSS(int index, int octet) {
            return RTConfigurationBuffer[136 + octet + index * 34];
        }
        public void SetDNSS(int index, int octet, byte value) {
            RTConfigurationBuffer[136 + octet + index * 34] = value;
        }

        #endregion
        /// <summary>
        /// Integer division truncates: 10000 µs gives 10, and 1500 µs gives 1.
        /// </summary>
        public override int SchedulingMilliseconds() {
            // scheduler in microsec non ms
            return (int)(PLCCycleus / 1000);
        }
        #region Runtime Control Commands
        internal override string GetCompatibleSource() {
            return "ddcwce";
        }

        public override string GetCPUDescription() {
            return "CPU-WCE";
        }
        /// <summary>
        /// Sets the programming-mode bit. Any exception is swallowed, and nothing reports failure
        /// to the caller.
        /// </summary>
        public override void StopOS() {
            try {
                App.Channel.SRBitMemory(this.LastWrittenCode, PROGRAM_START_ADDRESS, PROGRAM_PROGRAMMINGMODE_BIT, true);
            }
            catch { }
        }
        /// <summary>
        /// Sets the reset bit. It returns false only when the channel call throws.
        /// </summary>
        public override bool Reset() {
            try {
                App.Channel.SRBitMemory(this.LastWrittenCode, PROGRAM_START_ADDRESS, PROGRAM_RESET_BIT, true);
                return true;
            }
            catch { }
            return false;
        }
        /// <summary>
        /// Counts the boards whose Remote flag is false.
        /// </summary>
        public int GetLocalBoards() {
            int number=0;
            foreach (object b in Boards) {
                if (((Board)b).Remote==false)
                   number++;
            }
            return number;
        }
        /// <summary>
        /// Sets the hard-reset bit. It returns true unless the call throws.
        /// </summary>
        public bool Reboot() {
            try {
                App.Channel.SRBitMemory(this.LastWrittenCode, PROGRAM_START_ADDRESS, PROGRAM_RESETHARD_BIT, true);
                return true;
            }
            catch { }
            return false;
        }
       
        /// <summary>
        /// Sets the stop-runtime bit, with the same error handling as Reboot.
        /// </summary>
        public bool StopRuntime() {
            try {
                App.Channel.SRBitMemory(this.LastWrittenCode, PROGRAM_START_ADDRESS, PROGRAM_STOPRUNTIME_BIT, true);
                return true;
            }
            catch { }
            return false;
        }
        #endregion
        #region DebugDiagnostics
        /// <summary>
        ///  al momento del debug ottiene il byte della diagnostica:
        /// come prima cosa legge diag.DiagnosticGenerale: status diagnositca digitale
        /// lo mette sul Label di stato generale
        /// 1 e' attivo 0 e' spento
        /// il msb ha il significato di tutti i bit in AND tra di loro che se 1 vuol dire che nessuna zona ha problemi
        /// </summary>
        public override bool ReadAndFillDiagnostics() {
            // Reads the single byte at ALARMSAREA_ADDRESS + 7.
            byte[] buff1 = new Byte[1];
            if (App.Channel.ReadMemory(Code, ALARMSAREA_ADDRESS + 7, 1, ref buff1)) {
                // ComGlobalStatus records only whether the read succeeded.
                this.ComGlobalStatus = true;
                // DiagnosticGlobalStatus is false when bit 7 is set and true when it is clear.
                if ((buff1[0] & 0x80) == 0x80) {
                    this.DiagnosticGlobalStatus = false;
                }
                else {
                    this.DiagnosticGlobalStatus = true;
                }
                return true;
            }
            else {
                this.ComGlobalStatus = false;
                return false;
            }
        }

        /// <summary>
        /// Zeroes 8 bytes at BKDIAGNOSTICSTART_ADDRESS and then 8 bytes at DIAGNOSTIC_ADDRESS,
        /// pausing 25 ms after each write. App.MainForm.m_writingpossible is set true for the
        /// duration of the writes and false afterwards.
        /// </summary>
        public override void ResetDiagnostic() {
            App.MainForm.m_writingpossible = true;
            Byte[] b_string;
            // azzera il buffer di update degli stati di diagnositca
            b_string = new Byte[8];
            App.Channel.WriteRam(LastWrittenCode, BKDIAGNOSTICSTART_ADDRESS, b_string);
            System.Threading.Thread.Sleep(25); 
            // azzera il buffer che riceve gli stati
            b_string = new Byte[8];
            App.Channel.WriteRam(LastWrittenCode, DIAGNOSTIC_ADDRESS, b_string);
            System.Threading.Thread.Sleep(25);
            App.MainForm.m_writingpossible = false;
        }
        #endregion
        #region Compiling Tools

        /// <summary>
        /// Writes a fixed text file of semicolon comment lines and NAME=hex entries. The values are
        /// literals and are not taken from this class's address fields.
        /// </summary>
        public override void CreateDefaultLinkerFile(string path) {

            // FileMode.Create replaces any existing file at LinkerFilePath.
            FileStream fs = new FileStream(LinkerFilePath, FileMode.Create);
            StreamWriter mytw = new StreamWriter(fs);
            mytw.WriteLine(";=============================================================================");
            mytw.WriteLine(";PLC Sketch - DEFAULT LINKER FILE");
            mytw.WriteLine(";=============================================================================");
            mytw.WriteLine("");
            mytw.WriteLine(";==========================================================");
            mytw.WriteLine(";AREA DI MEMORIA COSTANTI (FLASH)");
            mytw.WriteLine(";Area di allocazione Costanti");
			mytw.WriteLine("CVAREA_ADDRESS=18C00");
			mytw.WriteLine("CVAREA_LEN=00300");
            mytw.WriteLine(";Area di allocazione Costanti tipo Bit(bool) contigua");
 			mytw.WriteLine("CVBITAREA_LEN=00100");
            mytw.WriteLine(";==========================================================");
            mytw.WriteLine(";==========================================================");
            mytw.WriteLine(";AREA DI MEMORIA VOLATILE");
            mytw.WriteLine(";Area di allocazione Variabili Volatili");
			mytw.WriteLine("VVAREA_ADDRESS=54000");
			mytw.WriteLine("VVAREA_LEN=01000");
            mytw.WriteLine(";Area di allocazione Variabili tipo Bit(bool) Volatili contigua");
 			mytw.WriteLine("VVBITAREA_LEN=00100");
            mytw.WriteLine(";Area di allocazione I/O programmi Memoria Volatile");
			mytw.WriteLine("VMAREA_ADDRESS=55100");
			mytw.WriteLine("VMAREA_LEN=01800");
			mytw.WriteLine(";Area Memoria Bit Volatile (Allocazione I/O programmi) contigua");
			mytw.WriteLine("VMBITAREA_LEN=01700");
            mytw.WriteLine(";Area di allocazione Input Analogici Ingegnerizzati");
			mytw.WriteLine("AIBINAREAS_ADDRESS=02F40F");
			mytw.WriteLine(";Area di allocazione Input Analogici Binari");
			mytw.WriteLine("AIEUAREAS_ADDRESS=02F46F");
			mytw.WriteLine(";Area di allocazione Uscite Analogiche");
			mytw.WriteLine("AOAREAS_ADDRESS=02F4CF");
			mytw.WriteLine(";Area di allocazione Uscite Analogiche Backup");
			mytw.WriteLine("AOBAREAS_ADDRESS=0B0100");

            mytw.WriteLine(";==========================================================");
            mytw.WriteLine(";Area di allocazione Variabili Condivise");
			mytw.WriteLine("SVAREA_ADDRESS=58100");
			mytw.WriteLine("SVAREA_LEN=120");
			mytw.WriteLine(";Spiazzamento indietro rispetto a SVAREA_ADDRESS");
			mytw.WriteLine("SVBITAREA_LEN=4");

            mytw.WriteLine(";==========================================================");
            mytw.WriteLine(";==========================================================");
            mytw.WriteLine(";==========================================================");
            mytw.WriteLine(";AREA DI MEMORIA NON VOLATILE (BATTERIA TAMPONE)");
            mytw.WriteLine(";Area di allocazione Variabili Non Volatili");
			mytw.WriteLine("NVVAREA_ADDRESS=C0400");
			mytw.WriteLine("NVVAREA_LEN=AFC00");
            mytw.WriteLine(";Area di allocazione Variabili tipo Bit(bool) Non Volatili contigua");
 			mytw.WriteLine("NVVBITAREA_LEN=00800");
            mytw.WriteLine(";==========================================================");
            mytw.WriteLine("");
            mytw.WriteLine(";=============================================================================");
            mytw.Flush();
            fs.Close();

        }

        /// <summary>
        /// Report of ADCType for CCU Runtime loader:
        /// Buffer
        /// +----------------+------------+------------+--------------+------------+
        /// | Cards Mounted  |  Type 0    |  Type 1    |  Type 2      |  Type 3    |
        /// | 1 byte         |  8 bytes   |  8 bytes   |  8 bytes     |  8 bytes   |
        /// +----------------+------------+------------+--------------+------------+
        /// </summary>
        /// <returns></returns>
        public bool GetADCConfigurationBuffer(out byte[] buffer) {
            // Byte 0 holds the count, and each ADC gets an 8-byte record whose flag byte is at 1 +
            // 8 * k. Example: 3 ADCs give 28 bytes, with flag bytes at 1, 9 and 17.
            buffer = new byte[4 + (Boards.ADCs.Count) * 8];
            for (int i = 0; i < buffer.Length; i++)
                buffer[i] = 0x00;

            int cards = 0;
            int indx = 1;
            foreach (ADC adc in Boards.ADCs) {
                buffer[indx] = 0x00;
                // Bit 0 of the record's flag byte is set only for this SensorID value.
                if (adc.SensorID == 32768)
                    buffer[indx] |= 0x01;

                indx = indx + 8;
                cards++;
            }
            // The count is cast to a byte, which holds up to 255.
            buffer[0] = (byte)cards;
			// The buffer is fully built even when the count exceeds MaxAI. Only the return value
			// signals that case.
			if (cards > MaxAI)
				return false;
            return true;
        }

        /// <summary>
        /// Costruisce le costanti di programma presenti sul PLC
        /// e le colloca in un file binario da mandare alla CPU insieme alla RT.
		/// produce anche calcolo del CRC per rilevare corruzioni del buffer
        /// </summary>
		public override byte[] GetConstantBuffer(ref ArrayList programsToCompile) {
			byte[] buffer;
			byte[] ConstantCRC;
            // crea il buffer delle costanti dinamico
			buffer = new byte[CVArea.MaxLength+CVBitArea.MaxLength];
			// Every byte starts as 0xFF, so bytes that AllocateConstValue never writes stay 0xFF.
			for (int i = 0; i < buffer.Length; i++)
				buffer[i] = 0xFF;

			// genera la struttura delle costanti di variabili generiche di sistema
			foreach (Variable v in Variables) {	
				if (v is MemoryVariable) 
					AllocateConstValue((MemoryVariable)v, ref buffer);
			}
			// genera la struttura delle costanti di tipi di programma
			foreach (Program pr in programsToCompile) {
			    foreach (Variable v in pr.Variables) {
					if (v is MemoryVariable)
						AllocateConstValue((MemoryVariable)v, ref buffer);
		        }
			}
			// genera il CRC di verifica alla fine del buffer
			ConstantCRC = BitConverter.GetBytes(LorleLor.Protocols.Modbus.CRC16(buffer, buffer.Length-2));
			buffer[buffer.Length-2]=ConstantCRC[0];
			buffer[buffer.Length-1]=ConstantCRC[1];
			return buffer;
		}

		/// <summary>
		/// Packs the variables one after another from XTXAREA_ADDRESS. Each one gets its absolute
		/// address and a VTX.offset name, and the offset then grows by its ByteLen. Example:
		/// lengths 2 and 4 give offsets 0 and 2, ending at 6.
		/// </summary>
		internal static bool CalcExchangeTXAddresses(ArrayList TXVariables, PLC plc) {
			int i = 0;
			foreach (XExchangeIOVariable v in TXVariables) {
				v.AbsoluteAddress = plc.XTXAREA_ADDRESS + i;
				v.Address = "VTX." + i.ToString();
				i += v.ByteLen;
			}
			// Addresses are assigned even when this returns false. True requires the total to be
			// below XTXAREA_SIZE - 1, so at most 2046 bytes for a 0x800 area.
			return (i < plc.XTXAREA_SIZE - 1);
		}
		/// <summary>
		/// Applies the static version to this PLC's own TXVariables.
		/// </summary>
		internal bool CalcExchangeTXAddresses() {
			return CalcExchangeTXAddresses(TXVariables, this);
		}

		/// <summary>
		/// The same packing as CalcExchangeTXAddresses, from XRXAREA_ADDRESS with VRX.offset names
		/// and checked against XRXAREA_SIZE.
		/// </summary>
		internal static bool CalcExchangeRXAddresses(ArrayList RXVariables, PLC plc) {
			int i = 0;
			foreach (XExchangeIOVariable v in RXVariables) {
				v.AbsoluteAddress = plc.XRXAREA_ADDRESS + i;
				v.Address ="VRX." + i.ToString(); 
				i += v.ByteLen;
			}
			return (i < plc.XRXAREA_SIZE - 1);
		}
		internal bool CalcExchangeRXAddresses() {
			return CalcExchangeRXAddresses(RXVariables, this);
		}
        #endregion 
    }
}
