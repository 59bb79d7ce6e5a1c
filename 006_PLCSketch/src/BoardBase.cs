/*
 * Keeps one board's configuration as several fixed-size byte images: core, two protocol blocks,
 * com, schedule, version and a 128-byte target buffer. Typed properties read and write single
 * bits, bit fields, bytes and two-byte words inside those images. The constructors allocate every
 * image and set the lengths and offsets that locate each block; the PLC-taking constructor then
 * writes defaults through the properties, so the arrays and offsets must exist before any property
 * is touched. The Read* methods fetch a block through ReadConfiguration, check the CRC16 in its
 * last two bytes and copy it into the matching image only when it matches. The Write* methods hand
 * an image or a slice of one to WriteConfiguration, which stamps that CRC before sending over
 * App.Channel or an I2C or RS485 BoardProtocol.
 */
using System;
using System.Collections.Generic;
using LorleLor.Serialization;
using LorleLor.Protocols;
using PLCSketch.UI;

namespace PLCSketch
{
	/// <summary>
	/// MLBoard supplies the Remote, LocalRemoteSlot and PLC members and the parameterless
	/// ResetBoard used throughout this class.
	/// </summary>
	[FileVersion("CFG_V01")]
    public class BoardBase : MLBoard
    {
		/// <summary>
		/// Model reads and writes this enum as VersionBuffer[0]. A byte from the board that matches
		/// no member still casts without error.
		/// </summary>
		public enum BoardModels : byte
		{
			ML_IN88 = 1
		}

        /// <summary>
        /// Fields tagged BinSerializable each carry their own number. The byte arrays are raw block
        /// images whose layouts are given by the properties further down.
        /// </summary>
        [BinSerializable(500)]
        public byte[] CoreBuffer;
        [BinSerializable(501)]
        public byte[] ProtocolBuffer1;
        [BinSerializable(502)]
        public byte[] ProtocolBuffer2;
        [BinSerializable(503)]
        public byte[] ComBuffer;
        [BinSerializable(504)]
        public byte[] ConfigSchedule;
        /// <summary>
        /// Shared image holding several blocks at the *Begin offsets set by the constructors: AI at
        /// 0, DO at 16, DI at 32, AO at 48 and the DAC tune data at 96.
        /// </summary>
        [BinSerializable(505)]
        public byte[] TargetBuffer;
        /// <summary>
        /// Read update mode, shifted into bits 5-7 of the mode byte by FillUpdateRMode. The value 3
        /// also pulls in the variable named by TriggerVariableRID.
        /// </summary>
        [BinSerializable(508)]
        public Int32 UpdateModeR;
        /// <summary>
        /// Looked up through PLC.GetVariableByID only when UpdateModeR is 3. The parameterless
        /// constructor sets it to -1.
        /// </summary>
        [BinSerializable(509)]
        public Int32 TriggerVariableRID;
        [BinSerializable(510)]
        public Int32 UpdateModeW;
        [BinSerializable(511)]
        public Int32 TriggerVariableWID;
        /// <summary>
        /// When this is false and the read mode is 3, FillUpdateRMode sets bit 7 of the mode byte.
        /// When it is true, that bit stays as the mode shift left it.
        /// </summary>
        [BinSerializable(512)]
        public bool ResetTriggerR;
        [BinSerializable(513)]
        public bool ResetTriggerW;
        [BinSerializable(520)]
        public byte[] VersionBuffer;
        [BinSerializable(521)]
        public byte OldSWCode;
        [BinSerializable(522)]
        public bool HaveToWriteCfg;
        
        // Lenghts
        public Int32 CoreBufferLen;
        /// <summary>
        /// These lengths, with CoreBufferLen above, count whole blocks including the two trailing
        /// CRC bytes. For example, ProtocolBuffer1Len 16 leaves bytes 0-13 for data and puts the
        /// CRC at 14-15.
        /// </summary>
        public Int32 ProtocolBuffer1Len;
        public Int32 ProtocolBuffer2Len;
        public Int32 ComBufferLen;
        public Int32 ConfigScheduleLen;

        /// <summary>
        /// Board-side addresses passed unchanged to ReadConfiguration and WriteConfiguration for
        /// the I/O blocks. The core, protocol, com, schedule and version blocks use fixed addresses
        /// written into their own Read and Write methods instead.
        /// </summary>
        public Int32 ConfigDOBufferAddress;
        public Int32 ConfigAIBufferAddress;
        public Int32 ConfigDIBufferAddress;
        public Int32 ConfigAOBufferAddress;
        public Int32 TargetBuffer4Address;

        /// <summary>
        /// Block lengths inside TargetBuffer, CRC included. DO and AO take 8 bytes (six data bytes,
        /// CRC at +6 and +7); DI and AI take 5 (three data bytes, CRC at +3 and +4).
        /// </summary>
        public Int32 ConfigDOBufferLen;
        public Int32 ConfigAIBufferLen;
        public Int32 ConfigDIBufferLen;
        public Int32 ConfigAOBufferLen;
        public Int32 TargetBuffer4Len;

        /// <summary>
        /// Start offsets of each block within TargetBuffer. The DO_, DI_ and AO_ properties index
        /// from them, so they must be set before those properties run, and each Begin plus Len must
        /// stay inside the 128 bytes.
        /// </summary>
        public Int32 ConfigDOBufferBegin;
        public Int32 ConfigAIBufferBegin;
        public Int32 ConfigDIBufferBegin;
        public Int32 ConfigAOBufferBegin;

        public Int32 TargetBuffer4Begin;

        public Int32 TargetADCEngineBegin;
        public Int32 TargetADCEngineTuneLen;

        /// <summary>
        /// A value of -1 makes GetFormula, Getabin and Getbbin return their empty or zero results.
        /// WriteDACTable copies TargetDACTuneLen bytes starting here.
        /// </summary>
        public Int32 TargetDACTuneBegin;
        public Int32 TargetDACTuneLen;
        public Int32 TargetDACTuneAddress;

        public bool ReadMessage;
        public bool WriteMessage;

		public byte SlotMask;

        /// <summary>
        /// Allocates every image and sets the lengths, addresses and offsets, but writes no
        /// defaults into the buffers. Every bit and word therefore reads as zero, including SWCode,
        /// whose setter would not accept 0.
        /// </summary>
        public BoardBase()
        {
            HaveToWriteCfg = false;
            CoreBuffer = new byte[16];
            ProtocolBuffer1 = new byte[16];
            ProtocolBuffer2 = new byte[16];
            ComBuffer = new byte[16];
            VersionBuffer = new byte[16];
            ConfigSchedule = new byte[16];
            TargetBuffer = new byte[128];
            // Len defaults
            this.CoreBufferLen = 7;
            this.ComBufferLen = 6;
            this.ConfigScheduleLen = 7;
            this.ProtocolBuffer1Len = 16;
            this.ProtocolBuffer2Len = 4;
            // Target buffer points
            this.TargetBuffer4Begin = -1;
            // This is set to -1 here and to 96 further down, so after construction it is 96 and
            // GetFormula takes its formula branch.
            this.TargetDACTuneBegin = -1;
            this.ConfigAIBufferLen = 5;
            this.ConfigAIBufferAddress = 0x6300;
            this.ConfigAIBufferBegin = 0;
            this.ConfigDOBufferLen = 8;
            this.ConfigDOBufferAddress = 0x6200;
            this.ConfigDOBufferBegin = 16;
            this.ConfigDIBufferLen = 5;
            this.ConfigDIBufferAddress = 0x6100;
            this.ConfigDIBufferBegin = 32;
            this.ConfigAOBufferLen = 8;
            this.ConfigAOBufferAddress = 0x6500;
            this.ConfigAOBufferBegin = 48;
            this.TargetDACTuneAddress = 0x6800;
            this.TargetDACTuneBegin = 96;
            this.TargetDACTuneLen = 10;
            // Base
            this.UpdateModeR = 0;
            this.UpdateModeW = 0;
            this.ReadMessage = false;
            this.WriteMessage = false;
            this.TriggerVariableWID = -1;
            this.TriggerVariableRID = -1;
            this.ResetTriggerR = false;
            this.ResetTriggerW = false;

        }

