/*
 * Defines remote Modbus I/O module types that derive from ModbusDeviceModulo and differ in name,
 * remark, image and channel set. A parameterless constructor sets only the descriptive data. A
 * constructor bound to a PLC also sets ReadMessage true and WriteMessage false and creates
 * channels through the base AddDO, AddDI, AddADC and AddDAC helpers. IN8, IN16 and IN24 override
 * GetDDCXSerialBuffers to pack their input reads into consecutive 32-byte frames. Each frame takes
 * its start address and bit offset from a by-reference IOPointerWce and advances it, so calls for
 * successive modules must follow the order their inputs are laid out in.
 */
using System;
using System.Drawing;
using System.Net.NetworkInformation;
using System.Runtime.Serialization.Formatters.Binary;
using System.Text;
using System.Windows.Forms;
using System.Xml.Serialization;
using LorleLor;
using LorleLor.Serialization;
using CalvoRix.Lib;

namespace PLCSketch
{    
    /// <summary>
    /// Eight digital outputs and no input frames of its own; serial buffers come from the base
    /// class.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class ModbusDeviceDO8 : ModbusDeviceModulo
    {
        #region Costructor

        /// <summary>
        /// Sets only the descriptive fields; it passes nothing to the base and creates no channels.
        /// </summary>
        public ModbusDeviceDO8()
        {
            Remote      = true;
            SlotMask    = 0;
            Name        = "MR-DO8";
            Remark      = "IO Remoti - 8 Uscite Digitali";
            Image       = "IMG_PLC_SMALLMB";
        }

        /// <summary>
        /// The PLC and slaveboard flag go to the base constructor before this constructor sets the
        /// name and the message flags and adds eight outputs.
        /// </summary>
        public ModbusDeviceDO8(PLC plc, bool slaveboard) :  base(plc, slaveboard)
        {
            Remote      = true;
            SlotMask    = 0;
            Name        = "MR-DO8";
            Remark      = "IO Remoti - 8 Uscite Digitali";
            Image       = "IMG_PLC_SMALLMB";

            ReadMessage = true;
            WriteMessage= false;

            AddDO();
            AddDO();
            AddDO();
            AddDO();
            AddDO();
            AddDO();
            AddDO();
            AddDO();
        }
        #endregion
    }

    /// <summary>
    /// Four analog inputs followed by four analog outputs.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class ModbusDeviceAA44 : ModbusDeviceModulo
    {
        #region Costructor

        public ModbusDeviceAA44()
        {
            Remote      = true;
            SlotMask    = 0;
            Name        = "MR-AA44";
            Remark      = "IO Remoti - 4 Ingressi Analogici 4 Uscite Analogiche";
            Image       = "IMG_PLC_SMALLMB";
        }

        public ModbusDeviceAA44(PLC plc, bool slaveboard) :  base(plc, slaveboard)
        {
            Remote      = true;
            SlotMask    = 0;
            Name        = "MR-AA44";
            Remark      = "IO Remoti - 4 Ingressi Analogici 4 Uscite Analogiche";
            Image       = "IMG_PLC_SMALLMB";

            ReadMessage = true;
            WriteMessage= false;

            // Each input is created as INPUT_0_65535 and gets SensorID 128, set on the object
            // AddADC returns; all four are configured identically.
            AddADC(ADCSetting.ADCChannelType.INPUT_0_65535).SensorID = 128;
            AddADC(ADCSetting.ADCChannelType.INPUT_0_65535).SensorID = 128;
            AddADC(ADCSetting.ADCChannelType.INPUT_0_65535).SensorID = 128;
            AddADC(ADCSetting.ADCChannelType.INPUT_0_65535).SensorID = 128;
            // The outputs are added after all the inputs, using AddDAC defaults.
            AddDAC();
            AddDAC();
            AddDAC();
            AddDAC();
        }
        #endregion
    }

