/*
 * Models a block that takes inputs A and B and gives output Y, with the operation and operand
 * width chosen by an enum and stored in a 34-byte configuration buffer held by PrimitiveModule.
 * The constructor allocates that buffer. Setting Type writes the operation code at 0x14, retypes
 * the three pins and, for MIN/MAX, sets the run time and image. AnalyzePinAndFillCfgBuffer then
 * writes the pins' absolute addresses after the code. Pins must exist before Type is set, since
 * the setter finds them by name. FillPinsbyHMI copies qualifiers from pin A outward for the
 * additive, min/max and average subclasses.
 */
using System;
using System.Text;
using LorleLor.Serialization;
using RalroVio.Controls;
using System.Windows.Forms;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class Math2ArgsBlockWce : CodeBlockWce
    {

        /// <summary>
        /// Each member's low 12 bits are the code written to the buffer. The 0x1000 and 0x2000
        /// prefixes on bitwise members only steer pin typing in the Type setter. For example,
        /// AND_16ux16u_16u (0x1037) and AND_16sx16s_16s (0x2037) both store 0x037, the same code as
        /// AND_16x16_16.
        /// </summary>
        public enum Types
        {
            ADD_8ux8u_8u = 0x0010,
            SUB_8ux8u_8u = 0x0011,
            MUL_8ux8u_8u = 0x0012,
            DIV_8ux8u_8u = 0x0013,
            AVG_8ux8u_8u = 0x0014,
            MIN_8ux8u_8u = 0x0015,
            MAX_8ux8u_8u = 0x0016,

            /// <summary>
            /// These unprefixed bitwise members match no case in the Type setter, so choosing one
            /// leaves the pin types as they were.
            /// </summary>
            AND_8x8_8 = 0x0017,
            OR_8x8_8 = 0x0018,
            XOR_8x8_8 = 0x0019,

            AND_8ux8u_8u = 0x1017,
            OR_8ux8u_8u = 0x1018,
            XOR_8ux8u_8u = 0x1019,

            AND_8sx8s_8s = 0x2017,
            OR_8sx8s_8s = 0x2018,
            XOR_8sx8s_8s = 0x2019,


			ADD_8sx8s_8s = 0x20,
            SUB_8sx8s_8s = 0x21,
            MUL_8sx8s_8s = 0x22,
            DIV_8sx8s_8s = 0x23,
            AVG_8sx8s_8s = 0x24,
            MIN_8sx8s_8s = 0x25,
            MAX_8sx8s_8s = 0x26,
			
            ADD_16ux16u_16u = 0x30,
            SUB_16ux16u_16u = 0x31,
            MUL_16ux16u_16u = 0x32,
            DIV_16ux16u_16u = 0x33,
            AVG_16ux16u_16u = 0x34,
            MIN_16ux16u_16u = 0x35,
            MAX_16ux16u_16u = 0x36,

            AND_16x16_16 = 0x37,
            OR_16x16_16 = 0x38,
            XOR_16x16_16 = 0x39,

			/// <summary>
			/// Also absent from both switches in the Type setter, so its pin types come from
			/// whoever created the pins.
			/// </summary>
			MODULE_16u_16u = 0x003A,

            AND_16ux16u_16u = 0x1037,
            OR_16ux16u_16u = 0x1038,
            XOR_16ux16u_16u = 0x1039,

            AND_16sx16s_16s = 0x2037,
            OR_16sx16s_16s = 0x2038,
            XOR_16sx16s_16s = 0x2039,


			ADD_16sx16s_16s = 0x40,
            SUB_16sx16s_16s = 0x41,
            MUL_16sx16s_16s = 0x42,
            DIV_16sx16s_16s = 0x43,
            AVG_16sx16s_16s = 0x44,
            MIN_16sx16s_16s = 0x45,
            MAX_16sx16s_16s = 0x46,

            ADD_32ux32u_32u = 0x50,
            SUB_32ux32u_32u = 0x51,
            MUL_32ux32u_32u = 0x52,
            DIV_32ux32u_32u = 0x53,
            AVG_32ux32u_32u = 0x54,
            MIN_32ux32u_32u = 0x55,
            MAX_32ux32u_32u = 0x56,

            AND_32x32_32 = 0x57,
            OR_32x32_32 = 0x58,
            XOR_32x32_32 = 0x59,

            AND_32ux32u_32u = 0x1057,
            OR_32ux32u_32u = 0x1058,
            XOR_32ux32u_32u = 0x1059,

            AND_32sx32s_32s = 0x2057,
            OR_32sx32s_32s = 0x2058,
            XOR_32sx32s_32s = 0x2059,


            ADD_32sx32s_32s = 0x60,
            SUB_32sx32s_32s = 0x61,
            MUL_32sx32s_32s = 0x62,
            DIV_32sx32s_32s = 0x63,
            AVG_32sx32s_32s = 0x64,
            MIN_32sx32s_32s = 0x65,
            MAX_32sx32s_32s = 0x66,

			ADD_FxF_F = 0x70,
            SUB_FxF_F = 0x71,
            MUL_FxF_F = 0x72,
            DIV_FxF_F = 0x73,
            AVG_FxF_F = 0x74,
            MIN_FxF_F = 0x75,
            MAX_FxF_F = 0x76
        }

        /// <summary>
        /// Buffer length 0x22 = 34 bytes, so the last field, AddressY at 0x1E..0x21, ends exactly
        /// at the final byte.
        /// </summary>
        const int CONFIG_BUFFER = 0x22;
        const int SP_BUFFER = 0x0;

        /// <summary>
        /// Serialized backing field for Type. Assigning it directly skips the buffer write, pin
        /// retyping and MIN/MAX settings that the Type property performs.
        /// </summary>
        [BinSerializable(300)]
        public Types ExtendedType;
        public Types Type
        {
            get
            { return ExtendedType; }

            set
            {
                ExtendedType = value;
                byte[] data;
                // Masks off the 0x1000/0x2000 prefix and stores the 12-bit code as two bytes in
                // BitConverter's byte order. For example, OR_8sx8s_8s 0x2018 becomes 0x0018,
                // stored as bytes 0x18, 0x00 on little-endian hardware.
                data = BitConverter.GetBytes((UInt16)((int)ExtendedType & 0x0FFF));
                PrimitiveModule.ConfigurationBuffer[0x14] = data[0];
                PrimitiveModule.ConfigurationBuffer[0x15] = data[1];

                Pin.Types type;
                // Gives A, B and Y one element type chosen by width and signedness; members
                // without a case here leave the pins untouched.
                switch (ExtendedType)
                {
                    case Types.ADD_8ux8u_8u:
                    case Types.SUB_8ux8u_8u:
                    case Types.MUL_8ux8u_8u:
                    case Types.DIV_8ux8u_8u:
                    case Types.AVG_8ux8u_8u:
                    case Types.MIN_8ux8u_8u:
                    case Types.MAX_8ux8u_8u:

                    case Types.AND_8ux8u_8u:
                    case Types.OR_8ux8u_8u:
                    case Types.XOR_8ux8u_8u:

                        // The unsigned 8-bit arithmetic members and the 0x1000-prefixed 8-bit
                        // bitwise members share this type.
                        type = Pin.Types.UInt8;
                        GetPin("A").Type = type;
                        GetPin("B").Type = type;
                        GetPin("Y").Type = type;
                        break;

                    case Types.ADD_8sx8s_8s:
                    case Types.SUB_8sx8s_8s:
                    case Types.MUL_8sx8s_8s:
                    case Types.DIV_8sx8s_8s:
                    case Types.AVG_8sx8s_8s:
                    case Types.MIN_8sx8s_8s:
                    case Types.MAX_8sx8s_8s:

                    case Types.AND_8sx8s_8s:
                    case Types.OR_8sx8s_8s:
                    case Types.XOR_8sx8s_8s:

                        type = Pin.Types.Int8;
                        GetPin("A").Type = type;
                        GetPin("B").Type = type;
                        GetPin("Y").Type = type;
                        break;

                    case Types.ADD_16ux16u_16u:
                    case Types.SUB_16ux16u_16u:
                    case Types.MUL_16ux16u_16u:
                    case Types.DIV_16ux16u_16u:
                    case Types.AVG_16ux16u_16u:
                    case Types.MIN_16ux16u_16u:
                    case Types.MAX_16ux16u_16u:

                    case Types.AND_16ux16u_16u:
                    case Types.OR_16ux16u_16u:
                    case Types.XOR_16ux16u_16u:

                        type = Pin.Types.UInt16;
                        GetPin("A").Type = type;
                        GetPin("B").Type = type;
                        GetPin("Y").Type = type;
                        break;

                    case Types.ADD_16sx16s_16s:
                    case Types.SUB_16sx16s_16s:
                    case Types.MUL_16sx16s_16s:
                    case Types.DIV_16sx16s_16s:
                    case Types.AVG_16sx16s_16s:
                    case Types.MIN_16sx16s_16s:
                    case Types.MAX_16sx16s_16s:

                    case Types.AND_16sx16s_16s:
                    case Types.OR_16sx16s_16s:
                    case Types.XOR_16sx16s_16s:

                        type = Pin.Types.Int16;
                        GetPin("A").Type = type;
                        GetPin("B").Type = type;
                        GetPin("Y").Type = type;
                        break;

                    case Types.ADD_32ux32u_32u:
                    case Types.SUB_32ux32u_32u:
                    case Types.MUL_32ux32u_32u:
                    case Types.DIV_32ux32u_32u:
                    case Types.AVG_32ux32u_32u:
                    case Types.MIN_32ux32u_32u:
                    case Types.MAX_32ux32u_32u:

                    case Types.AND_32ux32u_32u:
                    case Types.OR_32ux32u_32u:
                    case Types.XOR_32ux32u_32u:

                        type = Pin.Types.UInt32;
                        GetPin("A").Type = type;
                        GetPin("B").Type = type;
                        GetPin("Y").Type = type;
                        break;

                    case Types.ADD_32sx32s_32s:
                    case Types.SUB_32sx32s_32s:
                    case Types.MUL_32sx32s_32s:
                    case Types.DIV_32sx32s_32s:
                    case Types.AVG_32sx32s_32s:
                    case Types.MIN_32sx32s_32s:
                    case Types.MAX_32sx32s_32s:

                    case Types.AND_32sx32s_32s:
                    case Types.OR_32sx32s_32s:
                    case Types.XOR_32sx32s_32s:

                        type = Pin.Types.Int32;
                        GetPin("A").Type = type;
                        GetPin("B").Type = type;
                        GetPin("Y").Type = type;
                        break;

                    case Types.ADD_FxF_F:
                    case Types.SUB_FxF_F:
                    case Types.MUL_FxF_F:
                    case Types.DIV_FxF_F:
                    case Types.AVG_FxF_F:
                    case Types.MIN_FxF_F:
                    case Types.MAX_FxF_F:

                        type = Pin.Types.Float;
                        GetPin("A").Type = type;
                        GetPin("B").Type = type;
                        GetPin("Y").Type = type;
                        break;
                }


                // Only MIN and MAX members set TimeToRun and ImageResource; every other type keeps
                // the previous values. Switching from MIN to ADD therefore keeps IMG_MIN and the
                // MIN timing unless the caller overwrites them, as the CreateForLibrary factories
                // do for the image.
                switch (ExtendedType)
                {
                    // Unsigned and signed pairs differ (131 vs 139, 160 vs 167, 179 vs 186), and
                    // the float case reuses the unsigned 32-bit figure 179.
                    case Types.MIN_8ux8u_8u:
                        TimeToRun = 131;
                        ImageResource = "IMG_MIN";
                        break;
                    case Types.MIN_8sx8s_8s:
                        TimeToRun = 139;
                        ImageResource = "IMG_MIN";
                        break;
                    case Types.MIN_16ux16u_16u:
                        TimeToRun = 160;
                        ImageResource = "IMG_MIN";
                        break;
                    case Types.MIN_16sx16s_16s:
                        TimeToRun = 167;
                        ImageResource = "IMG_MIN";
                        break;
                    case Types.MIN_32ux32u_32u:
                        TimeToRun = 179;
                        ImageResource = "IMG_MIN";
                        break;
                    case Types.MIN_32sx32s_32s:
                        TimeToRun = 186;
                        ImageResource = "IMG_MIN";
                        break;
                    case Types.MIN_FxF_F:
                        TimeToRun = 179;
                        ImageResource = "IMG_MIN";
                        break;
                    case Types.MAX_8ux8u_8u:
                        TimeToRun = 131;
                        ImageResource = "IMG_MAX";
                        break;
                    case Types.MAX_8sx8s_8s:
                        TimeToRun = 139;
                        ImageResource = "IMG_MAX";
                        break;
                    case Types.MAX_16ux16u_16u:
                        TimeToRun = 160;
                        ImageResource = "IMG_MAX";
                        break;
                    case Types.MAX_16sx16s_16s:
                        TimeToRun = 167;
                        ImageResource = "IMG_MAX";
                        break;
                    case Types.MAX_32ux32u_32u:
                        TimeToRun = 179;
                        ImageResource = "IMG_MAX";
                        break;
                    case Types.MAX_32sx32s_32s:
                        TimeToRun = 186;
                        ImageResource = "IMG_MAX";
                        break;
                    case Types.MAX_FxF_F:
                        TimeToRun = 179;
                        ImageResource = "IMG_MAX";
                        break;
                }

            }
        }

        /// <summary>
        /// Maps to pin E's Hide flag, inverted, so Enable = false hides the pin rather than
        /// removing it.
        /// </summary>
        public bool Enable
        {
            get { return !GetPin("E").Hide; }
            set { GetPin("E").Hide = !value; }
        }

        /// <summary>
        /// Same inverted mapping for pin EO.
        /// </summary>
        public bool EnableOut
        {
            get { return !GetPin("EO").Hide; }
            set { GetPin("EO").Hide = !value; }
        }

        /// <summary>
        /// Write-only: stores the 32-bit value in four bytes at 0x16..0x19 in BitConverter's byte
        /// order. For example, 0x00001234 becomes 34 12 00 00 on little-endian hardware.
        /// </summary>
        public int AddressA {
            set {
                byte[] a;
                int offset=0x16;
                a = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[offset] = a[0];
                PrimitiveModule.ConfigurationBuffer[offset + 1] = a[1];
                PrimitiveModule.ConfigurationBuffer[offset + 2] = a[2];
                PrimitiveModule.ConfigurationBuffer[offset + 3] = a[3];
            } 
        }

        /// <summary>
        /// Same layout at 0x1A..0x1D, directly after AddressA.
        /// </summary>
        public int AddressB {
            set {
                byte[] a;
                int offset = 0x1A;
                a = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[offset] = a[0];
                PrimitiveModule.ConfigurationBuffer[offset + 1] = a[1];
                PrimitiveModule.ConfigurationBuffer[offset + 2] = a[2];
                PrimitiveModule.ConfigurationBuffer[offset + 3] = a[3];
            }
        }

        /// <summary>
        /// Same layout at 0x1E..0x21, the last four bytes of the buffer.
        /// </summary>
        public int AddressY {
            set {
                byte[] a;
                int offset = 0x1E;
                a = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[offset] = a[0];
                PrimitiveModule.ConfigurationBuffer[offset + 1] = a[1];
                PrimitiveModule.ConfigurationBuffer[offset + 2] = a[2];
                PrimitiveModule.ConfigurationBuffer[offset + 3] = a[3];
            }
        }

        /// <summary>
        /// Runs before every subclass constructor body. The buffer therefore exists before any
        /// factory sets Type, and subclasses can overwrite the help pages set here.
        /// </summary>
        public Math2ArgsBlockWce()
        {
            PrimitiveModule.ISC = 2;
            // Replaces any earlier buffer with a zero-filled one; Type and the address setters
            // index into it, so they depend on this having run.
            PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];
            Mask = 0;
            MaskAddress = 0;

            Cycles = 0;
            QuantumTime = 0x0;
            StackSegment = 0;
            // Default help pages; AVG, MinMax and OPL replace them in their constructors.
            Help1 = "intro_4operations.htm";
            Help2 = "configuration_math2args.htm";
            Help3 = "";

        }

        /// <summary>
        /// Copies each pin's absolute address into the buffer after the type code. It needs pins A,
        /// B and Y and is separate from the Type setter, so both must run to fill the whole buffer.
        /// </summary>
        public override void AnalyzePinAndFillCfgBuffer()
        {
            AddressA = GetPin("A").AbsoluteAddress;
            AddressB = GetPin("B").AbsoluteAddress;
            AddressY = GetPin("Y").AbsoluteAddress;
        }

        /// <summary>
        /// Spreads pin A's qualifiers to B, Y and onward to other blocks. Only Add, Sub, MinMax and
        /// AVG take part; other subclasses pass the guard and return.
        /// </summary>
        public override void FillPinsbyHMI()
        {
            // Re-entry guard: a chain of neighbouring blocks called below can lead back here.
            // Because the flag stays true for the whole walk, that call returns at once instead of
            // recursing without end.
            if (EUHMIParsed)
                return;
            EUHMIParsed = true;
            // Checked by exact subclass type, so a new block class only gets propagation if it is
            // added to this list.
            if (this is AddBlockWce || this is SubBlockWce || this is MinMaxBlockWce || this is AVGBlockWce)
            { // rule for qualifier propagation
                // A is the source; B and Y are made to match it.
                Pin qualifierParent = GetPin("A");

                Pin tmpPin = GetPin("B");
                SketchBlock.FillPinByPin(tmpPin, qualifierParent);
                // Pin is enumerable, and each pin it yields gets the same qualifiers. If that pin
                // belongs to another block, that block repeats the propagation from its side.
                foreach (Pin pin in tmpPin)
                {
                    SketchBlock.FillPinByPin(pin, qualifierParent);
                    if (pin.Parent != this)
                        pin.Parent.FillPinsbyHMI();
                }

                tmpPin = GetPin("Y");
                SketchBlock.FillPinByPin(tmpPin, qualifierParent);
                foreach (Pin pin in tmpPin)
                {
                    SketchBlock.FillPinByPin(pin, qualifierParent);
                    if (pin.Parent != this)
                        pin.Parent.FillPinsbyHMI();
                }
            }

            // Cleared at the end so a later, separate call can propagate again.
            EUHMIParsed = false;
        }

    }
}