        /// <summary>
        /// Allocates the images and sets the block offsets, then writes defaults through the
        /// properties. The allocation and offset steps must come first because every setter indexes
        /// into these arrays at those offsets.
        /// </summary>
        public BoardBase(PLC plc)
            : base(plc)
        {
            CoreBuffer = new byte[16];
            ProtocolBuffer1 = new byte[16];
            ProtocolBuffer2 = new byte[16];
            ComBuffer = new byte[16];
            VersionBuffer = new byte[16];
            ConfigSchedule = new byte[16];
            TargetBuffer = new byte[128];
            // Len defaults
            this.CoreBufferLen = 7;
            this.ComBufferLen = 6;
            this.ConfigScheduleLen = 7;
            this.ProtocolBuffer1Len = 16;
            this.ProtocolBuffer2Len = 4;
            this.ConfigAIBufferLen = 5;
            this.ConfigAIBufferAddress = 0x6300;
            this.ConfigAIBufferBegin = 0;
            this.ConfigDOBufferLen = 8;
            this.ConfigDOBufferAddress = 0x6200;
            this.ConfigDOBufferBegin = 16;
            this.ConfigDIBufferLen = 5;
            this.ConfigDIBufferAddress = 0x6100;
            this.ConfigDIBufferBegin = 32;
            this.ConfigAOBufferLen = 8;
            this.ConfigAOBufferAddress = 0x6500;
            this.ConfigAOBufferBegin = 48;
            this.TargetDACTuneAddress = 0x6800;
            this.TargetDACTuneBegin = 96;
            this.TargetDACTuneLen = 10;
            // Core Bits
            this.CodeBySelector = false;
            this.RTCChipExists = false;
			this.SWCode = 127;
            this.IsProgrammable = false;
            // Diagnostic Error masks
            this.MaskDiagnostic1 = 0xFF;
            this.MaskDiagnostic2 = 0xFF;
            this.MaskDiagnostic3 = 0xFF;
            // Protocol Buffer1 default values
            this.Address3Bytes = true;
			this.WriteProtectionMask = 0x002E;
            this.TimeBeforeListen = 10;
            this.TimeBeforeResponse = 10;
            this.HiBankEEPROMMirror = 0xFF;
            this.WriteAddressWDT1 = 0x0100;
            this.WriteAddressWDT2 = 0x0500;
            this.WriteAddressWDT3 = 0x0600;
            // Len defaults
            this.ProtocolBuffer1Len = 16;
            // Protocol Buffer2 default values
            this.AddressableMode = true;
            this.ReadAddressCode = 0x00;
            // Com Buffer default values
            this.BaudRate = 64;
            this.TimeoutRX = 20;
            // Schedule default values
            this.SaveBackupWorkBufferElement0 = false;
            this.SaveBackuponRTC = false;
            this.RunFromMasterCPU = true;
            this.ClearBackupWorkbuffer = false;
            // Len defaults
            this.ConfigScheduleLen = 7;
            // WorkBackupConfig Default Values
            this.StoreBoolBackupWorkBufferElement0 = false;
            this.ClearAlarmsTrace = true;
            // ConfigSchedule[1] takes ProgramStartupDelay 1 in bits 0-1 and PLCCycle 1 in bits
            // 2-3, giving 0x05. Byte 4 takes MulDutyCycleOn 1 in the low nibble and
            // MulDutyCycleOff 7 in the high nibble, giving 0x71.
            this.ProgramStartupDelay = 1; //1SEG
            this.PLCCycle = 1; //100ms
            this.DutyCycleOn = 0;
            this.DutyCycleOff = 0;
            this.MulDutyCycleOn = 1;
            this.MulDutyCycleOff = 7;
            // Lands in ConfigSchedule bytes 2-3 as 0x0A 0x00.
            this.CycleProgrammable = 10;
            //OldSWCode
            this.OldSWCode=0x7F;

            // Writes the DO block at offset 16: byte 16 becomes 0x20 (timeout 0 plus the
            // check-updates bit), bytes 17-18 hold 200 (0xC8 0x00), bytes 19-20 hold 2000 (0xD0
            // 0x07) and byte 21 holds 2. Bytes 22-23 are left for the CRC.
            this.DO_TimeoutActive = 0;
            this.DO_CheckUpdates = true;
            this.DO_I2COK = 200;
            this.DO_RS485OK = 2000;
            this.DO_NDataOK = 2;

            // 20 passes the setter's lower bound of 2 and lands at TargetBuffer 33-34. The next
            // line sets bit 0 of byte 32.
            this.DI_FilterTime = 20;
            this.DI_FilterEnabled = true;

            // AO mirrors the DO layout at offset 48, so bytes 48-53 receive the same pattern as
            // bytes 16-21.
            this.AO_TimeoutActive = 0;
            this.AO_CheckUpdates = true;
            this.AO_I2COK = 200;
            this.AO_RS485OK = 2000;
            this.AO_NDataOK = 2;

            // Clears bit 0x40 of TargetBuffer[48] after the lines above set 0x20, so that byte
            // stays 0x20.
            this.AO_EnableCorrect = false;
            
        }

        public override bool ResetBoard()
        {
            return base.ResetBoard();
        }

        /// <summary>
        /// Resets through the given protocol, addressed by LocalRemoteSlot. A null protocol takes
        /// the parameterless override, which hands the call to MLBoard.
        /// </summary>
        public bool ResetBoard(BoardProtocol protocol)
        {
            if (protocol != null)
            {
                return protocol.ResetBoard(LocalRemoteSlot);
            }
            else
            {
                return ResetBoard();
            }

        }

        /// <summary>
        /// Bit 0 of CoreBuffer[0]. Every flag property here follows the same pattern: the getter
        /// masks one bit, and the setter ORs it in or ANDs with its complement, leaving the other
        /// seven bits alone. The unchecked cast lets ~0x01, which is the int -2, narrow to the byte
        /// 0xFE.
        /// </summary>
        public bool CodeBySelector
        {
            get { return (CoreBuffer[0] & 0x01) == 0x01; }
            set
            {
                if (value)
                    CoreBuffer[0] |= 0x01;
                else
                    CoreBuffer[0] &= unchecked((byte)(~0x01));
            }
        }

        /// <summary>
        /// Bit 1 of CoreBuffer[0]. IsProgrammable and PrecodeMask below take bits 2 and 3; bits 4-7
        /// have no property in this class.
        /// </summary>
        public bool RTCChipExists
        {
            get { return (CoreBuffer[0] & 0x02) == 0x02; }
            set
            {
                if (value)
                    CoreBuffer[0] |= 0x02;
                else
                    CoreBuffer[0] &= unchecked((byte)(~0x02));
            }
        }

        public bool IsProgrammable
        {
            get { return (CoreBuffer[0] & 0x04) == 0x04; }
            set
            {
                if (value)
                    CoreBuffer[0] |= 0x04;
                else
                    CoreBuffer[0] &= unchecked((byte)(~0x04));
            }
        }

        public bool PrecodeMask
        {
            get { return (CoreBuffer[0] & 0x08) == 0x08; }
            set
            {
                if (value)
                    CoreBuffer[0] |= 0x08;
                else
                    CoreBuffer[0] &= unchecked((byte)(~0x08));
            }
        }

        /// <summary>
        /// CoreBuffer[1]. The setter drops any value outside 1..0x7F without an error, so assigning
        /// 0 or 0x80 leaves the old byte in place; read the value back to confirm a write.
        /// </summary>
        public byte SWCode
        {
            get
            {
                return CoreBuffer[1];
            }
            set
            {
                if (value >= 1 && value <= 0x7F)
                {
                    CoreBuffer[1] = value;
                }
            }
        }

