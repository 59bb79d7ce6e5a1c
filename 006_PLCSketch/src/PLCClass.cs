/*
 * Models one PLC in a project: memory-layout key names, fixed device addresses and area limits,
 * tagged configuration fields and buffers, and helpers over the board list and program scheduling.
 * Board queries walk Boards in list order and split boards by their Remote and Internal flags, and
 * bus current adds a fixed CPU figure to each board's BusCurrentmA. GetVersionsBuffer builds a
 * 32-byte version block and ParseVersionsBuffer reads the same layout back. ReadAndFillDiagnostics
 * reads status bytes through App.Channel, addressed by Code, which passes through to
 * Settings.Kernel.Code. So Settings and its Kernel must be set before Code or that read is used.
 * The timing helpers turn Scheduling entries into a total run time, compare it with the scheduling
 * period, and CheckProgramsCycles rewrites program cycle times to fit that period.
 */
namespace PLCSketch
{
    using LorleLor.Serialization;
    using RalroVio.Controls;
    using System;
    using System.Collections;
    using System.Text;
    using System.Windows.Forms;

    [FileVersion("CFG_V01")]
    public partial class PLC : ICloneable, IComparable
    {
        /// <summary>
        /// Each string constant in this run holds its own name as its value, except MODULE_CFGBLEN,
        /// MODULE_WRKBLEN and MODULE_BWRKBLEN, whose values drop the LEN suffix. A rename must keep
        /// the value unchanged wherever the value, not the identifier, is what gets matched.
        /// </summary>
        public const string CONFIGURATION_BLOCK = "CONFIGURATION_BLOCK";
        public const string KERNEL_OFFSET = "KERNEL_OFFSET";
        public const string KERNEL_SIZE = "KERNEL_SIZE";
        public const string COM1_OFFSET = "COM1_OFFSET";
        public const string COM2_OFFSET = "COM2_OFFSET";
        public const string COM1_SIZE = "COM1_SIZE";
        public const string COM2_SIZE = "COM2_SIZE";
        public const string SCHEDULER_OFFSET = "SCHEDULER_OFFSET";
        public const string SCHEDULER_SIZE = "SCHEDULER_SIZE";
        public const string MEMPROTECTION_OFFSET = "MEMPROTECTION_OFFSET";
        public const string MEMPROTECTION_SIZE = "MEMPROTECTION_SIZE";
        public const string IOPROTECTION_OFFSET = "IOPROTECTION_OFFSET";
        public const string IOPROTECTION_SIZE = "IOPROTECTION_SIZE";
        public const string FLASHPASSWORDPROTECTION_OFFSET = "FLASHPASSWORDPROTECTION_OFFSET";
        public const string FLASHPASSWORDPROTECTION_SIZE = "FLASHPASSWORDPROTECTION_SIZE";
        public const string FLASHWRITEPROTECTION_OFFSET = "FLASHWRITEPROTECTION_OFFSET";
        public const string FLASHWRITEPROTECTION_SIZE = "FLASHWRITEPROTECTION_SIZE";
        public const string FLASHCANCELPROTECTION_OFFSET = "FLASHCANCELPROTECTION_OFFSET";
        public const string FLASHCANCELPROTECTION_SIZE = "FLASHCANCELPROTECTION_SIZE";
        public const string DACPROGRAMSCONFIGURATION_OFFSET = "DACPROGRAMSCONFIGURATION_OFFSET";
        public const string DACPROGRAMSCONFIGURATION_SIZE = "DACPROGRAMSCONFIGURATION_SIZE";
        public const string ADCPROGRAMSCONFIGURATION_OFFSET = "ADCPROGRAMSCONFIGURATION_OFFSET";
        public const string ADCPROGRAMSCONFIGURATION_SIZE = "ADCPROGRAMSCONFIGURATION_SIZE";
        public const string ADCPROCESSINGCONFIGURATION_OFFSET = "ADCPROCESSINGCONFIGURATION_OFFSET";
        public const string ADCPROCESSINGCONFIGURATION_SIZE = "ADCPROCESSINGCONFIGURATION_SIZE";
        public const string EXCHANGEDATA_OFFSET = "EXCHANGEDATA_OFFSET";
        public const string EXCHANGEDATA_SIZE = "EXCHANGEDATA_SIZE";
        public const string EXCHANGEDATATABLE_ADDRESS = "EXCHANGEDATATABLE_ADDRESS";
        public const string I2C_DI_UNPACKED_ADDRESS = "I2C_DI_UNPACKED_ADDRESS";
        public const string I2C_DO_UNPACKED_ADDRESS = "I2C_DO_UNPACKED_ADDRESS";
        public const string I2C_AI_UNPACKED_ADDRESS = "I2C_AI_UNPACKED_ADDRESS";
        public const string I2C_AO_UNPACKED_ADDRESS = "I2C_AO_UNPACKED_ADDRESS";
        public const string MODULE_FLAGS = "MODULE_FLAGS";
        public const string MODULE_CALLADDRESS = "MODULE_CALLADDRESS";
        public const string MODULE_CFGBLEN = "MODULE_CFGB";
        public const string MODULE_WRKBLEN = "MODULE_WRKB";
        public const string MODULE_BWRKBLEN = "MODULE_BWRKB";
        public const string MODULE_SETPOINT = "MODULE_SETPOINT";
        public const string SCHEDULER_MAXSCHEDULEDMODULES = "SCHEDULER_MAXSCHEDULEDMODULES";
        public const string SCHEDULER_MAXSCHEDULEDMODULETYPES = "SCHEDULER_MAXSCHEDULEDMODULETYPES";
        public const string SCHEDULERPROGRAMLISTBUFFER_ADDRESS = "SCHEDULERPROGRAMLISTBUFFER_ADDRESS";
        public const string SCHEDULERPROGRAMLISTBUFFER_LEN = "SCHEDULERPROGRAMLISTBUFFER_LEN";
        public const string SCHEDULERPROGRAMTYPELISTBUFFER_ADDRESS = "SCHEDULERPROGRAMTYPELISTBUFFER_ADDRESS";
        public const string SCHEDULERPROGRAMTYPELISTBUFFER_LEN = "SCHEDULERPROGRAMTYPELISTBUFFER_LEN";
        public const string SENSORTABLES_ADDRESS = "SENSORTABLES_ADDRESS";
        public const string CONFIGURATIONBUFFER_ADDRESS = "CONFIGURATIONBUFFER_ADDRESS";
        public const string CONFIGURATIONBUFFER_LEN = "CONFIGURATIONBUFFER_LEN";
        public const string CONFIGURATIONBUFFERVERSIONS_ADDRESS = "CONFIGURATIONBUFFERVERSIONS_ADDRESS";
        public const string CONFIGURATIONBUFFERVERSIONS_LEN = "CONFIGURATIONBUFFERVERSIONS_LEN";
        public const string WORKBUFFER_ADDRESS = "WORKBUFFER_ADDRESS";
        public const string WORKBUFFER_LEN = "WORKBUFFER_LEN";
        public const string BACKUPWORKBUFFER_ADDRESS = "BACKUPWORKBUFFER_ADDRESS";
        public const string BACKUPWORKBUFFER_LEN = "BACKUPWORKBUFFER_LEN";
        public const string SETPOINTBUFFER_ADDRESS = "SETPOINTBUFFER_ADDRESS";
        public const string SETPOINTBUFFER_LEN = "SETPOINTBUFFER_LEN";
        public const string CVAREA_ADDRESS = "CVAREA_ADDRESS";
        public const string CVAREA_LEN = "CVAREA_LEN";
        public const string VVAREA_ADDRESS = "VVAREA_ADDRESS";
        public const string VVAREA_LEN = "VVAREA_LEN";
        public const string NVVAREA_ADDRESS = "NVVAREA_ADDRESS";
        public const string NVVAREA_LEN = "NVVAREA_LEN";
        public const string VMAREA_ADDRESS = "VMAREA_ADDRESS";
        public const string VMAREA_LEN = "VMAREA_LEN";
        public const string SVAREA_ADDRESS = "SVAREA_ADDRESS";
        public const string SVAREA_LEN = "SVAREA_LEN";
        public const string SVBITAREA_LEN = "SVBITAREA_LEN";
        public const string CVBITAREA_ADDRESS = "CVBITAREA_ADDRESS";
        public const string CVBITAREA_LEN = "CVBITAREA_LEN";
        public const string VVBITAREA_ADDRESS = "VVBITAREA_ADDRESS";
        public const string VVBITAREA_LEN = "VVBITAREA_LEN";
        public const string NVVBITAREA_ADDRESS = "NVVBITAREA_ADDRESS";
        public const string NVVBITAREA_LEN = "NVVBITAREA_LEN";
        public const string VMBITAREA_ADDRESS = "VMBITAREA_ADDRESS";
        public const string VMBITAREA_LEN = "VMBITAREA_LEN";
        public const string FARM_BLOCK = "FARM_BLOCK";
        public const string ENGAREA_ADDRESS = "ENGAREA_ADDRESS";
        public const string FIELDAREA_ADDRESS = "FIELDAREA_ADDRESS";
        /// <summary>
        /// RS485_MESSAGE_LEN is also the byte count ReadAndFillDiagnostics reads from
        /// I2C_CALLS_STATUS. Those 14 bytes give 112 status bits, one per message number, shared by
        /// I2C and RS485 messages.
        /// </summary>
        public const int RS485_MESSAGE_LEN = 14;
        public const int I2C_MESSAGE_LEN = 11;
        public const int RS485_MAXMESSAGES = 48;
        public const int I2C_MAXMESSAGES = 27;
        public const double PLC_MIN_RTOS_FREETIME = 30.0;
        /// <summary>
        /// Upper limits for the variable and bit areas. The SV pair is capped at 256, and the
        /// non-volatile pairs at 16.
        /// </summary>
        public const int CVAREA_MAXLEN = 1024;
        public const int CMAREA_MAXLEN = 1024;
        public const int VVAREA_MAXLEN = 1024;
        public const int NVVAREA_MAXLEN = 16;
        public const int VMAREA_MAXLEN = 2048;
        public const int NVMAREA_MAXLEN = 16;
        public const int CVBITAREA_MAXLEN = 1024;
        public const int CMBITAREA_MAXLEN = 1024;
        public const int VVBITAREA_MAXLEN = 1024;
        public const int NVVBITAREA_MAXLEN = 16;
        public const int VMBITAREA_MAXLEN = 2048;
        public const int NVMBITAREA_MAXLEN = 16;
        public const int SVAREA_MAXLEN = 256;
        public const int SVBITAREA_MAXLEN = 256;
        /// <summary>
        /// Short area prefixes. Each bit area adds a B to its word area's prefix, for example CV
        /// and CVB, or VM and VMB.
        /// </summary>
        public const string CONST_VARIABLE_AREA_STRING = "CV";
        public const string VOLATILE_MEMORY_AREA_STRING = "VM";
        public const string VOLATILE_VARIABLE_AREA_STRING = "VV";
        public const string NOVOLATILE_VARIABLE_AREA_STRING = "NVV";
        public const string VOLATILE_SHAREDVARIABLE_AREA_STRING = "SV";
        public const string VOLATILE_SHAREDVARIABLE_BIT_AREA_STRING = "SVB";
        public const string CONST_VARIABLE_BIT_AREA_STRING = "CVB";
        public const string NOVOLATILE_VARIABLE_BIT_AREA_STRING = "NVVB";
        public const string VOLATILE_VARIABLE_BIT_AREA_STRING = "VVB";
        public const string VOLATILE_MEMORY_BIT_AREA_STRING = "VMB";
        public const string INTERNAL_STATIC_AREA_STRING = "VI";
        public const string AIBINAREA_STRING = "ADC";
        public const string AIEUAREA_STRING = "AI";
        public const string AOAREA_STRING = "AO";
        public const string AODAREA_STRING = "AOD";
        public const string AOBAREA_STRING = "AOM";
        public const string AOSWAREA_STRING = "SWAO";
        public const string ALARMSAREA_STRING = "EV";
        public const string XIAREA_STRING = "XI";
        public const string XOAREA_STRING = "XO";
        public const string XDIAREA_STRING = "XDI";
        public const string XDOAREA_STRING = "XDO";
        public const string DOAREA_STRING = "DO";
        public const string DOBAREA_STRING = "DOM";
        public const string DOSWAREA_STRING = "SWDO";
        public const string DIAREA_STRING = "DI";
        public const string XTXAREA_STRING = "VTX";
        public const string XRXAREA_STRING = "VRX";
        public const string XRXBITAREA_STRING = "VBRX";
        public const string XTXBITAREA_STRING = "VBTX";
        public const int WORKBUFFER_OSMINIMUM = 3;
        public const int CONFIGURATIONBUFFER_OSMINIMUM = 8;
        /// <summary>
        /// The three COMMAND_*_BIT constants are bit positions 0 to 2, not addresses.
        /// PROGRAM_START_BIT below is an instance field rather than a constant, so its value is per
        /// object and starts at zero.
        /// </summary>
        public const int COMMAND_ADDRESS = 195580;
        public const byte COMMAND_RUNBREAKPOINT_BIT = 0;
        public const byte COMMAND_RESET_BIT = 1;
        public const byte COMMAND_STOPOS_BIT = 2;
        public byte PROGRAM_START_BIT;
        public const int RUNDATETIME_ADDRESS = 721244;
        public const int STOPDATETIME_ADDRESS = 721250;
        public const int UART1_ADBTX = 190208;
        public const int UART1_ADBRX = 189952;
        public const int I2C_BUFFER_DATA = 189184;
        public const int COM_CARD_I2C_WB_BEGIN = 190856;
        public const int COM_CARD_485_ADDRESS = 190824;
        public const int CLOCK_MEMDATETIME_ADDRESS = 721236;
        public const int CLOCK_MEMDAYOFWEEK_ADDRESS = 721242;
        public const int CLOCK_CONTROL_ADDRESS = 8388845;
        public const int CLOCK_SECONDS_ADDRESS = 8388832;
        public const int CLOCK_MINUTES_ADDRESS = 8388833;
        public const int CLOCK_HOURS_ADDRESS = 8388834;
        public const int CLOCK_DAYOFWEEK_ADDRESS = 8388835;
        public const int CLOCK_DAY_ADDRESS = 8388836;
        public const int CLOCK_MONTH_ADDRESS = 8388837;
        public const int CLOCK_YEAR_ADDRESS = 8388838;
        public const int CLOCK_CENTURY_ADDRESS = 8388839;
        public const int RTOS_VERSIONADDRESS = 65520;
        public const int I2C_CALLS_STATUS = 193842;
        public const int RS3485_CALLS_STATUS = 193849;
        public const int PWRUP_PWRDOWN_ADDRESS = 787328;
        public const int RTOS_MAX_CALLS10ms = 193548;
        public const int BKDIAGNOSTIC_ADDRESS = 720899;
        public const int COUNTER10ms_ADDRESS = 190466;
        public const int COUNTER50ms_ADDRESS = 190468;
        public const int GENERALFLAG1 = 193537;
        public const int SCAN1 = 4;
        public const int SCAN2 = 5;
        public const int NOT_SCAN2 = 6;
        public const int STATUS_ADDRESS = 193538;
        public const int USERSTATUS_ADDRESS = 193539;
        public const string AIBINAREAS_ADDRESS = "AIBINAREAS_ADDRESS";
        public const string AIEUAREAS_ADDRESS = "AIEUAREAS_ADDRESS";
        public const string AOAREAS_ADDRESS = "AOAREAS_ADDRESS";
        public const string AOBAREAS_ADDRESS = "AOBAREAS_ADDRESS";
        /// <summary>
        /// Unlike the other addresses in this class, these exchange-area addresses and sizes are
        /// mutable instance fields.
        /// </summary>
        public int XTXAREA_ADDRESS;
        public int XRXAREA_ADDRESS;
        public int XTXBITAREA_ADDRESS;
        public int XRXBITAREA_ADDRESS;
        public int XTXAREA_SIZE;
        public int XRXAREA_SIZE;
        /// <summary>
        /// None of the fields from here to PLCCompilerSettings carries a BinSerializable attribute.
        /// ComGlobalStatus and DiagnosticGlobalStatus are written by ReadAndFillDiagnostics.
        /// </summary>
        public bool Upload;
        public bool Run;
        public bool Debugging;
        public byte Resets;
        public byte WDTResets;
        public byte WDTResetProgramCode;
        public uint Diagnostic;
        public bool DiagnosticCorrectUpdate;
        public uint BackupDiagnostic;
        public bool FirstDebugTime;
        public CompilerDiagnostic CompilerDiagnostic;
        public bool ComGlobalStatus;
        public bool DiagnosticGlobalStatus;
        public uint AlarmsStatus1;
        public uint AlarmsStatus2;
        public ArrayList DebugAlarms;
        public ArrayList Power;
        public bool DebugAlarm;
        public PLCCompilerSettings PLCCompilerSettings;
        /// <summary>
        /// BinSerializable slot numbers are unique across the class but not contiguous. Slot 1 is
        /// taken by the Code property and slot 6 by the Variables property, further down, so a new
        /// tagged member must avoid both as well as every number used on the fields.
        /// </summary>
        [BinSerializable(0)]
        public string Name;
        [BinSerializable(2)]
        public byte LastWrittenCode;
        [BinSerializable(3)]
        public ArrayList ProgramsFile;
        [BinSerializable(4)]
        public ArrayList ProgramsFileTypes;
        [BinSerializable(5)]
        public PLCSettings Settings;
        [BinSerializable(7)]
        public bool UploadPrograms;
        [BinSerializable(8)]
        public bool UploadField;
        [BinSerializable(9)]
        public bool UploadSetpoints;
        [BinSerializable(10)]
        public Boards Boards;
        [BinSerializable(11)]
        public CPUTypes CPUType;
        /// <summary>
        /// These four buffers are untagged. The tagged SetpointsBuffer below is a different member
        /// from SetpointBuffer, and the names differ only by one letter.
        /// </summary>
        public DynamicAllocator WorkBuffer;
        public DynamicAllocator BackupWorkBuffer;
        public byte[] ConfigurationBuffer;
        public byte[] SetpointBuffer;
        [BinSerializable(12)]
        public DynamicAllocator SetpointsBuffer;
        [BinSerializable(13)]
        public DynamicAllocator CVArea;
        [BinSerializable(15)]
        public DynamicAllocator VVArea;
        [BinSerializable(0x10)]
        public DynamicAllocator NVVArea;
        [BinSerializable(0x11)]
        public DynamicAllocator VMArea;
        [BinSerializable(0x12)]
        public DynamicAllocator ReservedArea1;
        [BinSerializable(0x13)]
        public DynamicAllocator ReservedArea2;
        [BinSerializable(20)]
        public DynamicAllocator ReservedArea3;
        [BinSerializable(0x15)]
        public DynamicBitAllocator CVBitArea;
        [BinSerializable(0x16)]
        public DynamicBitAllocator VVBitArea;
        [BinSerializable(0x17)]
        public DynamicBitAllocator NVVBitArea;
        [BinSerializable(0x18)]
        public DynamicBitAllocator VMBitArea;
        [BinSerializable(0x19)]
        public DynamicAllocator SVArea;
        [BinSerializable(0x1a)]
        public DynamicBitAllocator SVBitArea;
        [BinSerializable(0x1b)]
        public byte[] SchedulerProgramList;
        [BinSerializable(0x1c)]
        public byte[] SchedulerTypeList;
        [BinSerializable(0x1d)]
        public ArrayList Watches;
        [BinSerializable(30)]
        public bool Master;
        [BinSerializable(0x1f)]
        public bool Print;
        [BinSerializable(0x20)]
        public bool PrintCover;
        [BinSerializable(0x21)]
        public bool PrintIO;
        [BinSerializable(0x22)]
        public bool PrintLayout;
        [BinSerializable(0x23)]
        public bool PrintReserved1;
        [BinSerializable(0x24)]
        public bool PrintReserved2;
        [BinSerializable(0x26)]
        public DateTime DownloadDate;
        [BinSerializable(0x27)]
        public string Remark;
        [BinSerializable(40)]
        public int UniqueID;
        [BinSerializable(0x32)]
        public int UniqueIDCounter;
        [BinSerializable(0x33)]
        public int MaxBusSlots;
        [BinSerializable(0x34)]
        public int MaxRemoteSlots;
        [BinSerializable(0x35)]
        public int MaxAI;
        [BinSerializable(0x36)]
        public int MaxAO;
        [BinSerializable(0x37)]
        public int MaxDI;
        [BinSerializable(0x38)]
        public int MaxDO;
        [BinSerializable(0x39)]
        public string AdvancedPassword;
        [BinSerializable(0x3a)]
        public string AdvancedUsername;
        [BinSerializable(0x3b)]
        public int I2CMessages;
        [BinSerializable(60)]
        public int RS485CMessages;
        [BinSerializable(0x3d)]
        public int ScadaChannel;
        [BinSerializable(0x3e)]
        public int Port;
        [BinSerializable(0x3f)]
        public int MaxAlarms;
        [BinSerializable(70)]
        public ArrayList Scheduling;
        [BinSerializable(0x47)]
        public int ConfigurationBufferMaxLen;
        [BinSerializable(0x48)]
        public int ConfigurationBufferAddress;
        [BinSerializable(0x49)]
        public int LastPLCSchedulingTime;
        [BinSerializable(0x4a)]
        public int ReservedInt4;
        [BinSerializable(0x4b)]
        public int ReservedInt5;
        [BinSerializable(0x4d)]
        public int ReserverdInt1;
        [BinSerializable(0x4e)]
        public int ReserverdInt2;
        [BinSerializable(0x4f)]
        public int ReserverdInt3;
        [BinSerializable(0x53)]
        public bool UploadConfigurationBoards;
        [BinSerializable(0x54)]
        public bool UploadProgramsBoards;
        [BinSerializable(0x55)]
        public bool UploadSPBoards;
        /// <summary>
        /// Backing field for the Variables property, which carries slot 6.
        /// </summary>
        protected ArrayList m_variables;
        public ArrayList OpenPrograms;
        protected Project m_project;

