/*
 * Base class for I/O boards attached to a PLC, holding the byte buffers for device configuration,
 * serial settings, analog and digital I/O and correction data. Most settings are properties that
 * read or write single bits or bytes of ConfigDeviceBuffer and ComBuffer, so those buffers
 * themselves are the stored state. The PLC-bound constructor sizes and seeds the buffers according
 * to the PLC type and the slave flag; derived boards then set their filters and call
 * FillBuffersSpecialized. CalcCRCs appends a Modbus CRC16 to each buffer in use before data goes
 * out, and the reset and configuration methods talk to hardware through App.Channel.
 */
using System;
using System.Xml.Serialization;
using System.Collections;
using System.Text;

using LorleLor.Serialization;
using System.Reflection.Emit;
using PLCSketch.UI;
using DataLoggers;
using LorleLor.Protocols;

using System.Threading;
using System.ServiceModel;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class SmartBoard : BoardBase
    {
        /// <summary>
        /// The constructor copies these filter values from a DDCCompact PLC, and
        /// FillBuffersSpecialized places them in ConfigDeviceBuffer bytes 2 to 5.
        /// </summary>
        [BinSerializable(610)]
        public byte FsI2C_Filter;
        [BinSerializable(611)]
        public byte AllFsGeneralFilter;
        /// <summary>
        /// A 16-bit mask, so it takes two buffer bytes, low byte first. For example, 0x01C9 is
        /// stored as 0xC9 then 0x01.
        /// </summary>
        [BinSerializable(612)]
        public ushort AllFsDataBufOK_Filter;
        [BinSerializable(613)]
        public bool RTCIsMounted;

        /// <summary>
        /// Both constructors allocate 128 bytes for each of these buffers. CalcCRCs overwrites the
        /// last two bytes of the AI, AO, DI and DO buffers with a CRC, so usable data stops two
        /// bytes before the end.
        /// </summary>
        [BinSerializable(701)]
        public byte[] AIBuffer;
        [BinSerializable(702)]
        public byte[] AOBuffer;
        [BinSerializable(703)]
        public byte[] DIBuffer;
        [BinSerializable(704)]
        public byte[] DOBuffer;
        [BinSerializable(705)]
        public byte[] AIFarmBuffer;
        [BinSerializable(706)]
        public byte[] AOFarmBuffer;
        [BinSerializable(707)]
        public bool IsSlave;
        /// <summary>
        /// The 256-byte default survives only for boards built without a PLC or on a DDCCincoze
        /// master; the other constructor paths replace it with 29 bytes. Byte 0 holds the flag
        /// bits, byte 1 holds ConfigCode and the last two bytes hold the CRC.
        /// </summary>
        [BinSerializable(720)]
        public byte[] ConfigDeviceBuffer = new byte[256];
        /// <summary>
        /// The PLC-bound constructor replaces this with 12 bytes. The properties map bytes 0 to 9,
        /// leaving bytes 10 and 11 for the CRC written by CalcCRCs.
        /// </summary>
        [BinSerializable(721)]
        public byte[] ComBuffer = new byte[256];
        [BinSerializable(722)]
        public byte[] ReservedBuffer1 = new byte[256];
        [BinSerializable(723)]
        public byte[] ReservedBuffer2 = new byte[256];
        [BinSerializable(724)]
        public byte[] ReservedBuffer3 = new byte[256];

        [BinSerializable(725)]
        public bool ResevedBool1;

        [BinSerializable(726)]
        public bool ComExists;

        [BinSerializable(730)]
        public byte[] CallSlavesCom = new byte[17];
        [BinSerializable(731)]
        public bool ResevedBool2;
        [BinSerializable(732)]
        public bool ResevedBool3;

        [BinSerializable(740)]
        public bool TrasmitIfChange;
        /// <summary>
        /// FillPriorityMode copies this into every I2C message descriptor at bytes 4 and 5. The
        /// constructors set 1023, which is 0x03FF and sets the low ten bits.
        /// </summary>
        [BinSerializable(741)]
        public UInt16 ExecuteMask;

        /// <summary>
        /// Carries no BinSerializable tag. The derived constructors shown set it to 3, 4 or 5.
        /// </summary>
        public byte BoardID;
        public uint ADCAddress;

        /// <summary>
        /// Reset, ResetBoardAsSlave and WriteConfigurationAsSlave send the 0xA5 command byte to
        /// this register address. Reset also reads it back and expects 0x5A.
        /// </summary>
        public int REGISTER_RESET = 0xFF0013;

        /// <summary>
        /// Keeps the 256-byte ConfigDeviceBuffer and ComBuffer from the field initialisers and
        /// marks the board as a slave. Unlike the PLC-bound constructor, it sets none of the
        /// ComBuffer properties.
        /// </summary>
        public SmartBoard()
        {
            AIBuffer = new byte[128];
            AOBuffer = new byte[128];
            DIBuffer = new byte[128];
            DOBuffer = new byte[128];
            AIFarmBuffer = new byte[128];
            AOFarmBuffer = new byte[128];
            IsSlave = true;
            ExecuteMask = 1023;
            ComExists = true;
        }
        public SmartBoard(PLC plc, bool slaveboard) : base(plc)
        {
            AIBuffer = new byte[128];
            AOBuffer = new byte[128];
            DIBuffer = new byte[128];
            DOBuffer = new byte[128];
            AIFarmBuffer = new byte[128];
            AOFarmBuffer = new byte[128];
            IsSlave = slaveboard;
            // The filters are read from the PLC here, before the branches below write them into
            // ConfigDeviceBuffer. Derived constructors may overwrite them afterwards.
            if(plc is DDCCompact)
            {
                FsI2C_Filter = (plc as DDCCompact).FsI2C_Filter;
                AllFsGeneralFilter = (plc as DDCCompact).AllFsGeneralFilter;
                AllFsDataBufOK_Filter = (plc as DDCCompact).AllFsDataBufOK_Filter;
                
            }
               
            ExecuteMask = 1023;
            // This branch applies to a stand-alone DDCCompact whose board is not a slave. Here the
            // general filter goes to byte 2 and the data mask to bytes 3 and 4. A derived
            // constructor that then calls FillBuffersSpecialized rewrites bytes 2 to 5 in its own
            // layout.
            if(plc is DDCCompact && (plc as DDCCompact).IsStandAlone() && !slaveboard)
            {
                ComExists = true;
                ConfigDeviceBuffer = new byte[29];
                ConfigDeviceBuffer[0] = 0x01;
                ConfigDeviceBuffer[1] = 0x01;
                ConfigDeviceBuffer[2] = AllFsGeneralFilter;
                ConfigDeviceBuffer[3] = (byte)(AllFsDataBufOK_Filter & 0xFF);
                ConfigDeviceBuffer[4] = (byte)((AllFsDataBufOK_Filter >> 8) & 0xFF);
                DOBuffer = new byte[11];
                DOBuffer[0] = 0x00;
                DOBuffer[1] = 0x00;
                // Stores 1000 low byte first as 0xE8, 0x03 and 500 as 0xF4, 0x01.
                DOBuffer[2] = 1000 & 0xFF;
                DOBuffer[3] = (1000 >> 8) & 0xFF; ;
                DOBuffer[4] = 500 & 0xFF;
                DOBuffer[5] = (500 >> 8) & 0xFF; ;
                DOBuffer[6] = 0x03;
                DOBuffer[7] = 0x00;
                DOBuffer[8] = 0x02;
                DIBuffer = new byte[10];
                AOFarmBuffer[0] = 0x04; 
            }else if((plc is DDCCincoze && IsSlave==false)==false)
            {
                // Reached when the first branch does not apply and the PLC is not a DDCCincoze
                // used as master. A DDCCincoze master skips both branches, so it keeps the
                // 256-byte ConfigDeviceBuffer and the 128-byte DI and DO buffers.
                if (IsSlave)
                {
                   
                    ComExists = true;
                    ConfigDeviceBuffer = new byte[29];
                    AOFarmBuffer[0] = 0x05;
                    DOBuffer = new byte[4];
                    DIBuffer = new byte[10];
                    ConfigDeviceBuffer[0] = 0x04;
                    ConfigDeviceBuffer[1] = plc.Code;
                    ConfigDeviceBuffer[2] = FsI2C_Filter;
                    ConfigDeviceBuffer[3] = AllFsGeneralFilter;
                    ConfigDeviceBuffer[4] = (byte)(AllFsDataBufOK_Filter & 0xFF);
                    ConfigDeviceBuffer[5] = (byte)((AllFsDataBufOK_Filter >> 8) & 0xFF);
                    ConfigDeviceBuffer[6] = 0x00;
                    // This must follow the assignment of 0x04 to byte 0, or that assignment would
                    // erase it. Clearing RunPermanent sets bit 0x02, so byte 0 ends as 0x06, with
                    // EBroadcast and E_CallsIO both on.
                    RunPermanent = false;
                    DOBuffer = new byte[11];
                    DOBuffer[0] = 0x01;
                    DOBuffer[1] = 0x00;
                    // Stores 50 as 0x32, 0x00 and 10 as 0x0A, 0x00.
                    DOBuffer[2] = 50 & 0xFF;
                    DOBuffer[3] = (50 >> 8) & 0xFF; ;
                    DOBuffer[4] = 10 & 0xFF;
                    DOBuffer[5] = (10 >> 8) & 0xFF; ;
                    DOBuffer[6] = 0x05;
                    DOBuffer[7] = 0x00;
                    DOBuffer[8] = 0x01;
                    DIBuffer = new byte[10];
                }
                else
                {
                    ComExists = true;
                    ConfigDeviceBuffer = new byte[29];
                    // A board that is neither stand-alone nor a slave carries the PLC code at byte
                    // 20 instead of byte 1.
                    ConfigDeviceBuffer[20] = plc.Code;
                    DOBuffer = new byte[3];
                    DOBuffer[0] = 0x00;
                    DIBuffer = new byte[10];

                }

            }
            // Every PLC-bound board gets the 12-byte ComBuffer, whichever branch ran above. The
            // property setters that follow write into this new array; values set before this line
            // would be lost with the discarded 256-byte buffer.
            ComBuffer = new byte[12];
            ReadSetTimeout = 3;
            TimeoutOpenRx = 0;
            TimeoutOpenTx = 0;
            SerialBaudRate = 0;
            StartAddressMode = true;
            E_DirDriver = true;
            MeasureRadioLevel = false;
            TimeoutOpenRxBreakData = 2;
            // Stored low byte first in ComBuffer bytes 6 and 7, as 0x2E, 0x00.
            WriteFsBank = 0x2E;
            DelayInternalUseCom = 3;

        }
        /// <summary>
        /// ConfigDeviceBuffer[0] bit map used by these properties: 0x01 ActivateScheduler, 0x02
        /// E_CallsIO (inverse of RunPermanent), 0x04 EBroadcast, 0x08 IsSpecial, 0x10 LedON, 0x60
        /// IsGeneric, 0x80 EWDT. The LedON getter reports false on a non-slave board even when the
        /// bit is set, but the setter writes the bit regardless.
        /// </summary>
        public bool LedON
        {
            get
            {
                return IsSlave && (ConfigDeviceBuffer[0] & 0x10) == 0x10;
            }
            set
            {

                if (value)
                {
                    ConfigDeviceBuffer[0] = (byte)(ConfigDeviceBuffer[0] | 0x10);
                }
                else
                {
                    ConfigDeviceBuffer[0] = (byte)(ConfigDeviceBuffer[0] & ~0x10);
                }


            }
        }
        /// <summary>
        /// Bit 0x08 of ConfigDeviceBuffer[0]. As with LedON, only a slave board reports it as true.
        /// </summary>
        public bool IsSpecial
        {
            get
            {
                return IsSlave && (ConfigDeviceBuffer[0] & 0x08) == 0x08;
            }
            set
            {

                if (value)
                {
                    ConfigDeviceBuffer[0] = (byte)(ConfigDeviceBuffer[0] | 0x08);
                }
                else
                {
                    ConfigDeviceBuffer[0] = (byte)(ConfigDeviceBuffer[0] & ~0x08);
                }


            }
        }
        /// <summary>
        /// Treats bits 5 and 6 as a two-bit field. The getter is true on a slave if either bit is
        /// set; for example, 0x20 gives a field value of 1, which reads as true. The setter sets or
        /// clears both bits together, and on a non-slave it always clears them.
        /// </summary>
        public bool IsGeneric
        {
            get
            {
                if (IsSlave)
                {
                    UInt32 retf = (UInt32)(ConfigDeviceBuffer[0] & 0x60) >> 5;
                    return IsSlave && retf>0;
                }
                else
                    return false;
                                 
            }
            set
            {
                if (IsSlave)
                {
                    if (value)
                    {
                        ConfigDeviceBuffer[0] = (byte)(ConfigDeviceBuffer[0] | 0x60);
                    }
                    else
                    {
                        ConfigDeviceBuffer[0] = (byte)(ConfigDeviceBuffer[0] & ~0x60);
                    }
                }
                else
                {
                    ConfigDeviceBuffer[0] = (byte)(ConfigDeviceBuffer[0] & ~0x60);
                }
                
            }
        }
        /// <summary>
        /// Unlike the flags above, this one and the following ones do not depend on IsSlave.
        /// </summary>
        public bool ActivateScheduler
        {
            get
            {
                return (ConfigDeviceBuffer[0] & 0x01) == 0x01;
            }
            set
            {

                if (value)
                {
                    ConfigDeviceBuffer[0] = (byte)(ConfigDeviceBuffer[0] | 0x01);
                }
                else
                {
                    ConfigDeviceBuffer[0] = (byte)(ConfigDeviceBuffer[0] & ~0x01);
                }


            }

        }
        /// <summary>
        /// Shares bit 0x02 with E_CallsIO but with the opposite sense, so setting either property
        /// also changes the other.
        /// </summary>
        public bool RunPermanent
        {
            get
            {
                return !((ConfigDeviceBuffer[0] & 0x02) == 0x02);
            }
            set
            {

                if (value==false)
                {
                    ConfigDeviceBuffer[0] = (byte)(ConfigDeviceBuffer[0] | 0x02);
                }
                else
                {
                    ConfigDeviceBuffer[0] = (byte)(ConfigDeviceBuffer[0] & ~0x02);
                }


            }

        }
        public bool E_CallsIO
        {
            get
            {
                return (ConfigDeviceBuffer[0] & 0x02) == 0x02;
            }
            set
            {

                if (value)
                {
                    ConfigDeviceBuffer[0] = (byte)(ConfigDeviceBuffer[0] | 0x02);
                }
                else
                {
                    ConfigDeviceBuffer[0] = (byte)(ConfigDeviceBuffer[0] & ~0x02);
                }


            }

        }
        public bool EBroadcast
        {
            get
            {
                return (ConfigDeviceBuffer[0] & 0x04) == 0x04;
            }
            set
            {

                if (value)
                {
                    ConfigDeviceBuffer[0] = (byte)(ConfigDeviceBuffer[0] | 0x04);
                }
                else
                {
                    ConfigDeviceBuffer[0] = (byte)(ConfigDeviceBuffer[0] & ~0x04);
                }


            }

        }
        /// <summary>
        /// Bit 0x80 is the top bit of ConfigDeviceBuffer[0].
        /// </summary>
        public bool EWDT
        {
            get
            {
                return (ConfigDeviceBuffer[0] & 0x80) == 0x80;
            }
            set
            {

                if (value)
                {
                    ConfigDeviceBuffer[0] = (byte)(ConfigDeviceBuffer[0] | 0x80);
                }
                else
                {
                    ConfigDeviceBuffer[0] = (byte)(ConfigDeviceBuffer[0] & ~0x80);
                }


            }

        }
        /// <summary>
        /// Needs a ConfigDeviceBuffer of at least six bytes. It writes the FsI2C filter to byte 2,
        /// the general filter to byte 3 and the 16-bit mask to bytes 4 and 5, low byte first.
        /// </summary>
        public virtual void FillBuffersSpecialized()
        {
            ConfigDeviceBuffer[2] = FsI2C_Filter;
            ConfigDeviceBuffer[3] = AllFsGeneralFilter;
            ConfigDeviceBuffer[4] = (byte)((AllFsDataBufOK_Filter)&0xFF);
            ConfigDeviceBuffer[5] = (byte)(AllFsDataBufOK_Filter >>8);
        }
        /// <summary>
        /// Only slave boards are changed. Byte 1 (ConfigCode) is overwritten with the slot number,
        /// cast to a byte, before the CRCs are computed so that the checksum covers it.
        /// </summary>
        public virtual void Compile()
        {
            if (IsSlave)
            {
                ConfigDeviceBuffer[1] = (Byte)Slot;
                CalcCRCs();
            }

        }
        public DDCCompact GetPLCLinked()
        {
            return GetPLCLinked(LinkedDDC);
        }
        internal virtual void StoreData(byte code, ArrayList messages)
        {

        }
        /// <summary>
        /// Returns the first PLC in the current project that is a DDCCompact slave, has exactly one
        /// board and carries the given name. An empty name, or no match, returns null.
        /// </summary>
        public DDCCompact GetPLCLinked(string linkedddc)
        {
            if (linkedddc != "")
            {
                var strdev = linkedddc;
                foreach (PLC plc in App.CurrentProject.PLCs)
                {
                    if (plc is DDCCompact && (plc as DDCCompact).IsSlave() && (plc as DDCCompact).Boards.Count == 1 && plc.Name == strdev)
                    {
                        return plc as DDCCompact;
                    }
                }
            }
            return null;
        }
        /// <summary>
        /// ConfigDeviceBuffer and ComBuffer always get a CRC. The AI, AO, DO and DI buffers get one
        /// only when the board has channels of that kind. Each CRC covers all bytes except the last
        /// two and is stored low byte first in those two bytes. The farm buffers are not handled
        /// here; their own setters refresh their CRC.
        /// </summary>
        internal void CalcCRCs()
        {
            var bj = this;
            ushort crc =  Modbus.CRC16(bj.ConfigDeviceBuffer,bj.ConfigDeviceBuffer.Length - 2);
            bj.ConfigDeviceBuffer[bj.ConfigDeviceBuffer.Length - 2] = (byte)(crc & 0xff);
            bj.ConfigDeviceBuffer[bj.ConfigDeviceBuffer.Length - 1] = (byte)((crc & 0xff00) >> 8);

            crc = Modbus.CRC16(bj.ComBuffer, bj.ComBuffer.Length - 2);
            bj.ComBuffer[bj.ComBuffer.Length - 2] = (byte)(crc & 0xff);
            bj.ComBuffer[bj.ComBuffer.Length - 1] = (byte)((crc & 0xff00) >> 8);
            if (bj.ADCs.Count > 0)
            {

                crc = Modbus.CRC16(bj.AIBuffer, bj.AIBuffer.Length - 2);
                bj.AIBuffer[bj.AIBuffer.Length - 2] = (byte)(crc & 0xff);
                bj.AIBuffer[bj.AIBuffer.Length - 1] = (byte)((crc & 0xff00) >> 8);
            }
            if (bj.DACs.Count > 0)
            {
                crc = Modbus.CRC16(bj.AOBuffer, bj.AOBuffer.Length - 2);
                bj.AOBuffer[bj.AOBuffer.Length - 2] = (byte)(crc & 0xff);
                bj.AOBuffer[bj.AOBuffer.Length - 1] = (byte)((crc & 0xff00) >> 8);

            }
            if (bj.DOs.Count > 0)
            {
                crc = Modbus.CRC16(bj.DOBuffer, bj.DOBuffer.Length - 2);
                bj.DOBuffer[bj.DOBuffer.Length - 2] = (byte)(crc & 0xff);
                bj.DOBuffer[bj.DOBuffer.Length - 1] = (byte)((crc & 0xff00) >> 8);

            }
            if (bj.DIs.Count > 0)
            {
                crc = Modbus.CRC16(bj.DIBuffer, bj.DIBuffer.Length - 2);
                bj.DIBuffer[bj.DIBuffer.Length - 2] = (byte)(crc & 0xff);
                bj.DIBuffer[bj.DIBuffer.Length - 1] = (byte)((crc & 0xff00)>>8);

            }

        }
        internal override void ShowDialog()
        {
            UIDDCCompactProperties f = new UIDDCCompactProperties(this);

            f.ShowDialog();
        }
        /// <summary>
        /// Adds a DIExtended rather than a plain DI, so every digital input created through a board
        /// is of that type.
        /// </summary>
        public override DI AddDI()
        {
            DIExtended di = new DIExtended();
            DIs.Add(di);
            return di;
        }
        /// <summary>
        /// ComBuffer layout: byte 0 is the read timeout; bytes 1-2 TimeoutOpenRx; bytes 3-4
        /// TimeoutOpenTx. Byte 5 holds bit fields: bit 0 StartAddressMode, bit 1 E_DirDriver, bits
        /// 2-3 baud rate, bit 4 MeasureRadioLevel, bits 5-7 break timeout. Bytes 6-7 are
        /// WriteFsBank, byte 8 DelayInternalUseCom, byte 9 Com2 and bytes 10-11 the CRC.
        /// </summary>
        public byte ReadSetTimeout
        {
            get { return ComBuffer[0]; }
            set { ComBuffer[0] = value; }
        }

        /// <summary>
        /// A two-bit field, so only values 0 to 3 fit. The value is shifted without masking, which
        /// means 5 would become 0x14 and also set bit 4, the MeasureRadioLevel flag.
        /// </summary>
        public byte SerialBaudRate
        {
            get { return (byte)((ComBuffer[5] & 0x0c) >> 2); }
            set
            {
                ComBuffer[5] &= 0xf3;
                ComBuffer[5] |= (byte)(value << 2);
            }
        }
        public byte Com2
        {
            get { return ComBuffer[9]; }
            set { ComBuffer[9] = value; }
        }
        /// <summary>
        /// A three-bit field holding 0 to 7. The constructor's value 2 becomes 0x40 in byte 5.
        /// Higher bits are lost when the shifted value is cast back to a byte.
        /// </summary>
        public byte TimeoutOpenRxBreakData
        {
            get { return (byte)((ComBuffer[5] & 0xe0) >> 5); }
            set
            {
                ComBuffer[5] &= 0x1f;
                ComBuffer[5] |= (byte)(value << 5);
            }
        }
        public byte DelayInternalUseCom
        {
            get {  return ComBuffer[8] ; }
            set { ComBuffer[8] = value;
            }
        }
        /// <summary>
        /// Each single-bit setter clears its bit first and sets it again only for true, so the
        /// other bits of byte 5 are kept.
        /// </summary>
        public bool E_DirDriver
        {
            get
            {
                return (ComBuffer[5] & 0x02) == 0x02;
            }
            set
            {
                ComBuffer[5] &= 0xfd;
                if (value)
                    ComBuffer[5] |= 0x02;

            }

        }
        public bool StartAddressMode
        {
            get
            {
                return ( ComBuffer[5] & 0x1) == 0x1;
            }
            set
            {
                ComBuffer[5] &= 0xfe;
                if (value)
                    ComBuffer[5] |= 0x1;

            }

        }
        public bool MeasureRadioLevel
        {
            get
            {
                return (ComBuffer[5] & 0x10) == 0x10;
            }
            set
            {
                ComBuffer[5] &= 0xef;
                if (value)
                    ComBuffer[5] |= 0x10;

            }

        }
        /// <summary>
        /// The getter assembles the value low byte first. The setter uses BitConverter, which
        /// follows host order, so the two agree on little-endian machines.
        /// </summary>
        public UInt16 TimeoutOpenRx
        {
            get {
                int i = 1;
                return (ushort)(ComBuffer[i] + (ComBuffer[i + 1] << 8)); 

            }
            set {
                int i = 1;

                byte[] ret = new byte[2];
                ret = BitConverter.GetBytes(value);
                ComBuffer[i] = ret[0]; ;
                ComBuffer[i + 1] = ret[1]; ;

            }
        }
        public UInt16 TimeoutOpenTx
        {
            get
            {
                int i = 3;
                return (ushort)(ComBuffer[i] + (ComBuffer[i + 1] << 8));

            }
            set
            {
                int i = 3;

                byte[] ret = new byte[2];
                ret = BitConverter.GetBytes(value);
                ComBuffer[i] = ret[0]; ;
                ComBuffer[i + 1] = ret[1]; ;

            }
        }
        public UInt16 WriteFsBank
        {
            get
            {
                int i = 6;
                return (ushort)(ComBuffer[i] + (ComBuffer[i + 1] << 8));

            }
            set
            {
                int i = 6;

                byte[] ret = new byte[2];
                ret = BitConverter.GetBytes(value);
                ComBuffer[i] = ret[0]; ;
                ComBuffer[i + 1] = ret[1]; ;

            }
        }
        /// <summary>
        /// This same byte is set to 0x01 for a stand-alone board and to the PLC code for a slave
        /// board. Compile overwrites it with the slot number on slave boards.
        /// </summary>
        public byte ConfigCode {
            get
            {
                return ConfigDeviceBuffer[1];

            }
            set {
                ConfigDeviceBuffer[1] = value;
            }
        }
        /// <summary>
        /// Maps the analog-input count to the initial AIFarmBuffer[0]: 2 gives 4, 4 gives 5, 6
        /// gives 6 and 8 gives 7. Any other count, including 0, gives 4.
        /// </summary>
        public virtual Byte GetFirstAIFarmByte()
        {
            if (ADCs.Count == 2)
                return 4;
            else if (ADCs.Count == 4)
                return 5;
            else if (ADCs.Count == 6)
                return 6;
            else if (ADCs.Count == 8)
                return 7;
            else
                return 4;
        }
        public virtual Byte GetFirstAOFarmByte()
        {
                return 4;
         
        }

        /// <summary>
        /// The getter returns false while AIFarmBuffer is null. The setter then creates the buffer
        /// with 1 + 4 bytes per analog input + 2 CRC bytes; two inputs give 11 bytes whose byte 0
        /// is 4. That byte already has bit 0x04 set, so enabling leaves it at 4 and disabling
        /// changes it to 0. The CRC is refreshed on every set.
        /// </summary>
        public virtual bool CorrectionEnabled
        {
            get { return AIFarmBuffer != null && (AIFarmBuffer[0] & 0x04)==0x04; }
            set
            {
                if(AIFarmBuffer==null)
                {
                    AIFarmBuffer = new byte[1 + (ADCs.Count*4) + 2];
                    AIFarmBuffer[0] = GetFirstAIFarmByte();
                }
                if (value)
                    AIFarmBuffer[0] = (byte)(AIFarmBuffer[0] | 0x04);
                else
                    AIFarmBuffer[0] = (byte)(AIFarmBuffer[0] & ~0x04);
                byte[] tr = BitConverter.GetBytes(Modbus.CRC16(AIFarmBuffer, AIFarmBuffer.Length - 2));
                AIFarmBuffer[AIFarmBuffer.Length - 2] = tr[0];
                AIFarmBuffer[AIFarmBuffer.Length - 1] = tr[1];

            }
        }
        /// <summary>
        /// Unlike CorrectionEnabled, this has no null check and never creates AOFarmBuffer. The
        /// slave and stand-alone constructor paths seed byte 0 with 0x05 or 0x04, so the bit starts
        /// set on those boards.
        /// </summary>
        public virtual bool CorrectionAOEnabled
        {
            get { return  (AOFarmBuffer[0] & 0x04) == 0x04;  }
            set
            {
                if (value)
                    AOFarmBuffer[0] = (byte)(AOFarmBuffer[0] | 0x04);
                else
                    AOFarmBuffer[0] = (byte)(AOFarmBuffer[0] & ~0x04);
                byte[] tr = BitConverter.GetBytes(Modbus.CRC16(AOFarmBuffer, AOFarmBuffer.Length - 2));
                AOFarmBuffer[AOFarmBuffer.Length - 2] = tr[0];
                AOFarmBuffer[AOFarmBuffer.Length - 1] = tr[1];

            }
        }
        /// <summary>
        /// Afterwards UIAndCorrectionEnabled reads true and UIEnabled reads false, and the AI
        /// buffer CRC is refreshed.
        /// </summary>
        public void SetAISlaveMode()
        {
            AIBuffer[0] = 0xFF;
            AIBuffer[1] = 0x00;
            byte[] tr = BitConverter.GetBytes(Modbus.CRC16(AIBuffer, AIBuffer.Length - 2));
            AIBuffer[AIBuffer.Length - 2] = tr[0];
            AIBuffer[AIBuffer.Length - 1] = tr[1];

        }
        public virtual bool AOWDTEnabled
        {
            get { return (AOFarmBuffer[0] & 0x01) == 0x01; }
            set
            {
                if (value)
                    AOFarmBuffer[0] = (byte)(AOFarmBuffer[0] | 0x01);
                else
                    AOFarmBuffer[0] = (byte)(AOFarmBuffer[0] & ~0x01);
                byte[] tr = BitConverter.GetBytes(Modbus.CRC16(AOFarmBuffer, AOFarmBuffer.Length - 2));
                AOFarmBuffer[AOFarmBuffer.Length - 2] = tr[0];
                AOFarmBuffer[AOFarmBuffer.Length - 1] = tr[1];

            }
        }
        /// <summary>
        /// The getter checks only byte 0, while the setter writes both byte 0 and byte 1. Because
        /// of this, SetAISlaveMode's 0xFF, 0x00 pattern still reads as true here.
        /// </summary>
        public virtual bool UIAndCorrectionEnabled
        {
            get { return (AIBuffer[0] & 0xFF) == 0xFF; }
            set
            {
                if(AIBuffer!=null)
                {
                    if (value)
                    {
                        AIBuffer[0] = 0xFF;
                        AIBuffer[1] = 0xFF;
                    }
                    else
                    {
                        AIBuffer[0] = 0;
                        AIBuffer[1] = 0;
                    }

                    byte[] tr = BitConverter.GetBytes(Modbus.CRC16(AIBuffer, AIBuffer.Length - 2));
                    AIBuffer[AIBuffer.Length - 2] = tr[0];
                    AIBuffer[AIBuffer.Length - 1] = tr[1];

                }
            }
        }
        public virtual bool UIEnabled
        {
            get { return (AIBuffer[1] & 0xFF) == 0xFF; }
            set
            {
                if (AIBuffer != null)
                {
                    if (value)
                    {
                        AIBuffer[1] = 0xFF;
                    }
                    else
                    {
                        AIBuffer[1] = 0;
                    }

                    byte[] tr = BitConverter.GetBytes(Modbus.CRC16(AIBuffer, AIBuffer.Length - 2));
                    AIBuffer[AIBuffer.Length - 2] = tr[0];
                    AIBuffer[AIBuffer.Length - 1] = tr[1];

                }
            }
        }
        internal bool WriteCorrectionTable(byte[] buffer)
        {
            return false;
        }
        internal bool ReadCorrectionTable(out byte[] buffer)
        {
            buffer = null;
            return false;
        }
        /// <summary>
        /// Any failure of the 0xA5 write is ignored, so the read-back alone decides the result.
        /// After an 800 ms blocking sleep, one byte is read into the same array, and only 0x5A
        /// counts as success. An exception during the read returns false.
        /// </summary>
        public bool Reset()
        {
            try
            {
                byte[] b = new byte[1];
                b[0] = 0xA5;
                try
                {
                    App.Channel.WriteRam((byte)(this.Slot), this.REGISTER_RESET, b);
                }
                catch
                {
                }
                System.Threading.Thread.Sleep(800);
                if (App.Channel.ReadMemory((byte)(this.Slot), this.REGISTER_RESET, 1, ref b))
                {
                    if (b[0] == 0x5A)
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
        /// Broadcast sends to slot 0 instead of this board's slot. The call goes through the
        /// board's PLC after PrepareDDCCompactForBypass. True means only that no exception was
        /// thrown; the reply is not checked.
        /// </summary>
        public bool ResetBoardAsSlave(bool broadcast)
        {
            try
            {
                SmartBoard board = this;
                byte slt = broadcast ? (byte)(0) : (byte)(board.Slot);
                App.Channel.PrepareDDCCompactForBypass(board.PLC.Code);
                App.Channel.WriteRegisterSSByCPU(board.PLC.Code, slt, (uint)(this.REGISTER_RESET), 0, new byte[] { 0xA5 });


                return true;

            }
            catch
            {
                return false;
            }

        }
        public bool WriteConfigurationAsSlave(bool broadcast)
        {
            // Computing the CRCs first ensures the ConfigDeviceBuffer that is logged and sent ends
            // with a checksum matching its current contents.
            CalcCRCs();



            try
            {

                SmartBoard board = this;

                byte slt = broadcast ? (byte)(0) : (byte)(board.Slot);
                App.Channel.PrepareDDCCompactForBypass(board.PLC.Code);
                App.AddOutputString("Slave - Device Buffer 0x"+board.PLC.Code.ToString("X2")+ " " + board.Name + ": " + BitConverter.ToString(board.ConfigDeviceBuffer));
                // The configuration is written to register 0x1F, followed by the same 0xA5 reset
                // write that ResetBoardAsSlave sends.
                App.Channel.WriteRegisterSSByCPU(board.PLC.Code,  slt, 0x1F, 0, board.ConfigDeviceBuffer);
                App.Channel.WriteRegisterSSByCPU(board.PLC.Code, slt, (uint)(this.REGISTER_RESET), 0, new byte[] { 0xA5 });


                return true;

            }
            catch
            {
                return false;
            }

        }
        /// <summary>
        /// The base version returns null and leaves messages and address unchanged. Callers must
        /// handle null for boards that do not override it.
        /// </summary>
        public virtual byte[] GetDDCXI2CBuffers(ref int messages, ref IOPointerWce address)
        {
            return null;
        }
        public virtual byte[] GetDDCXSerialBuffers(int comn, ref int messages, ref IOPointerWce address)
        {
            return null;
        }
        /// <summary>
        /// With the default ExecuteMask of 1023, bytes index+4 and index+5 become 0xFF and 0x03.
        /// Bit 0 of byte index+1 follows TrasmitIfChange, and the other bits of that byte are kept.
        /// </summary>
        internal void FillPriorityMode(ref byte[] ret, int index)
        {
            byte[] b = BitConverter.GetBytes(ExecuteMask);

            ret[index + 4] = b[0];
            ret[index + 5] = b[1];
            if (TrasmitIfChange)
            {
                ret[index+1] |= 0x01;
            }
            else
            {
                ret[index + 1] &=  0xFE;
            }

        }
        public enum MapTypeX
        {
            AI = 0,
            DI = 1,
            AO = 2,
            DO = 3
        }
        /// <summary>
        /// The constructor's defaults are fc 0x03, address 1, length 1, slave code 1,
        /// DefaultValuesOnError 3, no update time, no byte swap, AI mapping and 8 bits.
        /// </summary>
        public class MBMessageX
        {
            [BinSerializable(101)]
            public byte fc;
            [BinSerializable(102)]
            public Int32 address;
            [BinSerializable(103)]
            public Int32 len;
            [BinSerializable(104)]
            public MapTypeX type;
            [BinSerializable(105)]
            public bool bswap;
            [BinSerializable(106)]
            public Int32 UpdateTime;
            [BinSerializable(107)]
            public Int32 SlaveCode;
            [BinSerializable(108)]
            public bool OnChange;
            [BinSerializable(109)]
            public bool Disabled;
            [BinSerializable(110)]
            public bool ResBool2;
            [BinSerializable(120)]
            public bool ResBool3;
            [BinSerializable(121)]
            public Int32 DefaultValuesOnError;
            [BinSerializable(122)]
            public Int32 ResInt1;
            [BinSerializable(123)]
            public Int32 ResInt2;
            [BinSerializable(124)]
            public Int32 ResInt3;
            [BinSerializable(125)]
            public Int32 nbits;
            public MBMessageX() : base()
            {
                fc = 0x03;
                address = 0x01;
                len = 0x01;
                SlaveCode = 1;
                DefaultValuesOnError = 0x03;
                UpdateTime = 0;
                bswap = false;
                this.type = MapTypeX.AI;
                nbits = 8;
            }
        }


    }
}