        /// <summary>
        /// CoreBuffer bytes 2, 3 and 4. Byte 4 is the last data byte before the CRC at bytes 5-6
        /// when CoreBufferLen is 7.
        /// </summary>
        public byte MaskDiagnostic1
        {
            get { return CoreBuffer[2]; }
            set { CoreBuffer[2] = value; }
        }

        public byte MaskDiagnostic2
        {
            get { return CoreBuffer[3]; }
            set { CoreBuffer[3] = value; }
        }

        public byte MaskDiagnostic3
        {
            get { return CoreBuffer[4]; }
            set { CoreBuffer[4] = value; }
        }

        /// <summary>
        /// Raw byte at ComBuffer[0]; no range is checked.
        /// </summary>
        public byte BaudRate
        {
            get { return ComBuffer[0]; }
            set { ComBuffer[0] = value; }
        }

        /// <summary>
        /// Two bytes at ComBuffer 1-2, read and written with BitConverter, so their order follows
        /// the host. On a little-endian host, 20 is stored as 0x14 0x00.
        /// </summary>
        public UInt16 TimeoutRX
        {
            get
            {
                Int32 i = 1;
                Byte[] t = { ComBuffer[i], ComBuffer[i + 1] };
                return BitConverter.ToUInt16(t, 0); 
            }
            set
            {
                Int32 i = 1;
                Byte[] t = BitConverter.GetBytes(value);
                ComBuffer[i] = t[0];
                ComBuffer[i + 1] = t[1];
            }
        }

        public bool Address3Bytes
        {
            get { return (ProtocolBuffer1[0] & 0x01) == 0x01; }
            set
            {
                if (value)
                    ProtocolBuffer1[0] |= 0x01;
                else
                    ProtocolBuffer1[0] &= unchecked((byte)(~0x01));
            }
        }

        /// <summary>
        /// The getter builds the word from byte 1 as low and byte 2 as high. The setter writes in
        /// GetBytes order, which matches that layout on a little-endian host: 0x002E goes out as
        /// 0x2E, 0x00 and reads back unchanged.
        /// </summary>
        public UInt16 WriteProtectionMask
        {
            get { return (UInt16)((ProtocolBuffer1[2] << 8) | ProtocolBuffer1[1]); }
            set
            {
                byte[] tmp = BitConverter.GetBytes(value);
                ProtocolBuffer1[1] = tmp[0];
                ProtocolBuffer1[2] = tmp[1];
            }
        }

        /// <summary>
        /// Same two-byte layout at bytes 3-4. TimeBeforeResponse below uses bytes 5-6.
        /// </summary>
        public UInt16 TimeBeforeListen
        {
            get { return (UInt16)((ProtocolBuffer1[4] << 8) | ProtocolBuffer1[3]); }
            set
            {
                byte[] tmp = BitConverter.GetBytes(value);
                ProtocolBuffer1[3] = tmp[0];
                ProtocolBuffer1[4] = tmp[1];
            }
        }

        public UInt16 TimeBeforeResponse
        {
            get { return (UInt16)((ProtocolBuffer1[6] << 8) | ProtocolBuffer1[5]); }
            set
            {
                byte[] tmp = BitConverter.GetBytes(value);
                ProtocolBuffer1[5] = tmp[0];
                ProtocolBuffer1[6] = tmp[1];
            }
        }

        /// <summary>
        /// Single byte at offset 7, between the timing words and the watchdog address words.
        /// </summary>
        public byte HiBankEEPROMMirror
        {
            get { return ProtocolBuffer1[7]; }
            set { ProtocolBuffer1[7] = value; }
        }

        /// <summary>
        /// WDT1, WDT2 and WDT3 occupy bytes 8-9, 10-11 and 12-13. With ProtocolBuffer1Len at 16,
        /// bytes 14-15 hold the CRC, so none of these setters touch it.
        /// </summary>
        public UInt16 WriteAddressWDT1
        {
            get { return (UInt16)((ProtocolBuffer1[9] << 8) | ProtocolBuffer1[8]); }
            set
            {
                byte[] tmp = BitConverter.GetBytes(value);
                ProtocolBuffer1[8] = tmp[0];
                ProtocolBuffer1[9] = tmp[1];
            }
        }

        public UInt16 WriteAddressWDT2
        {
            get { return (UInt16)((ProtocolBuffer1[11] << 8) | ProtocolBuffer1[10]); }
            set
            {
                byte[] tmp = BitConverter.GetBytes(value);
                ProtocolBuffer1[10] = tmp[0];
                ProtocolBuffer1[11] = tmp[1];
            }
        }

        public UInt16 WriteAddressWDT3
        {
            get { return (UInt16)((ProtocolBuffer1[13] << 8) | ProtocolBuffer1[12]); }
            set
            {
                byte[] tmp = BitConverter.GetBytes(value);
                ProtocolBuffer1[12] = tmp[0];
                ProtocolBuffer1[13] = tmp[1];
            }
        }

        /// <summary>
        /// ProtocolBuffer2 holds two data bytes: this flag in bit 0 of byte 0 and ReadAddressCode
        /// at byte 1. They sit ahead of the two CRC bytes that ProtocolBuffer2Len 4 implies.
        /// </summary>
        public bool AddressableMode
        {
            get { return (ProtocolBuffer2[0] & 0x01) == 0x01; }
            set
            {
                if (value)
                    ProtocolBuffer2[0] |= 0x01;
                else
                    ProtocolBuffer2[0] &= unchecked((byte)(~0x01));
            }
        }

        public byte ReadAddressCode
        {
            get { return ProtocolBuffer2[1]; }
            set { ProtocolBuffer2[1] = value; }
        }

        /// <summary>
        /// Bit 0 of ConfigSchedule[0]. The flags below use bits 2 to 7 (0x04 through 0x80); bit 1
        /// has no property in this class.
        /// </summary>
        public bool SaveBackupWorkBufferElement0
        {
            get { return (ConfigSchedule[0] & 0x01) == 0x01; }
            set
            {
                if (value)
                    ConfigSchedule[0] |= 0x01;
                else
                    ConfigSchedule[0] &= unchecked((byte)(~0x01));
            }
        }

        public bool SaveBackuponRTC
        {
            get { return (ConfigSchedule[0] & 0x04) == 0x04; }
            set
            {
                if (value)
                    ConfigSchedule[0] |= 0x04;
                else
                    ConfigSchedule[0] &= unchecked((byte)(~0x04));
            }
        }

        public bool RunFromMasterCPU
        {
            get { return (ConfigSchedule[0] & 0x08) == 0x08; }
            set
            {
                if (value)
                    ConfigSchedule[0] |= 0x08;
                else
                    ConfigSchedule[0] &= unchecked((byte)(~0x08));
            }
        }

        public bool ClearBackupWorkbuffer
        {
            get { return (ConfigSchedule[0] & 0x10) == 0x10; }
            set
            {
                if (value)
                    ConfigSchedule[0] |= 0x10;
                else
                    ConfigSchedule[0] &= unchecked((byte)(~0x10));
            }
        }

        public bool StoreBoolBackupWorkBufferElement0
        {
            get { return (ConfigSchedule[0] & 0x20) == 0x20; }
            set
            {
                if (value)
                    ConfigSchedule[0] |= 0x20;
                else
                    ConfigSchedule[0] &= unchecked((byte)(~0x20));
            }
        }

        public bool ClearAlarmsTrace
        {
            get { return (ConfigSchedule[0] & 0x40) == 0x40; }
            set
            {
                if (value)
                    ConfigSchedule[0] |= 0x40;
                else
                    ConfigSchedule[0] &= unchecked((byte)(~0x40));
            }
        }

