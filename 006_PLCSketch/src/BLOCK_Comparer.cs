/*
 * Defines a sortable address record and a comparator block that turns its pin wiring into a
 * 34-byte configuration buffer. Pointer orders itself by Value alone. CreateForLibrary builds a
 * ComparerBlock with seven pins. AnalyzePinAndFillCfgBuffer then reads each pin's type,
 * visibility, absolute address and bit, and writes them through write-only Address and Mask
 * setters into fixed offsets of PrimitiveModule.ConfigurationBuffer. The constructor must run
 * first because it allocates that buffer. FillPinsbyHMI pushes operand A's settings out to B, A-B
 * and the pins reached from them.
 */
using System;
using System.Collections;
using LorleLor.Serialization;
using RalroVio.Controls;
using SelriVo.IO;

namespace PLCSketch
{
    /// <summary>
    /// Serializable address record whose ordering looks only at Value, so two entries with equal
    /// Value but different Length or Reference compare as 0.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class Pointer : IComparable
    {
        [BinSerializable(0)] public int Value;
        [BinSerializable(1)] public int Length;

        [BinSerializable(2)] public int Reference; //Number of address reference

        /// <summary>
        /// Every field starts at zero, so a fresh Pointer prints as "0 0 (0)".
        /// </summary>
        public Pointer()
        {
            Value = Length = Reference = 0;
        }

        /// <summary>
        /// Formats as "Value Length (Reference)", for example "100 4 (2)".
        /// </summary>
        public override String ToString()
        {
            return String.Format("{0} {1} ({2})", Value, Length, Reference);
        }

        /// <summary>
        /// Ordering for sorts: Value 5 against Value 7 gives -1, 7 against 5 gives 1, and equal
        /// values give 0.
        /// </summary>
        public int CompareTo(object obj)
        {
            if (obj is Pointer)
            {
                var p = (Pointer) obj;
                if (Value > p.Value)
                    return 1;
                if (Value < p.Value)
                    return -1;
                return 0;
            }
            // Anything that is not a Pointer, including null, makes this instance compare as
            // greater.
            return 1;
        }
    }

