/*
 * Models one compact controller for a PLC design tool: DDCCompact extends PLC with role flags,
 * fixed memory and Modbus address maps, a default variable set and the calls that talk to a live
 * device. Both constructors run InitDDCCompact, which takes area addresses from UpdateAddress,
 * sizes the memory allocators from the SIZE_ fields and builds the predefined I/O, alarm and
 * constant variables with IDs in creation order. AddBoard reshapes the per-channel ADC settings as
 * boards arrive, and on a master SynchroMasterExchange turns slave board variables into the
 * TXVariables and RXVariables lists that the CalcExchange methods and lookups work on.
 * GenerateHMIModbusbyPLC and its ADC and DAC helpers translate boards, variables and FBD blocks
 * into Modbus registers and coils from the address constants, while diagnostics, start, stop, run
 * state and reset go through App.Channel.
 */
using System;
using System.IO;
using System.Management;
using System.Windows.Forms;
using System.Xml.Serialization;
using System.Collections;
using System.Collections.Generic;
using LorleLor.Serialization;
using System.ComponentModel;
using LorleLor.Protocols;
using RalroVio.Controls;

namespace PLCSketch
{
	/// <summary>
	/// The role comes from two flags: Expandable true with Slave false is a master, both false is
	/// stand-alone, and Slave true is a slave whatever Expandable holds. IsSlaveAsCPU is read only
	/// by ReadAndFillDiagnostics, and there only after the master and stand-alone tests have
	/// failed.
	/// </summary>
	[FileVersion("CFG_V01")]
	public class DDCCompact : PLC
	{
		/// <summary>
		/// Read by IsMaster and IsStandAlone; the bool constructor sets it before InitDDCCompact
		/// runs, while SetExpandable changes it later without recomputing anything.
		/// </summary>
		[BinSerializable(3000)]
		public bool Expandable;
		[BinSerializable(3002)]
		public bool UploadFieldBoards;
		/// <summary>
		/// When true, IsMaster and IsStandAlone both return false, so the slave branches of
		/// ReadAndFillDiagnostics and GetDiagnosticMessages are the ones taken.
		/// </summary>
		[BinSerializable(3003)]
		public bool Slave;

		/// <summary>
		/// Each reserved array and BoardID is created with 256 zero bytes when the object is built,
		/// so they are non-null even before any data is loaded into them.
		/// </summary>
		[BinSerializable(3004)]
		public byte[] ReservedBuffer1 = new byte[256];
		[BinSerializable(3005)]
		public byte[] ReservedBuffer2 = new byte[256];
		[BinSerializable(3006)]
		public byte[] ReservedBuffer3 = new byte[256];
		[BinSerializable(3007)]
		public byte[] ReservedBuffer4 = new byte[256];
		[BinSerializable(3008)]
		public byte[] ReservedBuffer5 = new byte[256];
		[BinSerializable(3009)]
		public byte[] ReservedBuffer6 = new byte[256];
		[BinSerializable(3010)]
		public byte[] BoardID = new byte[256];

		/// <summary>
		/// Holds XExchangeIOVariable entries: the name, ID and address helpers cast each element to
		/// that type in their foreach loops, so an element of another type makes them throw
		/// InvalidCastException. On a master SynchroMasterExchange clears and refills it.
		/// </summary>
		[BinSerializable(3210)]
		public ArrayList TXVariables;
		/// <summary>
		/// Same element rule as TXVariables; SynchroMasterExchange fills it with the readable
		/// copies made from each slave board's TX variables.
		/// </summary>
		[BinSerializable(3211)]
		public ArrayList RXVariables;
		/// <summary>
		/// The initialisers give the three filters 0, 79 and 3; only the bool constructor replaces
		/// them, with 1, STOP_CODE (95) and 115 when expandable, or 0, 27 and 115 otherwise.
		/// </summary>
		[BinSerializable(3215)]
		public Byte FsI2C_Filter = 0;
		[BinSerializable(3216)]
		public Byte AllFsGeneralFilter = 79;
		[BinSerializable(3217)]
		public UInt16 AllFsDataBufOK_Filter = 3;

		public bool IsSoloBoard = false;

		public byte[] DiagnoticBuffer;
#region Magic Numbers

		//Magic Numbers
		public const int MAX_EUPOINTS = 16;
		/// <summary>
		/// StartPrograms writes this single byte to PROGRAM_START_ADDRESS and GetRunState reports
		/// running only when it reads the same byte back.
		/// </summary>
		public const int RUN_CODE = 250;
		//Change also in scheduler.c PROGRAM_START
		public const int STOP_CODE = 95;//Change also in scheduler.c PROGRAM_STOP
		/// <summary>
		/// InitDDCCompact sizes SchedulerProgramList as MAX_PROGRAMS + 2, that is 34 bytes, the
		/// same as SIZE_SCHEDULERPROGRAMSLIST. As an instance field with an initialiser, a new
		/// value takes effect only on a later call to InitDDCCompact.
		/// </summary>
		public int MAX_PROGRAMS = 32;

		//MODBUS Areas for External Comm. These have to be uploaded
		public int ADDRESS_RTCONFIGURATIONBUFFER = 16384;
		public int SIZE_RTCONFIGURATIONBUFFER = 1024;
		public int ADDRESS_AICONFIGURATION = 65536;
		public int SIZE_AICONFIGURATION = 1280;
		public int ADDRESS_ADCEUTABLES = 66816;
		public int SIZE_ADCEUTABLES = 7168;

		public int ADDRESS_CONFIGURATIONBUFFER = 2130706465;
		public int SIZE_CONFIGURATIONBUFFER = 640;

		public int ADDRESS_NVWORKBUFFER = 1019;
		/// <summary>
		/// SIZE_NVWORKBUFFER caps BackupWorkBuffer at 4 bytes. The non-volatile bit area below ends
		/// at 995 + 22 + 2 = 1019, which is where this buffer starts.
		/// </summary>
		public int SIZE_NVWORKBUFFER = 4;
		/// <summary>
		/// NVV word variables lie in [995, 1017) and NVV bit variables in the SIZE_NVVBITAREA bytes
		/// after it, [1017, 1019); GenerateHMIModbusbyPLC uses exactly these bounds to map them
		/// onto MODBUS_REGS_NV and MODBUS_REGS_BIT_NV.
		/// </summary>
		public int ADDRESS_NVVAREA = 995;
		public int SIZE_NVVAREA = 22;
		public int SIZE_NVVBITAREA = 2;
		/// <summary>
		/// Block nodes addressed inside [2432, 3072) at an even offset are remapped to
		/// MODBUS_REGS_SB + offset / 2 by GenerateHMIModbusbyPLC. The SetpointsBuffer allocator
		/// takes its MaxLength from SETPOINTSBUFFER_MAXLEN rather than from SIZE_SETPOINTBUFFER.
		/// </summary>
		public int ADDRESS_SETPOINTBUFFER = 2432;
		public int SIZE_SETPOINTBUFFER = 640;
		/// <summary>
		/// Constant words fill [2368, 2428) and constant bits [2428, 2432), ending where the
		/// setpoint buffer starts; GetConstantBuffer builds an image of 60 + 4 = 64 bytes from the
		/// matching allocator limits.
		/// </summary>
		public int ADDRESS_CVAREA = 2368;
		public int SIZE_CVAREA = 60;
		public int SIZE_CVBITAREA = 4;
		/// <summary>
		/// The work buffer spans [1280, 1408) and ends where ADDRESS_VVAREA begins; block nodes
		/// inside it at an even offset map to MODBUS_REGS_WB + offset / 2.
		/// </summary>
		public int ADDRESS_WORKBUFFER = 1280;
		public int SIZE_WORKBUFFER = 128;
		/// <summary>
		/// VV words fill [1408, 1468) and VV bits [1468, 1472), which ends at
		/// ADDRESS_BUFDATAIN_SLAVES, the start of the exchange RX area.
		/// </summary>
		public int ADDRESS_VVAREA = 1408;
		public int SIZE_VVAREA = 60;
		public int SIZE_VVBITAREA = 4;
		/// <summary>
		/// VM words and bits fill [943, 985) and [985, 993), so they end at the ALARMSAREA_ADDRESS
		/// value 993 set in InitDDCCompact.
		/// </summary>
		public int ADDRESS_VMAREA = 943;
		public int SIZE_VMAREA = 42;
		public int SIZE_VMBITAREA = 8;
		public int ADDRESS_DOTX = 197664;
		public int ADDRESS_VERSIONBUFFER = 57312;
		public int SIZE_VERSIONBUFFER = 32;
		public int ADDRESS_TASKSTATE = 327680;
		public int ADDRESS_LOG = 12782080;
		public int SIZE_LOG = 3600;
		public int ADDRESS_RS485CONFIGURATION = 78848;
		public int SIZE_RS485CONFIGURATION = 1024;
		/// <summary>
		/// Reset and ResetByCode write 0xA5 here and count the reset as successful only if 0x5A is
		/// read back.
		/// </summary>
		public int REGISTER_RESET = 16711699;
		public int ADDRESS_SCHEDULERPROGRAMSLIST = 2130706458;
		public int SIZE_SCHEDULERPROGRAMSLIST = 34;

		//Area di Memoria per Schedulazione (firmware)
		//INTERNAL USE ONLY
		public const int COUNTER10ms_ADDRESS = 802;
		public const int FLAGTF_ADDRESS = 801;

		//Scambio con ARM
		//INTERNAL USE ONLY
		public int INTERNAL_DIAREA_ADDRESS;
		/// <summary>
		/// These start at zero and receive their values from UpdateAddress, which InitDDCCompact
		/// calls before anything else.
		/// </summary>
		public int INTERNAL_DOAREA_ADDRESS;
		public int INTERNAL_DOSPECAREA_ADDRESS;
		public int INTERNAL_DOBAREA_ADDRESS;
		public int INTERNAL_DOSWAREA_ADDRESS;
		public int INTERNAL_AIBINAREA_ADDRESS;
		public int INTERNAL_AIEUAREA_ADDRESS;
		public int INTERNAL_AOAREA_ADDRESS;
		public int INTERNAL_AOSPECAREA_ADDRESS;
		public int INTERNAL_AOBAREA_ADDRESS;
		public int INTERNAL_AOSWAREA_ADDRESS;
		/// <summary>
		/// Reset and ResetByCode also pass it to Thread.Sleep, so it sets an 800 ms wait between
		/// the reset write and the read-back.
		/// </summary>
		public const int FIRSTSTEPPROGRAM = 800;
		public const int ADDRESS_BUFDATAIN = 783;
		public const int ADDRESS_BUFDATAOUT = 774;
		public const int ADDRESS_EXDATAOUT = 1536;
		public const int ADDRESS_EXDATAIN = 1428;
		/// <summary>
		/// The slave exchange addresses share their values with ADDRESS_BUFDATAOUT (774) and
		/// ADDRESS_BUFDATAIN (783).
		/// </summary>
		public const int ADDRESS_SLAVEEXDATAOUT = 774;
		public const int ADDRESS_SLAVEEXDATAIN = 783;
		/// <summary>
		/// InitDDCCompact copies these into XRXAREA_ADDRESS (1472) and XTXAREA_ADDRESS (1536); the
		/// exchange address code offsets from them.
		/// </summary>
		public const int ADDRESS_BUFDATAIN_SLAVES = 1472;
		public const int ADDRESS_BUFDATAOUT_SLAVES = 1536;
		public const int REG_SCHEDULER_TYPELIST_EEPROM = 26;
		public const int REG_SCHEDULER_CONFIGURATION_EEPROM = 33;
		public const int FLASH_PROGRAMS_ADDRESS = 64000;
		public const int FLASH_FACTORYAREA_ADDRESS = 63872;
		public const int FLASH_USERAREA_ADDRESS = 63936;
		public const int REG_AICONFIG_EEPROM = 39;
		public const int REG_DICONFIG_EEPROM = 29;
		public const int REG_AOCONFIG_EEPROM = 43;
		public const int REG_DOFACTORYCONFIG_EEPROM = 30;
		public const int REG_AIFARMCONFIG_EEPROM = 44;
		public const int REG_AOFARMCONFIG_EEPROM = 43;
		/// <summary>
		/// GetDiagnosticMessages reads the device-type bytes from this offset for an internal
		/// device, and both constructors also store its value 10 in
		/// Settings.Scheduler.SchedulerCycle.
		/// </summary>
		public const int REG_BUFDEVICETYPE = 10;
		public const int REG_BUFDEVICETYPE_LEN = 6;
		public const int REG_DEVICE_EEPROM = 31;
		public const int REG_COM_EEPROM = 45;
		public const int REG_CLOCK = 28;
		public const int REG_AO = 6;
		public const int REG_DO = 18;
		/// <summary>
		/// ReadAndFillDiagnostics reads its status block from this register, 17, 14 or 12 bytes
		/// long depending on the role.
		/// </summary>
		public const int REG_DIAGNOSTIC = 14;
		public const int REG_DIAGNOSTIC_ADDRESS = 16711694;
		public const int REG_IONUMBERSCOM_REG = 46;
		public const int REG_MESSAGELISTCOMBUFFER_REG = 46;
		public const int CLOCK_SECONDS_ADDRESS = 792;
		public const int IO_MESSAGE_LEN = 64;
		public const int RS485_MAXMESSAGES = 62;
		/// <summary>
		/// Each INT_ base addresses the controller board's own channels, counted from board 0; the
		/// base without INT_ starts the channels of the expansion boards, as
		/// GenerateMODBUSHMIGetADC and GenerateMODBUSHMIGetDAC show.
		/// </summary>
		public const int MODBUS_REGS_INT_AI = 301793;
		public const int MODBUS_REGS_AI = 301281;
		public const int MODBUS_REGS_INT_AO = 401537;
		public const int MODBUS_REGS_AO = 401025;
		public const int MODBUS_REGS_INT_AOAM = 410497;
		public const int MODBUS_REGS_AOAM = 410752;
		public const int MODBUS_REGS_RTC = 407169;
		public const int MODBUS_REGS_INT_DI = 300769;
		public const int MODBUS_REGS_DI = 300257;
		public const int MODBUS_REGS_INT_DO = 400001;
		public const int MODBUS_REGS_DO = 400513;
		public const int MODBUS_REGS_INT_DOAM = 405889;
		public const int MODBUS_REGS_DOAM = 409217;
		public const int MODBUS_COIL_INT_DO = 1;
		public const int MODBUS_COIL_DO = 101;
		public const int MODBUS_COIL_INT_DI = 1;
		public const int MODBUS_COIL_DI = 101;
		/// <summary>
		/// For controller-board channel i the auto/manual coil is 17 + i and the manual coil 25 +
		/// i; the AO coil constants hold the same values as the DO ones, so GenerateMODBUSHMIGetDAC
		/// gets the same addresses from either set.
		/// </summary>
		public const int MODBUS_COIL_INT_DOAM = 17;
		public const int MODBUS_COIL_DOAM = 201;
		public const int MODBUS_COIL_INT_DOM = 25;
		public const int MODBUS_COIL_DOM = 201;
		public const int MODBUS_COIL_INT_AOAM = 17;
		public const int MODBUS_COIL_AOAM = 201;
		public const int MODBUS_COIL_INT_AOM = 25;
		public const int MODBUS_COIL_AOM = 201;
		/// <summary>
		/// Word variables map to one register per two bytes from their area start: a VV variable at
		/// 1412 becomes 409473 + (1412 - 1408) / 2 = 409475.
		/// </summary>
		public const int MODBUS_REGS_VV = 409473;
		public const int MODBUS_REGS_C = 409729;
		public const int MODBUS_REGS_NV = 400001;
		/// <summary>
		/// The BIT_ bases are coil indexes counted byte * 8 + bit from the start of the bit area: a
		/// VV BOOL at 1469, bit 3, maps to 1501 + 1 * 8 + 3 = 1512.
		/// </summary>
		public const int MODBUS_REGS_BIT_VV = 1501;
		public const int MODBUS_REGS_BIT_NV = 1;
		public const int MODBUS_REGS_BIT_C = 2001;
		public const int MODBUS_REGS_WB = 408705;
		public const int MODBUS_REGS_SB = 413057;

#endregion

