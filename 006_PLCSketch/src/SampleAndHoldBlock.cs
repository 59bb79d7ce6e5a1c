using System.Collections;
using System.Windows;
using RalroVio.Controls;
using LorleLor.Serialization;


namespace PLCSketch
{
	/// <summary>
	/// Sample And Hold
	/// </summary>
	[FileVersion("CFG_V01")]
	public class SampleAndHoldBlock : MoveData1Block
	{
		public SampleAndHoldBlock() : base()
		{
			// The configuration buffer has a fixed size of 37 bytes. Byte 8 holds the mode and
			// data-width bits set in AnalyzePinAndFillCfgBuffer.
			PrimitiveModule.ConfigurationBuffer = new byte[37];
			Mask = 0;
			SliceL = 1;
			SliceIndex = 0;
			MaskAddress = 0;
			Cycles = 0;
			QuantumTime = 0;
			StackSegment = 0;

			this.PrimitiveModule.ISC = 12;

			Help1 = "intro_movearray.htm";
			Help2 = "configuration_movearray.htm";
			Help3 = "";
		}

		public static SampleAndHoldBlock CreateForLibrary()
		{
			SampleAndHoldBlock b = new SampleAndHoldBlock();

			b.Pins = new ArrayList();

			b.Pins.Clear();
			b.Pins.Add(new Pin("E", Pin.Types.BOOL, false, 3, 0, Pin.PinType.Standard));
			b.Pins.Add(new Pin("ET", Pin.Types.BOOL, true, 2, 3, Pin.PinType.Standard));
			b.Pins.Add(new Pin("S", Pin.Types.BOOL, false, 2, 0, Pin.PinType.ECLK));
			b.Pins.Add(new Pin("X", Pin.Types.INT, false, 0, 0, Pin.PinType.Standard));
			b.Pins.Add(new Pin("Y", Pin.Types.INT, true, 0, 3, Pin.PinType.Standard));

			// The ET output is created but hidden, so by default it takes the dummy-true branch
			// during analysis.
			b.GetPin("ET").Hide = true;

			b.Name = "SH?";

			b.MoveDataType = MoveData1Block.MoveDataTypes.MOVECLOCKED;
			b.BlockShape = Drawable.BlockShapes.MOVECLOCKED_C;

			return b;
		}

		public override void AnalyzePinAndFillCfgBuffer()
		{
			/***************************** SAMPLE AND HOLD GENERIC ANALISYS PINS ***************************************************************/
			Pin p = GetPin("E");

			// A hidden enable pin is tied to the always-true dummy bit, so the block stays
			// enabled. The pin's own address and bit are rewritten to match.
			if (p.Hide) 
			{ 
				AddressE = CodeBlock.DummyTrueAddress;
				MaskE = CodeBlock.DummyTrueBit;
				p.AbsoluteAddress = CodeBlock.DummyTrueAddress;
				p.Bit = CodeBlock.DummyTrueBit;
			}
			else
			{ 
				AddressE = p.AbsoluteAddress;
				MaskE = p.Bit;
			}

			// Negation is read from the pin shape even when the pin is hidden.
			NegateE = p.Shape == Pin.PinType.Negate;

			p = GetPin("ET");

			if (p.Hide) 
			{ 
				AddressET = CodeBlock.DummyTrueAddress;
				MaskET = CodeBlock.DummyTrueBit;
				p.AbsoluteAddress = CodeBlock.DummyTrueAddress;
				p.Bit = CodeBlock.DummyTrueBit;
			}
			else 
			{ 
				AddressET = p.AbsoluteAddress;
				MaskET = p.Bit;
			}

			NegateET = p.Shape == Pin.PinType.Negate;

			// clear bits 
			this.PrimitiveModule.ConfigurationBuffer[8] &= 243;	// 11110011 i bit 3-4 sono azzerati
			// Both AND masks must run before the ORs below, so a width left from an earlier
			// analysis cannot mix with the new one. Starting from a zeroed byte, an INT block ends
			// this method with byte 8 = 192 | 16 | 1 = 209.
			this.PrimitiveModule.ConfigurationBuffer[8] &= 207;	// 11001111 i bit 5-6 sono azzerati

			// set bits ***********************************************************************************
			this.PrimitiveModule.ConfigurationBuffer[8] |= 192;	// into bits 7-8  11000000 sempre forzati a 1 ( Sub-Routine Sample and Hold with BLOCK instruction)

			// A data width outside these six types leaves bits 5-6 at 0, the same code as the
			// 8-bit types.
			switch (TypeData) 
			{
				case Pin.Types.DINT:
				case Pin.Types.UDINT:
					this.PrimitiveModule.ConfigurationBuffer[8] |= 48;	// 00110000 bits 5-6 tipico dei dati a 32 bit (IScC2 == 3)  
					break;
				case Pin.Types.INT:
				case Pin.Types.UINT:
					this.PrimitiveModule.ConfigurationBuffer[8] |= 16;	// 00010000 bits 5-6 tipico dei dati a 16 bit (IScC3 == 1)   
					break;
				case Pin.Types.BYTE:
				case Pin.Types.SINT:
					this.PrimitiveModule.ConfigurationBuffer[8] |= 0;	// sempre a 0		(IscC4 = 0) tipico dei dati a 8bit   
					break;
			}

			IndexInternal = false;
			LInternal = true;
			IndexInternal = true;
			
			AddressIndex = 0;


			// clock pulse
			p = GetPin("S");
			AddressCLK = p.AbsoluteAddress;
			MaskCLK = p.Bit;

			// X PIN
			p = GetPin("X");

			// Y PIN
			Pin pout = GetPin("Y");

			// A sample-and-hold moves a single element from X to Y.
			TableLen = 1;
			AddressX = p.AbsoluteAddress;
			AddressY = pout.AbsoluteAddress;
			AddressL = 1;
			// The low two bits of byte 8 become 01 on every call, selecting SH over the MOV code.
			this.PrimitiveModule.ConfigurationBuffer[8] &= 252; // bits 1..2 into 11111100 (tolgo MOV)
			this.PrimitiveModule.ConfigurationBuffer[8] |= 1;	// into bit 1		00000001 (metto SH)
		}
	}
}