    /// <summary>
    /// The analog-input half of AA44 on its own, with the same channel type and SensorID.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class ModbusDeviceADC4 : ModbusDeviceModulo
    {
        #region Costructor

        public ModbusDeviceADC4()
        {
            Remote      = true;
            SlotMask    = 0;
            Name        = "MR-ADC4";
            Remark      = "IO Remoti - 4 Ingressi Analogici";
            Image       = "IMG_PLC_SMALLMB";
        }

        public ModbusDeviceADC4(PLC plc, bool slaveboard) :  base(plc, slaveboard)
        {
            Remote      = true;
            SlotMask    = 0;
            Name        = "MR-ADC4";
            Remark      = "IO Remoti - 4 Ingressi Analogici";
            Image       = "IMG_PLC_SMALLMB";

            ReadMessage = true;
            WriteMessage= false;

            AddADC(ADCSetting.ADCChannelType.INPUT_0_65535).SensorID = 128;
            AddADC(ADCSetting.ADCChannelType.INPUT_0_65535).SensorID = 128;
            AddADC(ADCSetting.ADCChannelType.INPUT_0_65535).SensorID = 128;
            AddADC(ADCSetting.ADCChannelType.INPUT_0_65535).SensorID = 128;
        }
        #endregion
    }

    /// <summary>
    /// Four analog outputs with AddDAC defaults and no inputs.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class ModbusDeviceDAC4 : ModbusDeviceModulo
    {
        #region Costructor

        public ModbusDeviceDAC4()
        {
            Remote      = true;
            SlotMask    = 0;
            Name        = "MR-DAC4";
            Remark      = "IO Remoti - 4 uscite Analogiche";
            Image       = "IMG_PLC_SMALLMB";
        }

        public ModbusDeviceDAC4(PLC plc, bool slaveboard) :  base(plc, slaveboard)
        {
            Remote      = true;
            SlotMask    = 0;
            Name        = "MR-DAC4";
            Remark      = "IO Remoti - 4 uscite Analogiche";
            Image       = "IMG_PLC_SMALLMB";

            ReadMessage = true;
            WriteMessage= false;

            AddDAC();
            AddDAC();
            AddDAC();
            AddDAC();
        }
        #endregion
    }