		/// <summary>
		/// Consulted only by ReadAndFillDiagnostics, and there only when the unit is neither master
		/// nor stand-alone.
		/// </summary>
		public bool IsSlaveAsCPU = false;

		/// <summary>
		/// The &amp;&amp; chain stops early, so an empty board list or a non-SmartBoard at index 0
		/// yields false instead of an exception.
		/// </summary>
		public bool HasRTC()
		{
			return Boards.boardslist.Count > 0 && Boards.boardslist[0] is SmartBoard && (Boards.boardslist[0] as SmartBoard).RTCIsMounted;
		}

		/// <summary>
		/// Reads the role's status block over App.Channel and updates ComGlobalStatus and
		/// DiagnosticGlobalStatus on this PLC and, for a master, the same two flags on the
		/// expansion boards. Returns false and clears ComGlobalStatus when the read fails or no
		/// branch matches.
		/// </summary>
		public override bool ReadAndFillDiagnostics()
		{
			Int32 Status_Len = 17;
			if (IsMaster())
			{
				Status_Len = 17;
				byte[] buffer1 = new byte[Status_Len];
				// The last ReadRegister argument is false here and for stand-alone, true in the
				// slave-as-CPU branch.
				if (App.Channel.ReadRegister(Code, REG_DIAGNOSTIC, 0, Status_Len, ref buffer1, false))
				{
					ComGlobalStatus = true;
					// Bit 7 of byte 0 set means a fault: 0x80 makes DiagnosticGlobalStatus false,
					// 0x7F leaves it true.
					DiagnosticGlobalStatus = (buffer1[0] & 0x80) == 0;
					// Boards from index 1 on map to bit Position = i - 1 of bytes 13 and 14. From
					// board index 9 on the shift reaches bit 8 or higher, which a byte value never
					// has, so those boards read as communicating and healthy.
					int Position = 0;
					for (int i = 1; i < Boards.Count; i++)
					{
						// A set bit in byte 13 marks the expansion board as not communicating.
						if ((buffer1[13] & (1 << Position)) != 0)
							(Boards.boardslist[i] as Board).ComGlobalStatus = false;
						else
							(Boards.boardslist[i] as Board).ComGlobalStatus = true;

						// Byte 14 reports an internal fault only for a board that communicates:
						// with byte 13 = 0x02 and byte 14 = 0x03, board 1 is communicating with a
						// fault and board 2 is not communicating but keeps DiagnosticGlobalStatus
						// true.
						if ((buffer1[14] & (1 << Position)) != 0 && (buffer1[13] & (1 << Position)) == 0)
							(Boards.boardslist[i] as Board).DiagnosticGlobalStatus = false;
						else
							(Boards.boardslist[i] as Board).DiagnosticGlobalStatus = true;

						Position++;
					}
					return true;
				}
			}
			else if (IsStandAlone())
			{
				// Stand-alone reads 14 bytes but uses only bit 7 of byte 0.
				Status_Len = 14;
				byte[] buffer1 = new byte[Status_Len];

				if (App.Channel.ReadRegister(Code, REG_DIAGNOSTIC, 0, Status_Len, ref buffer1, false))
				{

					ComGlobalStatus = true;
					DiagnosticGlobalStatus = (buffer1[0] & 0x80) == 0;
					return true;
				}
			}
			else if (IsSlaveAsCPU)
			{
				// Reached only when Slave is true and IsSlaveAsCPU is set; a slave without that
				// flag falls through to the failure path.
				Status_Len = 12;
				byte[] buffer1 = new byte[Status_Len];

				if (App.Channel.ReadRegister(Code, REG_DIAGNOSTIC, 0, Status_Len, ref buffer1, true))
				{

					ComGlobalStatus = true;
					DiagnosticGlobalStatus = (buffer1[0] & 0x80) == 0;
					return true;
				}
			}

			// DiagnosticGlobalStatus keeps its previous value on this path.
			ComGlobalStatus = false;
			return false;
		}
		/// <summary>
		/// Only the flag changes. UpdateAddress is not re-run, and its role branches assign
		/// identical addresses, so the address fields do not depend on the role anyway.
		/// </summary>
		public void SetExpandable(bool val)
		{
			Expandable = val;
		}

		/// <summary>
		/// Expandable true with Slave false gives master; both false gives stand-alone; Slave true
		/// gives slave, for which IsMaster and IsStandAlone are both false.
		/// </summary>
		public bool IsMaster()
		{
			return Expandable && !Slave;
		}

		public bool IsStandAlone()
		{
			return !Expandable && !Slave;
		}

		public bool IsSlave()
		{
			return Slave;
		}

		/// <summary>
		/// Leaves Expandable and Slave false, so the new unit is stand-alone, and keeps the
		/// initialiser values of the three filter fields.
		/// </summary>
		public DDCCompact()
		{
			TXVariables = new ArrayList();
			RXVariables = new ArrayList();

			// The 8-byte exchange sizes are the limits that CalcExchangeTXAddresses and
			// CalcExchangeRXAddresses test against.
			XRXAREA_SIZE = 8;
			XTXAREA_SIZE = 8;

			// InitDDCCompact replaces this 255-byte array with a 256-byte one.
			SchedulerTypeList = new byte[0xFF];
			InitDDCCompact();
			// Set after InitDDCCompact because that method creates a new PLCSettings; a value
			// stored earlier would be lost with the old object.
			Settings.Scheduler.SchedulerCycle = REG_BUFDEVICETYPE;
		}

		/// <summary>
		/// Stores Expandable before InitDDCCompact so that UpdateAddress and the role tests see the
		/// chosen role.
		/// </summary>
		public DDCCompact(bool expandible)
		{
			SchedulerTypeList = new byte[0xFF];

			#region Fields
			TXVariables = new ArrayList();
			RXVariables = new ArrayList();

			Expandable = expandible;
			#endregion


			XRXAREA_SIZE = 8;
			XTXAREA_SIZE = 8;

			InitDDCCompact();
			Settings.Scheduler.SchedulerCycle = REG_BUFDEVICETYPE;

			// With expandible true the filters become 1, 95 and 115; with false, 0, 27 and 115.
			FsI2C_Filter = (byte)(expandible ? 1 : 0);
			AllFsGeneralFilter = (byte)(expandible ? PLCSketch.DDCCompact.STOP_CODE : 27);
			AllFsDataBufOK_Filter = PLCSketch.DDCCompact.STOP_CODE + 20;
		}

		/// <summary>
		/// Resets the controller to its defaults: address fields, limits, allocators, settings,
		/// boards and the predefined variables. Boards, Settings and m_variables are replaced by
		/// new objects rather than cleared, so references taken before a call still point to the
		/// old ones.
		/// </summary>
		public void InitDDCCompact()
		{
			// Runs first because it sets the area addresses and MaxAI, MaxAO, MaxDI and MaxDO,
			// which the variable loops below depend on.
			UpdateAddress();

			// With 16 alarms the alarm loop below creates EV.0.0 to EV.1.7.
			MaxAlarms = 16;
			UniqueIDCounter = 0;

			MaxBusSlots = 8;//8 slot fisici per schede elementari su bus I2C
			MaxRemoteSlots = REG_DOFACTORYCONFIG_EEPROM;//30 slot "logici" per schede elementari gestite dagli slave (accoppiatori RS485) su rete RS485

			MaxAI = 24;//con il resize ridovrebbero diventare 8
			MaxAO = 16;//con il resize ridovrebbero diventare 0
			MaxDI = 32;//con il resize ridovrebbero diventare 8
			MaxDO = 32;//con il resize ridovrebbero diventare 0

			// SynchroMasterExchange and the CalcExchange methods compute absolute addresses as
			// offsets from these two bases.
			XRXAREA_ADDRESS = ADDRESS_BUFDATAIN_SLAVES;
			XTXAREA_ADDRESS = ADDRESS_BUFDATAOUT_SLAVES;
			// 993 is where the VM bit area ends (943 + 42 + 8).
			ALARMSAREA_ADDRESS = 993;

			Area = "";

			PLCCompilerSettings = new PLCCompilerSettings();

			// Five PowerEvent entries and 64 AllEvent entries are pre-created so these lists start
			// with fixed lengths.
			Power = new ArrayList();
			Power.Add(new PowerEvent());
			Power.Add(new PowerEvent());
			Power.Add(new PowerEvent());
			Power.Add(new PowerEvent());
			Power.Add(new PowerEvent());

			DebugAlarms = new ArrayList();
			for (int i = 0; i < 64; i++)
				DebugAlarms.Add(new AllEvent());

			Scheduling = new ArrayList();

			AdvancedUsername = "advanced";
			AdvancedPassword = "PASSWORD_PLACEHOLDER";

			Watches = new ArrayList();

			DownloadDate = DateTime.MinValue;

			FirstDebugTime = false;

			Remark = "";

			CompilerDiagnostic.Reset();

			// Boards starts empty. Members that index boardslist[0], such as GetInternalBoard,
			// GetDiagnosticMessages with a plc and the Modbus HMI generation, need a board added
			// first; HasRTC copes with the empty list.
			Boards = new Boards();

			CPUType = PLC.CPUTypes.CPU_IO44;

			// Allocator limits come from the SIZE_ fields: 4 bytes backup work buffer, 128 work
			// buffer, 60 CV, 60 VV, 22 NVV and 42 VM, with a fixed 256 for SV.
			BackupWorkBuffer = new DynamicAllocator();
			BackupWorkBuffer.MaxLength = SIZE_NVWORKBUFFER;

			WorkBuffer = new DynamicAllocator();
			WorkBuffer.MaxLength = SIZE_WORKBUFFER;

			SetpointsBuffer = new DynamicAllocator();
			SetpointsBuffer.MaxLength = SETPOINTSBUFFER_MAXLEN;

			CVArea = new DynamicAllocator();
			CVArea.MaxLength = SIZE_CVAREA;

			VVArea = new DynamicAllocator();
			VVArea.MaxLength = SIZE_VVAREA;

			SVArea = new DynamicAllocator();
			SVArea.MaxLength = 256;

			NVVArea = new DynamicAllocator();
			NVVArea.MaxLength = SIZE_NVVAREA;

			VMArea = new DynamicAllocator();
			VMArea.MaxLength = SIZE_VMAREA;

			ReservedArea1 = new DynamicAllocator();
			ReservedArea2 = new DynamicAllocator();
			ReservedArea3 = new DynamicAllocator();

			// Bit allocator limits likewise: 4 bytes CV bits, 4 VV bits, 2 NVV bits, 8 VM bits and
			// a fixed 256 for SV bits.
			CVBitArea = new DynamicBitAllocator();
			CVBitArea.MaxLength = SIZE_CVBITAREA;

			VVBitArea = new DynamicBitAllocator();
			VVBitArea.MaxLength = SIZE_VVBITAREA;

			NVVBitArea = new DynamicBitAllocator();
			NVVBitArea.MaxLength = SIZE_NVVBITAREA;

			VMBitArea = new DynamicBitAllocator();
			VMBitArea.MaxLength = SIZE_VMBITAREA;

			SVBitArea = new DynamicBitAllocator();
			SVBitArea.MaxLength = 256;

			// The inherited Master flag is cleared regardless of Expandable; the role methods of
			// this class read Expandable and Slave instead.
			Master = false;

			// il +2 è necessario perchè bisogna aggiungere una cella
			// che rappresenti il termniatore
			SchedulerProgramList = new byte[MAX_PROGRAMS + 2];
			SchedulerTypeList = new byte[256];

			// PLCSettings gets a back-reference to this PLC; its ADCsSettings list is filled below
			// with MaxAI entries, the list that AddBoard later shifts.
			Settings = new PLCSettings();
			Settings.Plc = this;

			ProgramsFile = new ArrayList();
			ProgramsFileTypes = new ArrayList();

			m_variables = new ArrayList();
			// Code is the device address that ReadAndFillDiagnostics, GetRunState and the Reset
			// read-back use; StartPrograms, StopPrograms and the Reset write use LastWrittenCode.
			Code = 1;
			OpenPrograms = new ArrayList();
			// The upload flags start true, Settings.Upload included.
			Upload = true;
			UploadPrograms = true;
			UploadField = true;
			UploadSetpoints = true;

			Settings.Upload = true;

			// j numbers variable IDs from 1 in creation order. With the default limits DI gets
			// 1–32, DO 33–64, DOM 65–96, SWDO 97–128, AI 129–152, AO 153–168, AOD 169–184, ADC
			// 185–208, AOM 209–224, SWAO 225–240, the alarms 241–256, DOMa 257–264, AOMa 265–272,
			// True 273 and False 274, so changing a count or the loop order renumbers all later
			// IDs.
			int j = 1;

			#region setup predefinite variabili id
			// One ADCSetting per possible AI; Type is set to INPUT_010V before SetDefault runs on
			// it.
			for (int i = 0; i < MaxAI; i++)
			{
				ADCSetting c = new ADCSetting();

				Settings.ADCsSettings.Add(c);
				c.Name = AIEUAREA_STRING + (i + 1).ToString();
				c.Type = ADCSetting.ADCChannelType.INPUT_010V;
				c.SetDefault();
			}

			// Each I/O variable uses its name as its Address. DI entries are readable but not
			// writeable; the DO, DOM and SWDO groups below are both.
			for (int i = 0; i < MaxDI; i++)
			{
				IOVariable iovar = new IOVariable();
				iovar.Name = "DI." + (i + 1).ToString();
				iovar.Type = RalroVio.Controls.Pin.Types.BOOL;
				iovar.Address = iovar.Name;
				iovar.Readable = true;
				iovar.Writeable = false;
				iovar.ZeroText = "OFF";
				iovar.OneText = "ON";
				iovar.ID = j;
				j++;
				Variables.Add(iovar);
			}
			for (int i = 0; i < MaxDO; i++)
			{
				IOVariable iovar = new IOVariable();
				iovar.Name = "DO." + (i + 1).ToString();
				iovar.Type = RalroVio.Controls.Pin.Types.BOOL;
				iovar.Address = iovar.Name;
				iovar.Readable = true;
				iovar.Writeable = true;
				iovar.ZeroText = "OFF";
				iovar.OneText = "ON";
				iovar.ID = j;
				j++;
				Variables.Add(iovar);
			}
			for (int i = 0; i < MaxDO; i++)
			{
				IOVariable iovar = new IOVariable();
				iovar.Name = "DOM." + (i + 1).ToString();
				iovar.Type = RalroVio.Controls.Pin.Types.BOOL;
				iovar.Address = iovar.Name;
				iovar.Readable = true;
				iovar.Writeable = true;
				iovar.ZeroText = "OFF";
				iovar.OneText = "ON";
				iovar.ID = j;
				j++;
				Variables.Add(iovar);
			}
			// SWDO shows AUTO for 0 and MAN for 1, as SWAO does further down.
			for (int i = 0; i < MaxDO; i++)
			{
				IOVariable iovar = new IOVariable();
				iovar.Name = "SWDO." + (i + 1).ToString();
				iovar.Type = RalroVio.Controls.Pin.Types.BOOL;
				iovar.Address = iovar.Name;
				iovar.Readable = true;
				iovar.Writeable = true;
				iovar.ZeroText = "AUTO";
				iovar.OneText = "MAN";
				iovar.ID = j;
				j++;
				Variables.Add(iovar);
			}
			// AI values are signed 16-bit, -32768 to 32767, shown with 2 digits.
			for (int i = 0; i < MaxAI; i++)
			{
				IOVariable iovar = new IOVariable();
				iovar.Name = "AI." + (i + 1).ToString();
				iovar.Type = RalroVio.Controls.Pin.Types.SINT;
				iovar.Address = iovar.Name;
				iovar.Readable = true;
				iovar.Writeable = false;
				iovar.ID = j;
				j++;
				iovar.MinValue = -32768;
				iovar.MaxValue = 32767;
				iovar.Digits = 2;
				Variables.Add(iovar);
			}
			// Raw 0–65535 displays as percent through Me/655.35: 65535 shows 100.0 and 32768 shows
			// 50.0; InvFormula Me*655.35 turns a typed 50 back into 32767.5 raw.
			for (int i = 0; i < MaxAO; i++)
			{
				IOVariable iovar = new IOVariable();
				iovar.Name = "AO." + (i + 1).ToString();
				iovar.Type = RalroVio.Controls.Pin.Types.UINT;
				iovar.Address = iovar.Name;
				iovar.Readable = true;
				iovar.Writeable = true;
				iovar.ID = j;
				j++;
				iovar.Formula = "Me/655.35";
				iovar.InvFormula = "Me*655.35";
				iovar.EU = "%";
				iovar.Digits = 1;
				iovar.MinValue = 0;
				iovar.MaxValue = 65535;
				Variables.Add(iovar);
			}
			for (int i = 0; i < MaxAO; i++)
			{
				IOVariable iovar = new IOVariable();
				iovar.Name = "AOD." + (i + 1).ToString();
				iovar.Type = RalroVio.Controls.Pin.Types.BOOL;
				iovar.Address = iovar.Name;
				iovar.Readable = true;
				iovar.Writeable = true;
				iovar.ZeroText = "OFF";
				iovar.OneText = "ON";
				iovar.ID = j;
				j++;
				Variables.Add(iovar);
			}

			// ADC entries are read-only raw counts, so they carry the display formula but an empty
			// InvFormula.
			for (int i = 0; i < MaxAI; i++)
			{
				IOVariable iovar = new IOVariable();
				iovar.Name = "ADC." + (i + 1).ToString();
				iovar.Type = RalroVio.Controls.Pin.Types.UINT;
				iovar.Address = iovar.Name;
				iovar.Readable = true;
				iovar.Writeable = false;
				iovar.ID = j;
				j++;
				iovar.Formula = "Me/655.35";
				iovar.InvFormula = "";
				iovar.EU = "%";
				iovar.Digits = 1;
				iovar.MinValue = 0;
				iovar.MaxValue = 65535;
				Variables.Add(iovar);
			}

			for (int i = 0; i < MaxAO; i++)
			{
				IOVariable iovar = new IOVariable();
				iovar.Name = "AOM." + (i + 1).ToString();
				iovar.Type = RalroVio.Controls.Pin.Types.UINT;
				iovar.Address = iovar.Name;
				iovar.Readable = true;
				iovar.Writeable = true;
				iovar.ID = j;
				j++;
				iovar.Formula = "Me/655.35";
				iovar.InvFormula = "Me*655.35";
				iovar.EU = "%";
				iovar.Digits = 1;
				iovar.MinValue = 0;
				iovar.MaxValue = 65535;
				Variables.Add(iovar);
			}

			for (int i = 0; i < MaxAO; i++)
			{
				IOVariable iovar = new IOVariable();
				iovar.Name = "SWAO." + (i + 1).ToString();
				iovar.Type = RalroVio.Controls.Pin.Types.BOOL;
				iovar.Address = iovar.Name;
				iovar.Readable = true;
				iovar.Writeable = true;
				iovar.ZeroText = "AUTO";
				iovar.OneText = "MAN";
				iovar.ID = j;
				j++;
				Variables.Add(iovar);
			}

			AlarmVariable varalarm = null;
			int h = 0;
			int h1 = 0;
			for (int i = 0; i < MaxAlarms; i++)
			{
				varalarm = new AlarmVariable();
				// h is the bit and h1 the byte, h wrapping at 8: i = 9 gives EV.1.1.
				varalarm.Name = "EV" + "." + h1.ToString() + "." + h.ToString();
				varalarm.Type = RalroVio.Controls.Pin.Types.BOOL;
				varalarm.Address = varalarm.Name;
				varalarm.Readable = true;
				varalarm.Writeable = true;
				varalarm.ZeroText = "";
				varalarm.OneText = "ALARM";
				varalarm.ID = j;
				j++;
				Variables.Add(varalarm);

				h++;
				if (h == 8)
				{
					h = 0;
					h1++;
				}
			}
			// DOMa and AOMa are fixed at 8 each, independent of MaxDO and MaxAO.
			for (int i = 0; i < 8; i++)
			{
				IOVariable iovar = new IOVariable();
				iovar.Name = "DOMa." + (i + 1).ToString();
				iovar.Type = RalroVio.Controls.Pin.Types.BOOL;
				iovar.Address = iovar.Name;
				iovar.Readable = true;
				iovar.Writeable = true;
				iovar.ZeroText = "OFF";
				iovar.OneText = "ON";
				iovar.ID = j;
				j++;
				Variables.Add(iovar);
			}
			for (int i = 0; i < 8; i++)
			{
				IOVariable iovar = new IOVariable();
				iovar.Name = "AOMa." + (i + 1).ToString();
				iovar.Type = RalroVio.Controls.Pin.Types.UINT;
				iovar.Address = iovar.Name;
				iovar.Readable = true;
				iovar.Writeable = true;
				iovar.ID = j;
				j++;
				iovar.Formula = "Me/655.35";
				iovar.InvFormula = "Me*655.35";
				iovar.EU = "%";
				iovar.Digits = 1;
				iovar.MinValue = 0;
				iovar.MaxValue = 65535;
				Variables.Add(iovar);
			}
			#endregion
			#region setup predefinite variabili memorie

			// True and False are protected ROM constants with defaults 1 and 0, allocated before
			// they are added to the list; GetConstantBuffer hands each MemoryVariable, these
			// included, to AllocateConstValue.
			MemoryVariable true1 = new MemoryVariable();
			true1.Name = "True";
			true1.ID = j;
			j++;
			true1.MemoryType = Variable.MemoryTypes.ROM;
			true1.Readable = true;
			true1.Protected = true;
			true1.Writeable = false;
			true1.DefaultValue = "1";
			true1.Type = RalroVio.Controls.Pin.Types.BOOL;
			Allocate(true1);
			Variables.Add(true1);

			MemoryVariable false1 = new MemoryVariable();
			false1.ID = j;
			j++;
			false1.Name = "False";
			false1.Protected = true;
			false1.MemoryType = Variable.MemoryTypes.ROM;
			false1.Readable = true;
			false1.Writeable = false;
			false1.DefaultValue = "0";
			false1.Type = RalroVio.Controls.Pin.Types.BOOL;
			Allocate(false1);
			Variables.Add(false1);
			#endregion
		}

