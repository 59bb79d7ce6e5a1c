/*
 * A scenario block is configured by reading and writing fixed offsets of a 176-byte buffer. Eight
 * bit inputs S1..S8 and eight bit outputs Yb1..Yb8 each get a 4-byte address and a 1-byte bit
 * mask, and outputs Y1 and Y2 each get a 4-byte address. Byte 20 holds the ResetX flag. From 112
 * there is an 8-byte record per scenario: byte +0 holds the Yb bits, +2 holds Y1 and +4 holds Y2,
 * so (176 - 112) / 8 = 8 scenarios, numbered 0..7, fit. AnalyzePinAndFillCfgBuffer rewrites only
 * the addresses and masks, so ResetX and the scenario records set through the accessors keep their
 * values.
 */
using System;
using System.Collections;
using System.Text;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

using LorleLor.Serialization;
using RalroVio.Controls;
using static RalroVio.Controls.Drawable;
using CalvoRix.Lib;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class ScenarioBlockWce : CodeBlockWce
    {
        const int CONFIG_BUFFER = 176;

        /// <summary>
        /// Input address slot i covers 24 + 4*i .. +3, so i runs 0..7 and fills 24..55; i = 2
        /// writes 32..35 in the host byte order.
        /// </summary>
        public void SetAddressX(int i, int value)
        {
            int offset = 24 + (i * 4);
            byte[] TempBuff = BitConverter.GetBytes(value);
            PrimitiveModule.ConfigurationBuffer[offset + 0] = TempBuff[0];
            PrimitiveModule.ConfigurationBuffer[offset + 1] = TempBuff[1];
            PrimitiveModule.ConfigurationBuffer[offset + 2] = TempBuff[2];
            PrimitiveModule.ConfigurationBuffer[offset + 3] = TempBuff[3];
        }

        /// <summary>
        /// Stores a one-hot mask rather than the bit number: bit 3 gives 0x08 at 56 + i. A bit of 8
        /// or more shifts past the byte, and the cast leaves 0.
        /// </summary>
        public void SetMaskX(int i, byte value)
        {
            int offset = 24 + 32 + i;
            PrimitiveModule.ConfigurationBuffer[offset] = (byte)(1 << value);
        }

        /// <summary>
        /// Output bit addresses fill 64..95, four bytes per index 0..7.
        /// </summary>
        public void SetAddressYb(int i, int value)
        {
            int offset = 64 + (i * 4);
            byte[] TempBuff = BitConverter.GetBytes(value);
            PrimitiveModule.ConfigurationBuffer[offset + 0] = TempBuff[0];
            PrimitiveModule.ConfigurationBuffer[offset + 1] = TempBuff[1];
            PrimitiveModule.ConfigurationBuffer[offset + 2] = TempBuff[2];
            PrimitiveModule.ConfigurationBuffer[offset + 3] = TempBuff[3];
        }

        /// <summary>
        /// Output masks fill 96..103, one one-hot byte per output, as for the inputs.
        /// </summary>
        public void SetMaskYb(int i, byte value)
        {
            int offset = 64 + 32 + i;
            PrimitiveModule.ConfigurationBuffer[offset] = (byte)(1 << value);
        }

        /// <summary>
        /// Y1's address sits at 104..107 and Y2's at 108..111, just before the scenario table.
        /// </summary>
        public void SetAddressY1(int value)
        {
            int offset = 104;
            byte[] TempBuff = BitConverter.GetBytes(value);
            PrimitiveModule.ConfigurationBuffer[offset + 0] = TempBuff[0];
            PrimitiveModule.ConfigurationBuffer[offset + 1] = TempBuff[1];
            PrimitiveModule.ConfigurationBuffer[offset + 2] = TempBuff[2];
            PrimitiveModule.ConfigurationBuffer[offset + 3] = TempBuff[3];
        }

        public void SetAddressY2(int value)
        {
            int offset = 108;
            byte[] TempBuff = BitConverter.GetBytes(value);
            PrimitiveModule.ConfigurationBuffer[offset + 0] = TempBuff[0];
            PrimitiveModule.ConfigurationBuffer[offset + 1] = TempBuff[1];
            PrimitiveModule.ConfigurationBuffer[offset + 2] = TempBuff[2];
            PrimitiveModule.ConfigurationBuffer[offset + 3] = TempBuff[3];
        }

        /// <summary>
        /// Only bit 0 of byte 20 is read and changed; the OR and the AND with 0xfe keep the other
        /// seven bits.
        /// </summary>
        public bool ResetX
        {
            get
            {
                return (PrimitiveModule.ConfigurationBuffer[20] & 0x01) == 1;
            }
            set
            {
                if (value == true)
                {
                    PrimitiveModule.ConfigurationBuffer[20] |= 0x01;
                }
                else
                {
                    PrimitiveModule.ConfigurationBuffer[20] &= 0xfe;
                }
            }
        }

        /// <summary>
        /// Reads and sets the Y1 pin type directly; the library pin starts as S16.
        /// </summary>
        public Pin.Types Y1Type
        {
            get
            {
                return GetPin("Y1").Type;
            }
            set
            {
                GetPin("Y1").Type = value;
            }
        }

        public Pin.Types Y2Type
        {
            get
            {
                return GetPin("Y2").Type;
            }
            set
            {
                GetPin("Y2").Type = value;
            }
        }

        /// <summary>
        /// values[0] maps to bit 0 and values[7] to bit 7 of byte 112 + 8*scenario, and the array
        /// needs at least 8 elements. Example: scenario 2 writes byte 128, and
        /// {true,false,true,false,...} gives 0x05.
        /// </summary>
        public void SetScenarioDataYb(int scenario, bool[] values)
        {
            int mask = 0x01;

            for (int I = 0; I < 8; I++)
            {
                if (values[I] == true)
                {
                    PrimitiveModule.ConfigurationBuffer[112 + (scenario * 8)] |= (byte)mask;
                }
                else
                {
                    PrimitiveModule.ConfigurationBuffer[112 + (scenario * 8)] &= (byte)(~mask);
                }
                mask = mask << 1;
            }
        }

        public bool[] GetScenarioDataYb(int scenario)
        {
            bool[] result = new bool[8];

            int mask = 0x01;

            for (int I = 0; I < 8; I++)
            {
                if ((PrimitiveModule.ConfigurationBuffer[112 + (scenario * 8)] & mask) == mask)
                {
                    result[I] = true;
                }
                else
                {
                    result[I] = false;
                }
                mask = mask << 1;
            }

            return result;
        }

        /// <summary>
        /// Y1 for a scenario is two bytes at 114 + 8*scenario in the host byte order. The signed
        /// and unsigned overloads store the same bits, so -1 and 65535 both write 0xFF 0xFF.
        /// </summary>
        public void SetScenarioDataY1(int scenario, Int16 value)
        {
            int offset = 114 + (scenario * 8);
            byte[] TempBuff = BitConverter.GetBytes(value);
            PrimitiveModule.ConfigurationBuffer[offset + 0] = TempBuff[0];
            PrimitiveModule.ConfigurationBuffer[offset + 1] = TempBuff[1];
        }

        public void SetScenarioDataY1(int scenario, UInt16 value)
        {
            int offset = 114 + (scenario * 8);
            byte[] TempBuff = BitConverter.GetBytes(value);
            PrimitiveModule.ConfigurationBuffer[offset + 0] = TempBuff[0];
            PrimitiveModule.ConfigurationBuffer[offset + 1] = TempBuff[1];
        }

        /// <summary>
        /// The bytes are the same for both overloads; only the type of the out variable decides
        /// whether they are read as signed or unsigned.
        /// </summary>
        public void GetScenarioDataY1(int scenario, out Int16 data)
        {
            int offset = 114 + (scenario * 8);
            data = BitConverter.ToInt16(PrimitiveModule.ConfigurationBuffer, offset);
        }

        public void GetScenarioDataY1(int scenario, out UInt16 data)
        {
            int offset = 114 + (scenario * 8);
            data = BitConverter.ToUInt16(PrimitiveModule.ConfigurationBuffer, offset);
        }

        /// <summary>
        /// Y2 uses the two bytes after Y1 in the record, at 116 + 8*scenario, with the same signed
        /// and unsigned overloads.
        /// </summary>
        public void SetScenarioDataY2(int scenario, Int16 value)
        {
            int offset = 116 + (scenario * 8);
            byte[] TempBuff = BitConverter.GetBytes(value);
            PrimitiveModule.ConfigurationBuffer[offset + 0] = TempBuff[0];
            PrimitiveModule.ConfigurationBuffer[offset + 1] = TempBuff[1];
        }

        public void SetScenarioDataY2(int scenario, UInt16 value)
        {
            int offset = 116 + (scenario * 8);
            byte[] TempBuff = BitConverter.GetBytes(value);
            PrimitiveModule.ConfigurationBuffer[offset + 0] = TempBuff[0];
            PrimitiveModule.ConfigurationBuffer[offset + 1] = TempBuff[1];
        }

        public void GetScenarioDataY2(int scenario, out Int16 data)
        {
            int offset = 116 + (scenario * 8);
            data = BitConverter.ToInt16(PrimitiveModule.ConfigurationBuffer, offset);
        }

        public void GetScenarioDataY2(int scenario, out UInt16 data)
        {
            int offset = 116 + (scenario * 8);
            data = BitConverter.ToUInt16(PrimitiveModule.ConfigurationBuffer, offset);
        }

        public override bool VariableWorkBuffer()
        {
            return true;
        }

        /// <summary>
        /// Reserves four bytes more than the base work buffer.
        /// </summary>
        public override int LenVariableWorkBuffer()
        {
            return 4 + base.LenVariableWorkBuffer();
        }

        public ScenarioBlockWce()
            : base()
        {

            // The 176-byte buffer is created here, so the offset accessors and ResetX can be used
            // right after construction.
            PrimitiveModule.ISC = 20;
            PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];

            Mask = 0x00;
            MaskAddress = 0;
            Cycles = 0;
            QuantumTime = 0;
            StackSegment = 0;
            TimeToRun = 250;

            this.Help1 = "intro_scenario.htm";
            this.Help2 = "configuration_scenario.htm";
            this.Help3 = "";
        }

        /// <summary>
        /// Pins: S1..S8 are bit inputs in column 0, rows 0..7; Yb1..Yb8 are bit outputs in column
        /// 4, rows 0..7; Y1 and Y2 are S16 outputs in rows 8 and 9.
        /// </summary>
        public static ScenarioBlockWce CreateForLibrary()
        {
            ScenarioBlockWce result = new ScenarioBlockWce();

            result.Pins = new ArrayList();

            result.Pins.Clear();
            result.Pins.Add(new Pin("S1", Pin.Types.TYPE_BIT, false, 0, 0, Pin.PinType.PIN_TYPE_RECTANGLE));
            result.Pins.Add(new Pin("S2", Pin.Types.TYPE_BIT, false, 1, 0, Pin.PinType.PIN_TYPE_RECTANGLE));
            result.Pins.Add(new Pin("S3", Pin.Types.TYPE_BIT, false, 2, 0, Pin.PinType.PIN_TYPE_RECTANGLE));
            result.Pins.Add(new Pin("S4", Pin.Types.TYPE_BIT, false, 3, 0, Pin.PinType.PIN_TYPE_RECTANGLE));
            result.Pins.Add(new Pin("S5", Pin.Types.TYPE_BIT, false, 4, 0, Pin.PinType.PIN_TYPE_RECTANGLE));
            result.Pins.Add(new Pin("S6", Pin.Types.TYPE_BIT, false, 5, 0, Pin.PinType.PIN_TYPE_RECTANGLE));
            result.Pins.Add(new Pin("S7", Pin.Types.TYPE_BIT, false, 6, 0, Pin.PinType.PIN_TYPE_RECTANGLE));
            result.Pins.Add(new Pin("S8", Pin.Types.TYPE_BIT, false, 7, 0, Pin.PinType.PIN_TYPE_RECTANGLE));
            result.Pins.Add(new Pin("Yb1", Pin.Types.TYPE_BIT, true, 0, 4, Pin.PinType.PIN_TYPE_RECTANGLE));
            result.Pins.Add(new Pin("Yb2", Pin.Types.TYPE_BIT, true, 1, 4, Pin.PinType.PIN_TYPE_RECTANGLE));
            result.Pins.Add(new Pin("Yb3", Pin.Types.TYPE_BIT, true, 2, 4, Pin.PinType.PIN_TYPE_RECTANGLE));
            result.Pins.Add(new Pin("Yb4", Pin.Types.TYPE_BIT, true, 3, 4, Pin.PinType.PIN_TYPE_RECTANGLE));
            result.Pins.Add(new Pin("Yb5", Pin.Types.TYPE_BIT, true, 4, 4, Pin.PinType.PIN_TYPE_RECTANGLE));
            result.Pins.Add(new Pin("Yb6", Pin.Types.TYPE_BIT, true, 5, 4, Pin.PinType.PIN_TYPE_RECTANGLE));
            result.Pins.Add(new Pin("Yb7", Pin.Types.TYPE_BIT, true, 6, 4, Pin.PinType.PIN_TYPE_RECTANGLE));
            result.Pins.Add(new Pin("Yb8", Pin.Types.TYPE_BIT, true, 7, 4, Pin.PinType.PIN_TYPE_RECTANGLE));
            result.Pins.Add(new Pin("Y1", Pin.Types.TYPE_S16, true, 8, 4, Pin.PinType.PIN_TYPE_RECTANGLE));
            result.Pins.Add(new Pin("Y2", Pin.Types.TYPE_S16, true, 9, 4, Pin.PinType.PIN_TYPE_RECTANGLE));
            // Sets bit 0 of byte 20 in the buffer allocated by the constructor.
            result.ResetX = true;

            result.BlockShape = BlockShapes.SHAPE_1x1;
            result.Name = "Scenario?";
            result.ImageResource = "IMG_MUX";
            result.Identifier = 127;

            return result;
        }

        /// <summary>
        /// Does not call the base method. Only offsets 24..111 are written, so byte 20 and the
        /// scenario table from 112 keep the values set through the accessors.
        /// </summary>
        public override void AnalyzePinAndFillCfgBuffer()
        {
            SetAddressX(0, GetPin("S1").AbsoluteAddress);
            SetAddressX(1, GetPin("S2").AbsoluteAddress);
            SetAddressX(2, GetPin("S3").AbsoluteAddress);
            SetAddressX(3, GetPin("S4").AbsoluteAddress);
            SetAddressX(4, GetPin("S5").AbsoluteAddress);
            SetAddressX(5, GetPin("S6").AbsoluteAddress);
            SetAddressX(6, GetPin("S7").AbsoluteAddress);
            SetAddressX(7, GetPin("S8").AbsoluteAddress);

            // Each pin's bit number becomes a one-hot mask for the input at that index.
            SetMaskX(0, GetPin("S1").Bit);
            SetMaskX(1, GetPin("S2").Bit);
            SetMaskX(2, GetPin("S3").Bit);
            SetMaskX(3, GetPin("S4").Bit);
            SetMaskX(4, GetPin("S5").Bit);
            SetMaskX(5, GetPin("S6").Bit);
            SetMaskX(6, GetPin("S7").Bit);
            SetMaskX(7, GetPin("S8").Bit);

            SetAddressYb(0, GetPin("Yb1").AbsoluteAddress);
            SetAddressYb(1, GetPin("Yb2").AbsoluteAddress);
            SetAddressYb(2, GetPin("Yb3").AbsoluteAddress);
            SetAddressYb(3, GetPin("Yb4").AbsoluteAddress);
            SetAddressYb(4, GetPin("Yb5").AbsoluteAddress);
            SetAddressYb(5, GetPin("Yb6").AbsoluteAddress);
            SetAddressYb(6, GetPin("Yb7").AbsoluteAddress);
            SetAddressYb(7, GetPin("Yb8").AbsoluteAddress);

            SetMaskYb(0, GetPin("Yb1").Bit);
            SetMaskYb(1, GetPin("Yb2").Bit);
            SetMaskYb(2, GetPin("Yb3").Bit);
            SetMaskYb(3, GetPin("Yb4").Bit);
            SetMaskYb(4, GetPin("Yb5").Bit);
            SetMaskYb(5, GetPin("Yb6").Bit);
            SetMaskYb(6, GetPin("Yb7").Bit);
            SetMaskYb(7, GetPin("Yb8").Bit);

            // The 16-bit outputs need only an address; their scenario values are set through
            // SetScenarioDataY1 and SetScenarioDataY2.
            SetAddressY1(GetPin("Y1").AbsoluteAddress);
            SetAddressY2(GetPin("Y2").AbsoluteAddress);

        }
    }
}
