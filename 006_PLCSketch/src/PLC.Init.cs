/*
 * Builds a PLC model's default configuration and keeps its memory map consistent. For plain PLCs
 * the constructor runs InitPLC, which sets limits, creates the memory allocators and settings, and
 * fills the variable list with a fixed, sequentially numbered set of IO, alarm and constant
 * variables. ReadMemoryAllocationLimits later overwrites the allocator addresses and lengths from
 * a table of hexadecimal linker symbols. It logs an error for each missing or malformed entry and
 * places each bit area relative to its byte area. Allocate places a pin in the VM byte or bit
 * allocator, and IntegrityVariableControl reports memory variables that have no backing reference
 * or share an address.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.Text;
using System.ComponentModel;
using LorleLor.Serialization;
using System.Linq;

namespace PLCSketch
{
	/// <summary>
	/// Summary description for PLC.
	/// </summary>
	public partial class PLC : ICloneable, IComparable
	{
        

        #region SETTINGS AND CONSTANTS
        

		/// <summary>
		/// These are instance fields, not constants, so every PLC object carries its own copy.
		/// InitPLC reads the work, backup and setpoint limits when it sizes those allocators, so a
		/// value changed after InitPLC has run does not reach them.
		/// </summary>
		public int WORKBUFFER_MAXLEN = 2048;
		public int BACKUPWORKBUFFER_MAXLEN = 2048;
		public int SETPOINTSBUFFER_MAXLEN = 2048;
		public int CONFIGURATIONBUFFER_MAXLEN = 2048;
        public int PROGRAM_START_ADDRESS    = 721206;
        public int BKDIAGNOSTICSTART_ADDRESS = 720896;

        
		public int DIAGNOSTIC_ADDRESS       = 195581;
		public int AIBINAREA_ADDRESS        = 193551;
		public int AIEUAREA_ADDRESS         = 193647;
        public int AOAREA_ADDRESS           = 193743; 
		public int AODIGITALAREA_ADDRESS    = 193791;
		public int AOBAREA_ADDRESS          = 721152; 
		public int AOBDIGITALAREA_ADDRESS   = 721200;
		public int AOSWAREA_ADDRESS         = 721203;
		public int ALARMSAREA_ADDRESS       = 721220;
		public int GENERALALARM_ADDRESS     = 721227;
		public int GENERALALARM_BIT			= 7;

		public int ALARMSTRACEAREA_ADDRESS  = 786432;

		public int DOAREA_ADDRESS           = 193856;
		public int DOBAREA_ADDRESS          = 721208;
		public int DOSWAREA_ADDRESS         = 721214;
		public int DIAREA_ADDRESS           = 193874;
		
		public int MAXBUSCURRENTLIMIT2		= 1000;
		public int MAXBUSCURRENTLIMIT1		= 500;

		public int XIAREA_ADDRESS			= 360;
		public int XOAREA_ADDRESS			= 1460;
		
		public int XDIAREA_ADDRESS			= 359;
		public int XDOAREA_ADDRESS			= 1459;
		
		/// <summary>
		/// Only the fields below carry a BinSerializable tag number; the address and limit fields
		/// above carry none.
		/// </summary>
		[BinSerializable(64)] public string Area = "";
		[BinSerializable(65)] public string IPAddress = "";
		[BinSerializable(76)] public string ReserverdString3  = "";
		[BinSerializable(80)] public string ReserverdString1 = "";
		[BinSerializable(81)] public string ReserverdString2 = "";
        
        [BinSerializable(82)] public string CompilerSettings = "";
        [BinSerializable(86)] public ArrayList ReserverdArrayList1 = new ArrayList();
        #endregion

        /// <summary>
        /// For StandAlonePLC, DDCWce and DDCCompact the constructor sets only ScadaChannel and
        /// skips the rest of the setup here. MaxAlarms is set before InitPLC because the alarm loop
        /// reads it to decide how many alarm variables to create.
        /// </summary>
        public PLC()
        {
            ScadaChannel = 0;
            if (!(this is StandAlonePLC) && !(this is DDCWce) && !(this is DDCCompact))
            {
                MaxAlarms = 64;
                InitPLC();
            }
        }

        #region STANDARD VARIABLES
         
        /// <summary>
        /// Resets the model to defaults in a fixed order. Settings must exist before the ADC loop
        /// adds to it, and the allocators must exist before the ROM constants call Allocate.
        /// Variable IDs are handed out in loop order, starting at 1.
        /// </summary>
        protected void InitPLC()
		{
            UniqueIDCounter=0;
            MaxBusSlots=20;
			MaxRemoteSlots=30;
            // The loop bounds below come from these counts: MaxAI drives the ADC, AI and ADC.
            // loops, MaxDI drives DI, MaxDO drives three loops, and MaxAO drives four.
            MaxAI=RS485_MAXMESSAGES;
            MaxAO=24;
            Area="";
			MaxDI=RS485_MAXMESSAGES;
			MaxDO=RS485_MAXMESSAGES;

			PLCCompilerSettings = new PLCCompilerSettings();
			
			// The five Power entries and the 64 DebugAlarms entries are fixed counts and do not
			// depend on MaxAlarms.
			Power = new ArrayList();
			for (int i=0; i<5; i++)
				Power.Add(new PowerEvent());
			
			DebugAlarms = new ArrayList();
			for (int i=0; i<64; i++)
				DebugAlarms.Add(new AllEvent());

			
			Scheduling = new ArrayList();

			AdvancedUsername = "advanced";
			AdvancedPassword = "CHANGE_ME";
			Watches = new ArrayList();

			DownloadDate = DateTime.MinValue;
			FirstDebugTime = false;

			Remark = "";
            

            CompilerDiagnostic.Reset();
			
			Boards= new Boards();
			
			CPUType = CPUTypes.CPU_1664;

			#region Default memory pool setting
			// These are default capacities only. ReadMemoryAllocationLimits replaces the addresses
			// and lengths of the CV, VV, NVV, SV and VM areas and their bit areas once linker
			// symbols are available. ReservedArea1 to ReservedArea3 get no MaxLength here.
			BackupWorkBuffer = new DynamicAllocator();
			BackupWorkBuffer.MaxLength = BACKUPWORKBUFFER_MAXLEN;
			WorkBuffer = new DynamicAllocator();
			WorkBuffer.MaxLength = WORKBUFFER_MAXLEN;
			SetpointsBuffer = new DynamicAllocator();
			SetpointsBuffer.MaxLength = SETPOINTSBUFFER_MAXLEN;
			CVArea = new DynamicAllocator();
			CVArea.MaxLength = 1024;
			VVArea = new DynamicAllocator();
			VVArea.MaxLength = 1024;
			SVArea = new DynamicAllocator();
			SVArea.MaxLength = 256;
			NVVArea = new DynamicAllocator();
			NVVArea.MaxLength = 16;
			VMArea = new DynamicAllocator();
			VMArea.MaxLength = 2048;
			ReservedArea1 = new DynamicAllocator();
			ReservedArea2 = new DynamicAllocator();
			ReservedArea3 = new DynamicAllocator();
			CVBitArea = new DynamicBitAllocator();
			CVBitArea.MaxLength = 1024;
			VVBitArea = new DynamicBitAllocator();
			VVBitArea.MaxLength = 1024;
			NVVBitArea = new DynamicBitAllocator();
			NVVBitArea.MaxLength = 16;
			VMBitArea = new DynamicBitAllocator();
			VMBitArea.MaxLength = 2048;
			SVBitArea = new DynamicBitAllocator();
			SVBitArea.MaxLength = 256;
			#endregion

			Master = false;

			// SchedulerTypeList is eight times the size of SchedulerProgramList, which gives 8
			// bytes for each of its 256 entries.
			SchedulerProgramList = new byte[256];
			SchedulerTypeList = new byte[256*8];
			


			// create/add settings
			Settings = new PLCSettings();
			// The back reference is set before the ADC loop so that settings added to
			// Settings.ADCsSettings belong to a fully linked Settings object.
			Settings.Plc = this;
			
			
            ProgramsFile = new ArrayList();
			ProgramsFileTypes = new ArrayList();
			m_variables = new ArrayList();
			Code = 1;
			OpenPrograms = new ArrayList();
			Upload = true;
			UploadPrograms = true;
			UploadField = true;
			UploadSetpoints = true;
			Settings.Upload = true;
			//Variable creation
			int ID=1; // Unique ID for variable creation
			
			// Create and List IO Variables 
			for (int i=0; i<MaxAI; i++)
			{
				// The ADC settings loop consumes no IDs, so ID is still 1 when the first DI
				// variable is created.
				ADCSetting adcSetting = new ADCSetting(); 
				this.Settings.ADCsSettings.Add(adcSetting);
				adcSetting.Name = AIEUAREA_STRING+(i+1).ToString();
				adcSetting.Type = ADCSetting.ADCChannelType.INPUT_010V;
				adcSetting.SetDefault();
			}


			IOVariable v;
			// The IDs are consecutive across all the loops below. With MaxDI = N, DI.1 gets ID 1
			// and DO.1 gets N+1. Reordering or resizing any loop therefore renumbers every
			// variable created after it.
			for (int i=0; i<MaxDI; i++)			   
			{
				v = new IOVariable();
				v.Name = "DI."+(i+1).ToString();
				v.Type = RalroVio.Controls.Pin.Types.BIT;
				// Each IO variable's Address is simply its name, such as "DI.3", rather than a
				// numeric location.
				v.Address = v.Name;
				v.Readable = true;
				v.Writeable = false;
				v.ZeroText = "OFF";
				v.OneText = "ON";
				v.ID = ID;
				ID++;
				Variables.Add(v);
			}

			for (int i=0; i<MaxDO; i++)	
			{
				v = new IOVariable();
				v.Name = "DO."+(i+1).ToString();
				v.Type = RalroVio.Controls.Pin.Types.BIT;
				v.Address = v.Name;
				v.Readable = true;
				v.Writeable = true;
				v.ZeroText = "OFF";
				v.OneText = "ON";
				v.ID = ID;
				ID++;
				Variables.Add(v);
			}


			// DOM and SWDO use the same count as DO, so each DO index n has matching DOM.n and
			// SWDO.n entries. SWDO shows its bit as AUTO (0) or MAN (1) instead of OFF/ON.
			for (int i=0; i<MaxDO; i++)	
			{
				v = new IOVariable();
				v.Name = "DOM."+(i+1).ToString();
				v.Type = RalroVio.Controls.Pin.Types.BIT;
				v.Address = v.Name;
				v.Readable = true;
				v.Writeable = true;
				v.ZeroText = "OFF";
				v.OneText = "ON";
				v.ID = ID;
				ID++;
				Variables.Add(v);
			}

			for (int i=0; i<MaxDO; i++)	
			{
				v = new IOVariable();
				v.Name = "SWDO."+(i+1).ToString();
				v.Type = RalroVio.Controls.Pin.Types.BIT;
				v.Address = v.Name;
				v.Readable = true;
				v.Writeable = true;
				v.ZeroText = "AUTO";
				v.OneText = "MAN";
				v.ID = ID;
				ID++;
				Variables.Add(v);
			}
			
			// AI values are signed 16-bit with two display digits and are read-only, unlike AO
			// below.
			for (int i=0; i<MaxAI; i++)	
			{
                v = new IOVariable();
				v.Name = "AI."+(i+1).ToString();
				v.Type = RalroVio.Controls.Pin.Types.SINT;
				v.Address = v.Name;
				v.Readable = true;
				v.Writeable = false;
				v.ID = ID;
				ID++;	
				v.MinValue = Int16.MinValue;
				v.MaxValue = Int16.MaxValue;
				v.Digits = 2;
				Variables.Add(v);
			}
			

			// The raw unsigned 16-bit value is scaled to a percentage. For example, 65535/655.35
			// gives 100.0 and 32768/655.35 gives 50.0 at one digit. InvFormula converts back, so
			// 50 becomes 32767.5 in raw units.
			for (int i=0; i<MaxAO; i++)	
			{
				v = new IOVariable();
				v.Name = "AO."+(i+1).ToString();
				v.Type = RalroVio.Controls.Pin.Types.UINT;
				v.Address = v.Name;
				v.Readable = true;
				v.Writeable = true;
				v.ID = ID;
				ID++;
				v.Formula = "Me/655.35";
				v.InvFormula = "Me*655.35";
				v.EU = "%";
				v.Digits = 1;
				v.MinValue = UInt16.MinValue;
				v.MaxValue = UInt16.MaxValue;
				Variables.Add(v);
			}

			for (int i=0; i<MaxAO; i++)	
			{
				v = new IOVariable();
				v.Name = "AOD."+(i+1).ToString();
				v.Type = RalroVio.Controls.Pin.Types.BIT;
				v.Address = v.Name;
				v.Readable = true;
				v.Writeable = true;
				v.ZeroText = "OFF";
				v.OneText = "ON";
				v.ID = ID;
				ID++;
				Variables.Add(v);
			}


			// ADC channels use the same percentage scaling as AO but are read-only, so InvFormula
			// is left empty.
			for (int i=0; i<MaxAI; i++)	
			{
				v = new IOVariable();
				v.Name = "ADC."+(i+1).ToString();
				v.Type = RalroVio.Controls.Pin.Types.UINT;
				v.Address = v.Name;
				v.Readable = true;
				v.Writeable = false;
				v.ID = ID;
				ID++;
				v.Formula = "Me/655.35";
				v.InvFormula = "";
				v.EU = "%";
				v.Digits = 1;
				v.MinValue = UInt16.MinValue;
				v.MaxValue = UInt16.MaxValue;
				Variables.Add(v);
			}


			// AOM repeats the AO scaling and is writeable, so values written in percent are
			// converted back with InvFormula.
			for (int i=0; i<MaxAO; i++)	
			{
				v = new IOVariable();
				v.Name = "AOM."+(i+1).ToString();
				v.Type = RalroVio.Controls.Pin.Types.UINT;
				v.Address = v.Name;
				v.Readable = true;
				v.Writeable = true;
				v.ID = ID;
				ID++;
				v.Formula = "Me/655.35";
				v.InvFormula = "Me*655.35";
				v.EU = "%";
				v.Digits = 1;
				v.MinValue = UInt16.MinValue;
				v.MaxValue = UInt16.MaxValue;
				Variables.Add(v);
			}

			// SWAO pairs with each AO index the same way SWDO pairs with DO, using AUTO/MAN as the
			// bit texts.
			for (int i=0; i<MaxAO; i++)	
			{
				v = new IOVariable();
				v.Name = "SWAO."+(i+1).ToString();
				v.Type = RalroVio.Controls.Pin.Types.BIT;
				v.Address = v.Name;
				v.Readable = true;
				v.Writeable = true;
				v.ZeroText = "AUTO";
				v.OneText = "MAN";
				v.ID = ID;
				ID++;
				Variables.Add(v);
			}
			// Alarm names count bits within groups of eight. For example, i=0 gives EV.0.0, i=7
			// gives EV.0.7, i=8 gives EV.1.0, and with MaxAlarms = 64 the last alarm is EV.7.7.
			// After the loop, av refers to the last alarm created, or stays null when MaxAlarms is
			// 0.
			AlarmVariable av = null;
			int bit = 0;
			int dword = 0;
			for (int i=0; i<MaxAlarms; i++)	
			{
				
				av = new AlarmVariable();
				av.Name = "EV."+dword.ToString()+"."+bit.ToString();
				av.Type = RalroVio.Controls.Pin.Types.BIT;
				av.Address = av.Name;
				av.Readable = true;
				av.Writeable = true;
				av.ZeroText = "";
				av.OneText = "ALARM";
				av.ID = ID;
				ID++;
				Variables.Add(av);
				// Only the final alarm of the sequence is marked as the system alarm.
				if (i==MaxAlarms-1)
				{
					av.Remark="System Alarm";
				}
				bit++;
				
				if (bit == 8)
				{
					bit = 0;
					dword++;
				}
				
			}
			// This applies only when a StandAlonePLC subclass calls InitPLC itself, since the
			// constructor skips the call for that type. The last alarm is forced to EV.7.7
			// whatever its computed name was; with MaxAlarms = 32 it would otherwise be EV.3.7.
			if ((this is StandAlonePLC)&& (av!=null))
			{
				av.Name = "EV."+7.ToString()+"."+7.ToString();
				av.Address = av.Name;
			}

			
			// The protected ROM constants True, False and the typed zeros continue the same ID
			// sequence after the alarms. Each one goes through Allocate before being added, so it
			// receives a VM or VMB address.
			MemoryVariable mv ;
			
			mv = new MemoryVariable();

			mv.Name = "True";
			mv.ID = ID;
			ID++;
			
			mv.MemoryType = Variable.MemoryTypes.ROM;
			mv.Readable = true;
			mv.Protected =true;
			mv.Writeable = false;
			mv.DefaultValue = "1";
			mv.Type = RalroVio.Controls.Pin.Types.BIT;
			// Allocate sends a BIT pin to VMBitArea and stores a "VMB.byte.bit" address on it.
			this.Allocate(mv);
			this.Variables.Add(mv);
			
			mv = new MemoryVariable();
			mv.ID = ID;
			ID++;
			mv.Name = "False";
			mv.Protected =true;

			mv.MemoryType = Variable.MemoryTypes.ROM;
			mv.Readable = true;
			mv.Writeable = false;
			mv.DefaultValue = "0";
			mv.Type = RalroVio.Controls.Pin.Types.BIT;
			this.Allocate(mv);
			this.Variables.Add(mv);

			mv = new MemoryVariable();
			mv.Name = "ZeroB";
			mv.ID = ID;
			ID++;

			mv.MemoryType = Variable.MemoryTypes.ROM;
			mv.Readable = true;
			mv.Protected =true;
			mv.Writeable = false;
			mv.DefaultValue = "0";
			mv.Type = RalroVio.Controls.Pin.Types.BYTE;
			this.Allocate(mv);
			this.Variables.Add(mv);

			mv = new MemoryVariable();
			mv.Name = "ZeroSB";
			mv.ID = ID;
			ID++;

			mv.MemoryType = Variable.MemoryTypes.ROM;
			mv.Readable = true;
			mv.Protected =true;
			mv.Writeable = false;
			mv.DefaultValue = "0";
			mv.Type = RalroVio.Controls.Pin.Types.SIGNEDBYTE;
			this.Allocate(mv);
			this.Variables.Add(mv);

			mv = new MemoryVariable();
			mv.Name = "ZeroS";
			mv.ID = ID;
			ID++;

			mv.MemoryType = Variable.MemoryTypes.ROM;
			mv.Readable = true;
			mv.Protected =true;
			mv.Writeable = false;
			mv.DefaultValue = "0";
			mv.Type = RalroVio.Controls.Pin.Types.SINT;
			this.Allocate(mv);
			this.Variables.Add(mv);

			mv = new MemoryVariable();
			mv.Name = "ZeroUS";
			mv.ID = ID;
			ID++;

			mv.MemoryType = Variable.MemoryTypes.ROM;
			mv.Readable = true;
			mv.Protected =true;
			mv.Writeable = false;
			mv.DefaultValue = "0";
			mv.Type = RalroVio.Controls.Pin.Types.UINT;
			this.Allocate(mv);
			this.Variables.Add(mv);

			// ZeroI and ZeroUI are created only for non-StandAlonePLC models, so a StandAlonePLC
			// ends up with two fewer constants.
			if ((!(this is StandAlonePLC)))
			{

			mv = new MemoryVariable();
			mv.Name = "ZeroI";
			mv.ID = ID;
			ID++;

			mv.MemoryType = Variable.MemoryTypes.ROM;
			mv.Readable = true;
			mv.Protected =true;
			mv.Writeable = false;
			mv.DefaultValue = "0";
			mv.Type = RalroVio.Controls.Pin.Types.INT;
			this.Allocate(mv);
			this.Variables.Add(mv);


			mv = new MemoryVariable();
			mv.Name = "ZeroUI";
			mv.ID = ID;
			ID++;

			mv.MemoryType = Variable.MemoryTypes.ROM;
			mv.Readable = true;
			mv.Protected =true;
			mv.Writeable = false;
			mv.DefaultValue = "0";
			mv.Type = RalroVio.Controls.Pin.Types.UNSIGNEDINT;
			this.Allocate(mv);
			this.Variables.Add(mv);
			}
		}
		#endregion

        /// <summary>
        /// Shows the name with the code as two or more hex digits. For example, Name "Boiler" with
        /// Code 26 gives "Boiler (1AH)".
        /// </summary>
        public override string ToString()
        {
            return String.Format("{0} ({1:X2}H)", this.Name, this.Code);
        }
	    /// <summary>
	    /// Reads area addresses and lengths from symbols, a table of symbol name to hexadecimal
	    /// string, and does not replace the table itself. Each missing key or unparsable value adds
	    /// an App error that uses this PLC's Name and Code as context, leaves that field at its
	    /// previous value, and moves on. Byte areas are read before the bit areas whose addresses
	    /// are derived from them.
	    /// </summary>
	    public void ReadMemoryAllocationLimits(ref Hashtable symbols)
        {
            // Every block below follows the same pattern: look up the key, parse it as base-16 on
            // success, and report a missing-variable or syntax error otherwise.
            string s = CVAREA_ADDRESS;
            if (symbols.Contains(s))
            {
                try
                {
                    // The value is base-16 text, so "1F00" becomes 7936. A non-hex string or a
                    // non-string entry throws inside the try and is reported as a syntax error.
                    this.CVArea.Address = Convert.ToInt32((string)symbols[s], 16);
                }
                catch
                {
                    App.AddError(new Error(String.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), s), String.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), this.Name, this.Code)));
                }
            }
            else
            {
                App.AddError(new Error(String.Format(App.Resources.GetString("REBUILD_ERROR_MISSINGVARIABLE"), s), String.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), this.Name, this.Code)));
            }
            s = CVAREA_LEN;
            if (symbols.Contains(s))
            {
                try
                {
                    this.CVArea.MaxLength = Convert.ToInt32((string)symbols[s], 16);
                }
                catch
                {
                    App.AddError(new Error(String.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), s), String.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), this.Name, this.Code)));
                }
            }
            else
            {
                App.AddError(new Error(String.Format(App.Resources.GetString("REBUILD_ERROR_MISSINGVARIABLE"), s), String.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), this.Name, this.Code)));
            }
            s = VMAREA_ADDRESS;
            if (symbols.Contains(s))
            {
                try
                {
                    this.VMArea.Address = Convert.ToInt32((string)symbols[s], 16);
                }
                catch
                {
                    App.AddError(new Error(String.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), s), String.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), this.Name, this.Code)));
                }
            }
            else
            {
                App.AddError(new Error(String.Format(App.Resources.GetString("REBUILD_ERROR_MISSINGVARIABLE"), s), String.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), this.Name, this.Code)));
            }
            s = VMAREA_LEN;
            if (symbols.Contains(s))
            {
                try
                {
                    this.VMArea.MaxLength = Convert.ToInt32((string)symbols[s], 16);
                }
                catch
                {
                    App.AddError(new Error(String.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), s), String.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), this.Name, this.Code)));
                }
            }
            else
            {
                App.AddError(new Error(String.Format(App.Resources.GetString("REBUILD_ERROR_MISSINGVARIABLE"), s), String.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), this.Name, this.Code)));
            }
            s = NVVAREA_ADDRESS;
            if (symbols.Contains(s))
            {
                try
                {
                    this.NVVArea.Address = Convert.ToInt32((string)symbols[s], 16);
                }
                catch
                {
                    App.AddError(new Error(String.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), s), String.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), this.Name, this.Code)));
                }
            }
            else
            {
                App.AddError(new Error(String.Format(App.Resources.GetString("REBUILD_ERROR_MISSINGVARIABLE"), s), String.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), this.Name, this.Code)));
            }
            s = NVVAREA_LEN;
            if (symbols.Contains(s))
            {
                try
                {
                    this.NVVArea.MaxLength = Convert.ToInt32((string)symbols[s], 16);
                }
                catch
                {
                    App.AddError(new Error(String.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), s), String.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), this.Name, this.Code)));
                }
            }
            else
            {
                App.AddError(new Error(String.Format(App.Resources.GetString("REBUILD_ERROR_MISSINGVARIABLE"), s), String.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), this.Name, this.Code)));
            }
            s = VVAREA_ADDRESS;
            if (symbols.Contains(s))
            {
                try
                {
                    this.VVArea.Address = Convert.ToInt32((string)symbols[s], 16);
                }
                catch
                {
                    App.AddError(new Error(String.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), s), String.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), this.Name, this.Code)));
                }
            }
            else
            {
                App.AddError(new Error(String.Format(App.Resources.GetString("REBUILD_ERROR_MISSINGVARIABLE"), s), String.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), this.Name, this.Code)));
            }
            s = VVAREA_LEN;
            if (symbols.Contains(s))
            {
                try
                {
                    this.VVArea.MaxLength = Convert.ToInt32((string)symbols[s], 16);
                }
                catch
                {
                    App.AddError(new Error(String.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), s), String.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), this.Name, this.Code)));
                }
            }
            else
            {
                App.AddError(new Error(String.Format(App.Resources.GetString("REBUILD_ERROR_MISSINGVARIABLE"), s), String.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), this.Name, this.Code)));
            }
            s = SVAREA_ADDRESS;
            if (symbols.Contains(s))
            {
                try
                {
                    this.SVArea.Address = Convert.ToInt32((string)symbols[s], 16);
                }
                catch
                {
                    App.AddError(new Error(String.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), s), String.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), this.Name, this.Code)));
                }
            }
            else
            {
                App.AddError(new Error(String.Format(App.Resources.GetString("REBUILD_ERROR_MISSINGVARIABLE"), s), String.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), this.Name, this.Code)));
            }
            s = SVBITAREA_LEN;
            if (symbols.Contains(s))
            {
                try
                {
                    // The SV byte area's length is the shared slot size minus the SV bit length.
                    // For example, a slot size of 256 with bit length "20" (32) leaves 224 bytes.
                    this.SVArea.MaxLength = this.Project.CompilerSettings.SharedAreaSlotSize - Convert.ToInt32((string)symbols[s], 16);
                }
                catch
                {
                    App.AddError(new Error(String.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), s), String.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), this.Name, this.Code)));
                }
            }
            else
            {
                App.AddError(new Error(String.Format(App.Resources.GetString("REBUILD_ERROR_MISSINGVARIABLE"), s), String.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), this.Name, this.Code)));
            }

            s = CVBITAREA_ADDRESS;
            // CVBitArea begins directly after CVArea, so CVArea's address and length must already
            // be read. For example, address 0x1000 plus length 0x400 places it at 0x1400.
            this.CVBitArea.Address = CVArea.Address + CVArea.MaxLength;
            s = CVBITAREA_LEN;
            if (symbols.Contains(s))
            {
                try
                {
                    this.CVBitArea.MaxLength = Convert.ToInt32((string)symbols[s], 16);
                }
                catch
                {
                    App.AddError(new Error(String.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), s), String.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), this.Name, this.Code)));
                }
            }
            else
            {
                App.AddError(new Error(String.Format(App.Resources.GetString("REBUILD_ERROR_MISSINGVARIABLE"), s), String.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), this.Name, this.Code)));
            }

            s = VMBITAREA_ADDRESS;
            // VMBitArea follows VMArea in the same way, so the VM address and length blocks must
            // run first.
            this.VMBitArea.Address = VMArea.Address + VMArea.MaxLength;
            s = VMBITAREA_LEN;
            if (symbols.Contains(s))
            {
                try
                {
                    this.VMBitArea.MaxLength = Convert.ToInt32((string)symbols[s], 16);
                }
                catch
                {
                    App.AddError(new Error(String.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), s), String.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), this.Name, this.Code)));
                }
            }
            else
            {
                App.AddError(new Error(String.Format(App.Resources.GetString("REBUILD_ERROR_MISSINGVARIABLE"), s), String.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), this.Name, this.Code)));
            }
            s = NVVBITAREA_ADDRESS;
            // NVVBitArea likewise starts where NVVArea ends.
            this.NVVBitArea.Address = NVVArea.Address + NVVArea.MaxLength;
            s = NVVBITAREA_LEN;
            if (symbols.Contains(s))
            {
                try
                {
                    this.NVVBitArea.MaxLength = Convert.ToInt32((string)symbols[s], 16);
                }
                catch
                {
                    App.AddError(new Error(String.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), s), String.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), this.Name, this.Code)));
                }
            }
            else
            {
                App.AddError(new Error(String.Format(App.Resources.GetString("REBUILD_ERROR_MISSINGVARIABLE"), s), String.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), this.Name, this.Code)));
            }

            s = VVBITAREA_ADDRESS;
            // VVBitArea likewise starts where VVArea ends.
            this.VVBitArea.Address = VVArea.Address + VVArea.MaxLength;
            s = VVBITAREA_LEN;
            if (symbols.Contains(s))
            {
                try
                {
                    this.VVBitArea.MaxLength = Convert.ToInt32((string)symbols[s], 16);
                }
                catch
                {
                    App.AddError(new Error(String.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), s), String.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), this.Name, this.Code)));
                }
            }
            else
            {
                App.AddError(new Error(String.Format(App.Resources.GetString("REBUILD_ERROR_MISSINGVARIABLE"), s), String.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), this.Name, this.Code)));
            }
            s = VVBITAREA_ADDRESS;
            this.VVBitArea.Address = VVArea.Address + VVArea.MaxLength;
            s = SVBITAREA_LEN;
            if (symbols.Contains(s))
            {
                try
                {
                    // The same SV bit length read at the SVArea step is parsed again here to size
                    // SVBitArea itself.
                    this.SVBitArea.MaxLength = Convert.ToInt32((string)symbols[s], 16);
                }
                catch
                {
                    App.AddError(new Error(String.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), s), String.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), this.Name, this.Code)));
                }
            }
            else
            {
                App.AddError(new Error(String.Format(App.Resources.GetString("REBUILD_ERROR_MISSINGVARIABLE"), s), String.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), this.Name, this.Code)));
            }
            // SVBitArea sits at the end of the SV slot. For example, SVArea at 0x2000 with a slot
            // size of 0x100 and a bit length of 0x20 gives 0x20E0. It shares the slot with SVArea,
            // which was shortened by the same bit length.
            this.SVBitArea.Address = this.SVArea.Address + this.Project.CompilerSettings.SharedAreaSlotSize - this.SVBitArea.MaxLength;

        }

		/// <summary>
		/// Takes the next free slot from the VM areas. A BIT pin gets a byte and bit from
		/// VMBitArea, with the address "VMB.a.b" and Bit set. Any other type requests pin.ByteLen
		/// bytes from VMArea and gets the address "VM.a". It returns false when the chosen
		/// allocator cannot satisfy the request, and in that case the pin's address is left
		/// untouched.
		/// </summary>
		public bool Allocate(RalroVio.Controls.Pin pin)
		{
			int a,l;
			if (pin.Type ==  RalroVio.Controls.Pin.Types.BIT)
			{
				byte b;
				if (VMBitArea.Allocate(out a, out b, out l))
				{
					pin.Address = "VMB."+a.ToString()+"."+b.ToString();
					pin.Bit = b;
					return true;
				}
			}
			else 
			{
				if (VMArea.Allocate(pin.ByteLen, out a, out l))
				{
					pin.Address = "VM."+a.ToString();
					return true;
				}
			}
			return false;
		}

		public void Deallocate(string address)
		{
		}

		
		/// <summary>
		/// Chooses the allocator from the memory type and from whether the variable is a BIT:
		/// NOTVOLATILE maps to NVV, VOLATILE to VV and ROM to CV, each with a matching bit area.
		/// The result is false only when that allocator has no entry for v.Reference. Any other
		/// memory type, including VM placement, always passes.
		/// </summary>
		public bool VariableHasReference(Variable v)
		{
			if (v.MemoryType == Variable.MemoryTypes.NOTVOLATILE && v.Type != RalroVio.Controls.Pin.Types.BIT &&
				this.NVVArea.GetReference(v.Reference) == null)
				return false;
			if (v.MemoryType == Variable.MemoryTypes.VOLATILE && v.Type != RalroVio.Controls.Pin.Types.BIT &&
				this.VVArea.GetReference(v.Reference) == null)
				return false;
			if (v.MemoryType == Variable.MemoryTypes.ROM && v.Type != RalroVio.Controls.Pin.Types.BIT &&
				this.CVArea.GetReference(v.Reference) == null)
				return false;
			if (v.MemoryType == Variable.MemoryTypes.NOTVOLATILE && v.Type == RalroVio.Controls.Pin.Types.BIT &&
				this.NVVBitArea.GetReference(v.Reference) == null)
				return false;
			if (v.MemoryType == Variable.MemoryTypes.VOLATILE && v.Type == RalroVio.Controls.Pin.Types.BIT &&
				this.VVBitArea.GetReference(v.Reference) == null)
				return false;
			if (v.MemoryType == Variable.MemoryTypes.ROM && v.Type == RalroVio.Controls.Pin.Types.BIT &&
				this.CVBitArea.GetReference(v.Reference) == null)
				return false;
			return true;
		}

		/// <summary>
		/// Use mm object to determine where 
		/// NV/CV/VV area and their bit counterparts 
		/// overlap.
		/// </summary>
		/// <param name="badvariables"></param>
		/// <returns></returns>
		public bool IntegrityVariableControl(out ArrayList badvariables)
		{
			// Checks memory variables in every program first and then the PLC's own variables,
			// against one shared set of address keys. Other variable kinds are skipped.
			bool ctrl = true;
			badvariables = new ArrayList();

			string address = "";
			StringCollection sc = new StringCollection();
			// Because programs are scanned first, a PLC-level variable that collides with a
			// program variable is the one reported.
			foreach (Program p in this.GetAllPrograms())
				foreach (Variable v in p.Variables)
				{
					if (!(v is MemoryVariable))
						continue;
					if (!this.VariableHasReference(v))
						badvariables.Add(v);
                    // Non-bit variables are keyed by absolute address alone. Bit variables add "
                    // Bit:n", so two bits in the same byte, such as "100 Bit:0" and "100 Bit:1",
                    // do not collide.
                    if (v.Type != RalroVio.Controls.Pin.Types.BIT)
						address = v.AbsoluteAddress.ToString();
					if (v.Type == RalroVio.Controls.Pin.Types.BIT)
						address = v.AbsoluteAddress.ToString()+" Bit:" + v.Bit.ToString();
					// The first holder of an address is accepted and only later ones are flagged.
					// A variable that both lacks a reference and duplicates an address is added to
					// badvariables twice.
					if (sc.Contains(address))
						badvariables.Add(v);
					else
						sc.Add(address);
				}

			foreach (Variable v in this.Variables)
			{
				if (!(v is MemoryVariable))
					continue;
				// Protected variables have their Remark cleared as a side effect of the check.
				if (v.Protected)
					v.Remark="";
				if (!this.VariableHasReference(v))
					badvariables.Add(v);
				if (v.Type != RalroVio.Controls.Pin.Types.BIT)
				address = v.AbsoluteAddress.ToString();
				if (v.Type == RalroVio.Controls.Pin.Types.BIT)
				address = v.AbsoluteAddress.ToString()+" Bit:" + v.Bit.ToString();
				if (sc.Contains(address))
					badvariables.Add(v);
				else
					sc.Add(address);
			}
			sc.Clear();
			// The method returns true only when no variable was flagged. badvariables is always a
			// new list, and it is empty on success.
			if (badvariables.Count>0)
				ctrl = false;
			return ctrl;

		}                             


	}
}