		/// <summary>
		/// Turns a raw diagnostic buffer into alarm messages. The role picks where the device-type
		/// and status bytes sit in buffer and which bytes of b.ConfigDeviceBuffer act as masks;
		/// most checks fire only when the mask bit is set too. At least one of plc and boardin must
		/// be non-null, or b is null and the first check throws NullReferenceException.
		/// </summary>
		public static List<DiagnosticMessage> GetDiagnosticMessages(DDCCompact plc, SmartBoard boardin, byte[] buffer)
		{
			List<DiagnosticMessage> mex = new List<DiagnosticMessage>();

			int REG_DEVICETYPE = 0;
			int REG_DIAGNOSTIC_OFFSET_B0 = 0;
			int REG_DIAGNOSTIC_OFFSET_B1 = 5;
			int Pos_DO = 0;
			int Pos_DI = 0;
			int DIsCount = 0;
			int DOsCount = 0;
			int ADCsCount = 0;
			int DACsCount = 0;
			bool internalDevice = false;

			// With a plc, b is its board 0 even when boardin is also given.
			SmartBoard b;

			if (plc != null)
				b = plc.Boards.boardslist[0] as SmartBoard;
			else
				b = boardin;

			// Stand-alone: device-type bytes at 8 and 9, status bytes at 6 and 5, masks at
			// ConfigDeviceBuffer 3, 4 and 2. A slave differs only in masks 4, 5 and 3.
			if (plc != null && plc.IsStandAlone())
			{
				ADCsCount = plc.Boards.ADCs.Count;
				DACsCount = plc.Boards.DACs.Count;
				DIsCount = plc.Boards.DIs.Count;
				DOsCount = plc.Boards.DOs.Count;

				REG_DEVICETYPE = 8;
				REG_DIAGNOSTIC_OFFSET_B0 = 6;
				REG_DIAGNOSTIC_OFFSET_B1 = 5;
				Pos_DO = 3;
				Pos_DI = 2;
			}
			else if (plc != null && plc.IsSlave())
			{
				ADCsCount = plc.Boards.ADCs.Count;
				DACsCount = plc.Boards.DACs.Count;
				DIsCount = plc.Boards.DIs.Count;
				DOsCount = plc.Boards.DOs.Count;

				REG_DEVICETYPE = 8;
				REG_DIAGNOSTIC_OFFSET_B0 = 6;
				REG_DIAGNOSTIC_OFFSET_B1 = 5;
				Pos_DO = 4;
				Pos_DI = 3;
			}
			else if (boardin != null)
			{
				// Chosen for a lone board, and also for a master plc passed with a boardin; then
				// the counts come from b, the plc's board 0, and internalDevice stays false.
				ADCsCount = b.ADCs.Count;
				DACsCount = b.DACs.Count;
				DIsCount = b.DIs.Count;
				DOsCount = b.DOs.Count;

				REG_DEVICETYPE = 8;
				REG_DIAGNOSTIC_OFFSET_B0 = 6;
				REG_DIAGNOSTIC_OFFSET_B1 = 5;
				Pos_DO = 4;
				Pos_DI = 3;
			}
			else if (plc != null)
			{
				// Only a master plc without boardin lands here: device-type bytes 10 and 11,
				// status bytes 8 and 7, masks 23, 24 and 22, plus the expansion board checks at
				// the end.
				internalDevice = true;

				ADCsCount = plc.Boards.ADCs.Count;
				DACsCount = plc.Boards.DACs.Count;
				DIsCount = plc.Boards.DIs.Count;
				DOsCount = plc.Boards.DOs.Count;

				REG_DEVICETYPE = REG_BUFDEVICETYPE;
				REG_DIAGNOSTIC_OFFSET_B0 = 8;
				REG_DIAGNOSTIC_OFFSET_B1 = 7;
				Pos_DO = 23;
				Pos_DI = 22;
			}

			//BufDevicetype Buffer
			if ((buffer[REG_DEVICETYPE] & 1) == 0 && (b.ConfigDeviceBuffer[Pos_DO] & 1) == 1)
				mex.Add(new DiagnosticMessage(String.Format("Configurazione Device Corrotta [D{0}.0]", REG_DEVICETYPE), DiagnosticMessage.Categories.ALARM));
			// In the device-type bytes a clear bit reports corruption, and it counts only when the
			// same bit is set in ConfigDeviceBuffer[Pos_DO]: stand-alone buffer[8] = 0xFE with
			// mask byte 0x01 yields 'Configurazione Device Corrotta [D8.0]'. Some bits also need
			// internalDevice or I/O of the matching kind.
			if ((buffer[REG_DEVICETYPE] & 2) == 0 && (b.ConfigDeviceBuffer[Pos_DO] & 2) == 2)
				mex.Add(new DiagnosticMessage(String.Format("Configurazione Seriale Corrotta [D{0}.1]", REG_DEVICETYPE), DiagnosticMessage.Categories.ALARM));
			if ((buffer[REG_DEVICETYPE] & 4) == 0 && internalDevice && (b.ConfigDeviceBuffer[Pos_DO] & 4) == 4)
				mex.Add(new DiagnosticMessage(String.Format("Configurazione Elenco Schede di Espansione Corrotta [D{0}.2]", REG_DEVICETYPE), DiagnosticMessage.Categories.ALARM));
			if ((buffer[REG_DEVICETYPE] & 8) == 0 && DOsCount > 0 && (b.ConfigDeviceBuffer[Pos_DO] & 8) == 8)
				mex.Add(new DiagnosticMessage(String.Format("Configurazione DO Corrotta [D{0}.3]", REG_DEVICETYPE), DiagnosticMessage.Categories.ALARM));
			if ((buffer[REG_DEVICETYPE] & 16) == 0 && (b.ConfigDeviceBuffer[Pos_DO] & 16) == 16)
				mex.Add(new DiagnosticMessage(String.Format("Lista di esecuzione programmi corrotta [D{0}.4]", REG_DEVICETYPE), DiagnosticMessage.Categories.ALARM));
			if ((buffer[REG_DEVICETYPE] & 32) == 0 && (b.ConfigDeviceBuffer[Pos_DO] & 32) == 32)
				mex.Add(new DiagnosticMessage(String.Format("Configurazione dei programmi corrotta [D{0}.5]", REG_DEVICETYPE), DiagnosticMessage.Categories.ALARM));
			if ((buffer[REG_DEVICETYPE] & 64) == 0 && DIsCount > 0 && (b.ConfigDeviceBuffer[Pos_DO] & 64) == 64)
				mex.Add(new DiagnosticMessage(String.Format("Configurazione DI Corrotta [D{0}.6]", REG_DEVICETYPE), DiagnosticMessage.Categories.ALARM));
			if ((buffer[REG_DEVICETYPE] & 128) == 0 && ADCsCount > 0 && (b.ConfigDeviceBuffer[Pos_DO] & 128) == 128)
				mex.Add(new DiagnosticMessage(String.Format("Configurazione AI Corrotta [D{0}.7]", REG_DEVICETYPE), DiagnosticMessage.Categories.ALARM));
			// The second device-type byte uses mask Pos_DO + 1, and its label shows REG_DEVICETYPE
			// + 1, e.g. D9.0 for a stand-alone unit.
			if ((buffer[REG_DEVICETYPE + 1] & 1) == 0 && DACsCount > 0 && (b.ConfigDeviceBuffer[Pos_DO + 1] & 1) == 1)
				mex.Add(new DiagnosticMessage(String.Format("Configurazione AO Corrotta [D{0}.0]", REG_DEVICETYPE + 1), DiagnosticMessage.Categories.ALARM));
			if ((buffer[REG_DEVICETYPE + 1] & 2) == 0 && (b.ConfigDeviceBuffer[Pos_DO + 1] & 2) == 2)
				mex.Add(new DiagnosticMessage(String.Format("Configurazione delle chiamate agli Accoppiatori corrotta [D{0}.1]", REG_DEVICETYPE + 1), DiagnosticMessage.Categories.ALARM));

			//REG_DIAGNOSTIC_OFFSET_B0 Area
			if ((buffer[REG_DIAGNOSTIC_OFFSET_B0] & 1) == 0 && b.RTCChipExists && (b.ConfigDeviceBuffer[Pos_DI] & 1) == 1)
				mex.Add(new DiagnosticMessage(String.Format("Problemi con il chip RTC [D{0}.0]", REG_DIAGNOSTIC_OFFSET_B0), DiagnosticMessage.Categories.ALARM));
			// In the B0 byte bits 0 and 3 signal a fault when clear and are checked only if
			// b.RTCChipExists; the other bits signal a fault when set.
			if ((buffer[REG_DIAGNOSTIC_OFFSET_B0] & 2) == 2 && (b.ConfigDeviceBuffer[Pos_DI] & 2) == 2)
				mex.Add(new DiagnosticMessage(String.Format("Problemi di esecuzione con un modulo Programma [D{0}.1]", REG_DIAGNOSTIC_OFFSET_B0), DiagnosticMessage.Categories.ALARM));
			if ((buffer[REG_DIAGNOSTIC_OFFSET_B0] & 4) == 4 && (b.ConfigDeviceBuffer[Pos_DI] & 4) == 4)
				mex.Add(new DiagnosticMessage(String.Format("Problemi con configurazione di un modulo Programma [D{0}.2]", REG_DIAGNOSTIC_OFFSET_B0), DiagnosticMessage.Categories.ALARM));
			if ((buffer[REG_DIAGNOSTIC_OFFSET_B0] & 8) == 0 && b.RTCChipExists && (b.ConfigDeviceBuffer[Pos_DI] & 8) == 8)
				mex.Add(new DiagnosticMessage(String.Format("Errore nel recupero dei dati dalla RAM RTC [D{0}.3]", REG_DIAGNOSTIC_OFFSET_B0), DiagnosticMessage.Categories.ALARM));
			if ((buffer[REG_DIAGNOSTIC_OFFSET_B0] & 16) == 16 && DIsCount > 0 && (b.ConfigDeviceBuffer[Pos_DI] & 16) == 16)
				mex.Add(new DiagnosticMessage(String.Format("Il numero dei campioni effettuati per verificare lo stato degli ingrssi digitali è risultato minore di 9 in 10 ms, [D{0}.4]", REG_DIAGNOSTIC_OFFSET_B0), DiagnosticMessage.Categories.ALARM));
			if ((buffer[REG_DIAGNOSTIC_OFFSET_B0] & 32) == 32 && ADCsCount > 0 && (b.ConfigDeviceBuffer[Pos_DI] & 32) == 32)
				mex.Add(new DiagnosticMessage(String.Format("Errore su AI [D{0}.5]", REG_DIAGNOSTIC_OFFSET_B0), DiagnosticMessage.Categories.ALARM));
			if ((buffer[REG_DIAGNOSTIC_OFFSET_B0] & 64) == 64 && ADCsCount > 0 && (b.ConfigDeviceBuffer[Pos_DI] & 64) == 64)
				mex.Add(new DiagnosticMessage(String.Format("Errore su un buffer di configurazione (vedere documentazione BufParCallSlavesCom,SlaveComBufConfigRemoteSlaves,BufConfigDevice) [D{0}.6]", REG_DIAGNOSTIC_OFFSET_B0), DiagnosticMessage.Categories.ALARM));
			// This bit 5 check has no ConfigDeviceBuffer term, so with ADCs present a set bit 5
			// adds the AI message even when the mask bit is clear, and a second one when it is
			// set.
			if ((buffer[REG_DIAGNOSTIC_OFFSET_B0] & 32) == 32 && ADCsCount > 0)
				mex.Add(new DiagnosticMessage(String.Format("Errore su AI [D{0}.5]", REG_DIAGNOSTIC_OFFSET_B0), DiagnosticMessage.Categories.ALARM));
			if ((buffer[REG_DIAGNOSTIC_OFFSET_B0] & 128) == 128 && DACsCount > 0 && (b.ConfigDeviceBuffer[Pos_DI] & 128) == 128)
				mex.Add(new DiagnosticMessage(String.Format("Errore su AO [D{0}.7]", REG_DIAGNOSTIC_OFFSET_B0), DiagnosticMessage.Categories.ALARM));

			//REG_DIAGNOSTIC_OFFSET_B1 Area
			if ((buffer[REG_DIAGNOSTIC_OFFSET_B1] & 2) == 2)
				mex.Add(new DiagnosticMessage(String.Format("Ciclo 10ms non terminato [D{0}.1]", REG_DIAGNOSTIC_OFFSET_B1), DiagnosticMessage.Categories.ALARM));
			// B1 checks ignore the masks: bit 1 is reported in every role, bit 2 only for the
			// internal device.
			if ((buffer[REG_DIAGNOSTIC_OFFSET_B1] & 4) == 4 && internalDevice)
				mex.Add(new DiagnosticMessage(String.Format("Ciclo aggiornamento degli slave non terminato [D{0}.2]", REG_DIAGNOSTIC_OFFSET_B1), DiagnosticMessage.Categories.ALARM));

			// Uses the same bit layout as ReadAndFillDiagnostics: board index i maps to bit k = i
			// - 1 of bytes 13 and 14, and the slot prints as two hex digits, e.g. slot 10 as 0AH.
			if (internalDevice)
			{
				int k = 0;

				for (int i = 1; i < plc.Boards.Count; i++)
				{
					Board brd = plc.Boards.boardslist[i] as Board;

					if ((buffer[13] & (1 << k)) != 0)
						mex.Add(new DiagnosticMessage(String.Format("La scheda di espansione ({1:X2}H) {0} non è inserita o non comunica con la CPU [D13.{2}]", brd.Name, brd.Slot, k), DiagnosticMessage.Categories.ALARM));

					if ((buffer[14] & (1 << k)) != 0 && (buffer[13] & (1 << k)) == 0)
						mex.Add(new DiagnosticMessage(String.Format("La scheda di espansione ({1:X2}H) {0} comunica ma ha un problema di diagnostica interni.[D14.{2}]", brd.Name, brd.Slot, k), DiagnosticMessage.Categories.ALARM));

					k++;
				}

			}
			return mex;
		}