        public bool RunNotLF
        {
            get { return (ConfigSchedule[0] & 0x80) == 0x80; }
            set
            {
                if (value)
                    ConfigSchedule[0] |= 0x80;
                else
                    ConfigSchedule[0] &= unchecked((byte)(~0x80));
            }
        }

        /// <summary>
        /// Two-bit field in which i is the bit shift and j the byte index. The setter ignores
        /// values above 3; otherwise it clears the two bits with ~(0x3 &lt;&lt; i) and ORs in the
        /// new value. Here i is 0, so the field is bits 0-1.
        /// </summary>
        public byte ProgramStartupDelay
        {
            get
            {
                Int32 i = 0;
                Int32 j = 1; // byte 1
                return unchecked((byte)((ConfigSchedule[j] >> i) & 0x03));
            }
            set
            {
                Int32 i = 0;
                Int32 j = 1; // byte 1
                if (value >= 0 && value <= 0x03)
                {
                    ConfigSchedule[j] &= unchecked((byte)~(0x3 << i));
                    ConfigSchedule[j] |= unchecked((byte)(value << i));
                }
            }
        }

        /// <summary>
        /// Bits 2-3 of ConfigSchedule[1]. Setting 2 when the byte is 0x05: the mask ~0x0C leaves
        /// 0x01, OR 0x08 gives 0x09, and the getter returns (0x09 &gt;&gt; 2) &amp; 3 = 2.
        /// </summary>
        public byte PLCCycle
        {
            get
            {
                Int32 i = 2;
                Int32 j = 1; // byte 1
                return unchecked((byte)((ConfigSchedule[j] >> i) & 0x03));
            }
            set
            {
                Int32 i = 2;
                Int32 j = 1; // byte 1
                if (value >= 0 && value <= 0x03)
                {
                    ConfigSchedule[j] &= unchecked((byte)~(0x3 << i));
                    ConfigSchedule[j] |= unchecked((byte)(value << i));
                }
            }
        }

        /// <summary>
        /// Bits 4-5 of ConfigSchedule[1]. DutyCycleOff below fills bits 6-7, so the four two-bit
        /// fields use the whole byte.
        /// </summary>
        public byte DutyCycleOn
        {
            get
            {
                Int32 i = 4;
                Int32 j = 1; // byte 1
                return unchecked((byte)((ConfigSchedule[j] >> i) & 0x03));
            }
            set
            {
                Int32 i = 4;
                Int32 j = 1; // byte 1
                if (value >= 0 && value <= 0x03)
                {
                    ConfigSchedule[j] &= unchecked((byte)~(0x3 << i));
                    ConfigSchedule[j] |= unchecked((byte)(value << i));
                }
            }
        }

        public byte DutyCycleOff
        {
            get
            {
                Int32 i = 6;
                Int32 j = 1; // byte 1
                return unchecked((byte)((ConfigSchedule[j] >> i) & 0x03));
            }
            set
            {
                Int32 i = 6;
                Int32 j = 1; // byte 1
                if (value >= 0 && value <= 0x03)
                {
                    ConfigSchedule[j] &= unchecked((byte)~(0x3 << i));
                    ConfigSchedule[j] |= unchecked((byte)(value << i));
                }
            }
        }

        /// <summary>
        /// Word at ConfigSchedule bytes 2-3, low byte first as the getter reads it.
        /// </summary>
        public UInt16 CycleProgrammable
        {
            get { return (UInt16)((ConfigSchedule[3] << 8) | ConfigSchedule[2]); }
            set
            {
                byte[] tmp = BitConverter.GetBytes(value);
                ConfigSchedule[2] = tmp[0];
                ConfigSchedule[3] = tmp[1];
            }
        }

        /// <summary>
        /// Four-bit field in the low nibble of ConfigSchedule[4]; values above 15 are ignored.
        /// MulDutyCycleOff uses the high nibble, so the defaults 1 and 7 together give 0x71.
        /// </summary>
        public byte MulDutyCycleOn
        {
            get
            {
                Int32 i = 0;
                Int32 j = 4; // byte 4
                return unchecked((byte)((ConfigSchedule[j] >> i) & 0x0F));
            }
            set
            {
                Int32 i = 0;
                Int32 j = 4; // byte 4
                if (value >= 0 && value <= 0x0F)
                {
                    ConfigSchedule[j] &= unchecked((byte)~(0xF << i));
                    ConfigSchedule[j] |= unchecked((byte)(value << i));
                }
            }
        }

        public byte MulDutyCycleOff
        {
            get
            {
                Int32 i = 4;
                Int32 j = 4; // byte 4
                return unchecked((byte)((ConfigSchedule[j] >> i) & 0x0F));
            }
            set
            {
                Int32 i = 4;
                Int32 j = 4; // byte 4
                if (value >= 0 && value <= 0x0F)
                {
                    ConfigSchedule[j] &= unchecked((byte)~(0xF << i));
                    ConfigSchedule[j] |= unchecked((byte)(value << i));
                }
            }
        }

        /// <summary>
        /// Builds a linear-formula text from Getabin and Getbbin, or returns an empty string while
        /// TargetDACTuneBegin is -1. With the offset 96 set by both constructors, the result is
        /// Y=1X+0, since 1.0f and 0.0f format as 1 and 0.
        /// </summary>
        internal string GetFormula(int index)
        {
            if (this.TargetDACTuneBegin == -1)
            {
                return "";
            }
            else
            {
                return string.Format("Y={0}X+{1}", this.Getabin(index), this.Getbbin(index));
            }
        }

        /// <summary>
        /// Returns 0 while TargetDACTuneBegin is -1 and 1.0 otherwise.
        /// </summary>
        internal float Getabin(int index)
        {
            if (this.TargetDACTuneBegin == -1)
            {
                return 0;
            }
            else
            {
                return 1.0f;
            }
        }

        internal float Getbbin(int index)
        {
            if (this.TargetDACTuneBegin == -1)
            {
                return 0;
            }
            else
            {
                return 0.0f;
            }
        }

        /// <summary>
        /// Low five bits of the DO block's first byte. The setter masks rather than rejects, so 33
        /// (0x21) stores 1; bits 5-7 are kept.
        /// </summary>
        public byte DO_TimeoutActive
        {
            get
            {
                return (byte)(this.TargetBuffer[this.ConfigDOBufferBegin] & 0x1F);
            }
            set
            {
                this.TargetBuffer[this.ConfigDOBufferBegin] &= unchecked((byte)(~0x1F));
                this.TargetBuffer[this.ConfigDOBufferBegin] |= unchecked((byte)(value & 0x1F));
            }
        }

        /// <summary>
        /// Bit 5 (0x20) of the same byte, just above the five-bit timeout.
        /// </summary>
        public bool DO_CheckUpdates
        {
            get { return (this.TargetBuffer[this.ConfigDOBufferBegin] & 0x20) == 0x20; }
            set
            {
                if (value) this.TargetBuffer[this.ConfigDOBufferBegin] |= 0x20;
                else this.TargetBuffer[this.ConfigDOBufferBegin] &= unchecked((byte)(~0x20));
            }
        }

        /// <summary>
        /// Word at DO offset +1/+2 (TargetBuffer 17-18 with the default Begin), in BitConverter
        /// host order. DO_RS485OK follows at +3/+4 and DO_NDataOK at +5.
        /// </summary>
        public UInt16 DO_I2COK
        {
            get
            {
                Int32 i = this.ConfigDOBufferBegin + 1;
                Byte[] t = { this.TargetBuffer[i], this.TargetBuffer[i + 1] };
                return BitConverter.ToUInt16(t, 0);
            }
            set
            {
                Int32 i = this.ConfigDOBufferBegin + 1;
                Byte[] t = BitConverter.GetBytes(value);
                this.TargetBuffer[i] = t[0];
                this.TargetBuffer[i + 1] = t[1];
            }
        }

