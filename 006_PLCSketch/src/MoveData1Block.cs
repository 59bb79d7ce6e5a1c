/*
 * Configures a PLC data-move function block in one of eight variants and packs its settings into a
 * 37-byte configuration buffer. CreateForLibrary builds the pin list for a chosen variant, always
 * with E first and ET second, and records the variant in MoveDataType. TypeData then reads or sets
 * the element type through that variant's table pins. When the program is built,
 * AnalyzePinAndFillCfgBuffer reads each pin's resolved address and bit and writes them through
 * write-only setters, each of which owns a fixed byte range of
 * PrimitiveModule.ConfigurationBuffer, then sets the flag bits in bytes 8 and 9. Length or slice
 * problems are reported through App.AddError instead of being thrown, and the flag bits are still
 * written afterward.
 */
using System;
using System.Collections;
using System.Text;
using System.Windows.Forms;
using System.Xml.Serialization;
using LorleLor.Serialization;
using RalroVio.Controls;
using PLCSketch;
using SelriVo.IO;

namespace PLCSketch
{
 	/// <summary>
 	/// One block class covers all eight move variants. MoveDataType selects the pin set, the pins
 	/// TypeData reads, and how AnalyzePinAndFillCfgBuffer fills the buffer. Only MoveDataType,
 	/// SliceL and SliceIndex are marked for binary serialization; the buffer itself is rebuilt from
 	/// pins each time.
 	/// </summary>
 	[FileVersion("CFG_V01")]
    public class MoveData1Block : CodeBlock
    {
        /// <summary>
        /// Size of the configuration buffer the constructor allocates. The highest byte any setter
        /// writes is index 36, the second byte of TableLen, so this size must stay at least 37.
        /// </summary>
        protected const int CONFIG_BUFFER = 37;
        /// <summary>
        /// The numeric values are not written into the buffer directly. AnalyzePinAndFillCfgBuffer
        /// maps each variant onto the two low mode bits of byte 8 on its own.
        /// </summary>
        public enum MoveDataTypes
        {
            MOVE = 0,
            MOVECLOCKED = 1,
            TABLESEQUENCER = 2,
            FILLER = 3,
            SELECTOR = 4,
            SELECTORCLOCKED = 5,
            COMPRESSOR = 6,
            SLICER = 7,
        }

        private MoveDataTypes m_moveDataType;

        /// <summary>
        /// Serialized under tag 300. Set it only together with a matching pin list, as
        /// CreateForLibrary does, because TypeData and the build step look pins up by the names
        /// each variant expects.
        /// </summary>
        [BinSerializable(300)]
        public MoveDataTypes MoveDataType
        {
            get
            {
                return m_moveDataType;
            }
            set
            {
                m_moveDataType = value;
            }
        }


        /// <summary>
        /// Element data type of the block. It is read from and written to the table pins, so it
        /// always reflects the current pins rather than a stored field.
        /// </summary>
        public Pin.Types TypeData
        {
            get
            {
                // The ROW flag is masked off, so the getter returns the element type, not the
                // array type. Table-based variants read TBL; the X-to-Y variants read TBLX.
                switch (MoveDataType)
                {
                    case MoveDataTypes.SELECTOR:
                    case MoveDataTypes.SELECTORCLOCKED:
                    case MoveDataTypes.TABLESEQUENCER:
                    case MoveDataTypes.FILLER:
                        return (GetPin("TBL").Type & ~Pin.Types.ROW);

                    case MoveDataTypes.MOVE:
                    case MoveDataTypes.MOVECLOCKED:
                    case MoveDataTypes.COMPRESSOR:
                    case MoveDataTypes.SLICER:
                        // A SampleAndHoldBlock subclass carries its data on a pin named X rather
                        // than TBLX, so that derived type is checked first.
                        if (this is SampleAndHoldBlock)
                            return (GetPin("X").Type & ~Pin.Types.ROW);
                        else
                            return (GetPin("TBLX").Type & ~Pin.Types.ROW);
                    // Reached only for a MoveDataType value outside the enum.
                    default:
                        return Pin.Types.BOOL;
                }
            }
            set
            {
                // Array pins receive the value unchanged, while scalar pins (Y, X) receive it with
                // ROW cleared. A caller should therefore pass the array form of the type. A value
                // outside the enum changes no pin.
                switch (MoveDataType)
                {
                    case MoveDataTypes.TABLESEQUENCER:
                        GetPin("TBL").Type = value;
                        GetPin("Y").Type = value & ~Pin.Types.ROW;
                        break;

                    case MoveDataTypes.FILLER:
                        GetPin("X").Type = value & ~Pin.Types.ROW;
                        GetPin("TBL").Type = value;
                        break;

                    // MOVE, MOVECLOCKED, COMPRESSOR and SLICER both source and destination are
                    // arrays, so both get the full value.
                    case MoveDataTypes.MOVE:
                    case MoveDataTypes.MOVECLOCKED:
                    case MoveDataTypes.COMPRESSOR:
                        GetPin("TBLX").Type = value;
                        GetPin("TBLY").Type = value;
                        break;

                    case MoveDataTypes.SELECTOR:
                    case MoveDataTypes.SELECTORCLOCKED:
                        GetPin("TBL").Type = value;
                        GetPin("Y").Type = value & ~Pin.Types.ROW;
                        break;

                    case MoveDataTypes.SLICER:
                        GetPin("TBLX").Type = value;
                        GetPin("TBLY").Type = value;
                        break;
                }
            }
        }