		public override void ResetDiagnostic()
		{
		}

		/// <summary>
		/// Assigns DIAGNOSTIC_ADDRESS 1634 and INTERNAL_AOBAREA_ADDRESS 2352 in each role branch,
		/// then the rest of the area addresses and the I/O limits; calling it again restores those
		/// values.
		/// </summary>
		public void UpdateAddress()
		{
			if (IsMaster())
			{
				DIAGNOSTIC_ADDRESS = 1634;
				INTERNAL_AOBAREA_ADDRESS = 2352;
			}
			else if (IsStandAlone())
			{
				DIAGNOSTIC_ADDRESS = 1634;
				INTERNAL_AOBAREA_ADDRESS = 2352;
			}
			else
			{
				INTERNAL_AOBAREA_ADDRESS = 2352;
				DIAGNOSTIC_ADDRESS = 1634;
			}

			INTERNAL_DOAREA_ADDRESS = 769;
			INTERNAL_DOSPECAREA_ADDRESS = 770;
			INTERNAL_DIAREA_ADDRESS = 772;
			INTERNAL_DOSWAREA_ADDRESS = 2314;
			INTERNAL_DOBAREA_ADDRESS = 2315;
			// The engineered and binary AI areas share one address both internally (927) and
			// externally (848).
			INTERNAL_AIEUAREA_ADDRESS = 927;
			INTERNAL_AIBINAREA_ADDRESS = 927;
			INTERNAL_AOAREA_ADDRESS = 910;
			INTERNAL_AOSPECAREA_ADDRESS = 896;
			INTERNAL_AOSWAREA_ADDRESS = 2350;

			DOAREA_ADDRESS = 805;
			DIAREA_ADDRESS = 810;
			AIEUAREA_ADDRESS = 848;
			AIBINAREA_ADDRESS = 848;
			AOAREA_ADDRESS = 815;
			AOSWAREA_ADDRESS = 2316;
			AOBAREA_ADDRESS = 2318;
			DOSWAREA_ADDRESS = 2306;
			DOBAREA_ADDRESS = 2313;
			// StartPrograms, StopPrograms and GetRunState read or write the run byte at this
			// address.
			PROGRAM_START_ADDRESS = 2304;

			// Resets the I/O limits as well, overwriting any value set since InitDDCCompact.
			MaxAO = 16;
			MaxDI = 32;
			MaxDO = 32;
			MaxAI = 24;
		}

		/// <summary>
		/// Inserts a board and keeps the per-channel ADC settings aligned with the board order:
		/// local boards go before the remote ones and shift the settings of later channels, remote
		/// boards are appended and take the settings after the existing channels. Slot numbers, ADC
		/// variables and remarks are then refreshed.
		/// </summary>
		protected bool AddBoard(Board newBoard)
		{
			// pos is the index of the first remote board, given that remote boards sit at the end
			// of the list as this method keeps them.
			int pos = Boards.Count - RemoteBoards();

			if (!newBoard.Remote)
			{
				if (newBoard.ADCs.Count > 0)
				{
					// j is the first ADC setting index of the new board: the ADC count of the
					// local boards already in the list, which does not yet contain newBoard.
					int j = 0;
					foreach (Board brd in Boards)
						if (brd.ADCs.Count != 0 && !brd.Remote)
							j += brd.ADCs.Count;

					for (int i = 0; i < newBoard.ADCs.Count; i++)
					{
						// Each outer pass moves the settings from j upward by one slot, dropping
						// the last. Example: 24 settings, j = 4, two new ADCs: after both passes
						// entry 4 sits at 6, and entries 22 and 23 are lost. Only the listed
						// fields move; names stay with their positions.
						for (int k = Settings.ADCsSettings.Count - 1; k > j; k--)
						{
							((ADCSetting)Settings.ADCsSettings[k]).a = ((ADCSetting)Settings.ADCsSettings[k - 1]).a;
							((ADCSetting)Settings.ADCsSettings[k]).b = ((ADCSetting)Settings.ADCsSettings[k - 1]).b;
							((ADCSetting)Settings.ADCsSettings[k]).Samples = ((ADCSetting)Settings.ADCsSettings[k - 1]).Samples;
							((ADCSetting)Settings.ADCsSettings[k]).Type = ((ADCSetting)Settings.ADCsSettings[k - 1]).Type;
							((ADCSetting)Settings.ADCsSettings[k]).MinSample = ((ADCSetting)Settings.ADCsSettings[k - 1]).MinSample;
							((ADCSetting)Settings.ADCsSettings[k]).MaxSample = ((ADCSetting)Settings.ADCsSettings[k - 1]).MaxSample;
							((ADCSetting)Settings.ADCsSettings[k]).AvgRemote = ((ADCSetting)Settings.ADCsSettings[k - 1]).AvgRemote;
						}
					}

					// The freed slots j to j + n - 1 take each new ADC's CompatibleHardwareType,
					// then SetDefault.
					for (int i = 0; i < newBoard.ADCs.Count; i++)
					{
						((ADCSetting)Settings.ADCsSettings[i + j]).Type = ((ADC)newBoard.ADCs[i]).CompatibleHardwareType;
						((ADCSetting)Settings.ADCsSettings[i + j]).SetDefault();
					}
				}

				Boards.Insert(pos, newBoard);
			}
			else
			{
				// For a remote board j counts the ADCs of every other board, local or remote;
				// nothing is shifted, so ADCsSettings must already hold an entry at index j + n -
				// 1.
				int j = 0;
				foreach (Board brd in Boards)
					if (brd != newBoard && brd.ADCs.Count != 0)
						j += brd.ADCs.Count;

				for (int i = 0; i < newBoard.ADCs.Count; i++)
				{
					((ADCSetting)Settings.ADCsSettings[i + j]).Type = ((ADC)newBoard.ADCs[i]).CompatibleHardwareType;
					((ADCSetting)Settings.ADCsSettings[i + j]).SetDefault();
				}

				Boards.Add(newBoard);
			}

			// Naming and slot assignment run after the insert so they see the board at its final
			// position.
			Boards.AdjustName();

			if (!newBoard.Remote)
			{
				newBoard.Slot = Boards.NextAvailableSlot(newBoard);
			}
			else
				newBoard.RemoteSlot = Boards.NextAvailableRemoteSlot(newBoard);

			// Refreshed for every ADC, not only the new ones, since the shift above moves the
			// settings under later channels.
			foreach (ADC adc in Boards.ADCs)
				adc.FillVariableByEU(this);

			// Copies a non-empty Remark from an IOVariable with the same name onto each I/O of the
			// new board; if several match, the last one in Variables wins.
			ArrayList ListIOs = new ArrayList();

			ListIOs.AddRange(newBoard.ADCs);
			ListIOs.AddRange(newBoard.DACs);
			ListIOs.AddRange(newBoard.DIs);
			ListIOs.AddRange(newBoard.DOs);

			foreach (IO io in ListIOs)
			{
				foreach (Variable v in Variables)
				{
					if (v is IOVariable)
					{
						IOVariable var = (IOVariable)v;

						if (var.Name == io.Name && var.Remark != "")
							io.Remark = var.Remark;
					}
				}
			}


			return true;
		}

		internal override string GetCompatibleSource()
		{
			return "ddccompact";
		}

		/// <summary>
		/// Builds the constant-area image from the allocator limits, 60 + 4 = 64 bytes by default.
		/// Every byte starts at 0xFF, so positions no constant claims keep 0xFF. Global memory
		/// variables are passed first, then those of each program in programsToCompile; the list
		/// itself is not reassigned.
		/// </summary>
		public override byte[] GetConstantBuffer(ref ArrayList programsToCompile)
		{
			byte[] ret = new byte[CVArea.MaxLength + CVBitArea.MaxLength];

			for (int i = 0; i < ret.Length; i++)
				ret[i] = 0xFF;

			foreach (Variable v in Variables)
			{
				if (v is MemoryVariable)
				{
					AllocateConstValue((MemoryVariable)v, ref ret);
				}
			}

			foreach (Program prog in programsToCompile)
			{
				foreach (Variable v in prog.Variables)
				{
					if (v is MemoryVariable)
					{
						AllocateConstValue((MemoryVariable)v, ref ret);
					}
				}
			}

			return ret;
		}

		/// <summary>
		/// Lays out exchange variables in list order. BOOLs pack eight per byte, named
		/// VBRX.byte.bit with bitpos the byte and BitCounter the bit; other types get VTX.offset
		/// and advance bytepos by ByteLen.
		/// </summary>
		internal static bool CalcExchangeTXAddresses(ArrayList TXVariables, PLC plc)
		{
			int bitpos = 0;
			int BitCounter = 0;
			int bytepos = 0;

			foreach (XExchangeIOVariable var in TXVariables)
			{
				if (var.Type == Pin.Types.BOOL)
				{
					var.AbsoluteAddress = plc.XRXAREA_ADDRESS + bytepos;
					var.Address = "VBRX" + "." + bitpos.ToString() + "." + BitCounter.ToString();
					BitCounter++;

					if (BitCounter == 8)
					{
						BitCounter = 0;
						bitpos++;
					}
				}
				else
				{

					var.AbsoluteAddress = plc.XTXAREA_ADDRESS + bytepos;
					var.Address = "VTX." + bytepos.ToString();
					bytepos += var.ByteLen;
				}
			}

			// A bit byte is counted only once all eight bits are used. Example: two 2-byte values
			// and nine BOOLs give bytepos 4 and bitpos 1, 5 < 8 - 1, so true; the result only
			// reports the fit, the addresses are assigned either way.
			return bytepos + bitpos < plc.XTXAREA_SIZE - 1;// -1 perchè è un buffer che inizia da 0
		}

		/// <summary>
		/// Case-insensitive match through ToUpper on both names; returns the first match or null. A
		/// null name throws NullReferenceException.
		/// </summary>
		public XExchangeIOVariable GetVariableTXByName(string name)
		{
			string name1 = name.ToUpper();
			foreach (XExchangeIOVariable var in TXVariables)
			{
				if (var.Name.ToUpper() == name1)
					return var;
			}

			return null;
		}


		/// <summary>
		/// Same lookup over RXVariables.
		/// </summary>
		public XExchangeIOVariable GetVariableRXByName(string name)
		{
			string name1 = name.ToUpper();
			foreach (XExchangeIOVariable var in RXVariables)
			{
				if (var.Name.ToUpper() == name1)
					return var;
			}

			return null;
		}

		internal bool CalcExchangeTXAddresses()
		{
			return CalcExchangeTXAddresses(TXVariables, this);
		}

		/// <summary>
		/// Returns the first entry with the ID, or null; GetVariableRXByID does the same over
		/// RXVariables.
		/// </summary>
		public Variable GetVariableTXByID(int ID)
		{
			foreach (XExchangeIOVariable v in TXVariables)
			{
				if (v.ID == ID)
					return v;
			}

			return null;
		}
		/// <summary>
		/// Starts at 2 for the two bit bytes that SynchroMasterExchange keeps before the first word
		/// of a block, then adds ByteLen of each non-BOOL entry; BOOLs add nothing. A 2-byte and a
		/// 4-byte value give 8.
		/// </summary>
		public int GetVariablesRXLen()
		{
			int lastbitpos = 2;

			foreach (XExchangeIOVariable var in RXVariables)
			{
				if (var.Type != Pin.Types.BOOL)
				{
					lastbitpos += var.ByteLen;
				}
			}
			return lastbitpos;
		}
		/// <summary>
		/// Same count over TXVariables.
		/// </summary>
		public int GetVariablesTXLen()
		{
			int lastbitpos = 2;

			foreach (XExchangeIOVariable var in TXVariables)
			{
				if (var.Type != Pin.Types.BOOL)
				{
					lastbitpos += var.ByteLen;
				}
			}

			return lastbitpos;

		}

		public Variable GetVariableRXByID(int ID)
		{
			foreach (XExchangeIOVariable v in RXVariables)
			{
				if (v.ID == ID)
					return v;
			}

			return null;
		}