    /// <summary>
    /// Comparator block with inputs A, B and E and outputs A=B, A&gt;B, A&lt;B and A-B. Its buffer
    /// holds 3-byte addresses, some followed by a one-byte bit mask.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class ComparerBlock : CodeBlock
    {
        private const int CONFIG_BUFFER = 34; //Length of the configuration buffer

        #region Properties

        /// <summary>
        /// Visibility of the A-B output. AnalyzePinAndFillCfgBuffer reads the same Hide flag to
        /// decide whether A-B gets a real address or zero.
        /// </summary>
        public bool Result
        {
            get { return !GetPin("A-B").Hide; }
            set { GetPin("A-B").Hide = !value; }
        }

        /// <summary>
        /// Visibility of E. A hidden E is later rewired to the dummy true address, so the block
        /// then runs with no enable condition.
        /// </summary>
        public bool Enable
        {
            get { return !GetPin("E").Hide; }
            set { GetPin("E").Hide = !value; }
        }


        /// <summary>
        /// Reads A's type but writes A, B and A-B together, so operands and difference share one
        /// type. The A-B type is the one that selects the type code in byte 8.
        /// </summary>
        public Pin.Types Type
        {
            get { return GetPin("A").Type; }
            set
            {
                GetPin("A").Type = value;
                GetPin("B").Type = value;
                GetPin("A-B").Type = value;
            }
        }

        #endregion

        #region Address

        /// <summary>
        /// Address of the operator "A"
        /// </summary>
        public int AddressA
        {
            // Like every address setter here, keeps only the three low bytes. On a little-endian
            // machine 0x012345 becomes 45 23 01 at offsets 13 to 15, and a fourth byte is dropped.
            set
            {
                byte[] tmp;
                var start = 13;
                tmp = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[start] = tmp[0];
                PrimitiveModule.ConfigurationBuffer[start + 1] = tmp[1];
                PrimitiveModule.ConfigurationBuffer[start + 2] = tmp[2];
            }
        }


        /// <summary>
        /// Address of the operator "B"
        /// </summary>
        public int AddressB
        {
            set
            {
                byte[] tmp;
                int start = 16;
                tmp = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[start] = tmp[0];
                PrimitiveModule.ConfigurationBuffer[start + 1] = tmp[1];
                PrimitiveModule.ConfigurationBuffer[start + 2] = tmp[2];
            }
        }

        /// <summary>
        /// Address of the result "AB"
        /// </summary>
        public int AddressAB
        {
            set
            {
                byte[] tmp;
                int start = 19;
                tmp = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[start] = tmp[0];
                PrimitiveModule.ConfigurationBuffer[start + 1] = tmp[1];
                PrimitiveModule.ConfigurationBuffer[start + 2] = tmp[2];
            }
        }


        /// <summary>
        /// Address of the result "A>B"
        /// </summary>
        public int AddressGreater
        {
            set
            {
                byte[] tmp;
                int start = 22;
                tmp = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[start] = tmp[0];
                PrimitiveModule.ConfigurationBuffer[start + 1] = tmp[1];
                PrimitiveModule.ConfigurationBuffer[start + 2] = tmp[2];
            }
        }

        /// <summary>
        /// Turns a bit number into a one-bit mask at byte 25: bit 3 stores 0x08. A bit number of 8
        /// or more shifts past the byte, and the cast stores 0.
        /// </summary>
        public byte MaskGreater
        {
            set { PrimitiveModule.ConfigurationBuffer[25] = (byte) (1 << value); }
        }

        /// <summary>
        /// Address of the result "A<B"
        /// </summary>
        public int AddressLess
        {
            set
            {
                byte[] tmp;
                int start = 26;
                tmp = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[start] = tmp[0];
                PrimitiveModule.ConfigurationBuffer[start + 1] = tmp[1];
                PrimitiveModule.ConfigurationBuffer[start + 2] = tmp[2];
            }
        }

        public byte MaskLess
        {
            set { PrimitiveModule.ConfigurationBuffer[29] = (byte) (1 << value); }
        }

        /// <summary>
        /// Address of the result "A==B"
        /// </summary>
        public int AddressEqual
        {
            set
            {
                byte[] tmp;
                int start = 30;
                tmp = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[start] = tmp[0];
                PrimitiveModule.ConfigurationBuffer[start + 1] = tmp[1];
                PrimitiveModule.ConfigurationBuffer[start + 2] = tmp[2];
            }
        }

        public byte MaskEqual
        {
            set { PrimitiveModule.ConfigurationBuffer[33] = (byte) (1 << value); }
        }

        /// <summary>
        /// Address of the Enable Pin
        /// </summary>
        public int AddressE
        {
            set
            {
                byte[] tmp;
                int start = 9;
                tmp = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[start] = tmp[0];
                PrimitiveModule.ConfigurationBuffer[start + 1] = tmp[1];
                PrimitiveModule.ConfigurationBuffer[start + 2] = tmp[2];
            }
        }

        /// <summary>
        /// Enable mask at byte 12, directly after the enable address at 9 to 11.
        /// </summary>
        public byte MaskE
        {
            set { PrimitiveModule.ConfigurationBuffer[12] = (byte) (1 << value); }
        }

        #endregion

        /// <summary>
        /// All Address and Mask setters index into the buffer allocated here, so it must exist
        /// before any of them run.
        /// </summary>
        public ComparerBlock()
        {
            PrimitiveModule.ISC = 1;
            // 34 bytes cover offsets 0 to 33; the last one is MaskEqual at 33.
            PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];
            Mask = 0x00;
            MaskAddress = 0x00;
            Cycles = 0;
            QuantumTime = 0;
            StackSegment = 0;
            TimeToRun = 250;
            Help1 = "intro_comparer.htm";
            Help2 = "configuration_comparer.htm";
            Help3 = "";
        }


        /// <summary>
        /// Create for library ComparerBlock
        /// </summary>
        /// <returns>ComparerBlock</returns>
        public static ComparerBlock CreateForLibrary()
        {
            var ret = new ComparerBlock();
            // A fresh list replaces whatever Pins held, and the pins are then added at fixed grid
            // positions.
            ret.Pins = new ArrayList();
            ret.Pins.Clear();
            ret.Pins.Add(new Pin("A", Pin.Types.Integer, false, 0, 0));
            ret.Pins.Add(new Pin("B", Pin.Types.Integer, false, 2, 0));
            ret.Pins.Add(new Pin("E", Pin.Types.Bit, false, 4, 0));
            // The result pins pass true as the third argument, where the inputs pass false.
            ret.Pins.Add(new Pin("A=B", Pin.Types.Bit, true, 0, 4));
            ret.Pins.Add(new Pin("A>B", Pin.Types.Bit, true, 1, 4));
            ret.Pins.Add(new Pin("A<B", Pin.Types.Bit, true, 2, 4));
            ret.Pins.Add(new Pin("A-B", Pin.Types.Integer, true, 4, 4));
            ret.BlockShape = Drawable.BlockShapes.SlantedLeft;
            ret.Name = "Comparator?";
            ret.ImageResource = "IMG_CMP";
            ret.Identifier = 101;
            // The three bit results may stay unconnected; A-B keeps its default requirement.
            ret.GetPin("A<B").HaveToConnect = false;
            ret.GetPin("A>B").HaveToConnect = false;
            ret.GetPin("A=B").HaveToConnect = false;
            return ret;
        }