        public UInt16 DO_RS485OK
        {
            get
            {
                Int32 i = this.ConfigDOBufferBegin + 3;
                Byte[] t = { this.TargetBuffer[i], this.TargetBuffer[i + 1] };
                return BitConverter.ToUInt16(t, 0);
            }
            set
            {
                Int32 i = this.ConfigDOBufferBegin + 3;
                Byte[] t = BitConverter.GetBytes(value);
                this.TargetBuffer[i] = t[0];
                this.TargetBuffer[i + 1] = t[1];
            }
        }

        /// <summary>
        /// Byte at DO offset +5, the last data byte before the CRC at +6/+7 of the 8-byte block.
        /// </summary>
        public byte DO_NDataOK
        {
            get
            {
                return this.TargetBuffer[this.ConfigDOBufferBegin + 5];
            }
            set
            {
                this.TargetBuffer[this.ConfigDOBufferBegin + 5] = value;
            }
        }

        /// <summary>
        /// Bit 0 of the DI block's first byte, which is TargetBuffer[32] by default.
        /// </summary>
        public bool DI_FilterEnabled
        {
            get { return (this.TargetBuffer[this.ConfigDIBufferBegin] & 0x01) == 0x01; }
            set
            {
                if (value) this.TargetBuffer[this.ConfigDIBufferBegin] |= 0x01;
                else this.TargetBuffer[this.ConfigDIBufferBegin] &= unchecked((byte)(~0x01));
            }
        }

        /// <summary>
        /// Word at DI offset +1/+2. The setter ignores values below 2, so writing 0 or 1 leaves the
        /// stored word as it was.
        /// </summary>
        public UInt16 DI_FilterTime
        {
            get
            {
                Int32 i = this.ConfigDIBufferBegin + 1;
                Byte[] t = { this.TargetBuffer[i], this.TargetBuffer[i + 1] };
                return BitConverter.ToUInt16(t, 0);
            }
            set
            {
                if (value >= 2)
                {
                    Int32 i = this.ConfigDIBufferBegin + 1;
                    Byte[] t = BitConverter.GetBytes(value);
                    this.TargetBuffer[i] = t[0];
                    this.TargetBuffer[i + 1] = t[1];
                }
            }
        }

        /// <summary>
        /// The AO properties reuse the DO layout from ConfigAOBufferBegin, including this five-bit
        /// masking.
        /// </summary>
        public byte AO_TimeoutActive
        {
            get
            {
                return (byte)(this.TargetBuffer[this.ConfigAOBufferBegin] & 0x1F);
            }
            set
            {
                this.TargetBuffer[this.ConfigAOBufferBegin] &= unchecked((byte)(~0x1F));
                this.TargetBuffer[this.ConfigAOBufferBegin] |= unchecked((byte)(value & 0x1F));
            }
        }

        public bool AO_CheckUpdates
        {
            get { return (this.TargetBuffer[this.ConfigAOBufferBegin] & 0x20) == 0x20; }
            set
            {
                if (value) this.TargetBuffer[this.ConfigAOBufferBegin] |= 0x20;
                else this.TargetBuffer[this.ConfigAOBufferBegin] &= unchecked((byte)(~0x20));
            }
        }

        /// <summary>
        /// Bit 6 (0x40) of the AO block's first byte; the DO block has no property for this bit.
        /// </summary>
        public bool AO_EnableCorrect
        {
            get { return (this.TargetBuffer[this.ConfigAOBufferBegin] & 0x40) == 0x40; }
            set
            {
                if (value) this.TargetBuffer[this.ConfigAOBufferBegin] |= 0x40;
                else this.TargetBuffer[this.ConfigAOBufferBegin] &= unchecked((byte)(~0x40));
            }
        }

        /// <summary>
        /// Same word layout as DO_I2COK, offset from the AO block; AO_RS485OK and AO_NDataOK follow
        /// at +3 and +5.
        /// </summary>
        public UInt16 AO_I2COK
        {
            get
            {
                Int32 i = this.ConfigAOBufferBegin + 1;
                Byte[] t = { this.TargetBuffer[i], this.TargetBuffer[i + 1] };
                return BitConverter.ToUInt16(t, 0);
            }
            set
            {
                Int32 i = this.ConfigAOBufferBegin + 1;
                Byte[] t = BitConverter.GetBytes(value);
                this.TargetBuffer[i] = t[0];
                this.TargetBuffer[i + 1] = t[1];
            }
        }

        public UInt16 AO_RS485OK
        {
            get
            {
                Int32 i = this.ConfigAOBufferBegin + 3;
                Byte[] t = { this.TargetBuffer[i], this.TargetBuffer[i + 1] };
                return BitConverter.ToUInt16(t, 0);
            }
            set
            {
                Int32 i = this.ConfigAOBufferBegin + 3;
                Byte[] t = BitConverter.GetBytes(value);
                this.TargetBuffer[i] = t[0];
                this.TargetBuffer[i + 1] = t[1];
            }
        }

        public byte AO_NDataOK
        {
            get
            {
                return this.TargetBuffer[this.ConfigAOBufferBegin + 5];
            }
            set
            {
                this.TargetBuffer[this.ConfigAOBufferBegin + 5] = value;
            }
        }

        /// <summary>
        /// Writes the read-update settings into a caller's block starting at index. Bits 0-4 of
        /// buffer[index] are kept and bits 5-7 receive UpdateModeR. Mode 3 also stores three bytes
        /// of the trigger variable's AbsoluteAddress and a one-bit mask built from its Bit. Remote
        /// boards get them at +10..+12 and +13; local boards at +6..+8 and +10. Example: mode 3,
        /// Bit 2, ResetTriggerR false and buffer[index] 0x05 gives 0x05 | 0x60 | 0x80 = 0xE5 and a
        /// mask byte of 0x04.
        /// </summary>
        protected void FillUpdateRMode(ref byte[] buffer, Int32 index)
        {
            if (this.Remote)
            {
                buffer[index] = (byte)(buffer[index] & 0x1F);
                // Modes 0-3 leave bit 7 clear for the trigger flag set below. The byte cast drops
                // any bits shifted past bit 7.
                buffer[index] |= (byte)(this.UpdateModeR << 5);
                if (this.UpdateModeR == 0x03)
                {
                    byte[] t = new byte[4];
                    // The ID is resolved through the owning PLC on each call. The variable must
                    // exist, because its AbsoluteAddress and Bit are read directly.
                    Variable v = this.PLC.GetVariableByID(this.TriggerVariableRID);
                    // Only the first three of the bytes GetBytes returns are copied, low byte
                    // first on a little-endian host.
                    t = System.BitConverter.GetBytes(v.AbsoluteAddress);
                    buffer[index + 10] = t[0];
                    buffer[index + 11] = t[1];
                    buffer[index + 12] = t[2];
                    // Turns the bit number into a single-bit mask; Bit 5 gives 0x20.
                    buffer[index + 13] = (byte)(1 << v.Bit);
                    // Bit 7 is set only when ResetTriggerR is false. When it is true, bit 7 stays
                    // as the mode shift left it.
                    if (!this.ResetTriggerR)
                        buffer[index] |= 0x80;
                }
            }
            else
            {
                buffer[index] = (byte)(buffer[index] & 0x1F);
                buffer[index] |= (byte)(this.UpdateModeR << 5);
                if (this.UpdateModeR == 0x03)
                {
                    byte[] t = new byte[4];
                    Variable v = this.PLC.GetVariableByID(this.TriggerVariableRID);
                    t = System.BitConverter.GetBytes(v.AbsoluteAddress);
                    buffer[index + 6] = t[0];
                    buffer[index + 7] = t[1];
                    buffer[index + 8] = t[2];
                    buffer[index + 10] = (byte)(1 << v.Bit);
                    if (!this.ResetTriggerR)
                        buffer[index] |= 0x80;
                }
            }

        }