		/// <summary>
		/// Rebuilds TXVariables and RXVariables from the expansion boards of a master. Each slave,
		/// either a board inside a SmartBoardCOMEx or an MLSmartBoardGeneric, gets an 8-byte block
		/// at CurSlave * 8, with bit bytes from the block start and words from block start + 2. A
		/// slave's RX variables become writeable master TX entries and its TX variables readable
		/// master RX entries, named S&lt;n&gt;_&lt;name&gt;.
		/// </summary>
		public void SynchroMasterExchange()
		{
			// Nothing changes with one board or in a non-master role: the lists are cleared only
			// after both checks pass.
			if (Boards.Count == 1)	// Solo la scheda di controllo
				return;

			if (!IsMaster())
				return;

			int ExBnum = 0;
			int AbsRX = XRXAREA_ADDRESS;
			int AbsTX = XTXAREA_ADDRESS;
			int SlaveNumber = 1;
			int RXPointer = 0;
			int RXBitpos = 0;
			int TXPointer = 0;
			int TXBitpos = 0;

			int CurSlave = 0;

			// Clearing both lists first means entries added by other means are discarded on each
			// rebuild.
			RXVariables.Clear();
			TXVariables.Clear();
			// The foreach casts each board to SmartBoard, so another board type throws
			// InvalidCastException; board 0, the controller, is skipped through ExBnum.
			foreach (SmartBoard b in Boards)
			{
				ExBnum++;
				if (ExBnum == 1)
					continue;

				// Each board nested in the COMEx board must be an MRSmartBoardGeneric: the as cast
				// yields null otherwise and the RXVariables access throws NullReferenceException.
				if (b is SmartBoardCOMEx)
				{
					foreach (SmartBoard expbrd in ((SmartBoardCOMEx)b).Boards)
					{
						// In this pass RXBitpos is the bit byte and RXPointer the word offset of
						// the master TX entries, while TXBitpos counts the bit. For CurSlave 1 the
						// first BOOL is MBTX.8.0 and the first word MTX.10 at XRXAREA_ADDRESS + 10
						// = 1482.
						RXBitpos = (CurSlave) * 8;
						RXPointer = 2 + (CurSlave) * 8;
						TXBitpos = 0;
						foreach (XExchangeAdvancedIOVariable v in (expbrd as MRSmartBoardGeneric).RXVariables)
						{
							XExchangeAdvancedIOVariable curvar = (v.Clone() as XExchangeAdvancedIOVariable);
							curvar.Readable = false;
							curvar.Writeable = true;

							if (curvar.Type == Pin.Types.BOOL)
							{
								// BOOLs wrap to the next byte after bit 7; a block fits 16 of them
								// before the bit byte reaches the word offset at + 2. Only word
								// entries get an AbsoluteAddress here.
								curvar.Address = "MBTX" + "." + RXBitpos.ToString() + "." + TXBitpos.ToString();
								curvar.Bit = TXBitpos;
								TXBitpos++;

								if (TXBitpos == 8)
								{
									TXBitpos = 0;
									RXBitpos++;
								}
							}
							else
							{
								curvar.Address = "MTX" + "." + RXPointer.ToString();
								// The stored address is XRXAREA_ADDRESS + RXPointer, because
								// RXPointer already includes the slave offset CurSlave * 8.
								curvar.AbsoluteAddress = XRXAREA_ADDRESS + RXPointer;
								RXPointer += curvar.ByteLen;
							}

							// SlaveNumber starts at 1: variable Temp of the second slave becomes
							// S2_Temp.
							curvar.SlaveNumber = SlaveNumber;
							curvar.Name = "S" + SlaveNumber.ToString() + "_" + curvar.Name;
							TXVariables.Add(curvar);
						}


						// The mirror pass: the roles of the RX and TX counters swap, and the
						// slave's TX variables become read-only MBRX / MRX entries of the master
						// RX list.
						TXBitpos = (CurSlave) * 8;
						TXPointer = 2 + (CurSlave) * 8;
						RXBitpos = 0;
						foreach (XExchangeAdvancedIOVariable v in (expbrd as MRSmartBoardGeneric).TXVariables)
						{
							XExchangeAdvancedIOVariable curvar = (v.Clone() as XExchangeAdvancedIOVariable);
							curvar.Readable = true;
							curvar.Writeable = false;

							if (curvar.Type == Pin.Types.BOOL)
							{
								curvar.Address = "MBRX" + "." + TXBitpos.ToString() + "." + RXBitpos.ToString();
								curvar.Bit = RXBitpos;
								RXBitpos++;

								if (RXBitpos == 8)
								{
									RXBitpos = 0;
									TXBitpos++;
								}
							}
							else
							{
								curvar.Address = "MRX" + "." + TXPointer.ToString();
								// This TX-side address is also computed from XRXAREA_ADDRESS,
								// because TXPointer already includes the slave offset.
								curvar.AbsoluteAddress = XRXAREA_ADDRESS + TXPointer;
								TXPointer += curvar.ByteLen;
							}


							curvar.Name = "S" + SlaveNumber.ToString() + "_" + curvar.Name;
							curvar.SlaveNumber = SlaveNumber;
							RXVariables.Add(curvar);
						}

						// CurSlave and SlaveNumber move to the next block once both passes for
						// this slave are done.
						CurSlave++;
						SlaveNumber++;
						AbsRX += 8;
						AbsTX += 8;



					}
				}

				// A top-level MLSmartBoardGeneric is treated as one slave with the same block
				// layout and takes the next CurSlave and SlaveNumber.
				if (b is MLSmartBoardGeneric)
				{
					RXBitpos = (CurSlave) * 8;
					RXPointer = 2 + (CurSlave) * 8;
					TXBitpos = 0;
					foreach (XExchangeAdvancedIOVariable v in (b as MLSmartBoardGeneric).RXVariables)
					{
						XExchangeAdvancedIOVariable curvar = (v.Clone() as XExchangeAdvancedIOVariable);
						curvar.Readable = false;
						curvar.Writeable = true;

						if (curvar.Type == Pin.Types.BOOL)
						{
							curvar.Address = "MBTX" + "." + RXBitpos.ToString() + "." + TXBitpos.ToString();
							curvar.Bit = TXBitpos;
							TXBitpos++;

							if (TXBitpos == 8)
							{
								TXBitpos = 0;
								RXBitpos++;
							}
						}
						else
						{
							curvar.Address = "MTX" + "." + RXPointer.ToString();
							curvar.AbsoluteAddress = XRXAREA_ADDRESS + RXPointer;
							RXPointer += curvar.ByteLen;
						}

						curvar.SlaveNumber = SlaveNumber;
						curvar.Name = "S" + SlaveNumber.ToString() + "_" + curvar.Name;
						TXVariables.Add(curvar);
					}

					TXBitpos = (CurSlave) * 8;
					TXPointer = 2 + (CurSlave) * 8;
					RXBitpos = 0;
					foreach (XExchangeAdvancedIOVariable v in (b as MLSmartBoardGeneric).TXVariables)
					{
						XExchangeAdvancedIOVariable curvar = (v.Clone() as XExchangeAdvancedIOVariable);
						curvar.Readable = true;
						curvar.Writeable = false;

						if (curvar.Type == Pin.Types.BOOL)
						{
							curvar.Address = "MBRX" + "." + TXBitpos.ToString() + "." + RXBitpos.ToString();
							curvar.Bit = RXBitpos;
							RXBitpos++;

							if (RXBitpos == 8)
							{
								RXBitpos = 0;
								TXBitpos++;
							}
						}
						else
						{
							curvar.Address = "MRX" + "." + TXPointer.ToString();
							curvar.AbsoluteAddress = XRXAREA_ADDRESS + TXPointer;
							TXPointer += curvar.ByteLen;
						}


						curvar.Name = "S" + SlaveNumber.ToString() + "_" + curvar.Name;
						curvar.SlaveNumber = SlaveNumber;
						RXVariables.Add(curvar);
					}

					CurSlave++;
					SlaveNumber++;
					AbsRX += 8;
					AbsTX += 8;
				}
			}
		}

		/// <summary>
		/// Same layout as CalcExchangeTXAddresses, with words named VRX.offset and the fit tested
		/// against XRXAREA_SIZE; each entry's AbsoluteAddress is XRXAREA_ADDRESS plus the current
		/// word offset, BOOLs included.
		/// </summary>
		internal static bool CalcExchangeRXAddresses(ArrayList RXVariables, PLC plc)
		{
			int BitPointer = 0;
			int BitCounter = 0;
			int BytePointer = 0;
			foreach (XExchangeIOVariable var in RXVariables)
			{
				if (var.Type == Pin.Types.BOOL)
				{
					var.AbsoluteAddress = plc.XRXAREA_ADDRESS + BytePointer;
					var.Address = "VBRX" + "." + BitPointer.ToString() + "." + BitCounter.ToString();
					BitCounter++;

					if (BitCounter == 8)
					{
						BitCounter = 0;
						BitPointer++;
					}
				}
				else
				{
					var.AbsoluteAddress = plc.XRXAREA_ADDRESS + BytePointer;
					var.Address = "VRX" + "." + BytePointer.ToString();
					BytePointer += var.ByteLen;
				}
			}

			// Example with size 8 and no BOOLs: three 2-byte values give 6 < 7, true; four give 8,
			// false.
			return BytePointer + BitPointer < plc.XRXAREA_SIZE - 1;// -1 perchè è un buffer che inizia da 0
		}

		internal bool CalcExchangeRXAddresses()
		{
			return CalcExchangeRXAddresses(RXVariables, this);
		}

		/// <summary>
		/// Decodes an 8-byte clock buffer: [0] seconds, [1] minutes, [2] hours, [4] day, [5] month,
		/// [6] years after 2000; [3] and [7] are not read. A null or wrong-length buffer gives
		/// DateTime.MinValue, while bad field values give a fixed sentinel DateTime distinct from
		/// it.
		/// </summary>
		public override DateTime GetClock(byte[] buffer)
		{
			if (buffer == null || buffer.Length != 8)
				return DateTime.MinValue;

			DateTime ret;
			int year = buffer[6] + 2000;
			try
			{
				// The range checks accept 31 for any month, so day 31 with month 4 reaches the
				// DateTime constructor, which throws ArgumentOutOfRangeException; the catch
				// returns the same sentinel.
				if (year >= 0 && year < 2900 &&
					buffer[5] >= 1 && buffer[5] <= 12 &&
					buffer[4] >= 1 && buffer[4] <= 31 &&
					buffer[2] >= 0 && buffer[2] <= 23 &&
					buffer[1] >= 0 && buffer[1] <= 59 &&
					buffer[0] >= 0 && buffer[0] <= 59)
					ret = new DateTime(year, buffer[5], buffer[4], buffer[2], buffer[1], buffer[0], 0);
				else
					ret = new DateTime(1800, 1, 13, 17, 30, 0, 0);
			}
			catch
			{
				ret = new DateTime(1800, 1, 13, 17, 30, 0, 0);
			}
			return ret;
		}

		public override void GenerateHMIGetDOWords(ref HMINodeGroup hmigroup,  bool showremark,  bool page)
		{
		}

		public override void GenerateHMIGetDIWords(ref HMINodeGroup hmigroup, HMI.ExportTypes exporttype,  bool showremark, bool page)
		{
		}