    /// <summary>
    /// Eight digital inputs read as a single 8-bit frame.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class ModbusDeviceIN8 : ModbusDeviceModulo
    {
        #region Costructor

        public ModbusDeviceIN8()
        {
            Remote      = true;
            SlotMask    = 0;
            Name        = "MB-IN8";
            Remark      = "Scheda Modbus 8 ingressi digitali";
            Image       = "IMG_PLC_SMALLMBIN8";
        }

        public ModbusDeviceIN8(PLC plc, bool slaveboard) :  base(plc, slaveboard)
        {
            Remote      = true;
            SlotMask    = 0;
            Name        = "MB-IN8";
            Remark      = "Scheda Modbus 8 ingressi digitali";
            Image       = "IMG_PLC_SMALLMBIN8";

            ReadMessage = true;
            WriteMessage= false;

            // The channel count matches the eight bits that GetDDCXSerialBuffers claims from the
            // address cursor.
            for(int i = 0 ; i < 8 ; i++)
            {
                AddDI();
            }
        }
        #endregion

        /// <summary>
        /// Builds one 32-byte frame for all eight inputs and moves address past them. comn is
        /// stored in byte 19 truncated to its low 8 bits, and messages is raised by one for the
        /// frame.
        /// </summary>
        public override byte[] GetDDCXSerialBuffers(int comn, ref int messages, ref IOPointerWce address)
        {
            int messagesToUse = 1;
            byte[] buffer       = new byte[32 * messagesToUse];
            int bufferIndex     = 0;
            byte[] message      = new byte[32];
            
            message[0]          = 0x00;
            // The low three bits of DefaultValuesIfError go to bits 5-7 of byte 1: 5 gives 0xA0,
            // and 9 is masked to 1, giving 0x20.
            message[1]          = (byte)((DefaultValuesIfError & 7) << 5);
            message[2]          = (byte)'e';

            // UpdateTime is cut to 16 bits and stored in host byte order at bytes 4-5; Slot is
            // truncated into byte 6, and bytes 3 and 7 stay zero.
            byte[] bval         = BitConverter.GetBytes((ushort)UpdateTime);
            message[4]          = bval[0];
            message[5]          = bval[1];
            message[6]          = (byte) Slot;


            // Bytes 8-11 hold this constant as a 4-byte int, in host byte order.
            bval                = BitConverter.GetBytes(0xff0101);
            message[8]          = bval[0];
            message[9]          = bval[1];
            message[10]         = bval[2];
            message[11]         = bval[3];

            // Bytes 12-15 hold the input address as it stands before this frame advances it.
            bval                = BitConverter.GetBytes(address.DIAddress);
            message[12]         = bval[0];
            message[13]         = bval[1];
            message[14]         = bval[2];
            message[15]         = bval[3];


            message[16]         =  0x01;     //Tipo chiamata 
            message[17]         =  0x00;
            message[18]         =  0x00;
            message[19]         = (byte)comn;

            // Sets bit 0 of byte 0, so byte 0 ends as 0x01.
            message[0]         |= 0x01;

            message[17]         = 8;      // Tipo di pratica (bit, byte, word, double) in discesa (discesa parametro)
            // Byte 18 is the bit offset within DIAddress where these inputs start, so a module
            // need not begin on a byte boundary.
            message[18]         = address.DIBitCount;

            // DICount totals the inputs given out so far to every module that shares this cursor.
            address.DICount += 8;

            // Stepping one bit at a time with a wrap at 8 moves the cursor exactly eight bits.
            // Example: DIAddress 10 with DIBitCount 3 becomes DIAddress 11 with DIBitCount 3.
            for(int i = 0 ; i < 8 ; i++)
            {
                address.DIBitCount++;
                if(address.DIBitCount >= 8)
                {
                    address.DIBitCount = 0;
                    address.DIAddress++;
                }
            }

            messages++;

            // bufferIndex ends equal to the buffer length, so every byte of the returned array has
            // been written.
            Array.Copy( message, 0, buffer, bufferIndex, 32); bufferIndex += 32;

            return buffer;
        }
    }

    [FileVersion("CFG_V01")]
    public class ModbusDeviceIN16 : ModbusDeviceModulo
    {
        #region Costructor

        public ModbusDeviceIN16()
        {
            Remote      = true;
            SlotMask    = 0;
            Name        = "MB-IN16";
            Remark      = "Scheda Modbus 16 ingressi digitali";
            Image       = "IMG_PLC_SMALLMBIN16";
        }

        /// <summary>
        /// Sixteen digital inputs, matching the two 8-bit frames that GetDDCXSerialBuffers
        /// produces.
        /// </summary>
        public ModbusDeviceIN16(PLC plc, bool slaveboard) :  base(plc, slaveboard)
        {
            Remote      = true;
            SlotMask    = 0;
            Name        = "MB-IN16";
            Remark      = "Scheda Modbus 16 ingressi digitali";
            Image       = "IMG_PLC_SMALLMBIN16";


            ReadMessage = true;
            WriteMessage= false;

            for(int i = 0 ; i < 16 ; i++)
            {
                AddDI();
            }
        }
        #endregion

