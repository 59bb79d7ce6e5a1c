/*
 * Sets up four PLC diagram blocks that each turn their pin wiring into a fixed byte layout in
 * PrimitiveModule.ConfigurationBuffer. One block has an X pin 16 or 32 bits wide and two
 * half-width outputs L and H. One packs eight BIT inputs into a byte, one does the reverse, and
 * the last is a timer. Each static CreateForLibrary replaces the block's pin list.
 * AnalyzePinAndFillCfgBuffer then reads each pin's AbsoluteAddress and Bit and writes them as
 * 4-byte addresses and one-byte masks at set offsets, with byte 20 holding per-block flags. The
 * timer's HMI output reads flags its last fill wrote, so the buffer should be filled before
 * GenerateHMINode is called.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.ComponentModel;
using System.Collections.Generic;

using LorleLor.Serialization;

using RalroVio.Controls;

namespace PLCSketch
{
    //
    //  SPLT_DATA, CRT_DATA
    //
    [FileVersion("CFG_V01")]
    public class SplitDataBlockWce : Populator2BlockWce
    {
        /// <summary>
        /// 108 equals 92 plus the 16 slots of the length table that AnalyzePinAndFillCfgBuffer
        /// fills from offset 92.
        /// </summary>
        private const int CONFIG_BUFFER = 108;

        /// <summary>
        /// Each value names the width and signedness of X and of the two halves. Type maps it onto
        /// pin types, so these numeric values are what ExtendedType stores.
        /// </summary>
        public enum Types : int
        {
            SPLIT_16u_8u8u = 0,
            SPLIT_16s_8u8u,
            SPLIT_16s_8s8s,
            SPLIT_32u_16u16u,
            SPLIT_32s_16u16u,
            SPLIT_32s_16s16s
        }

        /// <summary>
        /// The serialized form of the split mode; the Type property wraps it so that setting the
        /// mode also retypes the pins.
        /// </summary>
        [BinSerializable(300)]
        public SplitDataBlockWce.Types ExtendedType;

        public Types Type
        {
            get { return ExtendedType; }
            // Stores the mode and then retypes the pins, so pins L, H and X must already be in
            // Pins, as CreateForLibrary adds them. A value outside the enum matches no case and
            // only changes ExtendedType, leaving the pin types as they were.
            set
            {
                ExtendedType = value;
                switch (ExtendedType)
                {
                    // The halves are signed only in SPLIT_16s_8s8s and SPLIT_32s_16s16s; for
                    // example SPLIT_16s_8u8u keeps L and H as UINT8 while marking X as INT16.
                    case Types.SPLIT_16u_8u8u:
                        GetPin("L").Type = Pin.Types.UINT8;
                        GetPin("H").Type = Pin.Types.UINT8;
                        GetPin("X").Type = Pin.Types.UINT16;
                        break;

                    case Types.SPLIT_16s_8u8u:
                        GetPin("L").Type = Pin.Types.UINT8;
                        GetPin("H").Type = Pin.Types.UINT8;
                        GetPin("X").Type = Pin.Types.INT16;
                        break;

                    case Types.SPLIT_16s_8s8s:
                        GetPin("L").Type = Pin.Types.INT8;
                        GetPin("H").Type = Pin.Types.INT8;
                        GetPin("X").Type = Pin.Types.INT16;
                        break;

                    case Types.SPLIT_32u_16u16u:
                        GetPin("L").Type = Pin.Types.UINT16;
                        GetPin("H").Type = Pin.Types.UINT16;
                        GetPin("X").Type = Pin.Types.UINT32;
                        break;

                    case Types.SPLIT_32s_16u16u:
                        GetPin("L").Type = Pin.Types.UINT16;
                        GetPin("H").Type = Pin.Types.UINT16;
                        GetPin("X").Type = Pin.Types.INT32;
                        break;

                    case Types.SPLIT_32s_16s16s:
                        GetPin("L").Type = Pin.Types.INT16;
                        GetPin("H").Type = Pin.Types.INT16;
                        GetPin("X").Type = Pin.Types.INT32;
                        break;
                }
            }
        }

        public SplitDataBlockWce()
        {
            Help1 = "intro_createtype.htm";
            Help2 = "configuration_createtype.htm";
            Help3 = "";
        }

        /// <summary>
        /// X is the one input and L and H are the outputs. ExtendedType's default of 0 is
        /// SPLIT_16u_8u8u, which matches these starting pin types.
        /// </summary>
        public static SplitDataBlockWce CreateForLibrary()
        {
            SplitDataBlockWce tempBlock = new SplitDataBlockWce();
            tempBlock.Pins = new ArrayList();
            tempBlock.Pins.Clear();
            tempBlock.Pins.Add(new Pin("X", Pin.Types.UINT16, false, 1, 0, Pin.PinType.Cross));
            tempBlock.Pins.Add(new Pin("L", Pin.Types.UINT8, true, 0, 2, Pin.PinType.Cross));
            tempBlock.Pins.Add(new Pin("H", Pin.Types.UINT8, true, 2, 2, Pin.PinType.Cross));

            tempBlock.BlockShape = Drawable.BlockShapes.Rectangle;
            tempBlock.Name = "CreateData?";
            tempBlock.ImageResource = "";

            return tempBlock;
        }

        public override void AnalyzePinAndFillCfgBuffer()
        {
            // The base fill runs first, so every byte written below overwrites whatever it put at
            // the same offsets.
            base.AnalyzePinAndFillCfgBuffer();

            int i = 0;
            int pos = 24;
            byte[] b;

            // Byte 20 is the flag byte; it is 0 here, where CreateByteBlockWce writes 1.
            PrimitiveModule.ConfigurationBuffer[20] = 0;

            //X
            b = BitConverter.GetBytes(GetPin("X").AbsoluteAddress);
            // The X address goes to offsets 24-27 in BitConverter's byte order, low byte first on
            // little-endian hosts.
            PrimitiveModule.ConfigurationBuffer[pos++] = b[0];
            PrimitiveModule.ConfigurationBuffer[pos++] = b[1];
            PrimitiveModule.ConfigurationBuffer[pos++] = b[2];
            PrimitiveModule.ConfigurationBuffer[pos++] = b[3];

            // pos is already 28 after four writes. Setting it explicitly fixes the output address
            // table at offset 28.
            pos = 28;

            //L, H
            int sINIactualpin = 0;

            // Only outputs are counted, in Pins order. With the library pins X, L, H, L's address
            // lands at 28-31 with its byte length at 92, and H's at 32-35 with its length at 93.
            foreach (Pin p in Pins)
            {
                if (p.Output)
                {
                    b = BitConverter.GetBytes(p.AbsoluteAddress);
                    // ByteLen is clamped so it fits one byte; a length of 300 would be stored as
                    // 255.
                    PrimitiveModule.ConfigurationBuffer[sINIactualpin + 92] = (byte)Math.Min(255, p.ByteLen);
                    PrimitiveModule.ConfigurationBuffer[pos++] = b[0];
                    PrimitiveModule.ConfigurationBuffer[pos++] = b[1];
                    PrimitiveModule.ConfigurationBuffer[pos++] = b[2];
                    PrimitiveModule.ConfigurationBuffer[pos++] = b[3];

                    i++;
                    sINIactualpin++;
                }
            }

            // With fewer than 16 outputs, a 0 marks the end of the length table; with the two
            // library outputs that 0 goes to offset 94. At 16 entries the table already reaches
            // offset 107 and no terminator is written.
            if (i < 16) // todavía no está al límite
            {
                PrimitiveModule.ConfigurationBuffer[sINIactualpin + 92] = 0; //Marcamos el final con un 0
            }
        }
    }

    /// <summary>
    /// Packs eight BIT inputs into one UINT8 output Y. The output address is stored first, then one
    /// address and one single-bit mask per input.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class CreateByteBlockWce : BitManagerBlockWce
    {
        public CreateByteBlockWce()
        {
            Help1 = "intro_managebyte.htm";
            Help2 = "configuration_managebyte.htm";
            Help3 = "";
        }

        /// <summary>
        /// Y is the only output. B0 to B7 are inputs whose Bit values 0 to 7 give each a distinct
        /// mask bit.
        /// </summary>
        public static CreateByteBlockWce CreateForLibrary()
        {
            CreateByteBlockWce tempBlock = new CreateByteBlockWce();
            tempBlock.Pins = new ArrayList();
            tempBlock.Pins.Clear();
            tempBlock.Pins.Add(new Pin("Y", Pin.Types.UINT8, true, 0, 2, Pin.PinType.Cross));
            tempBlock.Pins.Add(new Pin("B0", Pin.Types.BIT, false, 0, 0, Pin.PinType.Cross));
            tempBlock.Pins.Add(new Pin("B1", Pin.Types.BIT, false, 1, 0, Pin.PinType.Cross));
            tempBlock.Pins.Add(new Pin("B2", Pin.Types.BIT, false, 2, 0, Pin.PinType.Cross));
            tempBlock.Pins.Add(new Pin("B3", Pin.Types.BIT, false, 3, 0, Pin.PinType.Cross));
            tempBlock.Pins.Add(new Pin("B4", Pin.Types.BIT, false, 4, 0, Pin.PinType.Cross));
            tempBlock.Pins.Add(new Pin("B5", Pin.Types.BIT, false, 5, 0, Pin.PinType.Cross));
            tempBlock.Pins.Add(new Pin("B6", Pin.Types.BIT, false, 6, 0, Pin.PinType.Cross));
            tempBlock.Pins.Add(new Pin("B7", Pin.Types.BIT, false, 7, 0, Pin.PinType.Cross));
            tempBlock.BlockShape = Drawable.BlockShapes.TimesTimes;
            tempBlock.Name = "CreateByte?";
            tempBlock.ImageResource = "";
            return tempBlock;
        }

        /// <summary>
        /// Unlike the split-data block, this does not call the base fill first, so only the bytes
        /// written here are set by this method.
        /// </summary>
        public override void AnalyzePinAndFillCfgBuffer()
        {
            byte[] b;

            int pos = 24;
            // Flag byte 20 is 1 here and 0 in SplitByteBlockWce, whose layout is otherwise the
            // same.
            PrimitiveModule.ConfigurationBuffer[20] = 1;

            //Y
            b = BitConverter.GetBytes(GetPin("Y").AbsoluteAddress);
            PrimitiveModule.ConfigurationBuffer[pos++] = b[0];
            PrimitiveModule.ConfigurationBuffer[pos++] = b[1];
            PrimitiveModule.ConfigurationBuffer[pos++] = b[2];
            PrimitiveModule.ConfigurationBuffer[pos++] = b[3];

            pos = 28;

            //B0-7os
            int sumactual = 0;

            // Each input adds a 4-byte address from offset 28 and a mask from offset 60. Eight
            // inputs fill addresses 28-59, ending just where the masks begin, and masks 60-67.
            // Slots follow Pins order, not pin names.
            foreach (Pin p in Pins)
            {
                if (!p.Output)
                {
                    b = BitConverter.GetBytes(p.AbsoluteAddress);
                    PrimitiveModule.ConfigurationBuffer[pos++] = b[0];
                    PrimitiveModule.ConfigurationBuffer[pos++] = b[1];
                    PrimitiveModule.ConfigurationBuffer[pos++] = b[2];
                    PrimitiveModule.ConfigurationBuffer[pos++] = b[3];

                    // The mask is 1 shifted by the pin's bit, so Bit 3 gives 0x08. A Bit of 8 or
                    // more shifts past the byte, and the cast leaves 0.
                    PrimitiveModule.ConfigurationBuffer[60 + sumactual] = (byte)(1 << p.Bit);

                    sumactual++;
                }
            }
        }
    }

    /// <summary>
    /// The reverse of CreateByteBlockWce: one UINT8 input X and eight BIT outputs B0 to B7, each
    /// given an address and a one-bit mask.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class SplitByteBlockWce : BitManagerBlockWce
    {
        public SplitByteBlockWce()
        {
            Help1 = "intro_managebyte.htm";
            Help2 = "configuration_managebyte.htm";
            Help3 = "";
        }

        public static SplitByteBlockWce CreateForLibrary()
        {
            SplitByteBlockWce tempBlock = new SplitByteBlockWce();
            tempBlock.Pins = new ArrayList();
            tempBlock.Pins.Clear();
            tempBlock.Pins.Add(new Pin("X", Pin.Types.UINT8, false, 0, 0, Pin.PinType.Cross));
            tempBlock.Pins.Add(new Pin("B0", Pin.Types.BIT, true, 0, 2, Pin.PinType.Cross));
            tempBlock.Pins.Add(new Pin("B1", Pin.Types.BIT, true, 1, 2, Pin.PinType.Cross));
            tempBlock.Pins.Add(new Pin("B2", Pin.Types.BIT, true, 2, 2, Pin.PinType.Cross));
            tempBlock.Pins.Add(new Pin("B3", Pin.Types.BIT, true, 3, 2, Pin.PinType.Cross));
            tempBlock.Pins.Add(new Pin("B4", Pin.Types.BIT, true, 4, 2, Pin.PinType.Cross));
            tempBlock.Pins.Add(new Pin("B5", Pin.Types.BIT, true, 5, 2, Pin.PinType.Cross));
            tempBlock.Pins.Add(new Pin("B6", Pin.Types.BIT, true, 6, 2, Pin.PinType.Cross));
            tempBlock.Pins.Add(new Pin("B7", Pin.Types.BIT, true, 7, 2, Pin.PinType.Cross));
            tempBlock.BlockShape = Drawable.BlockShapes.TimesTimes;
            tempBlock.Name = "SplitByte?";
            tempBlock.ImageResource = "";
            return tempBlock;
        }

        public override void AnalyzePinAndFillCfgBuffer()
        {
            byte[] b;

            int pos = 24;
            // Same offsets as CreateByteBlockWce, but with flag byte 20 set to 0 instead of 1.
            PrimitiveModule.ConfigurationBuffer[20] = 0;

            //X
            b = BitConverter.GetBytes(GetPin("X").AbsoluteAddress);
            PrimitiveModule.ConfigurationBuffer[pos++] = b[0];
            PrimitiveModule.ConfigurationBuffer[pos++] = b[1];
            PrimitiveModule.ConfigurationBuffer[pos++] = b[2];
            PrimitiveModule.ConfigurationBuffer[pos++] = b[3];

            pos = 28;

            //B0-7os
            int sumactual = 0;

            // Outputs only. With the library pins, B0's address goes to 28-31 with mask 0x01 at
            // 60, up to B7 at 56-59 with mask 0x80 at 67.
            foreach (Pin p in Pins)
            {
                if (p.Output)
                {
                    b = BitConverter.GetBytes(p.AbsoluteAddress);
                    PrimitiveModule.ConfigurationBuffer[pos++] = b[0];
                    PrimitiveModule.ConfigurationBuffer[pos++] = b[1];
                    PrimitiveModule.ConfigurationBuffer[pos++] = b[2];
                    PrimitiveModule.ConfigurationBuffer[pos++] = b[3];

                    PrimitiveModule.ConfigurationBuffer[60 + sumactual] = (byte)(1 << p.Bit);

                    sumactual++;
                }
            }
        }
    }

    //
    //  Timer
    //
    [FileVersion("CFG_V01")]
    public class TimerBlockWce : CodeBlockWce
    {
        /// <summary>
        /// 52 bytes is exactly enough for the highest field, TInternalValue at offsets 48-51. The
        /// constructor allocates the buffer at this size.
        /// </summary>
        private const int CONFIG_BUFFER = 52;

        /// <summary>
        /// Sub codes that GenerateHMINode puts into each node's HMIID to tell the T, Te and Reset
        /// nodes apart; the group itself uses 0.
        /// </summary>
        public enum TIMER_SUBIDS : int
        {
            CODE_T = 1,
            CODE_TE = 2,
            CODE_RESET = 4
        }

        /// <summary>
        /// AnalyzePinAndFillCfgBuffer maps these onto the subtype bits of flag byte 20: Type01 adds
        /// nothing, Type02 sets 1 and Type03 sets 2.
        /// </summary>
        public enum TimerTypes
        {
            Type01 = 0,
            Type02,
            Type03
        }

        private TimerTypes m_timertype;

        /// <summary>
        /// Written to offsets 48-51 as the internal preset only when the T pin is hidden; otherwise
        /// the buffer gets T's address instead.
        /// </summary>
        [BinSerializable(300)]
        public uint Setpoint;

        // intercambio: geters-seters

        [BinSerializable(301)]
        public TimerTypes TimerType
        {
            get
            {
                return m_timertype;
            }
            // Any value other than Type01 or Type02 gets the third image, and every branch sets
            // ISC to 15. The setter never touches the configuration buffer, so it can run before
            // the constructor allocates one.
            set
            {
                m_timertype = value;

                if (value == TimerTypes.Type01)
                {
                    ImageResource = "IMG_TIMER_01";
                    PrimitiveModule.ISC = 15;
                }
                else if (value == TimerTypes.Type02)
                {
                    ImageResource = "IMG_TIMER_02";
                    PrimitiveModule.ISC = 15;
                }
                else
                {
                    ImageResource = "IMG_TIMER_03";
                    PrimitiveModule.ISC = 15;
                }
            }
        }

        public override bool VariableWorkBuffer()
        {
            return true;
        }

        public override int LenVariableWorkBuffer()
        {
            // Reserves 16 bytes beyond the base length for this block's working data.
            return base.LenVariableWorkBuffer() + 16;
        }

        public override bool VariableBackupWorkBuffer()
        {
            return true;
        }

        /// <summary>
        /// Bit value 32 of flag byte 20 records whether the preset comes from Setpoint rather than
        /// the T pin. AnalyzePinAndFillCfgBuffer sets it from T's Hide flag, and GenerateHMINode
        /// reads it.
        /// </summary>
        public bool SPinternal
        {
            get
            {
                if ((PrimitiveModule.ConfigurationBuffer[20] & 32) != 0)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }

            set
            {
                if (value == true)
                {
                    PrimitiveModule.ConfigurationBuffer[20] |= 32;
                }
                else
                {
                    // 0xff - 32 is 0xDF, which clears only this flag and keeps the other bits of
                    // byte 20.
                    PrimitiveModule.ConfigurationBuffer[20] &= (0xff - 32);
                }
            }
        }

        /// <summary>
        /// Each address setter writes at a fixed offset in BitConverter's byte order: IN at 24-27,
        /// OUT at 29-32, RESET at 34-37, T at 40-43 and Te at 44-47. They are set-only, so the
        /// buffer is the only record of these values.
        /// </summary>
        public int AddressIN
        {
            set
            {
                byte[] b;

                int pos = 24;
                b = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[pos++] = b[0];
                PrimitiveModule.ConfigurationBuffer[pos++] = b[1];
                PrimitiveModule.ConfigurationBuffer[pos++] = b[2];
                PrimitiveModule.ConfigurationBuffer[pos++] = b[3];
            }
        }

        /// <summary>
        /// Stores a one-bit mask at offset 28, between the IN and OUT addresses. Bit 5 gives 0x20,
        /// and values of 8 or more give 0.
        /// </summary>
        public byte MaskIN
        {
            set
            {
                PrimitiveModule.ConfigurationBuffer[28] = (byte)(1 << value);
            }
        }

        public int AddressT
        {
            set
            {
                byte[] b;

                int pos = 40;
                b = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[pos++] = b[0];
                PrimitiveModule.ConfigurationBuffer[pos++] = b[1];
                PrimitiveModule.ConfigurationBuffer[pos++] = b[2];
                PrimitiveModule.ConfigurationBuffer[pos++] = b[3];
            }
        }

        public UInt32 TInternalValue
        {
            set
            {
                byte[] b;

                int pos = 48;
                b = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[pos++] = b[0];
                PrimitiveModule.ConfigurationBuffer[pos++] = b[1];
                PrimitiveModule.ConfigurationBuffer[pos++] = b[2];
                PrimitiveModule.ConfigurationBuffer[pos++] = b[3];
            }
        }

        public int AddressReset
        {
            set
            {
                byte[] b;

                int pos = 34;
                b = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[pos++] = b[0];
                PrimitiveModule.ConfigurationBuffer[pos++] = b[1];
                PrimitiveModule.ConfigurationBuffer[pos++] = b[2];
                PrimitiveModule.ConfigurationBuffer[pos++] = b[3];
            }
        }

        public byte MaskReset
        {
            set
            {
                // Offset 38 directly follows the reset address at 34-37.
                PrimitiveModule.ConfigurationBuffer[38] = (byte)(1 << value);
            }
        }

        public int AddressOut
        {
            set
            {
                byte[] b;

                int pos = 29;
                b = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[pos++] = b[0];
                PrimitiveModule.ConfigurationBuffer[pos++] = b[1];
                PrimitiveModule.ConfigurationBuffer[pos++] = b[2];
                PrimitiveModule.ConfigurationBuffer[pos++] = b[3];
            }
        }

        public byte MaskOut
        {
            set
            {
                // Offset 33 sits between the OUT address at 29-32 and the reset address at 34.
                PrimitiveModule.ConfigurationBuffer[33] = (byte)(1 << value);
            }
        }

        public int AddressTElapsed
        {
            set
            {
                byte[] b;

                int pos = 44;
                b = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[pos++] = b[0];
                PrimitiveModule.ConfigurationBuffer[pos++] = b[1];
                PrimitiveModule.ConfigurationBuffer[pos++] = b[2];
                PrimitiveModule.ConfigurationBuffer[pos++] = b[3];
            }
        }

        #region INITIALIZATION METHODS

        /// <summary>
        /// TimerType is assigned before the buffer exists; this works because its setter only sets
        /// ImageResource and ISC. The buffer is then replaced by a fresh 52-byte array, so any
        /// earlier contents are dropped.
        /// </summary>
        public TimerBlockWce()
        {
            TimerType = TimerTypes.Type01;

            PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];
            PrimitiveModule.ISC = 15;
            Mask = 0;
            MaskAddress = 0;
            TimeToRun = 0x64;
            Cycles = 0;
            QuantumTime = 0;
            StackSegment = 0;

            Help1 = "intro_timers.htm";
            Help2 = "configuration_timers.htm";
            Help3 = "";
        }

        /// <summary>
        /// IN, RESET and T are inputs; OUT and Te are outputs. RESET and T start hidden, so by
        /// default AnalyzePinAndFillCfgBuffer uses the dummy reset address and the Setpoint preset
        /// of 1000.
        /// </summary>
        public static TimerBlockWce CreateForLibrary(TimerTypes type)
        {
            TimerBlockWce tempBlock = new TimerBlockWce();
            tempBlock.Pins = new ArrayList();
            tempBlock.Pins.Clear();
            tempBlock.Pins.Add(new Pin("IN", Pin.Types.BIT, false, 1, 0, Pin.PinType.Triangle));
            tempBlock.Pins.Add(new Pin("RESET", Pin.Types.BIT, false, 3, 0, Pin.PinType.Bubble));
            tempBlock.Pins.Add(new Pin("T", Pin.Types.INT32, false, 2, 0, Pin.PinType.Cross));
            tempBlock.Pins.Add(new Pin("OUT", Pin.Types.BIT, true, 1, 4, Pin.PinType.Cross));
            tempBlock.Pins.Add(new Pin("Te", Pin.Types.INT32, true, 2, 4, Pin.PinType.Cross));
            tempBlock.BlockShape = Drawable.BlockShapes.Times;
            tempBlock.Name = "Timer?";
            tempBlock.GetPin("RESET").Hide = true;
            tempBlock.GetPin("T").Hide = true;

            // Whatever image this chain picks, the TimerType assignment below sets ImageResource
            // again from the same type, and that choice is the one kept.
            if (type == TimerTypes.Type01)
            {
                tempBlock.ImageResource = "IMG_TIMER_01";
            }

            if (type == TimerTypes.Type02)
            {
                tempBlock.ImageResource = "IMG_TIMER_02";
            }
            else
            {
                tempBlock.ImageResource = "IMG_TIMER_03";
            }

            tempBlock.TimerType = type;
            tempBlock.Identifier = 102;
            tempBlock.Setpoint = 1000;

            return tempBlock;
        }

        #endregion

        #region PROERTY METHODS

        public override bool HasProperties()
        {
            return true;
        }

        /// <summary>
        /// Adds two work-buffer entries after the base properties: Te at offset 32 and Reset at
        /// offset 28, bit 1. These are the offsets GenerateHMINode reads through
        /// WorkingBufferAddress.
        /// </summary>
        public override ArrayList GetProperties()
        {
            ArrayList properties = new ArrayList();

            properties.AddRange(base.GetProperties());

            Property p = new Property();

            //Te
            p.MemoryArea = Property.MemoryAreas.WORKBUFFER_AREA;
            p.Name = "Te";
            p.Address = 32;
            p.Type = Pin.Types.INT32;
            p.Remark = App.Resources.GetString("STRING_BLOCK_TIMER_TIMEELAPSED");
            p.EU = "sec";
            p.Digits = 2;
            p.MinValue = 0;
            p.MaxValue = 4294967295;
            p.ReadOnly = true;
            // Te is stored in thousandths and shown in seconds. A raw 2500 displays as 2.50 with
            // Digits 2, and InvFormula maps 2.50 back to 2500.
            p.Formula = "Me/1000";
            p.InvFormula = "Me*1000";
            properties.Add(p);

            //Reset
            p = new Property();
            p.MemoryArea = Property.MemoryAreas.WORKBUFFER_AREA;
            p.Name = "Reset";
            p.Address = 28;
            p.Type = Pin.Types.BIT;
            p.ReadOnly = false;
            p.Bit = 1;
            p.Remark = App.Resources.GetString("STRING_BLOCK_TIMER_SWRESET");
            p.ZeroText = "-";
            p.OneText = "RESET";
            properties.Add(p);

            return properties;
        }

        #endregion

        #region HMI METHODS

        /// <summary>
        /// Builds a node group with up to three nodes: T, only when the preset comes from the T
        /// pin, then Reset and Te. Every HMIID carries the PLC's UniqueID, this block's UniqueID
        /// and a sub code from TIMER_SUBIDS.
        /// </summary>
        public override HMINodeGroup GenerateHMINode(PLC plc, bool page, HMI.ExportTypes type)
        {
            HMINodeGroup nodeGroup = new HMINodeGroup(Name);
            HMINode.HMIID_SetPLCCode(ref nodeGroup.HMIID, plc.UniqueID);
            HMINode.HMIID_SetBlockCode(ref nodeGroup.HMIID, UniqueID);
            HMINode.HMIID_SetSubCode(ref nodeGroup.HMIID, 0);
            nodeGroup.Category = HMI.Categories.TIMER_NODE;
            nodeGroup.Syncronize = true;

            int sampling_time = 1000;
            nodeGroup.Export = true;

            //
            // T
            //

            HMIAnalogNode analogNode;
            HMIDigitalNode digitalNode;
            // SPinternal reads flag byte 20, so this reflects the last AnalyzePinAndFillCfgBuffer
            // run. With a hidden T there is no wired preset, and no T node is added.
            if (!SPinternal)
            {
                Pin PinT = GetPin("T");
                analogNode = new HMIAnalogNode();
                HMINode.HMIID_SetPLCCode(ref analogNode.HMIID, plc.UniqueID);
                HMINode.HMIID_SetBlockCode(ref analogNode.HMIID, UniqueID);
                HMINode.HMIID_SetSubCode(ref analogNode.HMIID, (byte)TIMER_SUBIDS.CODE_T);
                analogNode.Export = false;
                // Filled from the Te property before the lines below set name, rights, remark,
                // sampling, digits, code and type, so those later values are the ones that stand.
                analogNode.FillFromProperty(GetProperties("Te"));
                analogNode.Name = "T";
                analogNode.AccessRights = HMI.AccessRights.UPGRADEABLE;
                analogNode.Remark = App.Resources.GetString("STRING_BLOCK_TIMER_TIMEOUT");
                analogNode.SamplingTime = sampling_time;
                analogNode.Digits = 1;
                analogNode.Code = plc.Code;
                analogNode.Type = PinT.Type;
                nodeGroup.AddNode(analogNode);
            }
            //
            // Reset
            //

            digitalNode = new HMIDigitalNode();
            HMINode.HMIID_SetPLCCode(ref digitalNode.HMIID, plc.UniqueID);
            HMINode.HMIID_SetBlockCode(ref digitalNode.HMIID, UniqueID);
            HMINode.HMIID_SetSubCode(ref digitalNode.HMIID, (byte)TIMER_SUBIDS.CODE_RESET);
            digitalNode.Export = true;
            digitalNode.Name = "Reset";
            digitalNode.Remark = App.Resources.GetString("STRING_BLOCK_TIMER_SWRESET");
            digitalNode.Code = plc.Code;
            digitalNode.AccessRights = HMI.AccessRights.UPGRADEABLE;
            digitalNode.Type = Pin.Types.BIT;
            digitalNode.CanonicalType = Pin.Types.DIGITAL;
            digitalNode.ZeroText = "-";
            digitalNode.OneText = "RESET";
            // The panel reset points into the working buffer at offset 28, bit 1. The Reset
            // property further down uses offset 28, bit 1 of the work buffer area.
            digitalNode.Address = PrimitiveModule.WorkingBufferAddress + 28;
            digitalNode.Bit = 1;
            // Polled at five times the sampling_time used for T and Te.
            digitalNode.SamplingTime = 5000;
            FillBlockDigitalNodeXaml(digitalNode, type, this);
           
            nodeGroup.AddNode(digitalNode);


            //
            // Te
            //
            analogNode = new HMIAnalogNode();
            HMINode.HMIID_SetPLCCode(ref analogNode.HMIID, plc.UniqueID);
            HMINode.HMIID_SetBlockCode(ref analogNode.HMIID, UniqueID);
            HMINode.HMIID_SetSubCode(ref analogNode.HMIID, (byte)TIMER_SUBIDS.CODE_TE);
            analogNode.Export = true;
            analogNode.FillFromProperty(GetProperties("Te"));
            analogNode.Code = plc.Code;
            analogNode.AccessRights = HMI.AccessRights.READABLE;
            analogNode.CanonicalType = Pin.Types.ANALOG;
            analogNode.Digits = 1;
            // Offset 32 is the same work-buffer address that the Te property uses.
            analogNode.Address = PrimitiveModule.WorkingBufferAddress + 32;
            analogNode.SamplingTime = sampling_time;

            if (type == HMI.ExportTypes.OPC_DATABASETELE)
            {
               FillBlockAnalogNodeXaml(analogNode, type, this);
            }
            else
            {
               FillBlockAnalogNodeXaml(analogNode, type, this);
            }
           
            nodeGroup.AddNode(analogNode);

            // Generic

            nodeGroup.DisplayString = nodeGroup.Name;

            // The width is measured on the standard display string before DisplayString is
            // replaced by the plain name. A 12-character string gives StartData1 of 28 on a page
            // and 8 otherwise; a string longer than the width gives a negative value.
            foreach (HMINode n in nodeGroup.Nodes)
            {
                String s = n.GetStandardDisplayString();
                n.DisplayString = n.Name;

                if (page)
                {
                    n.StartData1 = 40 - s.Length;
                }
                else
                {
                    n.StartData1 = 20 - s.Length;
                }
            }

            return nodeGroup;

        }

        #endregion

        #region CONFIGPERSISTANCE

        /// <summary>
        /// Rebuilds the flag byte from zero, then stores each pin's address and mask. The flags are
        /// the sum of the subtype (0-2), 4 for a Bubble IN, 8 for a Bubble OUT, 0x10 for a Bubble
        /// or hidden RESET, and 32 for an internal preset. For example, Type02 with a Bubble IN and
        /// hidden T and RESET gives 1 + 4 + 0x10 + 32 = 0x35.
        /// </summary>
        public override void AnalyzePinAndFillCfgBuffer()
        {
            GetPLC();

            // Para asegurarse de que esta comprobación sale siempre, sea cual sea el estado
            // de la configuración...
            MultipleRun = 0;

            // &= 0 clears every flag, so bits from an earlier run or another timer type cannot
            // remain.
            PrimitiveModule.ConfigurationBuffer[20] &= 0;

            // IN
            Pin PinIN = GetPin("IN");
            AddressIN = PinIN.AbsoluteAddress;
            MaskIN = PinIN.Bit;

            // Tested with &, so the Bubble bit counts even when Shape holds other bits too; OUT
            // and RESET below compare with == instead.
            if ((PinIN.Shape & Pin.PinType.Bubble)!=0)
            {
                PrimitiveModule.ConfigurationBuffer[20] |= 4;
            }

            // T
            Pin PinT = GetPin("T");
            // Hiding T switches to the internal preset. SPinternal takes the Hide flag, and only
            // one of the preset value or the T address is written; the other field keeps its
            // previous contents.
            SPinternal = PinT.Hide;

            if (SPinternal == true)
            {
                TInternalValue = Setpoint;
            }
            else
            {
                AddressT = PinT.AbsoluteAddress;
            }

            // SubType
            if (TimerType == TimerTypes.Type01)
            {
                // Type01 leaves the subtype bits at 0, Type02 sets 1 and Type03 sets 2.
                PrimitiveModule.ConfigurationBuffer[20] |= 0;
            }

            if (TimerType == TimerTypes.Type02)
            {
                PrimitiveModule.ConfigurationBuffer[20] |= 1;
            }

            if (TimerType == TimerTypes.Type03)
            {
                PrimitiveModule.ConfigurationBuffer[20] |= 2;
            }

            // RESET
            Pin PinRESET = GetPin("RESET");

            // A wired RESET supplies its own address and mask. A hidden one is forced to Bubble
            // shape and pointed at CodeBlock's dummy address and bit.
            if (!PinRESET.Hide)
            {
                AddressReset = PinRESET.AbsoluteAddress;
                MaskReset = PinRESET.Bit;
            }
            else
            {
                PinRESET.Shape = Pin.PinType.Bubble;

                AddressReset = CodeBlock.DummyTrueAddress;

                MaskReset = CodeBlock.DummyTrueBit;
            }

            PinRESET = GetPin("RESET");

            // This runs on the pin as left by the branch above, so a hidden RESET always sets
            // 0x10.
            if (PinRESET.Shape == Pin.PinType.Bubble)
            {
                PrimitiveModule.ConfigurationBuffer[20] |= 0x10;
            }

            // OUT
            Pin PinOUT = GetPin("OUT");
            AddressOut = PinOUT.AbsoluteAddress;
            MaskOut = PinOUT.Bit;

            if (PinOUT.Shape == Pin.PinType.Bubble)
            {
                PrimitiveModule.ConfigurationBuffer[20] |= 8;
            }

            // Te
            Pin PinTE = GetPin("Te");
            // Te's address at 44-47 is the last field written here; the Te value shown to the HMI
            // is read from work-buffer offset 32 instead.
            AddressTElapsed = PinTE.AbsoluteAddress;
        }
        #endregion
    }
}