        /// <summary>
        /// Bit 0 of byte 9 marks a negated E input. The else branch clears only that bit, leaving
        /// bits 1 to 7 as they were.
        /// </summary>
        public bool NegateE
        {
            set
            {
                if (value)
                    PrimitiveModule.ConfigurationBuffer[9] |= 0x01;
                else
                    PrimitiveModule.ConfigurationBuffer[9] &= 0xFE;
            }
        }

        /// <summary>
        /// Bit 1 of byte 9 marks a negated ET input. It is cleared with mask 0xFD.
        /// </summary>
        public bool NegateET
        {
            set
            {
                if (value)
                    PrimitiveModule.ConfigurationBuffer[9] |= 0x02;
                else
                    PrimitiveModule.ConfigurationBuffer[9] &= 0xFD;
            }
        }

        /// <summary>
        /// Bit 2 of byte 9. The build step sets it when the index slot (bytes 17 to 19) holds a
        /// constant, and clears it when the slot holds the INDEX or OFFSET pin's address.
        /// </summary>
        public bool IndexInternal
        {
            set
            {
                if (value)
                    PrimitiveModule.ConfigurationBuffer[9] |= 0x04;
                else
                    PrimitiveModule.ConfigurationBuffer[9] &= 0xFB;
            }
        }

        /// <summary>
        /// Bit 3 of byte 9. It is set in every variant except SLICER; there it is cleared and the L
        /// slot receives the L pin's address instead of a count.
        /// </summary>
        public bool LInternal
        {
            set
            {
                if (value)
                    PrimitiveModule.ConfigurationBuffer[9] |= 0x08;
                else
                    PrimitiveModule.ConfigurationBuffer[9] &= 0xF7;
            }
        }

        /// <summary>
        /// Writes the E pin's address into bytes 10 to 12. Only the first three bytes of
        /// BitConverter.GetBytes are kept. On a little-endian host these are the low 24 bits, so an
        /// address at or above 2^24 loses its top byte.
        /// </summary>
        public int AddressE
        {
            set
            {
                byte[] a;
                int i = 0;

                a = System.BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[10 + i] = a[0];
                PrimitiveModule.ConfigurationBuffer[10 + i + 1] = a[1];
                PrimitiveModule.ConfigurationBuffer[10 + i + 2] = a[2];
            }
        }

        /// <summary>
        /// Byte 13 holds the E bit as a one-hot mask. For example, bit 3 gives 1 &lt;&lt; 3 = 0x08;
        /// bit numbers from 8 upward do not fit in the byte and truncate.
        /// </summary>
        public byte MaskE
        {
            set
            {
                PrimitiveModule.ConfigurationBuffer[13] = (byte)(1 << value);
            }
        }

        /// <summary>
        /// The clock address goes at offset 10 + 21, that is bytes 31 to 33. Byte 30 is not written
        /// by any member here.
        /// </summary>
        public int AddressCLK
        {
            set
            {
                byte[] a;
                int i = 21;

                a = System.BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[10 + i] = a[0];
                PrimitiveModule.ConfigurationBuffer[10 + i + 1] = a[1];
                PrimitiveModule.ConfigurationBuffer[10 + i + 2] = a[2];
            }
        }

        /// <summary>
        /// Byte 34 is the one-hot mask for the clock bit, built the same way as MaskE.
        /// </summary>
        public byte MaskCLK
        {
            set
            {
                PrimitiveModule.ConfigurationBuffer[34] = (byte)(1 << value);
            }
        }

        /// <summary>
        /// Source address, bytes 14 to 16. In FILLER it receives the scalar X pin; in the other
        /// variants it receives the source table.
        /// </summary>
        public int AddressX
        {
            set
            {
                byte[] a;
                int i = 4;

                a = System.BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[10 + i] = a[0];
                PrimitiveModule.ConfigurationBuffer[10 + i + 1] = a[1];
                PrimitiveModule.ConfigurationBuffer[10 + i + 2] = a[2];
            }
        }