		/// <summary>
		/// Builds the Modbus RTU map for an HMI: AI and AO groups, DI and DO groups with packed
		/// registers, coils and a Manual subgroup, then Global and per-program Local variables
		/// mapped from their memory areas, the RTC buffer, and FBD block groups. Board 0 must
		/// exist; the method always returns true.
		/// </summary>
		public override bool GenerateHMIModbusbyPLC(ref HMI hmi)
		{

			hmi.Root.Protocol = HMINode.Protocols.DRIVER_MODBUSRTU;

			HMINodeGroup group;

			// Each I/O group is created only when the boards have channels of that kind.
			if (Boards.ADCs.Count > 0)
			{
				group = new HMINodeGroup(AIEUAREA_STRING);
				hmi.Root.AddNode(group);
				GenerateMODBUSHMIGetADC(ref group, false,  HMI.ExportTypes.THIRD_PART, false);
			}

			if (Boards.DACs.Count > 0)
			{
				group = new HMINodeGroup(AOAREA_STRING);
				hmi.Root.AddNode(group);
				GenerateMODBUSHMIGetDAC(ref group, false,  HMI.ExportTypes.THIRD_PART, false);
			}

			// nsched is the controller board's DI count. Its DIs get the INT_DI register and coils
			// 1 to nsched; the two packed registers and a fixed 32 coils from 101 cover the
			// expansion DIs, numbered on from nsched + 1. With nsched 8, DI9 to DI40 sit at coils
			// 101 to 132.
			if (Boards.DIs.Count > 0)
			{
				int nsched = (Boards.boardslist[0] as SmartBoard).DIs.Count;
				group = new HMINodeGroup(DIAREA_STRING);
				hmi.Root.AddNode(group);
				HMIAnalogNode nodeb;
				if (nsched > 0)
				{
					nodeb = new HMIAnalogNode();
					nodeb.Address = MODBUS_REGS_INT_DI;
					nodeb.Code = Code;
					nodeb.Len = 1;
					nodeb.MinValue = 0;
					nodeb.MaxValue = 65535; ;
					nodeb.AccessRights = HMI.AccessRights.READABLE;
					nodeb.Type = Pin.Types.UINT;
					nodeb.Name = "DI1_8";
					group.AddNode(nodeb);
				}

				nodeb = new HMIAnalogNode();
				nodeb.Address = MODBUS_REGS_DI;
				nodeb.Code = Code;
				nodeb.Len = 1;
				nodeb.MinValue = 0;
				nodeb.MaxValue = 65535; ;
				nodeb.AccessRights = HMI.AccessRights.READABLE;
				nodeb.Type = Pin.Types.UINT;
				nodeb.Name = nsched > 0 ? "DI9_24" : "DI1_16";
				group.AddNode(nodeb);

				nodeb = new HMIAnalogNode();
				nodeb.Address = MODBUS_REGS_DI + 1;
				nodeb.Code = Code;
				nodeb.Len = 1;
				nodeb.MinValue = 0;
				nodeb.MaxValue = 65535; ;
				nodeb.AccessRights = HMI.AccessRights.READABLE;
				nodeb.Type = Pin.Types.UINT;
				nodeb.Name = nsched > 0 ? "DI25_40" : "DI17_32";
				group.AddNode(nodeb);

				HMIDigitalNode coilob;

				for (int i = 0; i < nsched; i++)
				{
					coilob = new HMIDigitalNode();
					coilob.Address = MODBUS_COIL_INT_DI + i;
					coilob.Code = Code;
					coilob.Len = 1;
					coilob.AccessRights = HMI.AccessRights.READABLE;
					coilob.Type = Pin.Types.BOOL;
					coilob.Name = string.Format("DI{0}", i + 1);
					group.AddNode(coilob);
				}
				for (int i = 0; i < 32; i++)
				{
					coilob = new HMIDigitalNode();
					coilob.Address = MODBUS_COIL_DI + i;
					coilob.Code = Code;
					coilob.Len = 1;
					coilob.AccessRights = HMI.AccessRights.READABLE;
					coilob.Type = Pin.Types.BOOL;
					coilob.Name = string.Format("DI{0}", i + nsched + 1);
					group.AddNode(coilob);
				}
			}



			if (Boards.DOs.Count > 0)
			{
				int nsched = (Boards.boardslist[0] as SmartBoard).DIs.Count;
				group = new HMINodeGroup(DOAREA_STRING);
				// Manual collects the read/write auto/manual registers and coils; it is added
				// under the DO group at the end, not under the root.
				HMINodeGroup groupmanual = new HMINodeGroup("Manual");
				hmi.Root.AddNode(group);
				HMIAnalogNode nodeb;

				if (nsched > 0)
				{
					nodeb = new HMIAnalogNode();
					nodeb.Address = MODBUS_REGS_INT_DO;
					nodeb.Code = Code;
					nodeb.Len = 1;
					nodeb.MinValue = 0;
					nodeb.MaxValue = 65535; ;
					nodeb.AccessRights = HMI.AccessRights.READABLE;
					nodeb.Type = Pin.Types.UINT;
					nodeb.Name = "DO1_8";
					group.AddNode(nodeb);
				}

				nodeb = new HMIAnalogNode();
				nodeb.Address = MODBUS_REGS_DO;
				nodeb.Code = Code;
				nodeb.Len = 1;
				nodeb.MinValue = 0;
				nodeb.MaxValue = 65535; ;
				nodeb.AccessRights = HMI.AccessRights.READABLE;
				nodeb.Type = Pin.Types.UINT;
				nodeb.Name = nsched > 0 ? "DO9_24" : "DO1_16";
				group.AddNode(nodeb);

				nodeb = new HMIAnalogNode();
				nodeb.Address = MODBUS_REGS_DO + 1;
				nodeb.Code = Code;
				nodeb.Len = 1;
				nodeb.MinValue = 0;
				nodeb.MaxValue = 65535; ;
				nodeb.AccessRights = HMI.AccessRights.READABLE;
				nodeb.Type = Pin.Types.UINT;
				nodeb.Name = nsched > 0 ? "DO25_40" : "DO17_32";
				group.AddNode(nodeb);

				// Manual registers: INT_DOAM only when the controller has channels, then four
				// registers from MODBUS_REGS_DOAM, with names shifted by nsched.
				if (nsched > 0)
				{
					nodeb = new HMIAnalogNode();
					nodeb.Address = MODBUS_REGS_INT_DOAM;
					nodeb.Code = Code;
					nodeb.Len = 1;
					nodeb.MinValue = 0;
					nodeb.MaxValue = 65535; ;
					nodeb.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
					nodeb.Type = Pin.Types.UINT;
					nodeb.Name = "DOAM1_8";
					groupmanual.AddNode(nodeb);
				}

				nodeb = new HMIAnalogNode();
				nodeb.Address = MODBUS_REGS_DOAM;
				nodeb.Code = Code;
				nodeb.Len = 1;
				nodeb.MinValue = 0;
				nodeb.MaxValue = 65535; ;
				nodeb.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
				nodeb.Type = Pin.Types.UINT;
				nodeb.Name = nsched > 0 ? "DOAM9_16" : "DOAM1_8";
				groupmanual.AddNode(nodeb);

				nodeb = new HMIAnalogNode();
				nodeb.Address = MODBUS_REGS_DOAM + 1;
				nodeb.Code = Code;
				nodeb.Len = 1;
				nodeb.MinValue = 0;
				nodeb.MaxValue = 65535; ;
				nodeb.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
				nodeb.Type = Pin.Types.UINT;
				nodeb.Name = nsched > 0 ? "DOAM17_24" : "DOAM9_16"; ;
				groupmanual.AddNode(nodeb);

				nodeb = new HMIAnalogNode();
				nodeb.Address = MODBUS_REGS_DOAM + 2;
				nodeb.Code = Code;
				nodeb.Len = 1;
				nodeb.MinValue = 0;
				nodeb.MaxValue = 65535; ;
				nodeb.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
				nodeb.Type = Pin.Types.UINT;
				nodeb.Name = nsched > 0 ? "DOAM25_32" : "DOAM17_24";
				groupmanual.AddNode(nodeb);

				nodeb = new HMIAnalogNode();
				nodeb.Address = MODBUS_REGS_DOAM + 3;
				nodeb.Code = Code;
				nodeb.Len = 1;
				nodeb.MinValue = 0;
				nodeb.MaxValue = 65535; ;
				nodeb.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
				nodeb.Type = Pin.Types.UINT;
				nodeb.Name = nsched > 0 ? "DOAM33_40" : "DOAM25_32";
				groupmanual.AddNode(nodeb);

				HMIDigitalNode coilob;

				// Controller DO channel i appears at coil 1 + i for its state, 17 + i for
				// auto/manual and 25 + i for manual.
				for (int i = 0; i < nsched; i++)
				{
					coilob = new HMIDigitalNode();
					coilob.Address = MODBUS_COIL_INT_DO + i;
					coilob.Code = Code;
					coilob.Len = 1;
					coilob.AccessRights = HMI.AccessRights.READABLE;
					coilob.Type = Pin.Types.BOOL;
					coilob.Name = string.Format("DO{0}", i + 1);
					group.AddNode(coilob);
				}

				for (int i = 0; i < 32; i++)
				{
					coilob = new HMIDigitalNode();
					coilob.Address = MODBUS_COIL_DO + i;
					coilob.Code = Code;
					coilob.Len = 1;
					coilob.AccessRights = HMI.AccessRights.READABLE;
					coilob.Type = Pin.Types.BOOL;
					coilob.Name = string.Format("DO{0}", i + nsched + 1);
					group.AddNode(coilob);
				}

				for (int i = 0; i < nsched; i++)
				{
					coilob = new HMIDigitalNode();
					coilob.Address = MODBUS_COIL_INT_DOAM + i;
					coilob.Code = Code;
					coilob.Len = 1;
					coilob.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
					coilob.Type = Pin.Types.BOOL;
					coilob.Name = string.Format("DOAM{0}", i + 1);
					groupmanual.AddNode(coilob);

					coilob = new HMIDigitalNode();
					coilob.Address = MODBUS_COIL_INT_DOM + i;
					coilob.Code = Code;
					coilob.Len = 1;
					coilob.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
					coilob.Type = Pin.Types.BOOL;
					coilob.Name = string.Format("DOM{0}", i + 1);
					groupmanual.AddNode(coilob);
				}

				// Worked through from tret = 201: channels 0–7 get auto/manual 201–208 and manual
				// 209–216; after i = 7 tret is 209, so channel 8 lands at 217 and 225; the 32
				// channels end at 256 and 264.
				int tret = MODBUS_COIL_DOAM;
				for (int i = 0; i < 32; i++)
				{
					coilob = new HMIDigitalNode();
					coilob.Address = tret + i;
					coilob.Code = Code;
					coilob.Len = 1;
					coilob.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
					coilob.Type = Pin.Types.BOOL;
					coilob.Name = string.Format("DOAM{0}", i + nsched + 1);
					groupmanual.AddNode(coilob);

					coilob = new HMIDigitalNode();
					// Each manual-override coil sits 8 above its auto/manual coil. After every
					// group of 8, the base moves up by 8 to skip the manual coils of that group, so
					// each group takes 16 coils. The jump happens after i = 7, 15 and 23.
					coilob.Address = tret + i + 8;
					coilob.Code = Code;
					coilob.Len = 1;
					coilob.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
					coilob.Type = Pin.Types.BOOL;
					coilob.Name = string.Format("DOM{0}", i + nsched + 1);
					groupmanual.AddNode(coilob);

					if (((i + 1) % 8) == 0)
						tret += 8;
				}
				group.AddNode(groupmanual);
			}


			// Global holds mapped PLC-level variables; Locals, added below, holds one subgroup per
			// program with mapped variables.
			HMINodeGroup variablegroup = new HMINodeGroup("Variables");
			HMINodeGroup globalgroup = new HMINodeGroup("Global");
			variablegroup.AddNode(globalgroup);

			// A variable gets a Modbus index only if it lies in one of six areas: word variables
			// at an even offset in VV, NVV or CV, and BOOLs in the bit area after each. The
			// default ranges do not overlap, so at most one test succeeds.
			foreach (Variable var in Variables)
			{
				int modios = -1;

				if ((var.AbsoluteAddress >= ADDRESS_VVAREA) &&
					(var.AbsoluteAddress < (ADDRESS_VVAREA + SIZE_VVAREA)) &&
					((var.AbsoluteAddress - ADDRESS_VVAREA) % 2) == 0 &&
					(var.Type != Pin.Types.BOOL))
				{
					modios = MODBUS_REGS_VV + (var.AbsoluteAddress - ADDRESS_VVAREA) / 2;
				}
				if ((var.AbsoluteAddress >= ADDRESS_NVVAREA) &&
					(var.AbsoluteAddress < (ADDRESS_NVVAREA + SIZE_NVVAREA)) &&
					((var.AbsoluteAddress - ADDRESS_NVVAREA) % 2) == 0 &&
					(var.Type != Pin.Types.BOOL))
				{
					modios = MODBUS_REGS_NV + (var.AbsoluteAddress - ADDRESS_NVVAREA) / 2;
				}
				if ((var.AbsoluteAddress >= ADDRESS_CVAREA) &&
					(var.AbsoluteAddress < (ADDRESS_CVAREA + SIZE_CVAREA)) &&
					((var.AbsoluteAddress - ADDRESS_CVAREA) % 2) == 0 &&
					(var.Type != Pin.Types.BOOL))
				{
					modios = MODBUS_REGS_C + (var.AbsoluteAddress - ADDRESS_CVAREA) / 2;
				}
				if ((var.AbsoluteAddress >= (ADDRESS_VVAREA + SIZE_VVAREA)) &&
					(var.AbsoluteAddress < (ADDRESS_VVAREA + SIZE_VVAREA + SIZE_VVBITAREA)) &&
					(var.Type == Pin.Types.BOOL))
				{
					int byte_pos = var.AbsoluteAddress - (ADDRESS_VVAREA + SIZE_VVAREA);
					int bit = var.Bit;
					int pos = byte_pos * 8 + bit;
					modios = MODBUS_REGS_BIT_VV + pos;
				}
				// NVV bit example: a BOOL at 1017, bit 5, gives 1 + 0 * 8 + 5 = 6.
				if ((var.AbsoluteAddress >= (ADDRESS_NVVAREA + SIZE_NVVAREA)) &&
					(var.AbsoluteAddress < (ADDRESS_NVVAREA + SIZE_NVVAREA + SIZE_NVVBITAREA)) &&
					(var.Type == Pin.Types.BOOL))
				{
					int byte_pos = var.AbsoluteAddress - (ADDRESS_NVVAREA + SIZE_NVVAREA);
					int bit = var.Bit;
					int pos = byte_pos * 8 + bit;
					modios = MODBUS_REGS_BIT_NV + pos;
				}
				// CV bit example: a BOOL at 2430, bit 1, gives 2001 + 2 * 8 + 1 = 2018.
				if ((var.AbsoluteAddress >= (ADDRESS_CVAREA + SIZE_CVAREA)) &&
					(var.AbsoluteAddress < (ADDRESS_CVAREA + SIZE_CVAREA + SIZE_CVBITAREA)) &&
					(var.Type == Pin.Types.BOOL))
				{
					int byte_pos = var.AbsoluteAddress - (ADDRESS_CVAREA + SIZE_CVAREA);
					int bit = var.Bit;
					int pos = byte_pos * 8 + bit;
					modios = MODBUS_REGS_BIT_C + pos;
				}

				// Len becomes ByteLen / 2, so a 4-byte value occupies 2 registers; digital nodes
				// keep the Len they were generated with.
				if (modios >= 0)
				{
					// Only reserve register aligned variables and bools
					if (((var.ByteLen % 2) == 0) || (var.Type == Pin.Types.BOOL))
					{
						HMINode node = var.GenerateHMINode(this, SchedulingMilliseconds(), HMI.ExportTypes.THIRD_PART, false);
						if (node is HMIAnalogNode)
						{
							(node as HMIAnalogNode).Address = modios;
							(node as HMIAnalogNode).Len = var.ByteLen / 2;
							globalgroup.AddNode(node);
						}
						else if (node is HMIBufferNode)
						{
							(node as HMIBufferNode).Address = modios;
							(node as HMIBufferNode).Len = var.ByteLen / 2;
							globalgroup.AddNode(node);
						}
						else if (node is HMIDigitalNode)
						{
							(node as HMIDigitalNode).Address = modios;
							globalgroup.AddNode(node);
						}
					}
				}
			}
			hmi.Root.AddNode(variablegroup);

			// GetAllPrograms supplies the programs scanned below for FBD block groups and local
			// variables.
			ArrayList programlist = GetAllPrograms();

			HMINodeGroup systemgroup = new HMINodeGroup("System");

			hmi.Root.AddNode(systemgroup);

			// The RTC buffer node covers 4 registers from MODBUS_REGS_RTC.
			HMIBufferNode BufferRTC = new HMIBufferNode();
			BufferRTC.Address = MODBUS_REGS_RTC;
			BufferRTC.Len = 4;

			systemgroup.AddNode(BufferRTC);

			HMINodeGroup localsgroup = new HMINodeGroup("Locals");
			variablegroup.AddNode(localsgroup);

			HMINodeGroup programgroup = null;
			HMINodeGroup reggroup = null;
			HMINodeGroup ponoffgroup = null;
			HMINodeGroup timergroup = null;

			// Regulation, PONOFF and timer groups are created on the first matching block and hang
			// directly under the root.
			HMINodeGroup parentgroup = hmi.Root;

			int temp_address, bitpos2;

			foreach (Program program in programlist)
			{
				if (program is FBDProgram)
				{
					foreach (RalroVio.Controls.Diagram diag in ((FBDProgram)program).Diagrams)
					{
						foreach (SketchBlock block in diag.Blocks)
						{
							HMINodeGroup blockgroup = block.GenerateHMINode(this, false, hmi.ExportType);
							if (blockgroup != null)
							{
								if (blockgroup.Category == HMI.Categories.PID_NODE ||
									blockgroup.Category == HMI.Categories.RONOFF_NODE ||
									blockgroup.Category == HMI.Categories.COMPENSATOR_NODE)
								{
									if (reggroup == null)
									{
										reggroup = new HMINodeGroup(App.Resources.GetString("STRING_HMIREGULATION_GROUP"));
										parentgroup.AddNode(reggroup);
									}
									reggroup.AddNode(blockgroup);
								}
								if (blockgroup.Category == HMI.Categories.PONOFF_NODE ||
									blockgroup.Category == HMI.Categories.PONOFFSA_NODE)
								{
									if (ponoffgroup == null)
									{
										ponoffgroup = new HMINodeGroup(App.Resources.GetString("STRING_HMIPONOFF_GROUP"));
										parentgroup.AddNode(ponoffgroup);
									}
									ponoffgroup.AddNode(blockgroup);
								}
								if (blockgroup.Category == HMI.Categories.TIMER_NODE)
								{
									if (timergroup == null)
									{
										timergroup = new HMINodeGroup(App.Resources.GetString("STRING_HMITIMER_GROUP"));
										parentgroup.AddNode(timergroup);
									}
									timergroup.AddNode(blockgroup);
								}

								// Block node addresses are remapped from the work and setpoint
								// buffers to registers, halving Len: a node at 1290 with Len 4
								// becomes 408705 + 5 = 408710 with Len 2. Nodes outside those
								// areas, at an odd offset or with odd Len are collected and
								// removed after the loop, so the collection is not changed while
								// it is enumerated.
								List<HMINode> removenodelist = new List<HMINode>();
								foreach (HMINode block_node in blockgroup.Nodes)
								{
									temp_address = -1;
									int tmpLen = 0;

									if (block_node is HMIAnalogNode)
									{
										temp_address = (block_node as HMIAnalogNode).Address;
										tmpLen = (block_node as HMIAnalogNode).Len;
									}
									if (block_node is HMIDigitalNode)
									{
										temp_address = (block_node as HMIDigitalNode).Address;
										tmpLen = (block_node as HMIDigitalNode).Len;
									}
									if (block_node is HMIBufferNode)
									{
										temp_address = (block_node as HMIBufferNode).Address;
										tmpLen = (block_node as HMIBufferNode).Len;
									}

									bitpos2 = -1;

									// Workbuffer and setpoints
									if ((temp_address >= ADDRESS_WORKBUFFER)
											&& (temp_address < (ADDRESS_WORKBUFFER + SIZE_WORKBUFFER))
											&& ((temp_address - ADDRESS_WORKBUFFER) % 2) == 0)
									{
										bitpos2 = MODBUS_REGS_WB + (temp_address - ADDRESS_WORKBUFFER) / 2;
									}
									if ((temp_address >= ADDRESS_SETPOINTBUFFER)
										&& (temp_address < (ADDRESS_SETPOINTBUFFER + SIZE_SETPOINTBUFFER))
										&& ((temp_address - ADDRESS_SETPOINTBUFFER) % 2) == 0)
									{
										bitpos2 = MODBUS_REGS_SB + (temp_address - ADDRESS_SETPOINTBUFFER) / 2;
									}

									if ((bitpos2 >= 0) && ((tmpLen % 2) == 0))
									{
										if (block_node is HMIAnalogNode)
										{
											(block_node as HMIAnalogNode).Address = bitpos2;
											(block_node as HMIAnalogNode).Len /= 2;
										}
										if (block_node is HMIDigitalNode)
										{
											(block_node as HMIDigitalNode).Address = bitpos2;
											(block_node as HMIDigitalNode).Len /= 2;
										}
										if (block_node is HMIBufferNode)
										{
											(block_node as HMIBufferNode).Address = bitpos2;
											(block_node as HMIBufferNode).Len /= 2;
										}
									}
									else
										removenodelist.Add(block_node);
								}
								foreach (HMINode removehmi in removenodelist)
								{
									blockgroup.Nodes.Remove(removehmi);
								}
							}
						}
					}
				}

				// programgroup is reset per program and created only when one of its variables
				// maps, so programs without mapped locals add no subgroup.
				programgroup = null;
				foreach (Variable var in program.Variables)
				{
					int modios = -1;
					if ((var.AbsoluteAddress >= ADDRESS_VVAREA) &&
						(var.AbsoluteAddress < (ADDRESS_VVAREA + SIZE_VVAREA)) &&
						((var.AbsoluteAddress - ADDRESS_VVAREA) % 2) == 0 &&
						(var.Type != Pin.Types.BOOL))
					{
						modios = MODBUS_REGS_VV + (var.AbsoluteAddress - ADDRESS_VVAREA) / 2;
					}
					if ((var.AbsoluteAddress >= ADDRESS_NVVAREA) &&
						(var.AbsoluteAddress < (ADDRESS_NVVAREA + SIZE_NVVAREA)) &&
						((var.AbsoluteAddress - ADDRESS_NVVAREA) % 2) == 0 &&
						(var.Type != Pin.Types.BOOL))
					{
						modios = MODBUS_REGS_NV + (var.AbsoluteAddress - ADDRESS_NVVAREA) / 2;
					}
					if ((var.AbsoluteAddress >= ADDRESS_CVAREA) &&
						(var.AbsoluteAddress < (ADDRESS_CVAREA + SIZE_CVAREA)) &&
						((var.AbsoluteAddress - ADDRESS_CVAREA) % 2) == 0 &&
						(var.Type != Pin.Types.BOOL))
					{
						modios = MODBUS_REGS_C + (var.AbsoluteAddress - ADDRESS_CVAREA) / 2;
					}
					if ((var.AbsoluteAddress >= (ADDRESS_VVAREA + SIZE_VVAREA)) &&
						(var.AbsoluteAddress < (ADDRESS_VVAREA + SIZE_VVAREA + SIZE_VVBITAREA)) &&
						(var.Type == Pin.Types.BOOL))
					{
						int byte_pos = var.AbsoluteAddress - (ADDRESS_VVAREA + SIZE_VVAREA);
						int bit = var.Bit;
						int pos = byte_pos * 8 + bit;
						modios = MODBUS_REGS_BIT_VV + pos;
					}
					if ((var.AbsoluteAddress >= (ADDRESS_NVVAREA + SIZE_NVVAREA)) &&
						(var.AbsoluteAddress < (ADDRESS_NVVAREA + SIZE_NVVAREA + SIZE_NVVBITAREA)) &&
						(var.Type == Pin.Types.BOOL))
					{
						int byte_pos = var.AbsoluteAddress - (ADDRESS_NVVAREA + SIZE_NVVAREA);
						int bit = var.Bit;
						int pos = byte_pos * 8 + bit;
						modios = MODBUS_REGS_BIT_NV + pos;
					}
					if ((var.AbsoluteAddress >= (ADDRESS_CVAREA + SIZE_CVAREA)) &&
						(var.AbsoluteAddress < (ADDRESS_CVAREA + SIZE_CVAREA + SIZE_CVBITAREA)) &&
						(var.Type == Pin.Types.BOOL))
					{
						int byte_pos = var.AbsoluteAddress - (ADDRESS_CVAREA + SIZE_CVAREA);
						int bit = var.Bit;
						int pos = byte_pos * 8 + bit;
						modios = MODBUS_REGS_BIT_C + pos;
					}

					if (modios >= 0)
					{
						// As with globals, a BOOL is exempt from the even byte length rule.
						if (((var.ByteLen % 2) == 0) || (var.Type == Pin.Types.BOOL))
						{
							HMINode node = var.GenerateHMINode(this, SchedulingMilliseconds(), HMI.ExportTypes.THIRD_PART, false);
							if (node is HMIAnalogNode)
							{
								(node as HMIAnalogNode).Address = modios;
								(node as HMIAnalogNode).Len = var.ByteLen / 2;
								if (programgroup == null)
								{
									programgroup = new HMINodeGroup(program.Name);
									localsgroup.AddNode(programgroup);
								}
								programgroup.AddNode(node);
							}
							if (node is HMIDigitalNode)
							{
								(node as HMIDigitalNode).Address = modios;
								if (programgroup == null)
								{
									programgroup = new HMINodeGroup(program.Name);
									localsgroup.AddNode(programgroup);
								}
								programgroup.AddNode(node);
							}
						}
					}
				}
			}
			return true;
		}

