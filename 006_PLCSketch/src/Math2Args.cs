/*
 * Defines a standalone two-operand block whose operation, operand width and sign come from one
 * enum, plus factory subclasses for add, subtract, multiply and divide. Setting Type writes the
 * code's low byte into byte 8 of a 15-byte buffer, retypes pins A, B and Y, and sets TimeToRun.
 * AnalyzePinAndFillCfgBuffer then writes the three pins' addresses into bytes 9 to 14.
 * FillPinsbyHMI passes pin A alongside B, Y and the pins they enumerate, and a flag guards it
 * against re-entry. The factories add the pins before assigning Type, because the Type setter
 * reads them.
 */
using System;
using System.Collections;
using CalvoRix;
using CalvoRix.IO;
using LorleLor.Serialization;
using RalroVio.Controls;

namespace PLCSketch
{

    #region Class Math2Args
	[FileVersion("CFG_V01")]
    public class Math2ArgsBlockSA : CodeBlock
    { 
        #region Constants
        /// <summary>
        /// Byte 8 holds the operation code and bytes 9 to 14 hold three 2-byte addresses, which is
        /// 15 bytes in total.
        /// </summary>
        private const int CONFIG_BUFFER = 15;  //Total number of configuration bytes required
        #endregion

        #region Types

        /// <summary>
        /// In each one-byte code, the high nibble picks the operand format: 1 is 8-bit unsigned, 2
        /// is 8-bit signed, 3 is 16-bit unsigned and 4 is 16-bit signed. The low nibble picks the
        /// operation, from 0 for ADD to 9 for XOR. The bitwise codes carry an extra 0x100 or 0x200
        /// that only steers pin typing, since the Type setter keeps just the low byte.
        /// </summary>
        public enum Types
        {
            ADD_8ux8u_8u = 0x10,
            SUB_8ux8u_8u = 0x11,
            MUL_8ux8u_8u = 0x12,
            DIV_8ux8u_8u = 0x13,
            AVG_8ux8u_8u = 0x14,
            MIN_8ux8u_8u = 0x15,
            MAX_8ux8u_8u = 0x16,
            /// <summary>
            /// AND_8x8_8, OR_8x8_8, XOR_8x8_8 and the 16-bit codes at 0x37 to 0x39 have no case in
            /// either of the Type setter's switches, so assigning them leaves pin types and
            /// TimeToRun unchanged.
            /// </summary>
            AND_8x8_8 = 0x17,
            OR_8x8_8 = 0x18,
            XOR_8x8_8 = 0x19,
            /// <summary>
            /// 0x117 leaves 0x17 in byte 8, the same code as AND_8x8_8; only the pin type assigned
            /// by the setter differs.
            /// </summary>
            AND_8ux8u_8u = 279, // 0x117,
            OR_8ux8u_8u = 280, // 0x118,
            XOR_8ux8u_8u = 281, // 0x119,
            AND_8sx8s_8s = 535, // 0x217,
            OR_8sx8s_8s = 536, // 0x218,
            XOR_8sx8s_8s = 537, // 0x219,

            ADD_8sx8s_8s = 32, // 0x20,
            SUB_8sx8s_8s = 33, // 0x21,
            MUL_8sx8s_8s = 34, // 0x22,
            DIV_8sx8s_8s = 35, // 0x23,
            AVG_8sx8s_8s = 36, // 0x24,
            MIN_8sx8s_8s = 37, // 0x25,
            MAX_8sx8s_8s = 38, // 0x26,

            ADD_16ux16u_16u = 48, // 0x30,
            SUB_16ux16u_16u = 49, // 0x31,
            MUL_16ux16u_16u = 50, // 0x32,
            DIV_16ux16u_16u = 51, // 0x33,
            AVG_16ux16u_16u = 52, // 0x34,
            MIN_16ux16u_16u = 53, // 0x35,
            MAX_16ux16u_16u = 54, // 0x36,
            AND_16x16_16 = 55, // 0x37,
            OR_16x16_16 = 56, // 0x38,
            XOR_16x16_16 = 57, // 0x39