        /// <summary>
        /// Covers sixteen inputs as two 8-bit frames. The second frame reads its address and bit
        /// offset only after the first has advanced the cursor, so it starts where the first ends.
        /// Example: starting at address 10, bit 5, the first frame covers address 10 from bit 5,
        /// the second address 11 from bit 5, and the cursor is left at address 12, bit 5.
        /// </summary>
        public override byte[] GetDDCXSerialBuffers(int comn, ref int messages, ref IOPointerWce address)
        {
            int messagesToUse = 2;
            byte[] buffer       = new byte[32 * messagesToUse];
            int bufferIndex     = 0;
            byte[] message      = new byte[32];
            
            message[0]          = 0x00;
            message[1]          = (byte)((DefaultValuesIfError & 7) << 5);
            message[2]          = (byte)'e';

            byte[] bval         = BitConverter.GetBytes((ushort)UpdateTime);
            message[4]          = bval[0];
            message[5]          = bval[1];
            message[6]          = (byte) Slot;


            bval                = BitConverter.GetBytes(0xff0101);
            message[8]          = bval[0];
            message[9]          = bval[1];
            message[10]         = bval[2];
            message[11]         = bval[3];

            bval                = BitConverter.GetBytes(address.DIAddress);
            message[12]         = bval[0];
            message[13]         = bval[1];
            message[14]         = bval[2];
            message[15]         = bval[3];


            message[16]         =  0x01;     //Tipo chiamata 
            message[19]         = (byte)comn;

            message[0]         |= 0x01;

            message[17]         = 8;      // Tipo di pratica (bit, byte, word, double) in discesa (discesa parametro)
            message[18]         = address.DIBitCount;

            address.DICount += 8;

            for(int i = 0 ; i < 8 ; i++)
            {
                address.DIBitCount += 1;
                if(address.DIBitCount >= 8)
                {
                    address.DIBitCount = 0;
                    address.DIAddress++;
                }
            }

            messages++;

            Array.Copy( message, 0, buffer, bufferIndex, 32); bufferIndex += 32;

            // ********************************
            
            message         = new byte[32];

            message[0]      = 0x00;
            message[1]      = (byte)((DefaultValuesIfError & 7) << 5);
            message[2]      = (byte)'e';

            bval            = BitConverter.GetBytes((ushort)UpdateTime);
            message[4]      = bval[0];
            message[5]      = bval[1];
            message[6]      = (byte) Slot;

            // Apart from this constant and the advanced address fields, the second frame matches
            // the first.
            bval            = BitConverter.GetBytes(0xff0103);
            message[8]      = bval[0];
            message[9]      = bval[1];
            message[10]     = bval[2];
            message[11]     = bval[3];

            bval            = BitConverter.GetBytes(address.DIAddress);
            message[12]     = bval[0];
            message[13]     = bval[1];
            message[14]     = bval[2];
            message[15]     = bval[3];

            message[16]     =  0x01;     //Tipo chiamata 

            message[17]     =  0x00;
            message[18]     =  0x00;
            message[19]     = (byte)comn;


            message[0]     |= 0x01;

            message[17]     = 8;      // Tipo di pratica (bit, byte, word, double) in discesa (discesa parametro)
            message[18]     = address.DIBitCount;

            // Each frame adds its own eight inputs, so DICount grows by 16 across the call.
            address.DICount += 8;

            for(int i = 0 ; i < 8 ; i++)
            {
                address.DIBitCount += 1;
                if(address.DIBitCount >= 8)
                {
                    address.DIBitCount = 0;
                    address.DIAddress += 1;
                }
            }
            // messages ends two higher than on entry, one per frame.
            messages++;
            
            Array.Copy( message, 0, buffer, bufferIndex, 32); bufferIndex += 32;

            return buffer;
        }
    }

    [FileVersion("CFG_V01")]
    public class ModbusDeviceIN24 : ModbusDeviceModulo
    {      
        
        #region Costructor

        public ModbusDeviceIN24()
        {
            Remote      = true;
            SlotMask    = 0;
            Name        = "MB-IN24";
            Remark      = "Scheda Modbus 24 ingressi digitali";
            Image       = "IMG_PLC_SMALLMBIN24";
        }

        /// <summary>
        /// Twenty-four digital inputs, split by GetDDCXSerialBuffers into an 8-bit frame and a
        /// 16-bit frame.
        /// </summary>
        public ModbusDeviceIN24(PLC plc, bool slaveboard) :  base(plc, slaveboard)
        {
            Remote      = true;
            SlotMask    = 0;
            Name        = "MB-IN24";
            Remark      = "Scheda Modbus 24 ingressi digitali";
            Image       = "IMG_PLC_SMALLMBIN24";


            ReadMessage = true;
            WriteMessage= false;

            for(int i = 0 ; i < 24 ; i++)
            {
                AddDI();
            }
        }
        #endregion