		/// <summary>
		/// Adds one analog node per DAC in board order, reading EU, limits, formulas, digits and
		/// type from the variable named like the DAC, then a Manual subgroup of auto/manual and
		/// manual coils. A DAC without a variable of that name leaves var null and throws
		/// NullReferenceException.
		/// </summary>
		public void GenerateMODBUSHMIGetDAC(ref HMINodeGroup hmigroup,  bool showremark, HMI.ExportTypes exporttype, bool page)
		{
			int temp = 0;
			// The first nsched channels, those of the controller board, use the INT register
			// range. The rest use MODBUS_REGS_AO + temp - nsched, so the first expansion
			// channel starts at an offset of 0.
			int nsched = (Boards.boardslist[0] as SmartBoard).DACs.Count;

			HMIDigitalNode coilob;
			HMINodeGroup groupmanual;

			// With nsched 2 the first two DACs get 401537 and 401538 and the third gets 401025.
			foreach (DAC dac in Boards.DACs)
			{
				HMIAnalogNode node = new HMIAnalogNode();

				Variable var = GetVariableByName(dac.Name);
				node.ShowRemark = showremark;
				node.Code = Code;
				if (temp < nsched)
					node.Address = MODBUS_REGS_INT_AO + temp;
				else
					node.Address = MODBUS_REGS_AO + temp - nsched;
				node.Len = 1;
				node.EU = var.EU;
				node.MinValue = var.MinValue;
				node.MaxValue = var.MaxValue;
				node.AccessRights = HMI.AccessRights.READABLE;
				node.Deadband = 0;
				node.SamplingTime = 1000;
				node.Formula = var.Formula;
				node.InvFormula = var.InvFormula;
				node.Digits = var.Digits;
				node.Type = var.Type;
				// The deadband assigned earlier in the loop is overwritten here, so nodes end up
				// with 0.1.
				node.Deadband = 0.1;
				node.CanonicalType = Pin.Types.REAL; ;
				// A DAC named AO.3 becomes node AO_3.
				node.Name = (dac.Name).Replace(".", "_");
				hmigroup.AddNode(node);
				node.Remark = dac.Remark;
				temp++;

			}
			// Controller AO channel i gets auto/manual coil 17 + i and manual coil 25 + i.
			groupmanual = new HMINodeGroup("Manual");
			for (int i = 0; i < nsched; i++)
			{
				coilob = new HMIDigitalNode();
				coilob.Address = MODBUS_COIL_INT_DOAM + i;
				coilob.Code = Code;
				coilob.Len = 1;
				coilob.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
				coilob.Type = Pin.Types.BOOL;
				coilob.Name = string.Format("AOAM{0}", i + 1);
				groupmanual.AddNode(coilob);

				coilob = new HMIDigitalNode();
				coilob.Address = MODBUS_COIL_INT_DOM + i;
				coilob.Code = Code;
				coilob.Len = 1;
				coilob.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
				coilob.Type = Pin.Types.BOOL;
				coilob.Name = string.Format("AOM{0}", i + 1);
				groupmanual.AddNode(coilob);
			}

			// This manual-coil layout is the same as in the DO map, with 8 auto coils, their
			// manual coils 8 above, and 16 coils per group. It reuses the DO coil constants.
			int tret = MODBUS_COIL_DOAM;
			for (int i = 0; i < 32; i++)
			{
				coilob = new HMIDigitalNode();
				coilob.Address = tret + i;
				coilob.Code = Code;
				coilob.Len = 1;
				coilob.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
				coilob.Type = Pin.Types.BOOL;
				coilob.Name = string.Format("AOAM{0}", i + nsched + 1);
				groupmanual.AddNode(coilob);

				coilob = new HMIDigitalNode();
				coilob.Address = tret + i + 8;
				coilob.Code = Code;
				coilob.Len = 1;
				coilob.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
				coilob.Type = Pin.Types.BOOL;
				coilob.Name = string.Format("AOM{0}", i + nsched + 1);
				groupmanual.AddNode(coilob);

				if (((i + 1) % 8) == 0)
					tret += 8;
			}

			hmigroup.AddNode(groupmanual);

		}

		/// <summary>
		/// Same scheme for ADCs with the INT_AI and AI bases; nodes are read-only and carry no
		/// InvFormula.
		/// </summary>
		public void GenerateMODBUSHMIGetADC(ref HMINodeGroup hmigroup,  bool showremark, HMI.ExportTypes exporttype, bool page)
		{
			int temp = 0;
			int nsched = (Boards.boardslist[0] as SmartBoard).ADCs.Count;
			foreach (ADC adc in Boards.ADCs)
			{
				HMIAnalogNode node = new HMIAnalogNode();

				Variable var = GetVariableByName(adc.Name);
				node.ShowRemark = showremark;
				node.Code = Code;
				if (temp < nsched)
					node.Address = MODBUS_REGS_INT_AI + temp;
				else
					node.Address = MODBUS_REGS_AI + temp - nsched;
				node.Len = 1;
				node.EU = var.EU;
				node.MinValue = var.MinValue;
				node.MaxValue = var.MaxValue;
				node.AccessRights = HMI.AccessRights.READABLE;
				node.Deadband = 0;
				// SamplingTime never goes below 500: an AverageTime of 200 gives 500, one of 1200
				// gives 1200.
				node.SamplingTime = Math.Max(500, adc.AverageTime(this));
				node.Formula = var.Formula;
				node.Type = var.Type;
				node.CanonicalType = Pin.Types.REAL;
				node.Digits = var.Digits;
				node.Name = (adc.Name).Replace(".", "_");
				node.Deadband = 0.1;
				hmigroup.AddNode(node);
				node.Remark = adc.Remark;
				temp++;
			}

		}

		/// <summary>
		/// Adds one read/write DATETIME node of 8 bytes with a 5000 ms SamplingTime at a fixed
		/// address, its HMIID built from UniqueID, a fixed block code and sub-code 0.
		/// </summary>
		public override void GenerateClock2HMINode(ref HMINodeGroup group)
		{
			// Date & Time
			HMIClockNode dateandtimenode = new HMIClockNode();
			dateandtimenode.Export = true;
			dateandtimenode.Code = Code;
			dateandtimenode.Address = 1073742616;
			dateandtimenode.Type = Pin.Types.DATETIME;
			dateandtimenode.CanonicalType = Pin.Types.DATETIME;
			dateandtimenode.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
			dateandtimenode.SamplingTime = 5000;
			dateandtimenode.Name = "ClockTime"; ;
			dateandtimenode.Remark = App.Resources.GetString("STRING_HMICLOCK_REMARK");
			dateandtimenode.Len = 8;

			HMINode.HMIID_SetPLCCode(ref dateandtimenode.HMIID, UniqueID);
			HMINode.HMIID_SetBlockCode(ref dateandtimenode.HMIID, 8519681);
			HMINode.HMIID_SetSubCode(ref dateandtimenode.HMIID, 0);
			dateandtimenode.Category = HMI.Categories.CLOCK;

			dateandtimenode.Xaml = SelriVo.Designer.XamlCreator.GetParametrizedXaml(SelriVo.Designer.XamlCreator.ObjType.PLC, Remark);

			group.AddNode(dateandtimenode);
		}

		public override void GenerateClockHMINode(ref HMINodeGroup group)
		{
		}

		public override bool HasModbusMapping()
		{
			return true;
		}