        /// <summary>
        /// Destination address, bytes 23 to 25. In FILLER it receives the table; in TABLESEQUENCER
        /// and the selectors it receives the scalar Y.
        /// </summary>
        public int AddressY
        {
            set
            {
                byte[] a;
                int i = 13;

                a = System.BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[10 + i] = a[0];
                PrimitiveModule.ConfigurationBuffer[10 + i + 1] = a[1];
                PrimitiveModule.ConfigurationBuffer[10 + i + 2] = a[2];
            }
        }

        /// <summary>
        /// ET pin address, bytes 26 to 28.
        /// </summary>
        public int AddressET
        {
            set
            {
                byte[] a;
                int i = 16;

                a = System.BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[10 + i] = a[0];
                PrimitiveModule.ConfigurationBuffer[10 + i + 1] = a[1];
                PrimitiveModule.ConfigurationBuffer[10 + i + 2] = a[2];
            }
        }

        /// <summary>
        /// Byte 29 is the one-hot mask for the ET bit.
        /// </summary>
        public byte MaskET
        {
            set
            {
                PrimitiveModule.ConfigurationBuffer[29] = (byte)(1 << value);
            }
        }

        /// <summary>
        /// Bytes 20 to 22. Despite the name, most variants store an element count here (the table
        /// length, 1, or SliceL), and only SLICER stores a pin address.
        /// </summary>
        public int AddressL
        {
            set
            {
                byte[] a;
                int i = 10;

                a = System.BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[10 + i] = a[0];
                PrimitiveModule.ConfigurationBuffer[10 + i + 1] = a[1];
                PrimitiveModule.ConfigurationBuffer[10 + i + 2] = a[2];
            }
        }

        /// <summary>
        /// Number of elements COMPRESSOR copies, serialized under tag 301. It must be at least 1,
        /// no larger than TBLY's length, and fit after SliceIndex within TBLX.
        /// </summary>
        [BinSerializable(301)]
        public ushort SliceL;

        /// <summary>
        /// Constant start index for COMPRESSOR, serialized under tag 302. It is written into the
        /// index slot with IndexInternal set.
        /// </summary>
        [BinSerializable(302)]
        public ushort SliceIndex;

        /// <summary>
        /// Bytes 17 to 19. Depending on IndexInternal, this holds either a constant (0 or
        /// SliceIndex) or the address of the INDEX or OFFSET pin.
        /// </summary>
        public int AddressIndex
        {
            set
            {
                byte[] a;
                int i = 7;

                a = System.BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[10 + i] = a[0];
                PrimitiveModule.ConfigurationBuffer[10 + i + 1] = a[1];
                PrimitiveModule.ConfigurationBuffer[10 + i + 2] = a[2];
            }
        }

        /// <summary>
        /// Table length in bytes 35 and 36, which are the last two bytes of the buffer. Callers
        /// cast pin lengths to ushort, so lengths above 65535 wrap.
        /// </summary>
        public ushort TableLen
        {
            set
            {
                byte[] a;
                int i = 25;

                a = System.BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[10 + i] = a[0];
                PrimitiveModule.ConfigurationBuffer[10 + i + 1] = a[1];
            }
        }

        /// <summary>
        /// Allocates a fresh zero-filled buffer, so each setter starts from zero bits. The defaults
        /// SliceL = 1 and SliceIndex = 0 pass the COMPRESSOR slice check for any non-empty pair of
        /// tables.
        /// </summary>
        public MoveData1Block()
            : base()
        {
            // Must run before any setter is used, because every setter indexes this array
            // directly.
            PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];
            Mask = 0;
            SliceL = 1;
            SliceIndex = 0;
            MaskAddress = 0;
            Cycles = 0;
            QuantumTime = 0;
            StackSegment = 0;
            PrimitiveModule.ISC = 12;
            Help1 = @"intro_movearray.htm";
            Help2 = @"configuration_movearray.htm";
            Help3 = @"";
        }

