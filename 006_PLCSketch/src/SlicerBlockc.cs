/*
 * Configures a block that takes input X and produces Y in a 6-byte buffer. Byte 0 packs NByteBit
 * in bits 0 to 4, the input type code in bits 5 and 6, and the BoolOutput flag in bit 7. Bytes 1
 * and 2 hold X's address, bytes 3 and 4 hold Y's address, and byte 5 holds Y's bit mask. The
 * properties edit these fields directly, and AnalyzePinAndFillCfgBuffer fills in the pin
 * addresses.
 */
using System;
using RalroVio.Controls;
using LorleLor.Serialization;
using System.Drawing.Design;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
	public class SlicerBlockc : CodeBlockc
	{
		/// <summary>
		/// Besides bit 7, the setter changes Y's pin type to Bit or Int16, so it needs pin Y to
		/// exist.
		/// </summary>
		public bool BoolOutput
		{
            get { return (PrimitiveModule.ConfigurationBuffer[0] & 0x80) != 0; }
			set
			{
				// Sterg bitul de BoolOutput
                PrimitiveModule.ConfigurationBuffer[0] = (Byte)(PrimitiveModule.ConfigurationBuffer[0] & (~0x80));
				if(value)
				{
					GetPin("Y").Type=Pin.Types.Bit;
                    PrimitiveModule.ConfigurationBuffer[0] |= 0x80;
				}
				else
				{
					GetPin("Y").Type=Pin.Types.Int16;
				}
			}
		}

		/// <summary>
		/// The low five bits are replaced. For example, setting 5 when byte 0 is 0xA3 gives 0xA0 |
		/// 5 = 0xA5. The value is OR-ed in without masking.
		/// </summary>
		public byte NByteBit
		{
            get { return (Byte)(PrimitiveModule.ConfigurationBuffer[0] & 0x1f); }
			set
			{
                PrimitiveModule.ConfigurationBuffer[0] &= 0xe0;
                PrimitiveModule.ConfigurationBuffer[0] |= value;
			}
		}

		/// <summary>
		/// The type code goes into bits 5 and 6: 16-bit types give 0, 32-bit give 1, Float and
		/// Double give 2, and anything else gives 3. UInt32 therefore writes 1 &lt;&lt; 5 = 0x20.
		/// </summary>
		public Pin.Types InputType
		{
			get
			{
				return GetPin("X").Type;
			}
			set
			{
				GetPin("X").Type=value;
				int BitSelectors=5;
                int BufferPos = 0;

				byte type=0;
                if (value == Pin.Types.Int16 || value == Pin.Types.UInt16)
					type=0;
                else if (value == Pin.Types.Int32 || value == Pin.Types.UInt32)
					type=1;
                else if (value == Pin.Types.Float || value == Pin.Types.Double)
					type=2;
				else
					type=3;

                PrimitiveModule.ConfigurationBuffer[BufferPos] &= (Byte)(~(3 << BitSelectors));
                PrimitiveModule.ConfigurationBuffer[BufferPos] |= (Byte)(type << BitSelectors);
			}
		}

        public Int32 AddressX { set { Byte[] data = BitConverter.GetBytes(value); int ip = 1; PrimitiveModule.ConfigurationBuffer[ip + 0] = data[0]; PrimitiveModule.ConfigurationBuffer[ip + 1] = data[1]; ; } }
        public Int32 AddressY { set { Byte[] data = BitConverter.GetBytes(value); int ip = 3; PrimitiveModule.ConfigurationBuffer[ip + 0] = data[0]; PrimitiveModule.ConfigurationBuffer[ip + 1] = data[1]; ; } }
        public Byte MaskY { set { PrimitiveModule.ConfigurationBuffer[5] = (Byte)(1 << value); } }

        public SlicerBlockc()
			: base()
		{
            PrimitiveModule.ISC = 26;
            PrimitiveModule.ConfigurationBuffer = new Byte[6];
			Mask=0;
			MaskAddress=0;
			Cycles=0;
			
			TimeToRun=300;
			Help1="intro_slicer.htm";
            Help2 = "configuration_slicer.htm";
			Help3="";
		}

		public override int LenVariableWorkBuffer()
		{
			return 0;
		}

		public override int LenVariableBackupWorkBuffer()
		{
			return 0;
		}

        /// <summary>
        /// Byte 5 is written only in bool mode. Otherwise it keeps its previous value.
        /// </summary>
        public override void AnalyzePinAndFillCfgBuffer()
		{
            AddressX = GetPin("X").AbsoluteAddress;
            AddressY = GetPin("Y").AbsoluteAddress;
            if (BoolOutput)
                MaskY = GetPin("Y").Bit;
		}

        /// <summary>
        /// InputType and BoolOutput are set only after the pins are added, because their setters
        /// look up X and Y by name.
        /// </summary>
        public static SlicerBlockc CreateForLibrary()
		{
            SlicerBlockc slice = new SlicerBlockc();
			slice.Pins=new System.Collections.ArrayList();
			slice.Pins.Clear();
            slice.Pins.Add(new Pin("X", Pin.Types.UInt32, false, 1, 0, Pin.PinType.Simple));
            slice.Pins.Add(new Pin("Y", Pin.Types.Int16, true, 1, 2, Pin.PinType.Simple));
			slice.BlockShape = Drawable.BlockShapes.DiamondShape;
            slice.InputType = Pin.Types.UInt32;
			slice.Name="Slicer?";
			slice.BoolOutput=false;
			slice.ImageResource="IMG_PROMO";
			slice.Identifier=128;
			return slice;
		}

        

	}

}