            AND_16ux16u_16u = 311, // 0x137,
            OR_16ux16u_16u = 312, // 0x138,
            XOR_16ux16u_16u = 313, // 0x139
            AND_16sx16s_16s = 567, // 0x237,
            OR_16sx16s_16s = 568, // 0x238,
            XOR_16sx16s_16s = 569, // 0x239


            ADD_16sx16s_16s = 64, // 0x40,
            SUB_16sx16s_16s = 65, // 0x41,
            MUL_16sx16s_16s = 66, // 0x42,
            DIV_16sx16s_16s = 67, // 0x43,
            AVG_16sx16s_16s = 68, // 0x44,
            MIN_16sx16s_16s = 69, // 0x45,
            MAX_16sx16s_16s = 70, // 0x46
        }
        #endregion

        #region Fields
        /// <summary>
        /// Serialized value behind Type. Assigning the field directly skips the buffer, pin and
        /// timing updates that the setter makes.
        /// </summary>
        [BinSerializable(300)]
        public Types ExtendedType;
        #endregion

        #region Properties
        public Types Type
        {
            get
            {
                return ExtendedType;
            }
            // Stores the code, writes its low byte to byte 8, then derives pin types and TimeToRun
            // from it. Example: OR_16sx16s_16s (0x238) writes 0x38, types A, B and Y as IntegerS
            // and sets TimeToRun to 170.
            set
            {
                ExtendedType = value;
                // The & 0xFF drops the 0x100 or 0x200 marker of the bitwise codes.
                PrimitiveModule.ConfigurationBuffer[8] = (Byte)((int)ExtendedType & 0xFF);
                Pin.Types t;
                // Each group covers one operand format and puts one type on all three pins, so
                // GetPin must find A, B and Y at this point.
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
                        t = Pin.Types.Byte; GetPin("A").Type = t; GetPin("B").Type = t; GetPin("Y").Type = t;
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
                        t = Pin.Types.SByte; GetPin("A").Type = t; GetPin("B").Type = t; GetPin("Y").Type = t;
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
                        t = Pin.Types.Integer; GetPin("A").Type = t; GetPin("B").Type = t; GetPin("Y").Type = t;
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
                        t = Pin.Types.IntegerS; GetPin("A").Type = t; GetPin("B").Type = t; GetPin("Y").Type = t;
                        break;
                }

                // Run time depends on the operation and the format. 8-bit ADD, SUB and MUL take
                // 140, and 16-bit ADD and SUB take 170. 16-bit MUL takes 205 unsigned and 215
                // signed, DIV ranges from 220 to 420, the bitwise codes take 130 or 170, MIN and
                // MAX take 130 in each format, and AVG runs from 130 to 200.
                switch (ExtendedType)
                {
                    case Types.ADD_8ux8u_8u:
                        TimeToRun = 140;
                        break;
                    case Types.ADD_8sx8s_8s:
                        TimeToRun = 140;
                        break;

                    case Types.ADD_16ux16u_16u:
                        TimeToRun = 170;
                        break;
                    case Types.ADD_16sx16s_16s:
                        TimeToRun = 170;
                        break;
                    case Types.SUB_8ux8u_8u:
                        TimeToRun = 140;
                        break;
                    case Types.SUB_8sx8s_8s:
                        TimeToRun = 140;
                        break;
                    case Types.SUB_16ux16u_16u:
                        TimeToRun = 170;
                        break;
                    case Types.SUB_16sx16s_16s:
                        TimeToRun = 170;
                        break;

                    case Types.MUL_8ux8u_8u:
                        TimeToRun = 140;
                        break;
                    case Types.MUL_8sx8s_8s:
                        TimeToRun = 140;
                        break;
                    case Types.MUL_16ux16u_16u:
                        TimeToRun = 205;
                        break;
                    case Types.MUL_16sx16s_16s:
                        TimeToRun = 215;
                        break;

                    case Types.DIV_8ux8u_8u:
                        TimeToRun = 220;
                        break;
                    case Types.DIV_8sx8s_8s:
                        TimeToRun = 240;
                        break;
                    case Types.DIV_16ux16u_16u:
                        TimeToRun = 400;
                        break;
                    case Types.DIV_16sx16s_16s:
                        TimeToRun = 420;
                        break;

                    case Types.AND_8ux8u_8u:
                        TimeToRun = 130;
                        break;
                    case Types.OR_8ux8u_8u:
                        TimeToRun = 130;
                        break;
                    case Types.XOR_8ux8u_8u:
                        TimeToRun = 130;
                        break;
                    case Types.AND_8sx8s_8s:
                        TimeToRun = 130;
                        break;
                    case Types.OR_8sx8s_8s:
                        TimeToRun = 130;
                        break;
                    case Types.XOR_8sx8s_8s:
                        TimeToRun = 130;
                        break;
                    case Types.AND_16ux16u_16u:
                        TimeToRun = 170;
                        break;
                    case Types.OR_16ux16u_16u:
                        TimeToRun = 170;
                        break;
                    case Types.XOR_16ux16u_16u:
                        TimeToRun = 170;
                        break;
                    case Types.AND_16sx16s_16s:
                        TimeToRun = 170;
                        break;
                    case Types.OR_16sx16s_16s:
                        TimeToRun = 170;
                        break;
                    case Types.XOR_16sx16s_16s:
                        TimeToRun = 170;
                        break;

                    // Only MIN and MAX choose an image here; for the other codes ImageResource
                    // keeps its earlier value, and the factories assign theirs after Type.
                    case Types.MIN_8ux8u_8u:
                        TimeToRun = 130;
                        ImageResource = "IMG_MIN";
                        break;
                    case Types.MIN_8sx8s_8s:
                        TimeToRun = 130;
                        ImageResource = "IMG_MIN";
                        break;
                    case Types.MIN_16ux16u_16u:
                        TimeToRun = 130;
                        ImageResource = "IMG_MIN";
                        break;
                    case Types.MIN_16sx16s_16s:
                        TimeToRun = 130;
                        ImageResource = "IMG_MIN";
                        break;
                    case Types.MAX_8ux8u_8u:
                        TimeToRun = 130;
                        ImageResource = "IMG_MAX";
                        break;
                    case Types.MAX_8sx8s_8s:
                        TimeToRun = 130;
                        ImageResource = "IMG_MAX";
                        break;
                    case Types.MAX_16ux16u_16u:
                        TimeToRun = 130;
                        ImageResource = "IMG_MAX";
                        break;
                    case Types.MAX_16sx16s_16s:
                        TimeToRun = 130;
                        ImageResource = "IMG_MAX";
                        break;

                    case Types.AVG_8ux8u_8u:
                        TimeToRun = 130;
                        break;
                    case Types.AVG_8sx8s_8s:
                        TimeToRun = 150;
                        break;
                    case Types.AVG_16ux16u_16u:
                        TimeToRun = 170;
                        break;
                    case Types.AVG_16sx16s_16s:
                        TimeToRun = 200;
                        break;
                }
            }
        }

