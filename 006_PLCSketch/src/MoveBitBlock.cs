/*
 * Copies one bit to another by reusing the AND gate with the single X pin wired to both inputs. Y
 * therefore follows X, inverted when the Y pin is OINPUT-shaped. GateType is pinned to AND, and
 * the configuration comes only from this class's own pin analysis.
 */
using System.Collections;
using LorleLor;
using LorleLor.Serialization;
using SelriVo.Runtime;
using RalroVio.Controls;

namespace PLCSketch
{
	[FileVersion ("CFG_V01")]
	public class MoveBitBlock : LogicGateBlock
	{
		/// <summary>
		/// The base constructor runs first; this one replaces its buffer with a new zeroed one and
		/// keeps the base TimeToRun of 100.
		/// </summary>
		public MoveBitBlock ()
		{
			MaxPacked = CONFIG_MAXPORTS;

			PrimitiveModule.ISC = 2;
			PrimitiveModule.ConfigurationBuffer = new byte [CONFIG_BUFFER];

			Mask = 0;
			MaskAddress = 0;
			Cycles = 0;
			QuantumTime = 0;
			StackSegment = 0;

			Help1 = "intro_move.htm";
			Help2 = "configuration_move.htm";
			Help3 = "";
		}

		/// <summary>
		/// The getter always reports AND; the setter writes code 01 whatever value it is given.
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

		public static MoveBitBlock CreateForLibrary ()
		{
			MoveBitBlock b = new MoveBitBlock ();

			b.Pins = new System.Collections.ArrayList ();
			b.Pins.Clear ();

			b.Pins.Add (new Pin (
				"X", 
				Pin.Types.NONE, 
				false, 
				1, 
				0, 
				Pin.PinType.INPUT));

			b.Pins.Add (new Pin (
				"Y", 
				Pin.Types.NONE, 
				true, 
				1, 
				2, 
				Pin.PinType.INPUT));			

			b.BlockShape = RalroVio.Controls.Drawable.BlockShapes.DIAMOND;
			b.Name = "Move?";

			b.ImageResource = "IMG_MOVE";

			return b;
		}

		/// <summary>
		/// ORs code 01 into the gate bits rather than replacing them, then feeds X into both A and
		/// B slots; byte 22 is zeroed so the packed list is empty.
		/// </summary>
		public override void		AnalyzePinAndFillCfgBuffer ()
		{		
			PrimitiveModule.ConfigurationBuffer [8] |= 0x01;

			Pin p = GetPin ("X");
			AddressA = p.AbsoluteAddress;
			AddressB = p.AbsoluteAddress;
			MaskA = p.Bit;
			MaskB = p.Bit;

			p = GetPin ("Y");
			AddressY = p.AbsoluteAddress;
			MaskY = p.Bit;
			if (p.Shape == Pin.PinType.OINPUT)
				PrimitiveModule.ConfigurationBuffer [8] |= 1 << 4;

			PrimitiveModule.ConfigurationBuffer [22] = 0;
		}
	}
}