        /// <summary>
        /// Builds a library instance of one variant. Every case appends ET right after E, which is
        /// why the build step can fetch ET as Pins[1]. Pin names must match the GetPin lookups in
        /// TypeData and AnalyzePinAndFillCfgBuffer.
        /// </summary>
        public static MoveData1Block CreateForLibrary(MoveDataTypes type)
        {
            MoveData1Block newMove;

            newMove = new MoveData1Block();
            // The constructor's pin list is replaced with a new empty list, so only the pins added
            // below exist.
            newMove.Pins = new ArrayList();
            newMove.Pins.Clear();
            newMove.Pins.Add(new Pin("E", Pin.Types.BOOL, false, 3, 0, Pin.PinType.INPUT));

            // For a type outside the enum no case matches, and the block keeps only the E pin.
            switch (type)
            {
                case MoveDataTypes.MOVE:
                    newMove.Pins.Add(new Pin("ET", Pin.Types.BOOL, true, 2, 3, Pin.PinType.INPUT));
                    newMove.Pins.Add(new Pin("TBLX", Pin.Types.REAL_ARRAY, false, 0, 0, Pin.PinType.INPUT));
                    newMove.Pins.Add(new Pin("TBLY", Pin.Types.REAL_ARRAY, true, 0, 3, Pin.PinType.INPUT));
                    // Each variant marks its output table (TBLY or TBL) as required to be
                    // connected. Scalar Y outputs are not marked.
                    newMove.GetPin("TBLY").HaveToConnect = true;
                    newMove.Name = "Move?";
                    break;

                case MoveDataTypes.MOVECLOCKED:
                    newMove.Pins.Add(new Pin("ET", Pin.Types.BOOL, true, 2, 3, Pin.PinType.INPUT));
                    newMove.Pins.Add(new Pin("START", Pin.Types.BOOL, false, 2, 0, Pin.PinType.CLOCK));
                    newMove.Pins.Add(new Pin("TBLX", Pin.Types.REAL_ARRAY, false, 0, 0, Pin.PinType.INPUT));
                    newMove.Pins.Add(new Pin("TBLY", Pin.Types.REAL_ARRAY, true, 0, 3, Pin.PinType.INPUT));
                    newMove.GetPin("TBLY").HaveToConnect = true;
                    newMove.Name = "Move?";
                    break;

                case MoveDataTypes.TABLESEQUENCER:
                    newMove.Pins.Add(new Pin("ET", Pin.Types.BOOL, true, 2, 3, Pin.PinType.INPUT));
                    newMove.Pins.Add(new Pin("OFFSET", Pin.Types.INTEGER, false, 1, 0, Pin.PinType.INPUT));
                    newMove.Pins.Add(new Pin("CLK", Pin.Types.BOOL, false, 2, 0, Pin.PinType.CLOCK));
                    newMove.Pins.Add(new Pin("TBL", Pin.Types.REAL_ARRAY, false, 0, 0, Pin.PinType.INPUT));
                    newMove.Pins.Add(new Pin("Y", Pin.Types.REAL, true, 0, 3, Pin.PinType.INPUT));
                    newMove.GetPin("TBL").HaveToConnect = true;
                    newMove.Name = "TableSequencer?";
                    break;

                case MoveDataTypes.FILLER:
                    newMove.Pins.Add(new Pin("ET", Pin.Types.BOOL, true, 2, 3, Pin.PinType.INPUT));
                    newMove.Pins.Add(new Pin("CLK", Pin.Types.BOOL, false, 2, 0, Pin.PinType.CLOCK));
                    newMove.Pins.Add(new Pin("X", Pin.Types.REAL, false, 0, 0, Pin.PinType.INPUT));
                    newMove.Pins.Add(new Pin("TBL", Pin.Types.REAL_ARRAY, true, 0, 3, Pin.PinType.INPUT));
                    newMove.GetPin("TBL").HaveToConnect = true;
                    newMove.Name = "Filler?";
                    break;

                case MoveDataTypes.SELECTOR:
                    newMove.Pins.Add(new Pin("ET", Pin.Types.BOOL, true, 2, 3, Pin.PinType.INPUT));
                    newMove.Pins.Add(new Pin("INDEX", Pin.Types.INTEGER, false, 1, 0, Pin.PinType.INPUT));
                    newMove.Pins.Add(new Pin("TBL", Pin.Types.REAL_ARRAY, false, 0, 0, Pin.PinType.INPUT));
                    newMove.Pins.Add(new Pin("Y", Pin.Types.REAL, true, 0, 3, Pin.PinType.INPUT));
                    newMove.GetPin("TBL").HaveToConnect = true;
                    newMove.Name = "SelectIndex?";
                    break;

                case MoveDataTypes.SELECTORCLOCKED:
                    newMove.Pins.Add(new Pin("ET", Pin.Types.BOOL, true, 2, 3, Pin.PinType.INPUT));
                    newMove.Pins.Add(new Pin("INDEX", Pin.Types.INTEGER, false, 1, 0, Pin.PinType.INPUT));
                    newMove.Pins.Add(new Pin("START", Pin.Types.BOOL, false, 2, 0, Pin.PinType.CLOCK));
                    newMove.Pins.Add(new Pin("TBL", Pin.Types.REAL_ARRAY, false, 0, 0, Pin.PinType.INPUT));
                    newMove.Pins.Add(new Pin("Y", Pin.Types.REAL, true, 0, 3, Pin.PinType.INPUT));
                    newMove.GetPin("TBL").HaveToConnect = true;
                    newMove.Name = "SelectIndex?";
                    break;

                case MoveDataTypes.COMPRESSOR:
                    newMove.Pins.Add(new Pin("ET", Pin.Types.BOOL, true, 2, 3, Pin.PinType.INPUT));
                    newMove.Pins.Add(new Pin("TBLX", Pin.Types.REAL_ARRAY, false, 0, 0, Pin.PinType.INPUT));
                    newMove.Pins.Add(new Pin("TBLY", Pin.Types.REAL_ARRAY, true, 0, 3, Pin.PinType.INPUT));
                    newMove.GetPin("TBLY").HaveToConnect = true;
                    newMove.Name = "Compressor?";
                    break;
                case MoveDataTypes.SLICER:
                    newMove.Pins.Add(new Pin("ET", Pin.Types.BOOL, true, 2, 3, Pin.PinType.INPUT));
                    newMove.Pins.Add(new Pin("TBLX", Pin.Types.REAL_ARRAY, false, 0, 0, Pin.PinType.INPUT));
                    newMove.Pins.Add(new Pin("TBLY", Pin.Types.REAL_ARRAY, true, 0, 3, Pin.PinType.INPUT));
                    newMove.Pins.Add(new Pin("INDEX", Pin.Types.INTEGER, false, 1, 0, Pin.PinType.INPUT));
                    newMove.Pins.Add(new Pin("L", Pin.Types.INTEGER, false, 2, 0, Pin.PinType.INPUT));
                    newMove.GetPin("TBLY").HaveToConnect = true;
                    newMove.Name = "Slicer?";
                    break;
            }
            // Set after the pins exist, so TypeData can resolve the pins for this variant as soon
            // as the method returns.
            newMove.MoveDataType = type;
            newMove.BlockShape = Drawable.BlockShapes.RECTANGULAR;
            return newMove;
        }