        /// <summary>
        /// Same offsets and bit layout as the array overload, applied to a List&lt;byte&gt;. The
        /// list must already hold items up to the highest offset written, because the indexer
        /// replaces items and never adds them.
        /// </summary>
        protected void FillUpdateRMode(List<byte> buffer, Int32 index)
        {
            if (this.Remote)
            {
                buffer[index] = (byte)(buffer[index] & 0x1F);
                buffer[index] |= (byte)(this.UpdateModeR << 5);
                if (this.UpdateModeR == 0x03)
                {
                    byte[] t = new byte[4];
                    Variable v = this.PLC.GetVariableByID(this.TriggerVariableRID);
                    t = System.BitConverter.GetBytes(v.AbsoluteAddress);
                    buffer[index + 10] = t[0];
                    buffer[index + 11] = t[1];
                    buffer[index + 12] = t[2];
                    buffer[index + 13] = (byte)(1 << v.Bit);
                    if (!this.ResetTriggerR)
                        buffer[index] |= 0x80;
                }
            }
            else
            {
                buffer[index] = (byte)(buffer[index] & 0x1F);
                buffer[index] |= (byte)(this.UpdateModeR << 5);
                if (this.UpdateModeR == 0x03)
                {
                    byte[] t = new byte[4];
                    Variable v = this.PLC.GetVariableByID(this.TriggerVariableRID);
                    t = System.BitConverter.GetBytes(v.AbsoluteAddress);
                    buffer[index + 6] = t[0];
                    buffer[index + 7] = t[1];
                    buffer[index + 8] = t[2];
                    buffer[index + 10] = (byte)(1 << v.Bit);
                    if (!this.ResetTriggerR)
                        buffer[index] |= 0x80;
                }
            }
        }

        /// <summary>
        /// Write-side twin of FillUpdateRMode, with the same offsets and bit layout, driven by
        /// UpdateModeW, TriggerVariableWID and ResetTriggerW. The buffer must reach index+13 for
        /// remote boards or index+10 for local ones when the mode is 3.
        /// </summary>
        protected void FillUpdateWMode(ref byte[] buffer, Int32 index)
        {
            if (this.Remote)
            {
                buffer[index] = (byte)(buffer[index] & 0x1F);
                buffer[index] |= (byte)(this.UpdateModeW << 5);
                if (this.UpdateModeW == 0x03)
                {
                    byte[] t = new byte[4];
                    Variable v = this.PLC.GetVariableByID(this.TriggerVariableWID);
                    t = System.BitConverter.GetBytes(v.AbsoluteAddress);
                    buffer[index + 10] = t[0];
                    buffer[index + 11] = t[1];
                    buffer[index + 12] = t[2];
                    buffer[index + 13] = (byte)(1 << v.Bit);
                    if (!this.ResetTriggerW)
                        buffer[index] |= 0x80;
                }
            }
            else
            {
                buffer[index] = (byte)(buffer[index] & 0x1F);
                buffer[index] |= (byte)(this.UpdateModeW << 5);
                if (this.UpdateModeW == 0x03)
                {
                    byte[] t = new byte[4];
                    Variable v = this.PLC.GetVariableByID(this.TriggerVariableWID);
                    t = System.BitConverter.GetBytes(v.AbsoluteAddress);
                    buffer[index + 6] = t[0];
                    buffer[index + 7] = t[1];
                    buffer[index + 8] = t[2];
                    buffer[index + 10] = (byte)(1 << v.Bit);
                    if (!this.ResetTriggerW)
                        buffer[index] |= 0x80;
                }
            }
        }

        /// <summary>
        /// List&lt;byte&gt; form of FillUpdateWMode with identical offsets; the list must already
        /// be long enough.
        /// </summary>
        protected void FillUpdateWMode(List<byte> buffer, Int32 index)
        {
            if (this.Remote)
            {
                buffer[index] = (byte)(buffer[index] & 0x1F);
                buffer[index] |= (byte)(this.UpdateModeW << 5);
                if (this.UpdateModeW == 0x03)
                {
                    byte[] t = new byte[4];
                    Variable v = this.PLC.GetVariableByID(this.TriggerVariableWID);
                    t = System.BitConverter.GetBytes(v.AbsoluteAddress);
                    buffer[index + 10] = t[0];
                    buffer[index + 11] = t[1];
                    buffer[index + 12] = t[2];
                    buffer[index + 13] = (byte)(1 << v.Bit);
                    if (!this.ResetTriggerW)
                        buffer[index] |= 0x80;
                }
            }
            else
            {
                buffer[index] = (byte)(buffer[index] & 0x1F);
                buffer[index] |= (byte)(this.UpdateModeW << 5);
                if (this.UpdateModeW == 0x03)
                {
                    byte[] t = new byte[4];
                    Variable v = this.PLC.GetVariableByID(this.TriggerVariableWID);
                    t = System.BitConverter.GetBytes(v.AbsoluteAddress);
                    buffer[index + 6] = t[0];
                    buffer[index + 7] = t[1];
                    buffer[index + 8] = t[2];
                    buffer[index + 10] = (byte)(1 << v.Bit);
                    if (!this.ResetTriggerW)
                        buffer[index] |= 0x80;
                }
            }
        }

        /// <summary>
        /// VersionBuffer byte 0 read as BoardModels. SWVersion, Day, Month and Year follow at bytes
        /// 1-4, and the CRC sits at bytes 5-6 of the 7-byte version block.
        /// </summary>
        public BoardModels Model
        {
            get { return (BoardModels)this.VersionBuffer[0]; }
            set { this.VersionBuffer[0] = (byte)value; }
        }

        public byte SWVersion
        {
            get { return this.VersionBuffer[1]; }
            set { this.VersionBuffer[1] = value; }
        }

        public byte Day
        {
            get { return this.VersionBuffer[2]; }
            set { this.VersionBuffer[2] = value; }
        }

        public byte Month
        {
            get { return this.VersionBuffer[3]; }
            set { this.VersionBuffer[3] = value; }
        }

        public byte Year
        {
            get { return this.VersionBuffer[4]; }
            set { this.VersionBuffer[4] = value; }
        }

        /// <summary>
        /// Opens the board properties dialog modally for this board and its PLC. The method is
        /// virtual, so a derived board may override it.
        /// </summary>
        internal virtual void ShowDialog()
        {
            UIBoardProperties dlg = new UIBoardProperties(this.PLC, this);
            dlg.ShowDialog();
        }

        /// <summary>
        /// Reads len bytes at address into buffer and reports whether the transfer succeeded. With
        /// useproxy, it builds an I2C protocol for local boards or an RS485 one for remote boards,
        /// then runs set-proxy, read and reset-proxy in that order. Because &amp;&amp; stops at the
        /// first false, a failed read skips the reset. Without useproxy, the mapped-EEPROM call
        /// gets the address with 0x00FF0000 ORed in, so 0x4400 becomes 0x00FF4400. Any exception
        /// returns false.
        /// </summary>
        public bool ReadConfiguration(ref byte[] buffer, Int32 len, Int32 address, bool useproxy)
        {
            bool retval = false;
            try
            {
                App.Channel.Open(App.ConnectionType);
                if (useproxy)
                {
                    BoardProtocol bp;
                    if (!this.Remote)
                        bp = new I2CBoardProtocol(this.PLC.Code);
                    else
                        bp = new RS485BoardProtocol(this.PLC.Code);
                    retval = (bp.SetCPUAsProxy()
                        && bp.ReadMemory(this.LocalRemoteSlot, address, len, ref buffer, true)
                        && bp.ResetCPUAsProxy());
                }
                else
                {
					retval = App.Channel.ReadBoardMappedEEPROM(LocalRemoteSlot, (UInt32)(address | 0x00FF0000), len, ref buffer);
                }
                // The channel is closed on the normal path here; an exception jumps to the catch,
                // which closes it and returns false.
                App.Channel.Close();
                return retval;
            }
            catch
            {
                App.Channel.Close();
                return false;
            }
        }