        /// <summary>
        /// Has no field of its own: reading or writing Code goes straight to Settings.Kernel.Code.
        /// Both Settings and Settings.Kernel must therefore be non-null. Code is also the first
        /// argument to every App.Channel.ReadMemory call here.
        /// </summary>
        [BinSerializable(1)]
        public byte Code
        {
            get
            {
                return this.Settings.Kernel.Code;
            }
            set
            {
                this.Settings.Kernel.Code = value;
            }
        }

        [BinSerializable(6)]
        public ArrayList Variables
        {
            get
            {
                return this.m_variables;
            }
            set
            {
                this.m_variables = value;
            }
        }

        public Project Project
        {
            get
            {
                return this.m_project;
            }
            set
            {
                this.m_project = value;
            }
        }

        /// <summary>
        /// Counts only boards that are BoardBase instances with HaveToWriteCfg set. Boards of any
        /// other Board type are never counted, whatever their state.
        /// </summary>
        public int BoardsToConfig
        {
            get
            {
                int num = 0;
                foreach (Board board in this.Boards)
                {
                    if (board is BoardBase && ((BoardBase) board).HaveToWriteCfg)
                    {
                        num++;
                    }
                }
                return num;
            }
        }

        /// <summary>
        /// Stops at the first board with Remote set. An empty board list gives false.
        /// </summary>
        public bool ExistsRemoteBoards()
        {
            foreach (Board board in this.Boards)
            {
                if (board.Remote)
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Fixed draw per CPU type: 90 for CPU_1664, 300 for CPU_WCE or CPU_BECKHOFF, and 0 for
        /// every other type.
        /// </summary>
        public int GetCpuCurrent()
        {
            int num = 0;
            if (this.CPUType == CPUTypes.CPU_1664)
            {
                return 90;
            }
            if ((this.CPUType == CPUTypes.CPU_WCE) || (this.CPUType == CPUTypes.CPU_BECKHOFF))
            {
                return 300;
            }
            return num;
        }

        /// <summary>
        /// Local current is the CPU figure plus every non-remote board, internal boards included.
        /// For example, a CPU_1664 with local boards drawing 40 and 60 gives 90 + 40 + 60 = 190.
        /// </summary>
        public int LocalBusCurrentmA()
        {
            int num = 0;
            num += this.GetCpuCurrent();
            foreach (Board board in this.Boards)
            {
                if (!board.Remote)
                {
                    num += board.BusCurrentmA;
                }
            }
            return num;
        }

        /// <summary>
        /// Remote current sums only boards with Remote set and adds no CPU figure, so it is 0 when
        /// there are no remote boards.
        /// </summary>
        public int RemoteBusCurrentmA()
        {
            int num = 0;
            foreach (Board board in this.Boards)
            {
                if (board.Remote)
                {
                    num += board.BusCurrentmA;
                }
            }
            return num;
        }

        /// <summary>
        /// Only FBDProgram instances are searched, through each diagram's blocks. Other program
        /// types are skipped, and the search returns true at the first MessageBlock found.
        /// </summary>
        public bool ExistsMessageBlocks()
        {
            foreach (Program program in this.GetAllPrograms())
            {
                if (program is FBDProgram)
                {
                    foreach (Diagram diagram in ((FBDProgram) program).Diagrams)
                    {
                        foreach (Block block in diagram.Blocks)
                        {
                            if (block is MessageBlock)
                            {
                                return true;
                            }
                        }
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Uses the same Remote test as ExistsRemoteBoards and RemoteBusCurrentmA, but counts every
        /// match instead of stopping at the first.
        /// </summary>
        public int RemoteBoards()
        {
            int num = 0;
            foreach (Board board in this.Boards)
            {
                if (board.Remote)
                {
                    num++;
                }
            }
            return num;
        }

        /// <summary>
        /// A bus board here is one that is neither Internal nor Remote. This is the same test
        /// ExistsBusBoards uses, and it differs from the Board.BusBoard property that
        /// ReadAndFillDiagnostics checks.
        /// </summary>
        public int BusBoards()
        {
            int num = 0;
            foreach (Board board in this.Boards)
            {
                if (!board.Internal && !board.Remote)
                {
                    num++;
                }
            }
            return num;
        }

        /// <summary>
        /// Matches on Slot among non-remote boards only. If two boards share a slot, the first in
        /// Boards order wins, and null means the slot is empty.
        /// </summary>
        public Board GetBoard(int slot)
        {
            foreach (Board board in this.Boards)
            {
                if (!board.Remote && (board.Slot == slot))
                {
                    return board;
                }
            }
            return null;
        }

        /// <summary>
        /// Matches on RemoteSlot rather than Slot, and only among remote boards. Null is returned
        /// when nothing matches.
        /// </summary>
        public Board GetRemoteBoard(int slot)
        {
            foreach (Board board in this.Boards)
            {
                if (board.Remote && (board.RemoteSlot == slot))
                {
                    return board;
                }
            }
            return null;
        }

        /// <summary>
        /// Gives true exactly when BusBoards() would be above zero, but stops at the first match.
        /// </summary>
        public bool ExistsBusBoards()
        {
            foreach (Board board in this.Boards)
            {
                if (!board.Internal && !board.Remote)
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Reads the layout written by GetVersionsBuffer. The buffer needs at least 14 bytes.
        /// ProgramVersion comes from bytes 0 to 3 and ModuloSketchVersion from bytes 4 to 7, each
        /// shown as major.minor.build with a little-endian 16-bit build.
        /// </summary>
        internal void ParseVersionsBuffer(ref byte[] buffer, ref string ModuloSketchVersion, ref string ProgramDate, ref string ProgramVersion)
        {
            // The build is padded to four digits. For example, bytes 2, 1, 0x59, 0x01 give
            // 2.1.0345, since 0x59 | (0x01 << 8) = 345.
            ProgramVersion = string.Format("{0}.{1:0}.{2:0000}", buffer[0], buffer[1], buffer[2] | (buffer[3] << 8));
            ModuloSketchVersion = string.Format("{0}.{1:0}.{2:0000}", buffer[4], buffer[5], buffer[6] | (buffer[7] << 8));
            try
            {
                // Byte 13 holds a two-digit year, as GetVersionsBuffer stores Year % 100, so 0x7d0
                // (2000) is added back. Bytes 12 down to 8 hold month, day, hour, minute and
                // second.
                DateTime time = new DateTime(buffer[13] + 0x7d0, buffer[12], buffer[11], buffer[10], buffer[9], buffer[8], 0);
                ProgramDate = time.ToShortDateString() + " " + time.ToLongTimeString();
            }
            catch
            {
                // Any field out of range, such as a zero month or day from an unwritten buffer,
                // makes the DateTime constructor throw. ProgramDate then becomes empty instead of
                // the error propagating.
                ProgramDate = "";
            }
        }

        /// <summary>
        /// Byte layout of the 32-byte block: 0 and 1 hold the project major and minor versions, and
        /// 2 and 3 hold the rebuild number. 4 to 7 hold the application's product version, 8 to 13
        /// hold the current local time, and 16 to 19 hold the plant ID. Bytes not written stay
        /// zero.
        /// </summary>
        internal virtual byte[] GetVersionsBuffer()
        {
            byte[] buffer = new byte[0x20];
            buffer[0] = (byte)App.CurrentProject.MajorVersion;
            buffer[1] = (byte)App.CurrentProject.MinorVersion;
            // Stores one more than the project's current RebuildVersion, low byte first. Only the
            // low 16 bits survive, so 65536 would be stored as 0.
            uint num = App.CurrentProject.RebuildVersion + 1;
            buffer[2] = (byte)(num & 0xff);
            buffer[3] = (byte)(num >> 8);
            // Needs at least three dot-separated parts of Application.ProductVersion. With fewer,
            // bytes 4 to 7 stay zero. For example, 2.1.345 gives 2, 1, 0x59, 0x01, and a fourth
            // part is ignored.
            string[] strArray = Application.ProductVersion.Split(new char[] { '.' });
            if (strArray.Length >= 3)
            {
                int num4 = int.Parse(strArray[0]);
                int num2 = int.Parse(strArray[1]);
                int num3 = int.Parse(strArray[2]);
                buffer[4] = (byte)num4;
                buffer[5] = (byte)num2;
                buffer[6] = (byte)(num3 & 0xff);
                buffer[7] = (byte)(num3 >> 8);
            }
            // Time is stored in reverse order, from the year at byte 13 down to seconds at byte 8.
            // The year is kept modulo 100, so 2024 becomes 24.
            DateTime now = DateTime.Now;
            buffer[13] = (byte)(now.Year % 100);
            buffer[12] = (byte)now.Month;
            buffer[11] = (byte)now.Day;
            buffer[10] = (byte)now.Hour;
            buffer[9] = (byte)now.Minute;
            buffer[8] = (byte)now.Second;
            // The plant ID is only written when the project has a WPFProject. It is padded on the
            // right with '0' to at least four characters, and only its first four ASCII bytes are
            // kept. For example, 7 becomes 7000.
            if (this.m_project.WPFProject != null)
            {
                ASCIIEncoding encoding = new ASCIIEncoding();
                byte[] bytes = encoding.GetBytes(this.m_project.WPFProject.OPCConfiguration.PlantID.PadRight(4, '0'));
                buffer[0x10] = bytes[0];
                buffer[0x11] = bytes[1];
                buffer[0x12] = bytes[2];
                buffer[0x13] = bytes[3];
            }
            return buffer;
        }

        /// <summary>
        /// A failed first read marks communication as down and returns false. Once that read
        /// succeeds the method returns true, whether or not the per-board status read that follows
        /// succeeds.
        /// </summary>
        public virtual bool ReadAndFillDiagnostics()
        {
            byte[] pData = new byte[1];
            if (App.Channel.ReadMemory(this.Code, this.ALARMSAREA_ADDRESS + 7, 1, ref pData))
            {
                this.ComGlobalStatus = true;
                // Bit 7 of the byte at ALARMSAREA_ADDRESS + 7 set means diagnostics are not OK, so
                // DiagnosticGlobalStatus is the inverse of that bit.
                if ((pData[0] & 0x80) == 0x80)
                {
                    this.DiagnosticGlobalStatus = false;
                }
                else
                {
                    this.DiagnosticGlobalStatus = true;
                }
                pData = new byte[RS485_MESSAGE_LEN];
                if (App.Channel.ReadMemory(this.Code, I2C_CALLS_STATUS, RS485_MESSAGE_LEN, ref pData))
                {
                    // Each message number selects a bit in the 14-byte block: byte message / 8,
                    // bit message % 8. For example, message 11 tests bit 3 of byte 1. A clear bit
                    // sets the board's ComGlobalStatus to false and a set bit sets it to true, and
                    // the I2C and RS485 lists are read from the same block.
                    int bit = 0;
                    int index = 0;
                    foreach (Board board in this.Boards)
                    {
                        if (board.BusBoard)
                        {
                            foreach (int message in board.I2CMessages)
                            {
                                bit = message % 8;
                                index = message / 8;
                                if ((pData[index] & (1 << bit)) == 0)
                                {
                                    board.ComGlobalStatus = false;
                                }
                                else
                                {
                                    board.ComGlobalStatus = true;
                                }
                            }
                        }
                        if (board.BusBoard)
                        {
                            foreach (int message in board.RS485Messages)
                            {
                                bit = message % 8;
                                index = message / 8;
                                if ((pData[index] & (1 << bit)) == 0)
                                {
                                    board.ComGlobalStatus = false;
                                }
                                else
                                {
                                    board.ComGlobalStatus = true;
                                }
                            }
                        }
                    }
                }
                return true;
            }
            this.ComGlobalStatus = false;
            return false;
        }

        /// <summary>
        /// Checks against the period from SchedulingMilliseconds(). The overload below takes the
        /// period as an argument and applies the same test.
        /// </summary>
        public bool ExecutionTimeValid()
        {
            // Free time in percent is 100 minus run time as a share of the period, and it must
            // exceed PLC_MIN_RTOS_FREETIME (30). With a period of 10, a run time of 6 leaves 40
            // percent and passes, while 7 leaves exactly 30 and fails.
            if ((100.0 - ((100.0 * this.CalcExecutionTime()) / this.SchedulingMilliseconds())) > PLC_MIN_RTOS_FREETIME)
            {
                return true;
            }
            return false;
        }

        public bool ExecutionTimeValid(int schedulingttime)
        {
            // The numerator is a double, so the division is floating-point even though
            // schedulingttime is an int.
            if ((100.0 - ((100.0 * this.CalcExecutionTime()) / schedulingttime)) > PLC_MIN_RTOS_FREETIME)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Each Scheduling entry with RunMode 0 is costed by its TimeToRun cycle count. Any other
        /// RunMode is costed by its QuantumTime. The summed figure is divided by 1000 before
        /// ExecutionTimeValid compares it with the period.
        /// </summary>
        public double CalcExecutionTime()
        {
            double num = 0.0;
            foreach (Schedulated schedulated in this.Scheduling)
            {
                double num2;
                if (schedulated.RunMode == 0)
                {
                    num2 = this.CalcTotalTimeByCycles(schedulated.TimeToRun);
                }
                else
                {
                    num2 = this.CalcTotalTimeByQuantum(schedulated.QuantumTime);
                }
                num += num2;
            }
            return (num / 1000.0);
        }

        /// <summary>
        /// Reduces to quantumtime / 6. For example, 3000 gives 3000 / 1500 * 250 = 500.
        /// </summary>
        public double CalcTotalTimeByQuantum(int quantumtime)
        {
            return ((quantumtime / 1500.0) * 250.0);
        }

        /// <summary>
        /// Reduces to cycles * 0.0625, since 1.25 * 1E+07 / 2E+08 = 0.0625. For example, 16000
        /// cycles give 1000.
        /// </summary>
        public double CalcTotalTimeByCycles(int cycles)
        {
            double num = 200000000.0;
            double num2 = 1.25;
            return (((cycles / num) * num2) * 1E+07);
        }

        /// <summary>
        /// Rewrites each program's CycleTime in three ordered steps, showing a message and calling
        /// Save after each change. Raising short cycles to the period first keeps the later
        /// rounding down from reaching zero.
        /// </summary>
        public void CheckProgramsCycles()
        {
            ArrayList list = this.GetAllPrograms();
            int num = this.SchedulingMilliseconds();
            foreach (Program program in list)
            {
                // A cycle shorter than one scheduling period is raised to exactly one period. For
                // example, with a period of 10, a cycle of 5 becomes 10.
                if (program.CycleTime < num)
                {
                    MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_PROGRAM_LESSPLCCYCLE"), num.ToString(), program.CycleTime.ToString(), program.Name), App.Resources.GetString("MESSAGE_CAPTION_PROGRAM"), MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    program.CycleTime = num;
                    program.Save();
                }
                // Rounds down to a whole number of periods using integer division. With a period
                // of 10, a cycle of 25 becomes 10 * 2 = 20.
                if ((program.CycleTime % num) != 0)
                {
                    int num2 = num * (program.CycleTime / num);
                    // The format arguments are period, current cycle, new cycle and program name.
                    // MAXCYCLE below takes them in a different order, with the name before the new
                    // value, so the resource strings must match each order.
                    MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_PROGRAM_NOMULTIPLEPLCCYCLE"), new object[] { num.ToString(), program.CycleTime.ToString(), num2.ToString(), program.Name }), App.Resources.GetString("MESSAGE_CAPTION_PROGRAM"), MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    program.CycleTime = num2;
                    program.Save();
                }
                // The cap is 255 periods. With a period of 10, a cycle of 3000 passes the multiple
                // check and is then cut to 2550, which is still a multiple because 255 * 10 is.
                if (program.CycleTime > (num * 0xff))
                {
                    int num3 = num * 0xff;
                    MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_PROGRAM_MAXCYCLE"), new object[] { num.ToString(), program.CycleTime.ToString(), program.Name, num3.ToString() }), App.Resources.GetString("MESSAGE_CAPTION_PROGRAM"), MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    program.CycleTime = num3;
                    program.Save();
                }
            }
            list.Clear();
        }
    }
}
