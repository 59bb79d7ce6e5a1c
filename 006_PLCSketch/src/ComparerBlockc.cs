/*
 * Configures a block with inputs A and B, an optional enable input E and three bit outputs named
 * A=B, A>B and A<B. CreateForLibrary builds that pin set, and the constructor allocates a 17-byte
 * configuration buffer. AnalyzePinAndFillCfgBuffer then encodes it: byte 0 holds the operand type
 * code and the enable flag, and bytes 1 to 16 hold an address and mask for E, A, B and each
 * output. The Address and Mask setters are write-only views into fixed offsets of that shared
 * buffer. FillPinsbyHMI copies A's settings to B and to the pins reached through B.
 */
using System;
using RalroVio.Controls;
using LorleLor.Serialization;
using System.Drawing.Design;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
	public class ComparerBlockc : CodeBlockc
	{
		/// <summary>
		/// Enable is the visibility of pin E: false hides it. AnalyzePinAndFillCfgBuffer encodes E
		/// only while it is visible.
		/// </summary>
		public bool Enable
		{
			get
			{
				Pin pin=GetPin("E");
				return !pin.Hide;
			}
			set
			{
				Pin pin=GetPin("E");
				pin.Hide=!value;
			}
		}

		/// <summary>
		/// Reads A's type, but writing sets both A and B, so the two operands always carry the same
		/// type.
		/// </summary>
		public Pin.Types Type
		{
			get
			{
				Pin inputpin=GetPin("A");
				return inputpin.Type;
			}
			set
			{
				Pin inputpin=GetPin("A");
				inputpin.Type=value;
				inputpin=GetPin("B");
				inputpin.Type=value;
			}
		}

        /// <summary>
        /// Only data[0] and data[1] of the four BitConverter bytes are stored, so the upper 16 bits
        /// are dropped. For example, 0x00012345 on a little-endian machine stores 0x45 at byte 4
        /// and 0x23 at byte 5.
        /// </summary>
        public Int32 AddressA { set { Byte[] data = BitConverter.GetBytes(value); int ip = 4; PrimitiveModule.ConfigurationBuffer[ip + 0] = data[0]; PrimitiveModule.ConfigurationBuffer[ip + 1] = data[1]; ; } }
        public Int32 AddressB { set { Byte[] data = BitConverter.GetBytes(value); int ip = 6; PrimitiveModule.ConfigurationBuffer[ip + 0] = data[0]; PrimitiveModule.ConfigurationBuffer[ip + 1] = data[1]; ; } }

        public Int32 AddressGreater { set { Byte[] data = BitConverter.GetBytes(value); int ip = 8; PrimitiveModule.ConfigurationBuffer[ip + 0] = data[0]; PrimitiveModule.ConfigurationBuffer[ip + 1] = data[1]; ; } }
        /// <summary>
        /// Stores a one-hot byte built from the bit number: bit 3 becomes 0x08.
        /// </summary>
        public Byte MaskGreater { set { PrimitiveModule.ConfigurationBuffer[10] = (Byte)(1 << value); } }

        public Int32 AddressLess { set { Byte[] data = BitConverter.GetBytes(value); int ip = 11; PrimitiveModule.ConfigurationBuffer[ip + 0] = data[0]; PrimitiveModule.ConfigurationBuffer[ip + 1] = data[1]; ; } }
        public Byte MaskLess { set { PrimitiveModule.ConfigurationBuffer[13] = (Byte)(1 << value); } }

        public Int32 AddressEqual { set { Byte[] data = BitConverter.GetBytes(value); int ip = 14; PrimitiveModule.ConfigurationBuffer[ip + 0] = data[0]; PrimitiveModule.ConfigurationBuffer[ip + 1] = data[1]; ; } }
        public Byte MaskEqual { set { PrimitiveModule.ConfigurationBuffer[16] = (Byte)(1 << value); } }

        /// <summary>
        /// E takes bytes 1 to 3, ahead of A at 4 and 5, B at 6 and 7, and the output triples at 8
        /// to 16.
        /// </summary>
        public Int32 AddressE { set { Byte[] data = BitConverter.GetBytes(value); int ip = 1; PrimitiveModule.ConfigurationBuffer[ip + 0] = data[0]; PrimitiveModule.ConfigurationBuffer[ip + 1] = data[1]; ; } }
        public Byte MaskE { set { PrimitiveModule.ConfigurationBuffer[3] = (Byte)(1 << value); } }

		public override int LenVariableWorkBuffer()
		{
			return 0;
		}

		public override int LenVariableBackupWorkBuffer()
		{
			return 0;
		}

        /// <summary>
        /// The 17-byte buffer covers the highest offset used, MaskEqual at index 16.
        /// </summary>
        public ComparerBlockc()
			: base()
		{
			PrimitiveModule.ISC=1;
			PrimitiveModule.ConfigurationBuffer=new Byte[17];
			Mask=0;
			MaskAddress=0;
			Cycles=0;
			QuantumTime=0;
			StackSegment=0;
			TimeToRun=250;
			Help1="intro_comparer.htm";
            Help2 = "configuration_comparer.htm";
			Help3="";
		}

        /// <summary>
        /// Pins are added before any GetPin call, because every property here looks pins up by
        /// name. The three outputs are marked HaveToConnect=false, so they may be left unconnected.
        /// </summary>
        public static ComparerBlockc CreateForLibrary()
		{
            ComparerBlockc comparer = new ComparerBlockc();
			comparer.Pins=new System.Collections.ArrayList();
			comparer.Pins.Clear();
            comparer.Pins.Add(new Pin("A", Pin.Types.Int16, false, 0, 0, Pin.PinType.Simple));
            comparer.Pins.Add(new Pin("B", Pin.Types.Int16, false, 2, 0, Pin.PinType.Simple));
            comparer.Pins.Add(new Pin("E", Pin.Types.Bit, false, 4, 0, Pin.PinType.Simple));
            comparer.Pins.Add(new Pin("A=B", Pin.Types.Bit, true, 0, 4, Pin.PinType.Simple));
            comparer.Pins.Add(new Pin("A>B", Pin.Types.Bit, true, 1, 4, Pin.PinType.Simple));
            comparer.Pins.Add(new Pin("A<B", Pin.Types.Bit, true, 2, 4, Pin.PinType.Simple));
            comparer.BlockShape=Drawable.BlockShapes.RectangleWithHandle;
			comparer.Name="Comparator?";
            comparer.ImageResource = "IMG_CMP";
			comparer.Identifier=101;
			comparer.GetPin("A<B").HaveToConnect=false;
			comparer.GetPin("A>B").HaveToConnect=false;
			comparer.GetPin("A=B").HaveToConnect=false;

			return comparer;
		}

        /// <summary>
        /// Byte 0 is cleared first so that stale type or enable bits never survive a re-analysis.
        /// </summary>
        public override void AnalyzePinAndFillCfgBuffer()
        {
            PrimitiveModule.ConfigurationBuffer[0] = 0;
            
            // Tipul de comparare (valoare reala sau logica)
            Pin pin = GetPin("A");
            // Type codes are Int16 0x01, Int32 0x02, UInt16 0x03 and UInt32 0x00. Any other type
            // leaves the code at 0, the same as UInt32.
            switch (pin.Type)
            {
                case Pin.Types.Int16:
                    PrimitiveModule.ConfigurationBuffer[0] |= 0x01;
                    break;
                case Pin.Types.UInt16:
                    PrimitiveModule.ConfigurationBuffer[0] |= 0x03;
                    break;
                case Pin.Types.UInt32:
                    PrimitiveModule.ConfigurationBuffer[0] |= 0x00;
                    break;
                case Pin.Types.Int32:
                    PrimitiveModule.ConfigurationBuffer[0] |= 0x02;
                    break;
            }

            // Adresele pinilor
            AddressA = GetPin("A").AbsoluteAddress;
            AddressB = GetPin("B").AbsoluteAddress;
            pin = GetPin("E");
            // When E is hidden, flag 0x04 stays clear and bytes 1 to 3 keep whatever they held
            // before.
            if (!pin.Hide)
            {
                PrimitiveModule.ConfigurationBuffer[0] |= 0x04;
                AddressE = pin.AbsoluteAddress;
                MaskE = pin.Bit;
            }
            pin = GetPin("A<B");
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
        /// A is the source. B is filled from A, and then each pin that B enumerates is filled from
        /// A too. Pins that belong to another block make that block rerun its own FillPinsbyHMI, so
        /// the settings spread further.
        /// </summary>
        public override void FillPinsbyHMI()
        {
            Pin inputpin = GetPin("A");

            Pin am = GetPin("B");
            SketchBlock.FillPinByPin(am, inputpin);

            foreach (Pin amPin in am)
            {
                SketchBlock.FillPinByPin(amPin, inputpin);
                if (amPin.Parent != this)
                {
                    amPin.Parent.FillPinsbyHMI();
                }
            }

        }




    }
}