        /// <summary>
        /// Reads CoreBufferLen bytes from 0x4400. The CRC16 of the first len-2 bytes must equal the
        /// last two bytes taken low then high; only then is the whole block, CRC included, copied
        /// into CoreBuffer. The return value covers the transfer alone, so true with crcok false
        /// means data arrived but was rejected and CoreBuffer is unchanged.
        /// </summary>
        public bool ReadCoreConfiguration(bool useproxy, out bool crcok)
        {
            crcok = false;
            // 7 bytes leidos
            byte[] buffer = new byte[CoreBufferLen];
            bool retval = ReadConfiguration(ref buffer, buffer.Length, 0x4400, useproxy);
            // With length 7, the CRC covers bytes 0-4 and is compared with buffer[5] | buffer[6]
            // << 8.
            if (retval && (LorleLor.Protocols.Modbus.CRC16(buffer, buffer.Length - 2) == (UInt16)(buffer[buffer.Length - 2] | (buffer[buffer.Length - 1] << 8))))
            {
                crcok = true;
                Array.Copy(buffer, this.CoreBuffer, buffer.Length);
            }
            return retval;
        }

        /// <summary>
        /// Same read, check and copy sequence as the core read, for 16 bytes at 0x4100;
        /// ProtocolBuffer2, schedule and com reads below follow it with their own length and
        /// address.
        /// </summary>
        public bool ReadProtocolBuffer1Configuration(bool useproxy, out bool crcok)
        {
            crcok = false;
            byte[] buffer = new byte[ProtocolBuffer1Len];
            bool retval = ReadConfiguration(ref buffer, buffer.Length, 0x4100, useproxy);
            if (retval && (LorleLor.Protocols.Modbus.CRC16(buffer, buffer.Length - 2) == (UInt16)(buffer[buffer.Length - 2] | (buffer[buffer.Length - 1] << 8))))
            {
                crcok = true;
                Array.Copy(buffer, this.ProtocolBuffer1, buffer.Length);
            }
            return retval;
        }

        public bool ReadProtocolBuffer2Configuration(bool useproxy, out bool crcok)
        {
            crcok = false;
            byte[] buffer = new byte[ProtocolBuffer2Len];
            bool retval = ReadConfiguration(ref buffer, buffer.Length, 0x4200, useproxy);
            if (retval && (LorleLor.Protocols.Modbus.CRC16(buffer, buffer.Length - 2) == (UInt16)(buffer[buffer.Length - 2] | (buffer[buffer.Length - 1] << 8))))
            {
                crcok = true;
                Array.Copy(buffer, this.ProtocolBuffer2, buffer.Length);
            }
            return retval;
        }

        public bool ReadConfigSchedulerConfiguration(bool useproxy, out bool crcok)
        {
            crcok = false;
            byte[] buffer = new byte[ConfigScheduleLen];
            bool retval = ReadConfiguration(ref buffer, buffer.Length, 0x4500, useproxy);
            if (retval && (LorleLor.Protocols.Modbus.CRC16(buffer, buffer.Length - 2) == (UInt16)(buffer[buffer.Length - 2] | (buffer[buffer.Length - 1] << 8))))
            {
                crcok = true;
                Array.Copy(buffer, this.ConfigSchedule, buffer.Length);
            }
            return retval;
        }

        public bool ReadComBufferConfiguration(bool useproxy, out bool crcok)
        {
            crcok = false;
            byte[] buffer = new byte[ComBufferLen];
            bool retval = ReadConfiguration(ref buffer, buffer.Length, 0x4300, useproxy);
            if (retval && (LorleLor.Protocols.Modbus.CRC16(buffer, buffer.Length - 2) == (UInt16)(buffer[buffer.Length - 2] | (buffer[buffer.Length - 1] << 8))))
            {
                crcok = true;
                Array.Copy(buffer, this.ComBuffer, buffer.Length);
            }
            return retval;
        }

        /// <summary>
        /// The version block length is the literal 7 rather than a field;
        /// WriteVersionBufferConfiguration uses the same 7.
        /// </summary>
        public bool ReadVersionBufferConfiguration(bool useproxy, out bool crcok)
        {
            crcok = false;
            byte[] buffer = new byte[7];
            bool retval = ReadConfiguration(ref buffer, buffer.Length, 0x4000, useproxy);
            if (retval && (LorleLor.Protocols.Modbus.CRC16(buffer, buffer.Length - 2) == (UInt16)(buffer[buffer.Length - 2] | (buffer[buffer.Length - 1] << 8))))
            {
                crcok = true;
                Array.Copy(buffer, this.VersionBuffer, buffer.Length);
            }
            return retval;
        }

        /// <summary>
        /// On a good CRC, copies the whole block into TargetBuffer at ConfigAIBufferBegin, leaving
        /// the other blocks in the shared image untouched. The DI, DO and AO reads below follow the
        /// same pattern with their own address, length and offset.
        /// </summary>
        public bool ReadAConfigAIBuffer(bool useproxy, out bool crcok)
        {
            crcok = false;
            byte[] buffer = new byte[ConfigAIBufferLen];
            bool retval = ReadConfiguration(ref buffer, buffer.Length, this.ConfigAIBufferAddress, useproxy);
            if (retval && (LorleLor.Protocols.Modbus.CRC16(buffer, buffer.Length - 2) == (UInt16)(buffer[buffer.Length - 2] | (buffer[buffer.Length - 1] << 8))))
            {
                crcok = true;
                Array.Copy(buffer, 0, this.TargetBuffer, this.ConfigAIBufferBegin, buffer.Length);
            }
            return retval;
        }

        public bool ReadAConfigDIBuffer(bool useproxy, out bool crcok)
        {
            crcok = false;
            byte[] buffer = new byte[ConfigDIBufferLen];
            bool retval = ReadConfiguration(ref buffer, buffer.Length, this.ConfigDIBufferAddress, useproxy);
            if (retval && (LorleLor.Protocols.Modbus.CRC16(buffer, buffer.Length - 2) == (UInt16)(buffer[buffer.Length - 2] | (buffer[buffer.Length - 1] << 8))))
            {
                crcok = true;
                Array.Copy(buffer, 0, this.TargetBuffer, this.ConfigDIBufferBegin, buffer.Length);
            }
            return retval;
        }

        public bool ReadAConfigDOBuffer(bool useproxy, out bool crcok)
        {
            crcok = false;
            byte[] buffer = new byte[ConfigDOBufferLen];
            bool retval = ReadConfiguration(ref buffer, buffer.Length, this.ConfigDOBufferAddress, useproxy);
            if (retval && (LorleLor.Protocols.Modbus.CRC16(buffer, buffer.Length - 2) == (UInt16)(buffer[buffer.Length - 2] | (buffer[buffer.Length - 1] << 8))))
            {
                crcok = true;
                Array.Copy(buffer, 0, this.TargetBuffer, this.ConfigDOBufferBegin, buffer.Length);
            }
            return retval;
        }

        public bool ReadAConfigAOBuffer(bool useproxy, out bool crcok)
        {
            crcok = false;
            byte[] buffer = new byte[ConfigAOBufferLen];
            bool retval = ReadConfiguration(ref buffer, buffer.Length, this.ConfigAOBufferAddress, useproxy);
            if (retval && (LorleLor.Protocols.Modbus.CRC16(buffer, buffer.Length - 2) == (UInt16)(buffer[buffer.Length - 2] | (buffer[buffer.Length - 1] << 8))))
            {
                crcok = true;
                Array.Copy(buffer, 0, this.TargetBuffer, this.ConfigAOBufferBegin, buffer.Length);
            }
            return retval;
        }