        /// <summary>
        /// Analyze pins
        /// Fill the configuration buffer
        /// </summary>
        public override void AnalyzePinAndFillCfgBuffer()
        {
            // Clear byte 8 first, because the type code and flag below are OR-ed in and would
            // otherwise keep bits from an earlier call.
            PrimitiveModule.ConfigurationBuffer[8] = 0;
            var pin = GetPin("A-B");
            // Any type not listed here leaves the code at 0, the same as UInt.
            switch (pin.Type)
            {
                case Pin.Types.Integer:
                    PrimitiveModule.ConfigurationBuffer[8] |= 2;
                    break;
                case Pin.Types.UDint:
                    PrimitiveModule.ConfigurationBuffer[8] |= 10;
                    break;
                case Pin.Types.Dint:
                    PrimitiveModule.ConfigurationBuffer[8] |= 1;
                    break;
                case Pin.Types.Real:
                    PrimitiveModule.ConfigurationBuffer[8] |= 9;
                    break;
                case Pin.Types.UInt:
                    PrimitiveModule.ConfigurationBuffer[8] |= 0;
                    break;
                case Pin.Types.Byte:
                    PrimitiveModule.ConfigurationBuffer[8] |= 8;
                    break;
            }
            //Address of "AB", only if it's not hided
            if (!pin.Hide)
            {
                // None of the type codes 0, 1, 2, 8, 9 or 10 use bit 0x04, so this flag stays
                // independent of the type. An Integer A-B that is shown leaves byte 8 at 0x02; a
                // hidden one ends at 0x06.
                PrimitiveModule.ConfigurationBuffer[8] &= 0xFB; //take away the mask
                AddressAB = pin.AbsoluteAddress;
            }
            else
            {
                PrimitiveModule.ConfigurationBuffer[8] |= 0x04; //Set the mask if the pins is not connect
                // With A-B hidden, its address slot is written as zero.
                AddressAB = 0;
            }

            // Operand addresses are written whether or not the pins are connected.
            AddressA = GetPin("A").AbsoluteAddress;
            AddressB = GetPin("B").AbsoluteAddress;

            pin = GetPin("E");
            // The hidden enable's Pin object itself is changed, so its AbsoluteAddress and Bit
            // keep the dummy values after this call.
            if (pin.Hide)
            {
                pin.AbsoluteAddress = DummyTrueAddress;
                pin.Bit = DummyTrueBit;
            }
            AddressE = pin.AbsoluteAddress;
            MaskE = pin.Bit;

            //Address of the result
            pin = GetPin("A<B");
            // All three results are written regardless of visibility, from whatever address and
            // bit each pin carries.
            AddressLess = pin.AbsoluteAddress;
            MaskLess = pin.Bit;

            pin = GetPin("A>B");
            AddressGreater = pin.AbsoluteAddress;
            MaskGreater = pin.Bit;

            pin = GetPin("A=B");
            AddressEqual = pin.AbsoluteAddress;
            MaskEqual = pin.Bit;
        }

        /// <summary>
        /// Update all the pins of the block
        /// </summary>
        public override void FillPinsbyHMI()
        {
            // A is passed as the origin for B, for every pin enumerated from B, and then the same
            // is done for A-B.
            Pin origin = GetPin("A");
            var destination = GetPin("B");
            FillPinByPin(destination, origin);
            foreach (Pin pin in destination)
            {
                FillPinByPin(pin, origin);
                // A pin owned by another block makes that block refresh its own pins too, which
                // spreads the change across connected blocks.
                if (pin.Parent != this)
                    pin.Parent.FillPinsbyHMI();
            }
            destination = GetPin("A-B");
            FillPinByPin(destination, origin);
            foreach (Pin pin in destination)
            {
                FillPinByPin(pin, origin);
                if (pin.Parent != this)
                    pin.Parent.FillPinsbyHMI();
            }
        }
    }
}
