/*
 * Defines a PLC sketch block with inputs A and SEL, a fixed output C and a pin B whose role
 * depends on the chosen variant, AB_C or A_BC. The Type setter stores the variant, writes its low
 * byte to the configuration buffer, sets the width and sign of pins A, B and C, and moves pin B
 * between the input and output sides. AnalyzePinAndFillCfgBuffer then packs the resolved pin
 * addresses and the SEL bit mask into the rest of that buffer. FillPinsbyHMI copies pin A's
 * settings to the output pins and onward into connected blocks.
 */
using System;
using System.Collections;

using LorleLor.Serialization;

using RalroVio.Controls;

namespace PLCSketch
{
	[FileVersion("CFG_V01")]
	public class AnalogSwitchBlockC : CodeBlockc
	{
		/// <summary>
		/// Bit 0 selects the layout (0 is AB_C, 1 is A_BC), bit 1 selects 16 bits, 0x0100 or 0x0200
		/// marks unsigned or signed, and 0x1000 or 0x2000 repeats the layout; e.g. SW_A_BC_16s =
		/// 0x2203.
		/// </summary>
		public enum Types
		{
			SW_AB_C_8  = 0x0000,
			SW_AB_C_16 = 0x0002,
			SW_AB_C_8u = 0x1100,
			SW_AB_C_16u= 0x1102,
			SW_AB_C_8s = 0x1200,
			SW_AB_C_16s= 0x1202,
			SW_A_BC_8  = 0x0001,
			SW_A_BC_16 = 0x0003,
			SW_A_BC_8u = 0x2101,
			SW_A_BC_16u= 0x2103,
			SW_A_BC_8s = 0x2201,
			SW_A_BC_16s= 0x2203,
		}
		/// <summary>
		/// Buffer layout: byte 0 type, 1-2 SEL address, 3 SEL mask, 4-5 A, 6-7 B, 8-9 C.
		/// </summary>
		const int CONFIG_BUFFER = 10;

		[BinSerializable(300)] public Types ExtendedType;

		public Types Type
		{
			get
			{
				return ExtendedType;
			}
			set
			{
				ExtendedType = value;

				// Only the low byte is stored, so 0x2203 becomes 0x03 and the sign flags never
				// reach the buffer.
				PrimitiveModule.ConfigurationBuffer[0] = (byte)((int)ExtendedType & 0xFF);

				Pin.Types? type;

				// A value with a zero high byte is mapped to its u or s variant, keeping the sign of
				// the current pin types.
				Types t = ExtendedType;
				if (((int)t & 0xFF00) == 0)
				{
					Pin.Types a = GetPin("A").Type;
					// Example: SW_A_BC_16 (0x0003) with pin A UINTEGER gives 0x0003 | 0x2000 |
					// 0x0100 = 0x2103, SW_A_BC_16u.
					t = (Types)((int)t | ((((int)t & 1) == 0) ? 0x1000 : 0x2000) | ((a == Pin.Types.EXTENDED || a == Pin.Types.UINTEGER) ? 0x0100 : 0x0200));
				}

				// Adaptamos el tipo de los conectores de acuerdo con el tipo del bloque
				switch(t)
				{
					case Types.SW_AB_C_8u:
					case Types.SW_A_BC_8u:  type = Pin.Types.EXTENDED; break;
					case Types.SW_AB_C_8s:
					case Types.SW_A_BC_8s:  type = Pin.Types.SIGNED;   break;
					case Types.SW_AB_C_16u:
					case Types.SW_A_BC_16u: type = Pin.Types.UINTEGER; break;
					case Types.SW_AB_C_16s:
					case Types.SW_A_BC_16s: type = Pin.Types.INTEGER;  break;
					default:                type = null;               break;
				}
				// For a value outside the listed variants the pin types are left as they were.
				if (type != null)
				{
					GetPin("A").Type =
					GetPin("B").Type =
					GetPin("C").Type = type.Value;
				}

				// Adaptamos los conectores a la entrada que corresponda
				switch(t)
				{
					case Types.SW_AB_C_8u:
					case Types.SW_AB_C_16u:
					case Types.SW_AB_C_8s:
					case Types.SW_AB_C_16s:
						// In AB_C B becomes a required input below A; in A_BC it turns into an
						// optional output in C's column.
						Pin pin1 = GetPin("B");
						pin1.Output       = false;
						pin1.Column	      = 0;
						pin1.HaveToConnect= true;
						pin1.Row          = 2;

						ImageResource = "IMG_SWITCHA";
						break;
					case Types.SW_A_BC_8u:
					case Types.SW_A_BC_16u:
					case Types.SW_A_BC_8s:
					case Types.SW_A_BC_16s:
						Pin pin2 = GetPin("B");

						pin2.Output       = true;
						pin2.Column       = 3;
						pin2.HaveToConnect= false;
						pin2.Row          = 0;
						ImageResource = "IMG_SWITCHB";
						break;
				}
				TimeToRun = 120;
			}
		}