        /// <summary>
        /// Writes the address's low two bytes, in machine byte order, to bytes 9 and 10. There is
        /// no mask byte in this layout, so B follows at 11 and Y at 13.
        /// </summary>
        public Int32 AddressA
        {
            set
            {
                byte[] temp = BitConverter.GetBytes(value);
                int position = 9;
                PrimitiveModule.ConfigurationBuffer[position] = temp[0];
                PrimitiveModule.ConfigurationBuffer[position + 1] = temp[1];

            }
        }
        public Int32 AddressB
        {
            set
            {
                byte[] temp = BitConverter.GetBytes(value);
                int position = 11;
                PrimitiveModule.ConfigurationBuffer[position] = temp[0];
                PrimitiveModule.ConfigurationBuffer[position + 1] = temp[1];

            }
        }
        /// <summary>
        /// Bytes 13 and 14 are the last two bytes of the 15-byte buffer.
        /// </summary>
        public Int32 AddressY
        {
            set
            {
                byte[] temp = BitConverter.GetBytes(value);
                int position = 13;
                PrimitiveModule.ConfigurationBuffer[position] = temp[0];
                PrimitiveModule.ConfigurationBuffer[position + 1] = temp[1];

            }
        }

        
        #endregion

        /// <summary>
        /// The buffer starts with all 15 bytes zero. This constructor sets no TimeToRun; the Type
        /// setter assigns it.
        /// </summary>
        public Math2ArgsBlockSA() :
            base()
        {
            PrimitiveModule.ISC = 9;
            PrimitiveModule.ConfigurationBuffer = new Byte[CONFIG_BUFFER];
            Mask = 0;
            MaskAddress = 0;
            Cycles = 0;
            QuantumTime =  0;
            StackSegment = 0;
            Help1 = "intro_4operationsSA.htm";
            Help2 = "configuration_math2argsSA.htm";
            Help3 = "";
        }

