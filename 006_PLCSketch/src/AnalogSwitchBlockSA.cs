/*
 * Describes an analog switch block with pins A, B, C and a bit pin SEL, and fills an 18-byte
 * configuration buffer from them. Setting Type writes the variant code into the buffer, gives A, B
 * and C one data type, and moves pin B between input and output according to the layout.
 * AnalyzePinAndFillCfgBuffer writes the pins' absolute addresses and the SEL bit mask through the
 * write-only address properties. FillPinsbyHMI copies A's settings onto C, onto B when B is an
 * output, and onto the pins these enumerate, recursing into their blocks with a flag that stops
 * loops. CreateForLibrary adds the pins before setting Type, since the Type setter looks them up
 * by name.
 */
using System;
using System.Collections;
using RalroVio.Controls;
using RalroVio.Forms;
using LorleLor.Serialization;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class AnalogSwitchBlockSA : CodeBlock
    {
        /// <summary>
        /// Keeps only the two low-order bytes of the int, in BitConverter's machine byte order, at
        /// offsets 12 and 13; on a little-endian machine 0x1234 puts 0x34 at 12 and 0x12 at 13.
        /// </summary>
        public int AddressA
        {
            set 
            { 
                byte[] temporal;
                int index = 12;  
                temporal = System.BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[index] = temporal[0];
                PrimitiveModule.ConfigurationBuffer[index + 1] = temporal[1];
            }
        }

        /// <summary>
        /// Same two-byte write as AddressA, at offsets 14 and 15.
        /// </summary>
        public int AddressB
        {
            set
            {
                byte[] temporal;
                int index = 14;
                temporal = System.BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[index] = temporal[0];
                PrimitiveModule.ConfigurationBuffer[index + 1] = temporal[1];
            }
        }

        /// <summary>
        /// Same two-byte write, at offsets 16 and 17, the last two bytes of the 18-byte buffer.
        /// </summary>
        public int AddressC
        { 
            set
            {
                byte[] temporal;
                int index = 16;
                temporal = System.BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[index] = temporal[0];
                PrimitiveModule.ConfigurationBuffer[index + 1] = temporal[1];
            }
        }

        /// <summary>
        /// Same two-byte write, at offsets 9 and 10, just before the SEL mask at 11.
        /// </summary>
        public int AddressSel
        {
            set
            {
                byte[] temporal;
                int index = 9;  
                temporal = System.BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[index] = temporal[0];
                PrimitiveModule.ConfigurationBuffer[index + 1] = temporal[1];
            }
        }

        /// <summary>
        /// Stores a one-hot mask for SEL's bit number: a value of 3 gives 0x08. The shift is done
        /// in int and then cast to byte, so only values 0 to 7 give a set bit.
        /// </summary>
        public byte MaskSel
        {
            set
            {
                int index = 11;
                PrimitiveModule.ConfigurationBuffer[index] = (byte)(1 << value);
            }
        }

        /// <summary>
        /// Size of the configuration buffer; the setters in this class use offsets 8 through 17.
        /// </summary>
        private const int    CONFIG_BUFFER       = 18;

        /// <summary>
        /// Bit 0 of each value selects the layout (0 for AB_C, 1 for A_BC), bit 1 the width (0 for
        /// 8, 2 for 16), 0x0100 or 0x0200 the unsigned or signed form, and 0x1000 or 0x2000 repeats
        /// the layout; for example SW_A_BC_16s is 0x2203.
        /// </summary>
        public enum Types : int
        {
            SW_AB_C_8 =  0,
            SW_AB_C_16 = 2,

            SW_AB_C_8u  = 4352,
            SW_AB_C_16u = 4354,

            SW_AB_C_8s  = 4608,
            SW_AB_C_16s = 4610,


            SW_A_BC_8 =  1,
            SW_A_BC_16 = 3,

            SW_A_BC_8u  = 8449,
            SW_A_BC_16u = 8451,

            SW_A_BC_8s  = 8705,
            SW_A_BC_16s = 8707,      

            // Parts of the values above, as UIAnalogSwitchSA masks them: the AB_C and A_BC layout
            // bits and the width/sign bits.
            R_8s = 0x1000,
            R_1s = 0x2001,
            R_1s_BC = 0x2001,
            /// <summary>
            /// SW_A_BC_16s &amp; TYPE_Mask gives 0x0202, and so does SW_AB_C_16s, since the layout
            /// bits are masked off.
            /// </summary>
            TYPE_Mask = 0x0302,
        }

        /// <summary>
        /// Serialized value of the variant; assigning this field directly skips the pin and buffer
        /// updates that the Type setter makes.
        /// </summary>
        [BinSerializable(300)]
        public Types ExtendedType;

        public Types Type
        {
            get
            {
                return ExtendedType;
            }
            set
            {
                ExtendedType = value;

                Pin.Types type;

                // Only the low byte, holding the layout and width bits, goes to offset 8; the sign
                // bits are not written to the buffer.
                PrimitiveModule.ConfigurationBuffer[8] = (byte)((int)ExtendedType & 0xFF);

                // The plain SW_AB_C_8/16 and SW_A_BC_8/16 values are mapped to their u or s
                // variant, keeping the sign of the current pin types.
                Types t = ExtendedType;
                // Example: SW_AB_C_16 (2) with pin A of type UINTEGER16 becomes 2 | 0x1000 |
                // 0x0100 = 4354, which is SW_AB_C_16u; any other type of A picks the signed form.
                // This reads pin A, so the pins must already exist.
                if (((int)t & 0xFF00) == 0)
                {
                    Pin.Types a = GetPin("A").Type;
                    t = (Types)((int)t | ((((int)t & 1) == 0) ? 0x1000 : 0x2000) | ((a == Pin.Types.UINTEGER8 || a == Pin.Types.UINTEGER16) ? 0x0100 : 0x0200));
                }
                // A value that matches no case leaves the pin types unchanged.
                switch (t)
                {
                    case Types.SW_AB_C_8u:
                    case Types.SW_A_BC_8u:
                        type = Pin.Types.UINTEGER8;

                        GetPin("A").Type = type;
                        GetPin("B").Type = type;
                        GetPin("C").Type = type;
                    break;

                    case Types.SW_AB_C_8s:
                    case Types.SW_A_BC_8s:
                        type = Pin.Types.SINTEGER8;

                        GetPin("A").Type = type;
                        GetPin("B").Type = type;
                        GetPin("C").Type = type;
                        break;

                    case Types.SW_AB_C_16u:
                    case Types.SW_A_BC_16u:
                        type = Pin.Types.UINTEGER16;

                        GetPin("A").Type = type;
                        GetPin("B").Type = type;
                        GetPin("C").Type = type;
                    break;

                    case Types.SW_AB_C_16s:
                    case Types.SW_A_BC_16s:
                        type = Pin.Types.SINTEGER16;

                        GetPin("A").Type = type;
                        GetPin("B").Type = type;
                        GetPin("C").Type = type;
                        break;
                }
                // In the AB_C layout B is a second input that must be connected; in A_BC it
                // becomes an output beside C. The image follows the layout.
                switch(t)
                {
                    case Types.SW_AB_C_8u:
                    case Types.SW_AB_C_16u:
                    case Types.SW_AB_C_8s:
                    case Types.SW_AB_C_16s:
                        Pin pin = GetPin("B");
                        pin.Output          = false;
                        pin.Column          = 0;
                        pin.HaveToConnect   = true;
                        pin.Row             = 2;

                        ImageResource = "IMG_SWITCHA";
                    break;

                    case Types.SW_A_BC_8u:
                    case Types.SW_A_BC_16u:
                    case Types.SW_A_BC_8s:
                    case Types.SW_A_BC_16s:
                        pin = GetPin("B");
                        pin.Output          = true;
                        pin.Column          = 3;
                        pin.HaveToConnect   = false;
                        pin.Row             = 0;

                        ImageResource = "IMG_SWITCHB";
                     break;
                }

                // Every variant gets the same run time of 120.
                TimeToRun = 120;
            }
        }

        /// <summary>
        /// Builds the library template with 16-bit signed pins. The pins are added before Type is
        /// set because the Type setter looks up B by name, and A as well for the plain values.
        /// </summary>
        public static AnalogSwitchBlockSA CreateForLibrary()
        {
            AnalogSwitchBlockSA block;

            block = new AnalogSwitchBlockSA();
            block.Pins = new ArrayList();
            block.Pins.Clear();

            block.Pins.Add(new Pin("A", Pin.Types.SINTEGER16, false, 0, 0, Pin.PinType.InstructionIn));
            block.Pins.Add(new Pin("B", Pin.Types.SINTEGER16, false, 1, 0, Pin.PinType.InstructionIn));
            block.Pins.Add(new Pin("SEL", Pin.Types.BIT, false, 3, 0, Pin.PinType.InstructionIn));
            block.Pins.Add(new Pin("C", Pin.Types.SINTEGER16, true, 1, 3, Pin.PinType.InstructionIn));

            block.BlockShape = Drawable.BlockShapes.FreePosition;
            block.Name = "Switch?";
            block.Type = Types.SW_AB_C_16s;
            block.ImageResource = "IMG_SWITCHA";

            return block;
        }

        /// <summary>
        /// Sets up the primitive module with a zero-filled 18-byte buffer; no pins are created
        /// here, and Type and the fill methods need them.
        /// </summary>
        public AnalogSwitchBlockSA()
        {
            PrimitiveModule.ISC = 16;
            PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];

            Mask = 0;
            MaskAddress = 0;

            Cycles = 0;
            QuantumTime = 0;
            StackSegment = 0;

            Help1 = "intro_analogswitch.htm";
            Help2 = "configuration_analogswitch.htm";
            Help3 = "";
        }

        /// <summary>
        /// Writes each pin's absolute address into its slot, keeping only the low 16 bits of each
        /// address; SEL also gets its bit mask at offset 11.
        /// </summary>
        public override void AnalyzePinAndFillCfgBuffer()
        {
            AddressA = GetPin("A").AbsoluteAddress;
            AddressB = GetPin("B").AbsoluteAddress;
            AddressC = GetPin("C").AbsoluteAddress;

            Pin sel = GetPin("SEL");
            AddressSel = sel.AbsoluteAddress;
            MaskSel = sel.Bit;
        }

        public override void FillPinsbyHMI()
        {
            // EUHMIParsed marks this block as in progress, so a loop of connected blocks that
            // leads back here returns at once instead of recursing without end.
            if (EUHMIParsed)
            {
                return;
            }

            EUHMIParsed = true;

            Pin input = GetPin("A");

            Pin pin = GetPin("B");
            // B takes A's settings only when it is an output, which is the A_BC layout.
            if (pin.Output)
            {
                SketchBlock.FillPinByPin(pin, input);

                // Each pin enumerated from B gets the same settings, and its owning block, when it
                // is another block, passes them on.
                foreach (Pin output in pin)
                {
                    SketchBlock.FillPinByPin(output, input);

                    if (output.Parent != this)
                    {
                        output.Parent.FillPinsbyHMI();
                    }
                }
            }

            pin = GetPin("C");
            SketchBlock.FillPinByPin(pin, input);

            foreach (Pin output in pin)
            {
                SketchBlock.FillPinByPin(output, input);

                if (output.Parent != this)
                {
                    output.Parent.FillPinsbyHMI();
                }
            }

            // Cleared at the end so that a later call runs again.
            EUHMIParsed = false;
        }
    }
}