		// Propiedades sólo de salida
		public int AddressA
		{
			set
			{
				byte[] bytes;
				int offset = 4;
				// Only the two low bytes of the int are kept, in the machine's byte order.
				bytes = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[offset]   = bytes[0];
				PrimitiveModule.ConfigurationBuffer[offset+1] = bytes[1];
			}
		}
		public int AddressB
		{
			set
			{
				byte[] bytes;
				int offset = 6;
				bytes = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[offset]   = bytes[0];
				PrimitiveModule.ConfigurationBuffer[offset+1] = bytes[1];
			}
		}
		public int AddressC
		{
			set
			{
				byte[] bytes;
				int offset = 8;
				bytes = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[offset]   = bytes[0];
				PrimitiveModule.ConfigurationBuffer[offset+1] = bytes[1];
			}
		}
		public int AddressSel
		{
			set
			{
				byte[] bytes;
				int offset = 1;
				bytes = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[offset]   = bytes[0];
				PrimitiveModule.ConfigurationBuffer[offset+1] = bytes[1];
			}
		}
		public byte MaskSel
		{
			set
			{
				// Turns a bit index into a one-hot mask, e.g. bit 5 gives 0x20.
				PrimitiveModule.ConfigurationBuffer[3] = (byte)(1<<value);
			}
		}

		public static AnalogSwitchBlockC CreateForLibrary()
		{
			AnalogSwitchBlockC ret = new AnalogSwitchBlockC();

			// Pins must exist before Type is assigned, because its setter looks up A, B and C.
			ret.Pins = new ArrayList();
			ret.Pins.Clear();
			ret.Pins.Add(new Pin("A",   Pin.Types.INTEGER,  false, 0, 0));
			ret.Pins.Add(new Pin("B",   Pin.Types.INTEGER,  false, 1, 0));
			ret.Pins.Add(new Pin("SEL", Pin.Types.BOOLEAN,  false, 3, 0));
			ret.Pins.Add(new Pin("C",   Pin.Types.INTEGER,  true,  1, 3));

			ret.BlockShape  = Drawable.BlockShapes.RightArrowShape;
			ret.Name        = "Switch?";
			ret.Type        = Types.SW_AB_C_16s;

			ret.ImageResource = "IMG_SWITCHA";
			return ret;
		}

		#region Inicialización
		/// <summary>
		/// The buffer is allocated here so that the Type setter can write byte 0.
		/// </summary>
		public AnalogSwitchBlockC()
		{
			PrimitiveModule.ISC = 16;
			PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];

			Mask            = 0;
			MaskAddress     = 0;
			Cycles          = 0;
			QuantumTime     = 0;
			StackSegment    = 0;

			Help1 = "intro_analogswitch.htm";
			Help2 = "configuration_analogswitch.htm";
			Help3 = "";

		}

		/// <summary>
		/// Call after pin addresses are resolved; fills bytes 1 to 9 of the buffer.
		/// </summary>
		public override void AnalyzePinAndFillCfgBuffer()
		{
			AddressA  = GetPin("A")  .AbsoluteAddress;
			AddressB  = GetPin("B")  .AbsoluteAddress;
			AddressC  = GetPin("C")  .AbsoluteAddress;
			Pin pin   = GetPin("SEL");
			AddressSel= pin          .AbsoluteAddress;
			MaskSel   = pin          .Bit;
		}

		public override void FillPinsbyHMI()
		{
			// The flag stops recursion that comes back to this block through connected blocks, and
			// it is cleared again on exit.
			if (EUHMIParsed) return;
			EUHMIParsed=true;

			Pin pinA, pinB, pinC;

			pinA = GetPin("A");
			pinB = GetPin("B");
			// B receives A's settings only when it is an output, that is, in the A_BC layout.
			if (pinB.Output)
			{
				SketchBlock.FillPinByPin(pinB, pinA);
				foreach(Pin p in pinB)
				{
					SketchBlock.FillPinByPin(p, pinA);
					if (p.Parent!=this) p.Parent.FillPinsbyHMI();
				}
			}
			pinC = GetPin("C");
			SketchBlock.FillPinByPin(pinC, pinA);
			// Each pin that C yields takes A's settings, and any block it belongs to other than
			// this one is refreshed in turn.
			foreach(Pin p in pinC)
			{
				SketchBlock.FillPinByPin(p, pinA);
				if (p.Parent!=this) p.Parent.FillPinsbyHMI();
			}
			EUHMIParsed=false;
		}

		#endregion
	}
}
