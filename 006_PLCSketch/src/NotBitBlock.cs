/*
 * Inverts one bit: pin A feeds both AND inputs and the Y pin starts OINPUT-shaped, so the output
 * negation flag makes Y the complement of A. It shares the LogicGateBlock buffer layout and help
 * pages, overriding only the gate code, pins and analysis.
 */
using System.Collections;
using LorleLor;
using LorleLor.Serialization;
using SelriVo.Runtime;
using RalroVio.Controls;

namespace PLCSketch
{
	[FileVersion ("CFG_V01")]
	public class NotBitBlock : LogicGateBlock
	{
		/// <summary>
		/// The explicit base call sets the help pages and the TimeToRun of 100, which this
		/// constructor leaves as they are, then the buffer is reallocated.
		/// </summary>
		public NotBitBlock () : base ()
		{
			MaxPacked = CONFIG_MAXPORTS;

			PrimitiveModule.ISC = 2;
			PrimitiveModule.ConfigurationBuffer = new byte [CONFIG_BUFFER];

			Mask = 0;
			MaskAddress = 0;
			Cycles = 0;
			QuantumTime = 0;
			StackSegment = 0;
		}

		/// <summary>
		/// Fixed to AND; any assigned value writes code 01 and the NOT icon.
		/// </summary>
		public override GateTypes GateType
		{
			get
			{
				return GateTypes.AND;
			}
			set
			{
				PrimitiveModule.ConfigurationBuffer[9] = 0;
				PrimitiveModule.ConfigurationBuffer [8] = (byte) ((PrimitiveModule.ConfigurationBuffer [8] & 0xFC) | 0x01);
				ImageResource = "IMG_NOT";
			}
		}

		public static NotBitBlock CreateForLibrary ()
		{
			NotBitBlock b = new NotBitBlock ();

			b.Pins = new System.Collections.ArrayList ();
			b.Pins.Clear ();

			b.Pins.Add (new Pin (
				"A", 
				Pin.Types.NONE, 
				false, 
				1, 
				0, 
				Pin.PinType.INPUT));

			// Y starts as OINPUT, which turns the AND of A with itself into an inversion; with a
			// plain INPUT shape the block passes A through unchanged.
			b.Pins.Add (new Pin (
				"Y", 
				Pin.Types.NONE, 
				true, 
				1, 
				2, 
				Pin.PinType.OINPUT));			

			b.BlockShape = RalroVio.Controls.Drawable.BlockShapes.DIAMOND;
			b.Name = "Not?";
			b.GateType = GateTypes.AND;

			return b;
		}

		public override void		AnalyzePinAndFillCfgBuffer ()
		{		
			// Forces the AND code (low bits 01) since this block never calls the gate setter from
			// its own analysis; the output negation flag is cleared so the Y pin check below decides it.
			PrimitiveModule.ConfigurationBuffer [8] = (byte) ((PrimitiveModule.ConfigurationBuffer [8] & 0xFC & ~(1 << 4)) | 0x01);

			Pin p = GetPin ("A");
			// A's address and mask go into both operand slots, so A AND A equals A before the Y
			// negation applies.
			AddressA = p.AbsoluteAddress;
			AddressB = p.AbsoluteAddress;
			MaskA = p.Bit;
			MaskB = p.Bit;

			p = GetPin ("Y");
			AddressY = p.AbsoluteAddress;
			MaskY = p.Bit;
			if (p.Shape == Pin.PinType.OINPUT)
				PrimitiveModule.ConfigurationBuffer [8] |= 1 << 4;
		}
	}
}