        /// <summary>
        /// Stamps the CRC16 of the first len-2 bytes into the caller's buffer at len-2 (low byte)
        /// and len-1 (high byte), then sends a len-byte copy. len must be at least 2 and within the
        /// buffer, because this step runs before the try. With useproxy, the write goes through I2C
        /// or RS485 depending on Remote. Otherwise, the mapped-EEPROM write uses address |
        /// 0x00FF0000 and counts as a success if it does not throw. The finally block closes the
        /// channel on every path.
        /// </summary>
        public bool WriteConfiguration(byte[] buffer, Int32 len, Int32 address, bool useproxy)
        {
            bool retval = false;
            UInt16 crc = LorleLor.Protocols.Modbus.CRC16(buffer, len - 2);
            buffer[len - 2] = (byte)(crc & 0xFF);
            buffer[len - 1] = (byte)((crc & 0xFF00) >> 8);
            // The copy trims the buffer to len, so the 16-byte CoreBuffer goes out as its first 7
            // bytes.
            byte[] newbuffer = new byte[len];
            Array.Copy(buffer, newbuffer, len);
            try
            {
                App.Channel.Open(App.ConnectionType);
                if (useproxy)
                {
                    BoardProtocol bp;
                    if (!this.Remote)
                        bp = new I2CBoardProtocol(this.PLC.Code);
                    else
                        bp = new RS485BoardProtocol(this.PLC.Code);
                    retval = bp.WriteMemory(this.LocalRemoteSlot, address, len, newbuffer, true);
                }
                else
                {
					App.Channel.WriteBoardMappedEEPROM(this.LocalRemoteSlot, (UInt32)(address | 0x00FF0000), newbuffer);
                    retval = true;
                }
                return retval;
            }
            catch
            {
                return false;
            }
            finally
            {
                App.Channel.Close();
            }
        }

        /// <summary>
        /// Stamps the CRC the same way but never opens or closes App.Channel, leaving that to the
        /// caller. A non-null protocol writes through it. A null protocol falls back to the
        /// mapped-EEPROM write with buffer as given, and a failure there is caught and reported as
        /// false.
        /// </summary>
        public bool WriteConfiguration(byte[] buffer, Int32 len, Int32 address, BoardProtocol protocol)
        {
            bool retval = false;
            UInt16 crc = LorleLor.Protocols.Modbus.CRC16(buffer, len - 2);
            buffer[len - 2] = (byte)(crc & 0xFF);
            buffer[len - 1] = (byte)((crc & 0xFF00) >> 8);
            try
            {
                if (protocol != null)
                {
                    retval = protocol.WriteMemory(this.LocalRemoteSlot, address, len, buffer, true);
                }
                else
                {
                    try
                    {
                        byte[] newbuffer = new byte[len];
                        Array.Copy(buffer, newbuffer, len);
						// Here the address gets the same 0x00FF0000 marker added by the useproxy
						// overload.
						App.Channel.WriteBoardMappedEEPROM(this.LocalRemoteSlot, (UInt32)(address | 0x00FF0000), buffer);
                        retval = true;
                    }
                    catch
                    {
                        retval = false;
                    }
                }
                return retval;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Copies the AI block out of TargetBuffer, so the CRC is stamped into the copy and not
        /// into the shared image; the other TargetBuffer block writes below do the same.
        /// </summary>
        public bool WriteConfigAIBuffer(BoardProtocol protocol)
        {
            byte[] buffer = new byte[ConfigAIBufferLen];
            Array.Copy(this.TargetBuffer, this.ConfigAIBufferBegin, buffer, 0, buffer.Length);
            return (this.WriteConfiguration(buffer, buffer.Length, this.ConfigAIBufferAddress, protocol));
        }

        public bool WriteConfigAIBuffer(bool useproxy)
        {
            byte[] buffer = new byte[ConfigAIBufferLen];
            Array.Copy(this.TargetBuffer, this.ConfigAIBufferBegin, buffer, 0, buffer.Length);
            return (this.WriteConfiguration(buffer, buffer.Length, this.ConfigAIBufferAddress, useproxy));
        }

        public bool WriteConfigDOBuffer(bool useproxy)
        {
            byte[] buffer = new byte[ConfigDOBufferLen];
            Array.Copy(this.TargetBuffer, this.ConfigDOBufferBegin, buffer, 0, buffer.Length);
            return (this.WriteConfiguration(buffer, buffer.Length, this.ConfigDOBufferAddress, useproxy));
        }

        /// <summary>
        /// Sends TargetDACTuneLen bytes from TargetDACTuneBegin; with the constructor values that
        /// is TargetBuffer 96-105, the last two replaced by the CRC in the copy. A Begin of -1
        /// would make Array.Copy throw before any transfer starts.
        /// </summary>
        public bool WriteDACTable(bool useproxy)
        {
            byte[] buffer = new byte[TargetDACTuneLen];
            Array.Copy(this.TargetBuffer, this.TargetDACTuneBegin, buffer, 0, buffer.Length);
            return (this.WriteConfiguration(buffer, buffer.Length, this.TargetDACTuneAddress, useproxy));
        }

        public bool WriteConfigAOBuffer(bool useproxy)
        {
            byte[] buffer = new byte[ConfigAOBufferLen];
            Array.Copy(this.TargetBuffer, this.ConfigAOBufferBegin, buffer, 0, buffer.Length);
            return (this.WriteConfiguration(buffer, buffer.Length, this.ConfigAOBufferAddress, useproxy));
        }

        public bool WriteConfigAOBuffer(BoardProtocol protocol)
        {
            byte[] buffer = new byte[ConfigAOBufferLen];
            Array.Copy(this.TargetBuffer, this.ConfigAOBufferBegin, buffer, 0, buffer.Length);
            return (this.WriteConfiguration(buffer, buffer.Length, this.ConfigAOBufferAddress, protocol));
        }

        public bool WriteConfigDIBuffer(bool useproxy)
        {
            byte[] buffer = new byte[ConfigDIBufferLen];
            Array.Copy(this.TargetBuffer, this.ConfigDIBufferBegin, buffer, 0, buffer.Length);
            return (this.WriteConfiguration(buffer, buffer.Length, this.ConfigDIBufferAddress, useproxy));
        }

        /// <summary>
        /// Passes CoreBuffer itself, so the CRC ends up in CoreBuffer bytes 5-6. The protocol, com,
        /// schedule and version writes below do the same for their own buffers.
        /// </summary>
        public bool WriteCoreConfiguration(bool useproxy)
        {
            return (this.WriteConfiguration(this.CoreBuffer, this.CoreBufferLen, 0x4400, useproxy));
        }

        public bool WriteProtocolBuffer1Configuration(bool useproxy)
        {
            return (this.WriteConfiguration(this.ProtocolBuffer1, this.ProtocolBuffer1Len, 0x4100, useproxy));
        }

        public bool WriteProtocolBuffer2Configuration(bool useproxy)
        {
            return (this.WriteConfiguration(this.ProtocolBuffer2, this.ProtocolBuffer2Len, 0x4200, useproxy));
        }

        public bool WriteComBufferConfiguration(bool useproxy)
        {
            return (this.WriteConfiguration(this.ComBuffer, this.ComBufferLen, 0x4300, useproxy));
        }

        public bool WriteConfigSchedulerConfiguration(bool useproxy)
        {
            return (this.WriteConfiguration(this.ConfigSchedule, this.ConfigScheduleLen, 0x4500, useproxy));
        }

        /// <summary>
        /// The version block is written as 7 bytes at 0x4000, matching the length and address used
        /// by the version read.
        /// </summary>
        public bool WriteVersionBufferConfiguration(bool useproxy)
        {
            return (this.WriteConfiguration(this.VersionBuffer, 7, 0x4000, useproxy));
        }
    }
}