        #region methods
        /// <summary>
        /// Copies each pin's AbsoluteAddress through the write-only address setters; the operation
        /// code in byte 8 is already in place from Type.
        /// </summary>
        public override void AnalyzePinAndFillCfgBuffer()
        {
            AddressA = GetPin("A").AbsoluteAddress;
            AddressB = GetPin("B").AbsoluteAddress;
            AddressY = GetPin("Y").AbsoluteAddress;

        }  

        /// <summary>
        /// EUHMIParsed is set on entry and cleared on exit. A call that comes back to this block
        /// through a neighbour's FillPinsbyHMI therefore returns at once instead of recursing
        /// without end, while a later fresh call still runs.
        /// </summary>
        public override void FillPinsbyHMI()
        {
            #region AvoidLoop
            //Inicially was not set for avoid looping forever!
            if (EUHMIParsed)
                return;
            EUHMIParsed = true;
            #endregion

            // Only add, subtract, min/max and average blocks take part; for MulBlockSA, DivBlockSA
            // and any other subclass the method only toggles the flag.
            if ((this is AddBlockSA) ||
                (this is SubBlockSA) ||
                (this is MinMaxBlockSA) ||
                (this is AVGBlockSA))
            {
                Pin pA = GetPin("A");
                Pin pB = GetPin("B");
                // Pin A is the second argument for B, for each pin that B enumerates, for Y and
                // for each pin that Y enumerates. A pin owned by another block makes that block
                // run its own FillPinsbyHMI, so the call spreads from block to block.
                SketchBlock.FillPinByPin(pB, pA);
                foreach (Pin p in pB)
                {
                    SketchBlock.FillPinByPin(p, pA);
                    if (p.Parent != this)
                        p.Parent.FillPinsbyHMI();

                }
                Pin pY = GetPin("Y");
                SketchBlock.FillPinByPin(pY, pA);
                foreach (Pin p in pY)
                {
                    SketchBlock.FillPinByPin(p, pA);
                    if (p.Parent != this)
                        p.Parent.FillPinsbyHMI();

                }
            }
            #region AvoidLoop
            //Inicially was not set for avoid looping forever!
            EUHMIParsed = false;
            #endregion

        }
        #endregion
    }
    #endregion

    #region Derived Classes
    [FileVersion("CFG_V01")]
    public class AddBlockSA : Math2ArgsBlockSA
    {
        public AddBlockSA()
            : base()
        {
            
        }

        #region methods

        /// <summary>
        /// Template adder whose signed 16-bit pins match ADD_16sx16s_16s, so the Type setter keeps
        /// them as IntegerS and sets TimeToRun to 170. The pins go in first because the setter
        /// reads them, and IMG_ADD is set after Type.
        /// </summary>
        public static AddBlockSA CreateForLibrary()
        {
            AddBlockSA myBlock = new AddBlockSA();
            
            myBlock.Pins = new ArrayList();
            myBlock.Pins.Clear();
			//Type 3 IntegerS
            myBlock.Pins.Add(new Pin("A",Pin.Types.IntegerS, false, 0, 0, Pin.PinType.LowBit)); 
            myBlock.Pins.Add(new Pin("B",Pin.Types.IntegerS, false, 1, 0, Pin.PinType.LowBit));
            myBlock.Pins.Add(new Pin("Y",Pin.Types.IntegerS, true, 1, 3, Pin.PinType.LowBit));
            myBlock.BlockShape = RalroVio.Controls.Drawable.BlockShapes.Plus;
            myBlock.Name = "Adder?";
            myBlock.Type = Math2ArgsBlockSA.Types.ADD_16sx16s_16s;
            myBlock.ImageResource = "IMG_ADD";
			myBlock.Identifier = 121;
			return myBlock;
		}
		#endregion
	}

    [FileVersion("CFG_V01")]
    public class SubBlockSA : Math2ArgsBlockSA
    {
        public SubBlockSA()
            : base()
        {
            
        }

        #region methods
        /// <summary>
        /// Same pattern as the adder, with SUB_16sx16s_16s giving TimeToRun 170 and the IMG_SUB
        /// image.
        /// </summary>
        public static SubBlockSA CreateForLibrary()
        {
            SubBlockSA myBlock = new SubBlockSA();
            
            myBlock.Pins = new ArrayList();
            myBlock.Pins.Clear();
            //Type 3 IntegerS
            myBlock.Pins.Add(new Pin("A", Pin.Types.IntegerS, false, 0, 0, Pin.PinType.LowBit)); 
            myBlock.Pins.Add(new Pin("B", Pin.Types.IntegerS, false, 1, 0, Pin.PinType.LowBit));
            myBlock.Pins.Add(new Pin("Y", Pin.Types.IntegerS, true, 1, 3, Pin.PinType.LowBit));
            myBlock.BlockShape = RalroVio.Controls.Drawable.BlockShapes.Plus;
            myBlock.Name = "Sub?";
            myBlock.Type = Math2ArgsBlockSA.Types.SUB_16sx16s_16s;
            myBlock.ImageResource = "IMG_SUB";
			myBlock.Identifier = 101;
			return myBlock;
		}
		#endregion
	}

    [FileVersion("CFG_V01")]
    public class MulBlockSA : Math2ArgsBlockSA
    {
        public MulBlockSA()
            : base()
        {

        }

        #region methods
        /// <summary>
        /// Same pattern with MUL_16sx16s_16s, which sets TimeToRun to 215; this class is outside
        /// the subclass test in FillPinsbyHMI.
        /// </summary>
        public static MulBlockSA CreateForLibrary()
        {
            MulBlockSA myBlock = new MulBlockSA();
            
            myBlock.Pins = new ArrayList();
            myBlock.Pins.Clear();
            //Type 3 IntegerS
            myBlock.Pins.Add(new Pin("A", Pin.Types.IntegerS, false, 0, 0, Pin.PinType.LowBit)); 
            myBlock.Pins.Add(new Pin("B", Pin.Types.IntegerS, false, 1, 0, Pin.PinType.LowBit));
            myBlock.Pins.Add(new Pin("Y", Pin.Types.IntegerS, true, 1, 3, Pin.PinType.LowBit));
            myBlock.BlockShape = RalroVio.Controls.Drawable.BlockShapes.Plus;
            myBlock.Name = "Mul?";
            myBlock.Type = Math2ArgsBlockSA.Types.MUL_16sx16s_16s;
            myBlock.ImageResource = "IMG_MUL";
			myBlock.Identifier = 101;
			return myBlock;
		}
		#endregion
	}

    [FileVersion("CFG_V01")]
    public class DivBlockSA : Math2ArgsBlockSA
    {
        public DivBlockSA()
            : base()
        {

        }

        #region methods
        /// <summary>
        /// Same pattern with DIV_16sx16s_16s, the slowest code at TimeToRun 420; like MulBlockSA,
        /// it is skipped by the propagation in FillPinsbyHMI.
        /// </summary>
        public static DivBlockSA CreateForLibrary()
        {
            DivBlockSA myBlock = new DivBlockSA();
            
            myBlock.Pins = new ArrayList();
            myBlock.Pins.Clear();
            //Type 3 IntegerS
            myBlock.Pins.Add(new Pin("A", Pin.Types.IntegerS, false, 0, 0, Pin.PinType.LowBit)); 
            myBlock.Pins.Add(new Pin("B", Pin.Types.IntegerS, false, 1, 0, Pin.PinType.LowBit));
            myBlock.Pins.Add(new Pin("Y", Pin.Types.IntegerS, true, 1, 3, Pin.PinType.LowBit));
            myBlock.BlockShape = RalroVio.Controls.Drawable.BlockShapes.Plus;
            myBlock.Name = "Div?";
            myBlock.Type = Math2ArgsBlockSA.Types.DIV_16sx16s_16s;
            myBlock.ImageResource = "IMG_DIV";
			myBlock.Identifier = 101;
			return myBlock;
		}
		#endregion
	}
    #endregion
}