		/// <summary>
		/// Writes a fixed default linker template to LinkerFilePath with FileMode.Create, replacing
		/// any existing file. All values are literal text, so changing the address fields of this
		/// class does not change them.
		/// </summary>
		public override void CreateDefaultLinkerFile(string path)
		{
			FileStream fs1 = new FileStream(LinkerFilePath, FileMode.Create);
			StreamWriter sr1 = new StreamWriter(fs1);

			sr1.WriteLine(";=============================================================================");
			sr1.WriteLine(";PLC Sketch - DEFAULT LINKER FILE");
			sr1.WriteLine(";=============================================================================");
			sr1.WriteLine("");

			sr1.WriteLine(";Inizio del buffer di configurazione (FBConfig_Controller_Begin)");
			sr1.WriteLine("CONFIGURATION_BLOCK=4400");

			sr1.WriteLine("");
			sr1.WriteLine(";==========================================================");
			sr1.WriteLine(";KERNEL");
			sr1.WriteLine(";Offset del buffer con indirizzo controller (FBC_Address_Controller)");
			sr1.WriteLine("KERNEL_OFFSET=00");
			sr1.WriteLine(";Lunghezza buffer con indirizzo controller  (FBC_Address_Controller_Size)");
			sr1.WriteLine("KERNEL_SIZE=40");
			sr1.WriteLine(";==========================================================");

			sr1.WriteLine("");
			sr1.WriteLine(";==========================================================");
			sr1.WriteLine(";COMUNICAZIONE");
			sr1.WriteLine(";Offset del buffer di COM1 (FBC_UART0_Begin)");
			sr1.WriteLine("COM1_OFFSET=40");
			sr1.WriteLine(";Lunghezza del buffer di COM1 (FBC_UART0_Size)");
			sr1.WriteLine("COM1_SIZE=0B");
			sr1.WriteLine("");

			sr1.WriteLine(";Offset del buffer di COM2 (FBC_UART1_Begin)");
			sr1.WriteLine("COM2_OFFSET=4B");
			sr1.WriteLine(";Lunghezza del buffer di COM2 (FBC_UART1_Size)");
			sr1.WriteLine("COM2_SIZE=0B");
			sr1.WriteLine(";==========================================================");

			sr1.WriteLine("");
			sr1.WriteLine(";==========================================================");
			sr1.WriteLine(";SCAMBIO DATI");
			sr1.WriteLine(";Offset del buffer (Com_Card_485_Setting)");
			sr1.WriteLine("EXCHANGEDATA_OFFSET=105");
			sr1.WriteLine(";Lunghezza buffer  (BC_Com_Card_485_Size+BC_Com_Card_I2C_Size)");
			sr1.WriteLine("EXCHANGEDATA_SIZE=5");
			sr1.WriteLine(";Area di allocazione tabella di configurazione scambi");
			sr1.WriteLine("EXCHANGEDATATABLE_ADDRESS=a000");

			sr1.WriteLine(";BUS");
			sr1.WriteLine(";Area di appoggio DI (BUFFER_DI1)");
			sr1.WriteLine("I2C_DI_UNPACKED_ADDRESS=C000");
			sr1.WriteLine(";Area di appoggio DO (BUFFER_DO1)");
			sr1.WriteLine("I2C_DO_UNPACKED_ADDRESS=C100");
			sr1.WriteLine(";Area di appoggio AI (BUFFER_AI1)");
			sr1.WriteLine("I2C_AI_UNPACKED_ADDRESS=C200");
			sr1.WriteLine(";Area di appoggio AO (BUFFER_AO1)");
			sr1.WriteLine("I2C_AO_UNPACKED_ADDRESS=C300");
			sr1.WriteLine(";==========================================================");
			sr1.WriteLine("");

			sr1.WriteLine(";==========================================================");
			sr1.WriteLine(";PROTEZIONE FLASH");
			sr1.WriteLine(";Offset del buffer protezione passwords FLASH (FBC_Flash_Prot_Begin)");
			sr1.WriteLine("FLASHPASSWORDPROTECTION_OFFSET=56");
			sr1.WriteLine(";Lunghezza buffer protezione passwords FLASH (FBC_Flash_Prot_Size)");
			sr1.WriteLine("FLASHPASSWORDPROTECTION_SIZE=02");

			sr1.WriteLine("");
			sr1.WriteLine(";Offset del buffer protezione FLASH in scrittura (FBC_Enable_WMF_Begin)");
			sr1.WriteLine("FLASHWRITEPROTECTION_OFFSET=58");
			sr1.WriteLine(";Lunghezza buffer protezione FLASH in scrittura(FBC_Enable_WMF_Size)");
			sr1.WriteLine("FLASHWRITEPROTECTION_SIZE=1E");

			sr1.WriteLine("");
			sr1.WriteLine(";Offset del buffer protezione FLASH in cancellazione(FBC_Enable_CMF_Begin)");
			sr1.WriteLine("FLASHCANCELPROTECTION_OFFSET=76");
			sr1.WriteLine(";Lunghezza buffer protezione FLASH  in cancellazione(FBC_Enable_CMF_Size)");
			sr1.WriteLine("FLASHCANCELPROTECTION_SIZE=0A");
			sr1.WriteLine(";==========================================================");

			sr1.WriteLine("");
			sr1.WriteLine(";==========================================================");
			sr1.WriteLine(";PROTEZIONE MEMORIA ED IO");
			sr1.WriteLine(";Offset del buffer protezione memoria (FBC_Enable_WM_Begin)");
			sr1.WriteLine("MEMPROTECTION_OFFSET=80");
			sr1.WriteLine(";Lunghezza buffer protezione memoria (FBC_Enable_WM_Size)");
			sr1.WriteLine("MEMPROTECTION_SIZE=1E");

			sr1.WriteLine("");
			sr1.WriteLine(";Offset del buffer protezione IO (FBC_Enable_WIO_Begin)");
			sr1.WriteLine("IOPROTECTION_OFFSET=9E");
			sr1.WriteLine(";Lunghezza buffer protezione IO (FBC_Enable_WIO_Size)");
			sr1.WriteLine("IOPROTECTION_SIZE=14");
			sr1.WriteLine(";==========================================================");

			sr1.WriteLine("");
			sr1.WriteLine(";==========================================================");
			sr1.WriteLine(";DAC");
			sr1.WriteLine(";Offset del buffer DAC(FBC_WDAC_B_Config_Begin)");
			sr1.WriteLine("DACPROGRAMSCONFIGURATION_OFFSET=B2");
			sr1.WriteLine(";Lunghezza buffer DAC (FBC_WDAC_B_Config_Size)");
			sr1.WriteLine("DACPROGRAMSCONFIGURATION_SIZE=0A");
			sr1.WriteLine(";==========================================================");

			sr1.WriteLine("");
			sr1.WriteLine(";==========================================================");
			sr1.WriteLine(";Valori di campo");
			sr1.WriteLine("FIELDAREA_ADDRESS=6700");
			sr1.WriteLine(";Tabelle di Ingegnerizzazione");
			sr1.WriteLine("ENGAREA_ADDRESS=6700");
			sr1.WriteLine(";ADC PROGRAMS");
			sr1.WriteLine(";Offset del buffer configurazione programmi ADC (FBC_Buffer_RADC_Setting_Begin)");
			sr1.WriteLine("ADCPROGRAMSCONFIGURATION_OFFSET=BC");
			sr1.WriteLine(";Lunghezza buffer configurazione programmi ADC (FBC_Buffer_RADC_Size)");
			sr1.WriteLine("ADCPROGRAMSCONFIGURATION_SIZE=04");
			sr1.WriteLine(";ADC PROCESSING");
			sr1.WriteLine(";Offset del buffer configurazione ADC (FBC_Buffer_AI_Begin)");
			sr1.WriteLine("ADCPROCESSINGCONFIGURATION_OFFSET=C4");
			sr1.WriteLine(";Lunghezza buffer configurazione ADC (FBC_Buffer_AI_Size)");
			sr1.WriteLine("ADCPROCESSINGCONFIGURATION_SIZE=40");
			sr1.WriteLine(";==========================================================");
			sr1.WriteLine("");
			sr1.WriteLine(";==========================================================");
			sr1.WriteLine(";SCHEDULER");
			sr1.WriteLine(";Offset del buffer configurazione scheduler (FBC_Scheduler_Begin)");
			sr1.WriteLine("SCHEDULER_OFFSET=C0");
			sr1.WriteLine(";Lunghezza buffer  configurazione scheduler  (FBC_Scheduler_Size)");
			sr1.WriteLine("SCHEDULER_SIZE=04");
			sr1.WriteLine(";==========================================================");

			sr1.WriteLine("");
			sr1.WriteLine(";==========================================================");
			sr1.WriteLine(";IMPOSTAZIONI DI FABBRICA");
			sr1.WriteLine(";Indirizzo del blocco delle impostazioni di fabbrica lungo 1k");
			sr1.WriteLine("FARM_BLOCK=0d000");
			sr1.WriteLine(";==========================================================");

			sr1.WriteLine("");
			sr1.WriteLine(";==========================================================");
			sr1.WriteLine(";Definizione posizione tabella di lancio (Sch_List_Program)");
			sr1.WriteLine("SCHEDULERPROGRAMLISTBUFFER_ADDRESS=26");
			sr1.WriteLine("SCHEDULERPROGRAMLISTBUFFER_LEN=012");
			sr1.WriteLine(";Definizione posizione tabella dei tipi (non utilizzato) (Sch_Rec_Type_Program)");
			sr1.WriteLine("SCHEDULERPROGRAMTYPELISTBUFFER_ADDRESS=C000");
			sr1.WriteLine("SCHEDULERPROGRAMTYPELISTBUFFER_LEN=100");
			sr1.WriteLine(";Massimo numero di moduli primitivi schedulabili dallo scheduler");
			sr1.WriteLine("SCHEDULER_MAXSCHEDULEDMODULES=0D");
			sr1.WriteLine(";Massimo numero di tipi di moduli primitivi schedulabili dallo scheduler");
			sr1.WriteLine("SCHEDULER_MAXSCHEDULEDMODULETYPES=08");


			sr1.WriteLine(";IMPOSTAZIONI AREE DI MEMORIA");
			sr1.WriteLine(";Definizione buffer di configurazione (Sch_Config_Program)");
			sr1.WriteLine("CONFIGURATIONBUFFER_ADDRESS=00100");
			sr1.WriteLine("CONFIGURATIONBUFFER_LEN=00100");
			sr1.WriteLine(";Definizione buffer di configurazione per le versioni");
			sr1.WriteLine("CONFIGURATIONBUFFERVERSIONS_ADDRESS=4800");
			sr1.WriteLine("CONFIGURATIONBUFFERVERSIONS_LEN=00100");
			sr1.WriteLine(";Definizione buffer di lavoro (Sch_WB_Program)");
			sr1.WriteLine("WORKBUFFER_ADDRESS=00500");
			sr1.WriteLine("WORKBUFFER_LEN=00032");
			sr1.WriteLine(";Definizione buffer di lavoro backup (Sch_WB_Backup_Program)");
			sr1.WriteLine("BACKUPWORKBUFFER_ADDRESS=0109");
			sr1.WriteLine("BACKUPWORKBUFFER_LEN=0000C");
			sr1.WriteLine(";Definizione buffer setpoints");
			sr1.WriteLine("SETPOINTBUFFER_ADDRESS=00200");
			sr1.WriteLine("SETPOINTBUFFER_LEN=001c0");
			sr1.WriteLine(";==========================================================");

			sr1.WriteLine("");
			sr1.WriteLine(";==========================================================");
			sr1.WriteLine(";AREA DI MEMORIA COSTANTI (FLASH)");
			sr1.WriteLine(";Area di allocazione Costanti");
			sr1.WriteLine("CVAREA_ADDRESS=03c0");
			sr1.WriteLine("CVAREA_LEN=0001e");
			sr1.WriteLine(";Area di allocazione Costanti tipo Bit(bool) contigua");
			sr1.WriteLine("CVBITAREA_LEN=00002");
			sr1.WriteLine(";==========================================================");

			sr1.WriteLine(";==========================================================");
			sr1.WriteLine(";AREA DI MEMORIA VOLATILE");
			sr1.WriteLine(";Area di allocazione Variabili Volatili");
			sr1.WriteLine("VVAREA_ADDRESS=00126");
			sr1.WriteLine("VVAREA_LEN=0001C");
			sr1.WriteLine(";Area di allocazione Variabili tipo Bit(bool) Volatili contigua");
			sr1.WriteLine("VVBITAREA_LEN=00004");
			sr1.WriteLine(";Area di allocazione I/O programmi Memoria Volatile");
			sr1.WriteLine("VMAREA_ADDRESS=00146");
			sr1.WriteLine("VMAREA_LEN=0001C");
			sr1.WriteLine(";Area Memoria Bit Volatile (Allocazione I/O programmi) contigua");
			sr1.WriteLine("VMBITAREA_LEN=00004");
			sr1.WriteLine(";Area di allocazione Input Analogici Ingegnerizzati");
			sr1.WriteLine("AIBINAREAS_ADDRESS=000400");
			sr1.WriteLine(";Area di allocazione Input Analogici Binari");
			sr1.WriteLine("AIEUAREAS_ADDRESS=000400");
			sr1.WriteLine(";Area di allocazione Uscite Analogiche");
			sr1.WriteLine("AOAREAS_ADDRESS=0001a1");
			sr1.WriteLine(";Area di allocazione Uscite Analogiche Backup");
			sr1.WriteLine("AOBAREAS_ADDRESS=0003e2");
			sr1.WriteLine(";==========================================================");
			sr1.WriteLine(";Area di allocazione Variabili Condivise");
			sr1.WriteLine("SVAREA_ADDRESS=00000");
			sr1.WriteLine("SVAREA_LEN=000");
			sr1.WriteLine(";Spiazzamento indietro rispetto a SVAREA_ADDRESS");
			sr1.WriteLine("SVBITAREA_LEN=0");
			sr1.WriteLine(";==========================================================");
			sr1.WriteLine(";==========================================================");

			sr1.WriteLine(";==========================================================");
			sr1.WriteLine(";AREA DI MEMORIA NON VOLATILE (BATTERIA TAMPONE)");
			sr1.WriteLine(";Area di allocazione Variabili Non Volatili");
			sr1.WriteLine("NVVAREA_ADDRESS=00115");
			sr1.WriteLine("NVVAREA_LEN=00010");
			sr1.WriteLine(";Area di allocazione Variabili tipo Bit(bool) Non Volatili contigua");
			sr1.WriteLine("NVVBITAREA_LEN=00001");
			sr1.WriteLine(";==========================================================");
			sr1.WriteLine("");
			sr1.WriteLine(";=============================================================================");

			// Flush pushes the writer's buffered text into fs1 before the stream is closed;
			// closing fs1 alone would drop whatever the writer still holds.
			sr1.Flush();
			fs1.Close();
		}
		/// <summary>
		/// Board 0 is the controller; the list must be non-empty.
		/// </summary>
		public Board GetInternalBoard()
		{
			return (Boards.boardslist[0] as Board);
		}
		/// <summary>
		/// Writes the single RUN_CODE byte to PROGRAM_START_ADDRESS of device LastWrittenCode;
		/// StopPrograms writes STOP_CODE the same way.
		/// </summary>
		public override void StartPrograms()
		{
			App.Channel.WriteRam(LastWrittenCode, PROGRAM_START_ADDRESS, new byte[] { PLCSketch.DDCCompact.RUN_CODE });
		}

		public override void StopPrograms()
		{
			App.Channel.WriteRam(LastWrittenCode, PROGRAM_START_ADDRESS, new byte[] { PLCSketch.DDCCompact.STOP_CODE });
		}
		/// <summary>
		/// Writes 0xA5 to REGISTER_RESET, ignoring a failing write, waits FIRSTSTEPPROGRAM (800
		/// ms), then reads one byte back from device Code; only 0x5A counts as success. A failed
		/// read, another byte or any exception returns false.
		/// </summary>
		public override bool Reset()
		{
			try
			{
				byte[] buffer = new byte[1];

				buffer[0] = 0xA5;
				try
				{
					App.Channel.WriteRam(LastWrittenCode, REGISTER_RESET, buffer);
				}
				catch
				{
				}

				System.Threading.Thread.Sleep(PLCSketch.DDCCompact.FIRSTSTEPPROGRAM);

				if (App.Channel.ReadMemory(Code,  REGISTER_RESET, 1, ref buffer))
				{
					if (buffer[0]==0x5A)

						return true;
					else
						return false;
				}
				else
					return false;


			}
			catch
			{
				return false;
			}

		}
		/// <summary>
		/// Static form for a device known only by address: writes to code and reads back from
		/// codeafterreset, which may differ. A temporary DDCCompact is built because REGISTER_RESET
		/// is an instance field; building it runs the whole InitDDCCompact.
		/// </summary>
		public static bool ResetByCode(byte code, byte codeafterreset)
		{
			try
			{
				DDCCompact PLCSR = new DDCCompact();
				byte[] buffer = new byte[1];

				buffer[0] = 0xA5;
				try
				{
					App.Channel.WriteRam(code, PLCSR.REGISTER_RESET, buffer);
				}
				catch
				{
				}

				System.Threading.Thread.Sleep(PLCSketch.DDCCompact.FIRSTSTEPPROGRAM);

				if (App.Channel.ReadMemory(codeafterreset, PLCSR.REGISTER_RESET, 1, ref buffer))
				{
					if (buffer[0] == 0x5A)

						return true;
					else
						return false;
				}
				else
					return false;


			}
			catch
			{
				return false;
			}

		}
		/// <summary>
		/// Reads one byte at PROGRAM_START_ADDRESS from device Code; true only if it equals
		/// RUN_CODE, so STOP_CODE or any other value gives false.
		/// </summary>
		public override bool GetRunState()
		{
			Byte[] buffer = new byte[1];
			App.Channel.ReadMemory(Code, PROGRAM_START_ADDRESS, 1, ref buffer);

			return (buffer[0] == PLCSketch.DDCCompact.RUN_CODE);
		}

		/// <summary>
		/// The foreach casts each board to SmartBoard; true as soon as one is a SmartBoardCOM.
		/// </summary>
		internal bool AtLeastOneCom()
		{
			foreach (SmartBoard b in Boards)
			{
				if (b is SmartBoardCOM)
					return true;
			}

			return false;
		}
		/// <summary>
		/// Board CRCs are computed first; then, if a COM board exists, the CRC of board 0's
		/// CallSlavesCom is recomputed over all bytes except the last two and stored in them.
		/// </summary>
		internal void CalcCRCs()
		{
			foreach (SmartBoard b in Boards)
			{
				b.CalcCRCs();
			}

			// calcolo il CRC di callslavescom per compensarne le modifiche quando riscritto
			if (AtLeastOneCom())
			{
				Board b = GetInternalBoard();

				Byte[] tmpbuf = (GetInternalBoard() as SmartBoard).CallSlavesCom;

				UInt16 crc = LorleLor.Protocols.Modbus.CRC16(tmpbuf, tmpbuf.Length - 2);

				// Stored low byte first: a CRC of 0x1234 gives 0x34 then 0x12, the order Modbus
				// RTU uses for its CRC.
				tmpbuf[tmpbuf.Length - 2] = (byte)((crc & 0xff));
				tmpbuf[tmpbuf.Length - 1] = (byte)((crc & 0xFF00) >> 8);
			}
		}

	}
}
