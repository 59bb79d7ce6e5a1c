/*
 * Packs the settings of a two-pin block into a 14-byte configuration buffer. Byte 8 holds a
 * bit-output flag in bit 7, an input-width code in bits 5..6 and NByteBit in bits 0..4. Bytes
 * 9..12 hold the X and Y addresses, and byte 13 a one-hot mask for Y's bit. The flag and width
 * setters also retype Y and X, so the pins must exist before those setters run.
 */
using System;
using System.Collections;
using RalroVio.Controls;
using LorleLor.IO;
using LorleLor.Serialization;

namespace PLCSketch
{
	[FileVersion ("CFG_V01")]
	
	public class SlicerBlockSA:CodeBlock
	{

		const int CONFIG_BUFFER = 14;
		public bool BoolOutput {
			get { return (PrimitiveModule.ConfigurationBuffer[8] & 0x80)!=0; }
			set  { 
				// Clears bit 7 first so that false leaves it 0; the other bits of byte 8 are kept.
				this.PrimitiveModule.ConfigurationBuffer[8] &= 0x7F;
				if (value) {
					GetPin("Y").Type =  Pin.Types.BIT;
					this.PrimitiveModule.ConfigurationBuffer[8] |= 0x80;
				} else 
				{
					GetPin("Y").Type =  Pin.Types.BIT_8;
				}
			}
		}

		public byte NByteBit {
			get { return  (byte)(this.PrimitiveModule.ConfigurationBuffer[8] & 0x1F); }
			set { 
				// Keeps bits 5..7. The value must fit in 0..31, because any higher bit would be
				// ORed into the width code or the bit-7 flag.
				this.PrimitiveModule.ConfigurationBuffer[8] &= 0xE0;
				this.PrimitiveModule.ConfigurationBuffer[8] |= value; 
			}
		}

		public Pin.Types InputType {
			get { return GetPin ("X").Type; }
			set { 
				GetPin("X").Type = value;
				byte Shifter = 5;
				int Pos=8;

				byte typeindicator = 0x00;
				// Width code: 8-bit types give 0, 16-bit give 1, BIT_32 and BYTE_32 give 2, and
				// any other type gives 3. For example, BYTE_32 stores 0x02 << 5 = 0x40.
				if (value == Pin.Types.BIT_8 || value ==  Pin.Types.INT_8)
					typeindicator = 0x00;
				else if (value ==  Pin.Types.INT_16 || value == Pin.Types.BIT_16)
					typeindicator = 0x01;
				else if (value ==  Pin.Types.BIT_32 || value == Pin.Types.BYTE_32)
					typeindicator = 0x02;
				else
					typeindicator = 0x03;
				// The mask ~(0x03 << 5) is 0x9F, so only bits 5..6 are cleared before the new code
				// is ORed in.
				this.PrimitiveModule.ConfigurationBuffer[Pos] &= (byte)~(0x03 << Shifter);
				this.PrimitiveModule.ConfigurationBuffer[Pos] |= (byte)(typeindicator<<Shifter);
			}
		}

		public int AddressX {
			set {
				
				int Pos=9;
				byte[] Temp = System.BitConverter.GetBytes(value);
				this.PrimitiveModule.ConfigurationBuffer[Pos] = Temp[0];
				this.PrimitiveModule.ConfigurationBuffer[Pos+1] = Temp[1];
			}
		}
		
		
		public int AddressY {
			set {
				int Pos=11;
				byte[] Temp = System.BitConverter.GetBytes(value);
				this.PrimitiveModule.ConfigurationBuffer[Pos] = Temp[0];
				this.PrimitiveModule.ConfigurationBuffer[Pos+1] = Temp[1];
				
				
			}
		}

		public byte MaskY {
			set  {
				// One bit set per bit number, e.g. bit 3 gives 0x08. Only bit numbers 0..7 land
				// inside the byte.
				this.PrimitiveModule.ConfigurationBuffer[13] = (byte)(1 << value);
			}
		}
		

		public SlicerBlockSA()
		{
			PrimitiveModule.ISC=26;
			PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];
			Mask = 0;
			MaskAddress = 0;
			Cycles = 0;
			QuantumTime = 0;
			StackSegment = 0;
			TimeToRun = 300;
			Help1 = "intro_slicer.htm";
			Help2 = "configuration_slicer.htm";
			Help3 = "";
		}
		
		public override void AnalyzePinAndFillCfgBuffer()
		{
			AddressX = GetPin("X").AbsoluteAddress;
			AddressY = GetPin("Y").AbsoluteAddress;
			// The mask is written only for bit output; otherwise byte 13 keeps its previous value,
			// which is 0 in a fresh buffer.
			if (BoolOutput)
				MaskY = GetPin("Y").Bit;
		}


		public static SlicerBlockSA CreateForLibrary()
		{
			SlicerBlockSA m= new SlicerBlockSA();
			m.Pins = new ArrayList();
			m.Pins.Clear();
			m.Pins.Add(new Pin ("X",Pin.Types.BYTE_32,false,1,0,Pin.PinType.BasicPin));
			m.Pins.Add(new Pin ("Y",Pin.Types.BIT_8,true,1,2,Pin.PinType.BasicPin));
			m.BlockShape = Drawable.BlockShapes.RECTANGLE;
			m.Name="Slicer?";
			// This must come after the pins are added, because the setter retypes Y. InputType is
			// set here so that bits 5..6 match the BYTE_32 type of X.
			m.BoolOutput = false;
			m.InputType = Pin.Types.BYTE_32;
			m.ImageResource="IMG_PROMO";
			m.Identifier=128;
			return m;
		}
	}
}