        /// <summary>
        /// Covers twenty-four inputs in two frames. The first is an 8-bit frame laid out as in IN8;
        /// the second reads 16 bits starting wherever the first left the cursor.
        /// </summary>
        public override byte[] GetDDCXSerialBuffers(int comn, ref int messages, ref IOPointerWce address)
        {
            int messagesToUse   = 2;
            byte[] buffer       = new byte[32 * messagesToUse];
            int bufferIndex     = 0;
            byte[] message      = new byte[32];
            
            message[0]          = 0x00;
            message[1]          = (byte)((DefaultValuesIfError & 7) << 5);
            message[2]          = (byte)'e';

            byte[] bval         = BitConverter.GetBytes((ushort)UpdateTime);
            message[4]          = bval[0];
            message[5]          = bval[1];
            message[6]          = (byte) Slot;


            bval                = BitConverter.GetBytes(0xff0101);
            message[8]          = bval[0];
            message[9]          = bval[1];
            message[10]         = bval[2];
            message[11]         = bval[3];

            bval                = BitConverter.GetBytes(address.DIAddress);
            message[12]         = bval[0];
            message[13]         = bval[1];
            message[14]         = bval[2];
            message[15]         = bval[3];


            message[16]         =  0x01;     //Tipo chiamata 
            message[19]         = (byte)comn;

            message[0]          |= 0x01;

            message[17]         = 8;      // Tipo di pratica (bit, byte, word, double) in discesa (discesa parametro)
            message[18]         = address.DIBitCount;

            address.DICount += 8;

            for(int i = 0 ; i < 8 ; i++)
            {
                address.DIBitCount += 1;
                if(address.DIBitCount >= 8)
                {
                    address.DIBitCount = 0;
                    address.DIAddress += 1;
                }
            }

            messages++;

            Array.Copy( message, 0, buffer, bufferIndex, 32); bufferIndex += 32;



            // ********************************
            
            message         = new byte[32];

            message[0]      = 0x00;
            message[1]      = (byte)((DefaultValuesIfError & 7) << 5);
            message[2]      = (byte)'e';

            bval            = BitConverter.GetBytes((ushort)UpdateTime);
            message[4]      = bval[0];
            message[5]      = bval[1];
            message[6]      = (byte) Slot;

            bval            = BitConverter.GetBytes(0xff0103);
            message[8]      = bval[0];
            message[9]      = bval[1];
            message[10]     = bval[2];
            message[11]     = bval[3];

            bval            = BitConverter.GetBytes(address.DIAddress);
            message[12]     = bval[0];
            message[13]     = bval[1];
            message[14]     = bval[2];
            message[15]     = bval[3];

            // Call type 0x02 goes with the 16-bit count written to byte 17 below, unlike the 0x01
            // used for 8-bit frames.
            message[16]     =  0x02;     //Tipo chiamata 

            message[17]     =  0x00;
            message[18]     =  0x00;
            message[19]     = (byte)comn;


            message[0]     |= 0x01;

            message[17]     = 16;      // Tipo di pratica (bit, byte, word, double) in discesa (discesa parametro)
            message[18]     = address.DIBitCount;

            // Example: starting at address 10, bit 0, the first frame covers address 10 and this
            // one starts at address 11, bit 0. The loop below leaves the cursor at address 13, bit
            // 0, with DICount raised by 24 over the whole call.
            address.DICount += 16;

            for(int i = 0 ; i < 16 ; i++)
            {
                address.DIBitCount += 1;
                if(address.DIBitCount >= 8)
                {
                    address.DIBitCount = 0;
                    address.DIAddress += 1;
                }
            }
            messages++;
            
            // The buffer was sized for exactly two frames, so this copy fills it.
            Array.Copy( message, 0, buffer, bufferIndex, 32); bufferIndex += 32;

            return buffer;
        }
    }

}