        /// <summary>
        /// Fills the configuration buffer from the resolved pin addresses. It must run after those
        /// addresses and lengths are known. It handles E and ET, then the data-type bits, then the
        /// variant-specific slots and mode bits. Errors are queued with App.AddError and the
        /// remaining writes still happen, so a failing case can leave earlier values in the address
        /// slots.
        /// </summary>
        public override void AnalyzePinAndFillCfgBuffer()
        {
            Pin p;

            p = GetPin("E");
            // A hidden E is tied to the shared always-true location. The pin's own address and bit
            // are overwritten too, so later reads of the pin see the dummy.
            if (p.Hide)
            {
                AddressE = DummyTrueAddress;
                MaskE = DummyTrueBit;
                p.AbsoluteAddress = DummyTrueAddress;
                p.Bit = DummyTrueBit;
            }
            else
            {
                AddressE = p.AbsoluteAddress;
                MaskE = p.Bit;
            }
            // Runs in both branches, so a hidden pin still gets its negation bit cleared or set.
            NegateE = (p.Shape == Pin.PinType.NEGATIVE);

            // ET is taken by position, relying on CreateForLibrary's order, not by name.
            p = (Pin)Pins[1];
            if (p.Hide)
            {
                // When ET is hidden, its address points at DummyTrueAddress but its mask byte is
                // written as 0. The pin still records DummyTrueBit.
                AddressET = DummyTrueAddress;
                MaskET = 0;
                p.AbsoluteAddress = DummyTrueAddress;
                p.Bit = DummyTrueBit;
            }
            else
            {
                AddressET = p.AbsoluteAddress;
                MaskET = p.Bit;
            }
            NegateET = (p.Shape == Pin.PinType.NEGATIVE);

            // In byte 8 this clears bits 2 and 3, clears the type field in bits 4 and 5, and sets
            // bits 6 and 7. Types not listed below leave the type field at 00, the same as
            // INTEGER8.
            PrimitiveModule.ConfigurationBuffer[8] &= 0xF3;
            PrimitiveModule.ConfigurationBuffer[8] &= 0xCF;
            PrimitiveModule.ConfigurationBuffer[8] |= 0xC0;

            // Type field examples: INTEGER gives bits 4 and 5 = 11 (0x30), REAL gives 01 (0x10),
            // and INTEGER8 gives 00.
            switch (TypeData)
            {
                case Pin.Types.INTEGER:
                case Pin.Types.INTEGER_BIG:
                    PrimitiveModule.ConfigurationBuffer[8] |= 0x30;
                    break;
                case Pin.Types.REAL:
                case Pin.Types.REAL32:
                    PrimitiveModule.ConfigurationBuffer[8] |= 0x10;
                    break;
                case Pin.Types.INTEGER8:
                case Pin.Types.INTEGER8_BIG:
                    PrimitiveModule.ConfigurationBuffer[8] |= 0x00;
                    break;
            }

            // These are defaults for the variant switch below. Each case overrides the one it uses
            // differently.
            IndexInternal = false;
            LInternal = true;
            // Each case clears the mode bits 0 and 1 of byte 8 with 0xFC and then sets them. MOVE,
            // SELECTOR, SLICER and COMPRESSOR use 0; MOVECLOCKED and SELECTORCLOCKED use 1;
            // TABLESEQUENCER uses 2; FILLER uses 3.
            switch (MoveDataType)
            {
                //Table Sequencer
                //Offset+Index -> Y
                case MoveDataTypes.TABLESEQUENCER:
                    // OFFSET is a pin, so its address is stored while IndexInternal stays false.
                    p = GetPin("OFFSET");
                    AddressIndex = p.AbsoluteAddress;
                    p = GetPin("CLK");
                    AddressCLK = p.AbsoluteAddress;
                    MaskCLK = p.Bit;
                    p = GetPin("TBL");
                    // A table length of 0 reports an undefined array. X, Y and L are then left
                    // unwritten, but the clock and index slots above are already set.
                    if (p.Len > 0)
                    {
                        TableLen = (ushort)p.Len;
                        AddressX = p.AbsoluteAddress;
                        // With LInternal set, the L slot carries the table length itself, for
                        // example 8 for an 8-element table.
                        AddressL = p.Len;
                        p = GetPin("Y");
                        AddressY = p.AbsoluteAddress;
                    }
                    else
                        App.AddError(new Error(App.Resources.GetString("REBUILD_ERROR_ARRAYUNDFINED"),
                            string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPROGRAM"), ((Program)Diagram.Parent).PLC.Name, ((Program)Diagram.Parent).PLC.Code, ((Program)Diagram.Parent).Name, Diagram.Name),
                            new FBDMessageFinder(p.PinLocation, ((Program)Diagram.Parent).PLC.Name, ((Program)Diagram.Parent).Name, Diagram.Name)));
                    PrimitiveModule.ConfigurationBuffer[8] &= 0xFC;
                    PrimitiveModule.ConfigurationBuffer[8] |= 0x02;
                    // Bit 4 of byte 9 is set only for this variant, and nothing in this method
                    // clears it.
                    PrimitiveModule.ConfigurationBuffer[9] |= 0x10;
                    break;

                //Filler
                //X -> Table[Index]
                case MoveDataTypes.FILLER:
                    // The index is the constant 0 rather than a pin.
                    IndexInternal = true;
                    AddressIndex = 0;
                    p = GetPin("CLK");
                    AddressCLK = p.AbsoluteAddress;
                    MaskCLK = p.Bit;
                    p = GetPin("TBL");
                    if (p.Len > 0)
                    {
                        TableLen = (ushort)p.Len;
                        // The direction is reversed compared with the other variants: the table is
                        // the destination slot and X is the source.
                        AddressY = p.AbsoluteAddress;
                        AddressL = p.Len;
                        p = GetPin("X");
                        AddressX = p.AbsoluteAddress;
                    }
                    else
                        App.AddError(new Error(App.Resources.GetString("REBUILD_ERROR_ARRAYUNDFINED"),
                            string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPROGRAM"), ((Program)Diagram.Parent).PLC.Name, ((Program)Diagram.Parent).PLC.Code, ((Program)Diagram.Parent).Name, Diagram.Name),
                            new FBDMessageFinder(p.PinLocation, ((Program)Diagram.Parent).PLC.Name, ((Program)Diagram.Parent).Name, Diagram.Name)));
                    // Mode 3 marks FILLER.
                    PrimitiveModule.ConfigurationBuffer[8] &= 0xFC;
                    PrimitiveModule.ConfigurationBuffer[8] |= 0x03;
                    break;

                //Move X -> Y
                case MoveDataTypes.MOVE:
                    IndexInternal = true;
                    AddressIndex = 0;
                    // An unclocked move takes its clock from the always-true location.
                    AddressCLK = DummyTrueAddress;
                    MaskCLK = DummyTrueBit;

                    p = GetPin("TBLX");
                    Pin p2 = GetPin("TBLY");
                    // Both tables must be non-empty and of equal length. For example, lengths 5
                    // and 5 pass, while 5 and 4, or 0 and 0, report a mismatch at TBLX's location.
                    if (p.Len > 0 && p.Len == p2.Len)
                    {
                        TableLen = (ushort)p.Len;
                        AddressX = p.AbsoluteAddress;
                        AddressY = p2.AbsoluteAddress;
                        AddressL = p.Len;
                    }
                    else
                        App.AddError(new Error(App.Resources.GetString("REBUILD_ERROR_ARRAYMISMATCH"),
                            string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPROGRAM"), ((Program)Diagram.Parent).PLC.Name, ((Program)Diagram.Parent).PLC.Code, ((Program)Diagram.Parent).Name, Diagram.Name),
                            new FBDMessageFinder(p.PinLocation, ((Program)Diagram.Parent).PLC.Name, ((Program)Diagram.Parent).Name, Diagram.Name)));
                    PrimitiveModule.ConfigurationBuffer[8] &= 0xFC;
                    break;

                case MoveDataTypes.MOVECLOCKED:
                    IndexInternal = true;
                    AddressIndex = 0;
                    // The clocked variants use the START pin as their clock source.
                    p = GetPin("START");
                    AddressCLK = p.AbsoluteAddress;
                    MaskCLK = p.Bit;

                    p = GetPin("TBLX");
                    Pin p3 = GetPin("TBLY");
                    if (p.Len > 0 && p.Len == p3.Len)
                    {
                        TableLen = (ushort)p.Len;
                        AddressX = p.AbsoluteAddress;
                        AddressY = p3.AbsoluteAddress;
                        AddressL = p.Len;
                    }
                    else
                        App.AddError(new Error(App.Resources.GetString("REBUILD_ERROR_ARRAYMISMATCH"),
                            string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPROGRAM"), ((Program)Diagram.Parent).PLC.Name, ((Program)Diagram.Parent).PLC.Code, ((Program)Diagram.Parent).Name, Diagram.Name),
                            new FBDMessageFinder(p.PinLocation, ((Program)Diagram.Parent).PLC.Name, ((Program)Diagram.Parent).Name, Diagram.Name)));
                    PrimitiveModule.ConfigurationBuffer[8] &= 0xFC;
                    // Mode 1 marks the clocked form of MOVE.
                    PrimitiveModule.ConfigurationBuffer[8] |= 0x01;
                    break;

                //Select Index
                //TBL[Index] -> Y
                case MoveDataTypes.SELECTOR:
                    IndexInternal = false;
                    // The selected element comes from the INDEX pin's address at runtime.
                    AddressIndex = GetPin("INDEX").AbsoluteAddress;
                    AddressCLK = DummyTrueAddress;
                    MaskCLK = DummyTrueBit;
                    p = GetPin("TBL");
                    if (p.Len > 0)
                    {
                        TableLen = (ushort)p.Len;
                        AddressX = p.AbsoluteAddress;
                        AddressY = GetPin("Y").AbsoluteAddress;
                        // Exactly one element is moved, TBL[index] to Y, so the count is the
                        // constant 1.
                        AddressL = 1;
                    }
                    else
                        App.AddError(new Error(App.Resources.GetString("REBUILD_ERROR_ARRAYUNDFINED"), 
                            string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPROGRAM"), ((Program)Diagram.Parent).PLC.Name, ((Program)Diagram.Parent).PLC.Code, ((Program)Diagram.Parent).Name, Diagram.Name),
                            new FBDMessageFinder(p.PinLocation, ((Program)Diagram.Parent).PLC.Name, ((Program)Diagram.Parent).Name, Diagram.Name)));

                    PrimitiveModule.ConfigurationBuffer[8] &= 0xFC;
                    break;

                case MoveDataTypes.SELECTORCLOCKED:
                    IndexInternal = false;
                    AddressIndex = GetPin("INDEX").AbsoluteAddress;
                    p = GetPin("START");
                    AddressCLK = p.AbsoluteAddress;
                    MaskCLK = p.Bit;
                    p = GetPin("TBL");
                    if (p.Len > 0)
                    {
                        TableLen = (ushort)p.Len;
                        AddressX = p.AbsoluteAddress;
                        AddressY = GetPin("Y").AbsoluteAddress;
                        AddressL = 1;
                    }
                    else
                        App.AddError(new Error(App.Resources.GetString("REBUILD_ERROR_ARRAYUNDFINED"),
                           string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPROGRAM"), ((Program)Diagram.Parent).PLC.Name, ((Program)Diagram.Parent).PLC.Code, ((Program)Diagram.Parent).Name, Diagram.Name),
                           new FBDMessageFinder(p.PinLocation, ((Program)Diagram.Parent).PLC.Name, ((Program)Diagram.Parent).Name, Diagram.Name)));
                    PrimitiveModule.ConfigurationBuffer[8] &= 0xFC;
                    PrimitiveModule.ConfigurationBuffer[8] |= 0x01;
                    break;

                //Slicer
                //TBLX[Index:L] -> TBLY
                case MoveDataTypes.SLICER:
                    // p2 was declared in the MOVE section. Switch sections share one scope, so
                    // this case and COMPRESSOR assign and reuse it, and that declaration must stay
                    // in place.
                    IndexInternal = false;
                    AddressIndex = GetPin("INDEX").AbsoluteAddress;
                    // This is the only variant whose count is a pin address and not a constant.
                    LInternal = false;
                    AddressL = GetPin("L").AbsoluteAddress;
                    AddressCLK = DummyTrueAddress;
                    MaskCLK = DummyTrueBit;

                    p = GetPin("TBLX");
                    p2 = GetPin("TBLY");
                    // Same rule as MOVE: the lengths must be equal and non-zero. L is not checked
                    // here because its value is only known at runtime.
                    if (p.Len > 0 && p.Len == p2.Len)
                    {
                        TableLen = (ushort)p.Len;
                        AddressX = p.AbsoluteAddress;
                        AddressY = p2.AbsoluteAddress;
                    }
                    else
                        App.AddError(new Error(App.Resources.GetString("REBUILD_ERROR_ARRAYMISMATCH"),
                            string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPROGRAM"), ((Program)Diagram.Parent).PLC.Name, ((Program)Diagram.Parent).PLC.Code, ((Program)Diagram.Parent).Name, Diagram.Name),
                            new FBDMessageFinder(p.PinLocation, ((Program)Diagram.Parent).PLC.Name, ((Program)Diagram.Parent).Name, Diagram.Name)));
                    PrimitiveModule.ConfigurationBuffer[8] &= 0xFC;
                    PrimitiveModule.ConfigurationBuffer[8] |= 0x00;
                    break;

                //Compressor
                //TBLX[SliceIndex] -> TBLY[index]
                case MoveDataTypes.COMPRESSOR:
                    // The index slot is a constant, but it is written only if the slice check
                    // passes.
                    IndexInternal = true;
                    AddressCLK = DummyTrueAddress;
                    MaskCLK = DummyTrueBit;

                    p = GetPin("TBLX");
                    p2 = GetPin("TBLY");
                    if (p.Len > 0 && p2.Len > 0)
                    {
                        // For example, with TBLX of length 10 and TBLY of length 4, SliceIndex 6
                        // and SliceL 4 pass because 6 + 4 = 10. SliceIndex 7 fails because 7 + 4 =
                        // 11 > 10. The sum is computed in int, so it cannot wrap.
                        if (SliceL > 0 && SliceL <= p2.Len && SliceIndex + SliceL <= p.Len)
                        {
                            TableLen = (ushort)p.Len;
                            AddressX = p.AbsoluteAddress;
                            AddressY = p2.AbsoluteAddress;
                            // SliceIndex becomes the constant start index, and SliceL becomes the
                            // literal count in the L slot.
                            AddressIndex = SliceIndex;
                            AddressL = SliceL;
                        }
                        else
                            App.AddError(new Error(App.Resources.GetString("REBUILD_ERROR_ARRAYMISMATCHSLICE"),
                                string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPROGRAM"), ((Program)Diagram.Parent).PLC.Name, ((Program)Diagram.Parent).PLC.Code, ((Program)Diagram.Parent).Name, Diagram.Name),
                                new FBDMessageFinder(p.PinLocation, ((Program)Diagram.Parent).PLC.Name, ((Program)Diagram.Parent).Name, Diagram.Name)));
                    }
                    else
                        App.AddError(new Error(App.Resources.GetString("REBUILD_ERROR_ARRAYUNDFINED"),
                                string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPROGRAM"), ((Program)Diagram.Parent).PLC.Name, ((Program)Diagram.Parent).PLC.Code, ((Program)Diagram.Parent).Name, Diagram.Name),
                                new FBDMessageFinder(p.PinLocation, ((Program)Diagram.Parent).PLC.Name, ((Program)Diagram.Parent).Name, Diagram.Name)));

                    // Mode 0 is also used by MOVE, SELECTOR and SLICER. Other bits, such as
                    // IndexInternal and LInternal, tell these variants apart.
                    PrimitiveModule.ConfigurationBuffer[8] &= 0xFC;
                    break;
            }
        }
    }
}
