/*
 * Configures a multiplexer or demultiplexer code block by packing its settings into the module's
 * ConfigurationBuffer. Byte 8 holds bit flags and the input count, and from byte 9 on come
 * three-byte slots, each a two-byte pin address followed by a one-byte bit mask. Property setters
 * write single fields of that buffer, and the Type and Inputs setters also retype or hide pins so
 * the visible pins match the stored flags. AnalyzePinAndFillCfgBuffer copies each pin's address
 * and bit into the slots, so it needs the pins placed and the buffer already sized by Inputs.
 * CreateForLibrary builds the default eight-input multiplexer with its twelve pins.
 */
using System;
using RalroVio.Controls;
using LorleLor.Serialization;
using System.Collections;
using System.Drawing.Design;

namespace PLCSketch
{
	[LorleLor.Serialization.FileVersion("CFG_V01")]
	public class MultiplexerBlockSA : CodeBlock
	{
		/// <summary>
		/// The low byte picks the element type (1 bool, 2 sbyte, 3 byte, 4 short, 5 ushort), 0x0100
		/// marks the variants whose selector is a single byte pin, and 0x1000 marks demultiplexer
		/// variants. The Type setter matches exact values in its case lists and does not test these
		/// bits.
		/// </summary>
		public enum Types
		{
			MUX_BOOL_BOOL = 0x0001, MUX_SBYTE_SBYTE = 0x0002, MUX_BYTE_BYTE = 0x0003, MUX_SHORT_SHORT = 0x0004, MUX_USHORT_USHORT = 0x0005,
			MUX_BOOL_BOOL_B = 0x0101, MUX_SBYTE_SBYTE_B = 0x0102, MUX_BYTE_BYTE_B = 0x0103, MUX_SHORT_SHORT_B = 0x0104, MUX_USHORT_USHORT_B = 0x0105,
			DEMUX_BOOL_BOOL = 0x1001, DEMUX_SBYTE_SBYTE = 0x1002, DEMUX_BYTE_BYTE = 0x1003, DEMUX_SHORT_SHORT = 0x1004, DEMUX_USHORT_USHORT = 0x1005,
			DEMUX_BOOL_BOOL_B = 0x1101, DEMUX_SBYTE_SBYTE_B = 0x1102, DEMUX_BYTE_BYTE_B = 0x1103, DEMUX_SHORT_SHORT_B = 0x1104, DEMUX_USHORT_USHORT_B = 0x1105
		};

		/// <summary>
		/// Holds the chosen variant. Assigning this field directly, as CreateForLibrary does, skips
		/// the pin retyping and flag updates that the Type setter performs.
		/// </summary>
		[BinSerializable(0x12C)]
		public Types ExtendedType;

		/// <summary>
		/// Bit 0x40 of byte 8. The setter clears the bit first and sets it again only for true,
		/// leaving the other flags in that byte unchanged.
		/// </summary>
		public bool Multiplex
		{
			get { return (PrimitiveModule.ConfigurationBuffer[8] & 0X40) != 0; }
			set
			{
				PrimitiveModule.ConfigurationBuffer[8] = (Byte)(PrimitiveModule.ConfigurationBuffer[8] & 0xBF);
				if (value == true)
					PrimitiveModule.ConfigurationBuffer[8] = (Byte)(PrimitiveModule.ConfigurationBuffer[8] | 0X040);
			}
		}

		/// <summary>
		/// Bit 0x08 of byte 8. Setting true also turns S0 into a BYTE pin and hides S1 and S2, so
		/// one byte pin carries the whole selector. Setting false only makes S0 DIGITAL again and
		/// leaves S1 and S2 hidden until the Inputs setter recomputes visibility.
		/// </summary>
		public bool DecoderByte
		{
			get { return (PrimitiveModule.ConfigurationBuffer[8] & 0X08) != 0; }
			set
			{
				PrimitiveModule.ConfigurationBuffer[8] = (Byte)(PrimitiveModule.ConfigurationBuffer[8] & 0xF7);
				if (value == true)
				{
					PrimitiveModule.ConfigurationBuffer[8] = (Byte)(PrimitiveModule.ConfigurationBuffer[8] | 0x08);
					GetPin("S0").Type = Pin.Types.BYTE;
					GetPin("S1").Hide = true;
					GetPin("S2").Hide = true;
				}
				else
				{
					GetPin("S0").Type = Pin.Types.DIGITAL;
				}
			}
		}

		/// <summary>
		/// Bit 0x80 of byte 8. The Inputs setter reads it back to decide which selector pins to
		/// show.
		/// </summary>
		public bool PosDecoder
		{
			get { return (PrimitiveModule.ConfigurationBuffer[8] & 0X80) != 0; }
			set
			{
				PrimitiveModule.ConfigurationBuffer[8] = (Byte)(PrimitiveModule.ConfigurationBuffer[8] & 0x7F);
				if (value == true)
					PrimitiveModule.ConfigurationBuffer[8] = (Byte)(PrimitiveModule.ConfigurationBuffer[8] | 0X0080);
			}
		}

		/// <summary>
		/// Slot for selector S0 at bytes 9-11. Only the first two bytes from BitConverter.GetBytes
		/// are stored, which on a little-endian host are the low 16 bits, so 0x12345 is written as
		/// 0x45, 0x23. These address properties have no getter.
		/// </summary>
		public Int32 AddressSEL1
		{
			set
			{
				Byte[] valueArray;
				Int32 i = 9; valueArray = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[i] = valueArray[0];
				PrimitiveModule.ConfigurationBuffer[i + 1] = valueArray[1];

			}
		}

		/// <summary>
		/// Stores a one-hot mask, not the bit number: bit 3 becomes 0x08. A value of 0 becomes
		/// 0x01, so slots cleared for hidden pins still hold mask 1. Bit numbers of 8 or more shift
		/// out of the byte and leave 0.
		/// </summary>
		public byte MaskSEL1
		{
			set
			{
				PrimitiveModule.ConfigurationBuffer[11] = (Byte)(1 << value);
			}
		}

		/// <summary>
		/// Slot for selector S1 at bytes 12-14, encoded like AddressSEL1 and MaskSEL1.
		/// </summary>
		public Int32 AddressSEL2
		{
			set
			{
				Byte[] valueArray;
				Int32 i = 12; valueArray = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[i] = valueArray[0];
				PrimitiveModule.ConfigurationBuffer[i + 1] = valueArray[1];

			}
		}

		public byte MaskSEL2
		{
			set
			{
				PrimitiveModule.ConfigurationBuffer[14] = (Byte)(1 << value);
			}
		}
		/// <summary>
		/// Slot for selector S2 at bytes 15-17.
		/// </summary>
		public Int32 AddressSEL3
		{
			set
			{
				Byte[] valueArray;
				Int32 i = 15; valueArray = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[i] = valueArray[0];
				PrimitiveModule.ConfigurationBuffer[i + 1] = valueArray[1];

			}
		}

		public byte MaskSEL3
		{
			set
			{
				PrimitiveModule.ConfigurationBuffer[17] = (Byte)(1 << value);
			}
		}
		/// <summary>
		/// Slot 0 of the data pins at bytes 18-20 holds the single Y pin of a multiplexer or the
		/// single X pin of a demultiplexer. Numbered slot n starts at byte 18 + 3n, so slot 8 ends
		/// at byte 44, the last byte of the 45-byte buffer.
		/// </summary>
		public Int32 AddressXY
		{
			set
			{
				Byte[] valueArray;
				Int32 i = 18; valueArray = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[i] = valueArray[0];
				PrimitiveModule.ConfigurationBuffer[i + 1] = valueArray[1];

			}
		}

		public byte MaskXY
		{
			set
			{
				PrimitiveModule.ConfigurationBuffer[20] = (Byte)(1 << value);
			}
		}
		/// <summary>
		/// Slot 1 at bytes 21-23. Slots 2 to 8 below follow the same three-byte step.
		/// </summary>
		public Int32 AddressXY1
		{
			set
			{
				Byte[] valueArray;
				Int32 i = 21; valueArray = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[i] = valueArray[0];
				PrimitiveModule.ConfigurationBuffer[i + 1] = valueArray[1];

			}
		}

		public byte MaskXY1
		{
			set
			{
				PrimitiveModule.ConfigurationBuffer[23] = (Byte)(1 << value);
			}
		}
		public Int32 AddressXY2
		{
			set
			{
				Byte[] valueArray;
				Int32 i = 24; valueArray = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[i] = valueArray[0];
				PrimitiveModule.ConfigurationBuffer[i + 1] = valueArray[1];

			}
		}

		public byte MaskXY2
		{
			set
			{
				PrimitiveModule.ConfigurationBuffer[26] = (Byte)(1 << value);
			}
		}
		public Int32 AddressXY3
		{
			set
			{
				Byte[] valueArray;
				Int32 i = 27; valueArray = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[i] = valueArray[0];
				PrimitiveModule.ConfigurationBuffer[i + 1] = valueArray[1];

			}
		}

		public byte MaskXY3
		{
			set
			{
				PrimitiveModule.ConfigurationBuffer[29] = (Byte)(1 << value);
			}
		}
		public Int32 AddressXY4
		{
			set
			{
				Byte[] valueArray;
				Int32 i = 30; valueArray = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[i] = valueArray[0];
				PrimitiveModule.ConfigurationBuffer[i + 1] = valueArray[1];

			}
		}

		public byte MaskXY4
		{
			set
			{
				PrimitiveModule.ConfigurationBuffer[32] = (Byte)(1 << value);
			}
		}
		public Int32 AddressXY5
		{
			set
			{
				Byte[] valueArray;
				Int32 i = 33; valueArray = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[i] = valueArray[0];
				PrimitiveModule.ConfigurationBuffer[i + 1] = valueArray[1];

			}
		}

		public byte MaskXY5
		{
			set
			{
				PrimitiveModule.ConfigurationBuffer[35] = (Byte)(1 << value);
			}
		}
		public Int32 AddressXY6
		{
			set
			{
				Byte[] valueArray;
				Int32 i = 36; valueArray = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[i] = valueArray[0];
				PrimitiveModule.ConfigurationBuffer[i + 1] = valueArray[1];

			}
		}

		public byte MaskXY6
		{
			set
			{
				PrimitiveModule.ConfigurationBuffer[38] = (Byte)(1 << value);
			}
		}
		public Int32 AddressXY7
		{
			set
			{
				Byte[] valueArray;
				Int32 i = 39; valueArray = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[i] = valueArray[0];
				PrimitiveModule.ConfigurationBuffer[i + 1] = valueArray[1];

			}
		}

		public byte MaskXY7
		{
			set
			{
				PrimitiveModule.ConfigurationBuffer[41] = (Byte)(1 << value);
			}
		}
		public Int32 AddressXY8
		{
			set
			{
				Byte[] valueArray;
				Int32 i = 42; valueArray = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[i] = valueArray[0];
				PrimitiveModule.ConfigurationBuffer[i + 1] = valueArray[1];

			}
		}

		public byte MaskXY8
		{
			set
			{
				PrimitiveModule.ConfigurationBuffer[44] = (Byte)(1 << value);
			}
		}

		/// <summary>
		/// Full buffer length: 9 header bytes plus twelve three-byte slots (three selectors, the
		/// single data pin and eight numbered pins), 9 + 36 = 45.
		/// </summary>
		protected int CONFIG_BUFFER = 45;

		/// <summary>
		/// Allocates the buffer at the full 45-byte length, enough for eight numbered pins; the
		/// Inputs setter later shrinks or regrows it. This constructor adds no pins, so setters
		/// that look pins up by name can only run once Pins is filled.
		/// </summary>
		public MultiplexerBlockSA()
		{
			PrimitiveModule.ISC = 25;
			CONFIG_BUFFER = 45;
			PrimitiveModule.ConfigurationBuffer = new Byte[CONFIG_BUFFER];
			TimeToRun = 300;
			Mask = 0;
			MaskAddress = 0;
			Cycles = 0;
			QuantumTime = 0;
			StackSegment = 0;
			TimeToRun = 300;

			Help1 = "intro_multiplex.htm";
			Help2 = "configuration_multiplex.htm";
			Help3 = "";
		}

		/// <summary>
		/// Setting the variant runs two switches over the stored value: the first handles the data
		/// pins and width bits, the second the selector pins.
		/// </summary>
		public Types Type
		{
			get { return ExtendedType; }
			set
			{
				ExtendedType = value;

				Pin.Types pType;

				// MUX cases retype X1-X8 and Y, and DEMUX cases retype Y1-Y8 and X, so the variant
				// has to match the block's pin set. Each case clears bits 0x30 of byte 8 before
				// setting its own: both bits for bool, only 0x20 for byte and sbyte, none for
				// short and ushort. Switching from bool to short therefore leaves both clear.
				switch (ExtendedType)
				{
					case Types.MUX_BOOL_BOOL:
					case Types.MUX_BOOL_BOOL_B:
						pType = Pin.Types.DIGITAL;
						for (Int32 i = 1; i < 9; i++)
							GetPin("X" + i.ToString()).Type = pType;
						GetPin("Y").Type = pType;
						PrimitiveModule.ConfigurationBuffer[8] = (Byte)(PrimitiveModule.ConfigurationBuffer[8] & (0xFF - 0x30));
						PrimitiveModule.ConfigurationBuffer[8] = (Byte)(PrimitiveModule.ConfigurationBuffer[8] | 0x30);
						break;

					case Types.MUX_BYTE_BYTE:
					case Types.MUX_BYTE_BYTE_B:
						pType = Pin.Types.BYTE;
						for (Int32 i = 1; i < 9; i++)
							GetPin("X" + i.ToString()).Type = pType;
						GetPin("Y").Type = pType;
						PrimitiveModule.ConfigurationBuffer[8] = (Byte)(PrimitiveModule.ConfigurationBuffer[8] & (0xFF - 0x30));
						PrimitiveModule.ConfigurationBuffer[8] = (Byte)(PrimitiveModule.ConfigurationBuffer[8] | 0x20);
						break;

					case Types.MUX_SBYTE_SBYTE:
					case Types.MUX_SBYTE_SBYTE_B:
						pType = Pin.Types.SBYTE;
						for (Int32 i = 1; i < 9; i++)
							GetPin("X" + i.ToString()).Type = pType;
						GetPin("Y").Type = pType;
						PrimitiveModule.ConfigurationBuffer[8] = (Byte)(PrimitiveModule.ConfigurationBuffer[8] & (0xFF - 0x30));
						PrimitiveModule.ConfigurationBuffer[8] = (Byte)(PrimitiveModule.ConfigurationBuffer[8] | 0x20);
						break;

					case Types.MUX_SHORT_SHORT:
					case Types.MUX_SHORT_SHORT_B:
						pType = Pin.Types.SHORT;
						for (Int32 i = 1; i < 9; i++)
							GetPin("X" + i.ToString()).Type = pType;
						GetPin("Y").Type = pType;
						PrimitiveModule.ConfigurationBuffer[8] = (Byte)(PrimitiveModule.ConfigurationBuffer[8] & (0xFF - 0x30));
						break;

					case Types.MUX_USHORT_USHORT:
					case Types.MUX_USHORT_USHORT_B:
						pType = Pin.Types.USHORT;
						for (Int32 i = 1; i < 9; i++)
							GetPin("X" + i.ToString()).Type = pType;
						GetPin("Y").Type = pType;
						PrimitiveModule.ConfigurationBuffer[8] = (Byte)(PrimitiveModule.ConfigurationBuffer[8] & (0xFF - 0x30));
						break;

					case Types.DEMUX_BOOL_BOOL:
					case Types.DEMUX_BOOL_BOOL_B:
						pType = Pin.Types.DIGITAL;
						for (Int32 i = 1; i < 9; i++)
							GetPin("Y" + i.ToString()).Type = pType;
						GetPin("X").Type = pType;
						PrimitiveModule.ConfigurationBuffer[8] = (Byte)(PrimitiveModule.ConfigurationBuffer[8] & (0xFF - 0x30));
						PrimitiveModule.ConfigurationBuffer[8] = (Byte)(PrimitiveModule.ConfigurationBuffer[8] | 0x30);
						break;

					case Types.DEMUX_BYTE_BYTE:
					case Types.DEMUX_BYTE_BYTE_B:
						pType = Pin.Types.BYTE;
						for (Int32 i = 1; i < 9; i++)
							GetPin("Y" + i.ToString()).Type = pType;
						GetPin("X").Type = pType;
						PrimitiveModule.ConfigurationBuffer[8] = (Byte)(PrimitiveModule.ConfigurationBuffer[8] & (0xFF - 0x30));
						PrimitiveModule.ConfigurationBuffer[8] = (Byte)(PrimitiveModule.ConfigurationBuffer[8] | 0x20);
						break;

					case Types.DEMUX_SBYTE_SBYTE:
					case Types.DEMUX_SBYTE_SBYTE_B:
						pType = Pin.Types.SBYTE;
						for (Int32 i = 1; i < 9; i++)
							GetPin("Y" + i.ToString()).Type = pType;
						GetPin("X").Type = pType;
						PrimitiveModule.ConfigurationBuffer[8] = (Byte)(PrimitiveModule.ConfigurationBuffer[8] & (0xFF - 0x30));
						PrimitiveModule.ConfigurationBuffer[8] = (Byte)(PrimitiveModule.ConfigurationBuffer[8] | 0x20);
						break;

					case Types.DEMUX_SHORT_SHORT:
					case Types.DEMUX_SHORT_SHORT_B:
						pType = Pin.Types.SHORT;
						for (Int32 i = 1; i < 9; i++)
							GetPin("Y" + i.ToString()).Type = pType;
						GetPin("X").Type = pType;
						PrimitiveModule.ConfigurationBuffer[8] = (Byte)(PrimitiveModule.ConfigurationBuffer[8] & (0xFF - 0x30));
						break;

					case Types.DEMUX_USHORT_USHORT:
					case Types.DEMUX_USHORT_USHORT_B:
						pType = Pin.Types.USHORT;
						for (Int32 i = 1; i < 9; i++)
							GetPin("Y" + i.ToString()).Type = pType;
						GetPin("X").Type = pType;
						PrimitiveModule.ConfigurationBuffer[8] = (Byte)(PrimitiveModule.ConfigurationBuffer[8] & (0xFF - 0x30));
						break;
				}

				// The _B variants share one selector path: S0 becomes a BYTE pin and S1 and S2 are
				// hidden, and DecoderByte = true repeats that work while setting bit 0x08. Other
				// variants make all three selectors DIGITAL and clear bit 0x08 but do not unhide
				// S1 or S2; the Inputs setter decides their visibility.
				switch (ExtendedType)
				{
					case Types.MUX_BOOL_BOOL_B:
					case Types.MUX_BYTE_BYTE_B:
					case Types.MUX_SBYTE_SBYTE_B:
					case Types.MUX_SHORT_SHORT_B:
					case Types.MUX_USHORT_USHORT_B:
					case Types.DEMUX_BOOL_BOOL_B:
					case Types.DEMUX_BYTE_BYTE_B:
					case Types.DEMUX_SBYTE_SBYTE_B:
					case Types.DEMUX_SHORT_SHORT_B:
					case Types.DEMUX_USHORT_USHORT_B:
						GetPin("S0").Type = Pin.Types.BYTE;
						GetPin("S1").Hide = true;
						GetPin("S2").Hide = true;
						DecoderByte = true;
						break;

					default:
						GetPin("S0").Type = Pin.Types.DIGITAL;
						GetPin("S1").Type = Pin.Types.DIGITAL;
						GetPin("S2").Type = Pin.Types.DIGITAL;
						DecoderByte = false;
						break;
				}

			}
		}

		/// <summary>
		/// Fills the address/mask slots from the current pin placement. The runtime type picks the
		/// layout. For MultiplexBlockSA, slot 0 comes from Y and slots 1..Inputs from X1..Xn. For
		/// DemultiplexBlockSA, slot 0 comes from X and slots 1..Outputs from Y1..Yn. A missing or
		/// hidden pin is written as address 0 with mask byte 1.
		/// </summary>
		public override void AnalyzePinAndFillCfgBuffer()
		{
			Pin pin;
			if (this is MultiplexBlockSA)
			{
				pin = GetPin("Y");
				// Y is written only when present and visible. Otherwise the slot is reset, so an
				// address from an earlier fill is overwritten rather than kept.
				if (pin != null && pin.Hide == false)
				{
					AddressXY = pin.AbsoluteAddress;
					MaskXY = pin.Bit;
				}
				else
				{
					AddressXY = 0;
					MaskXY = 0;
				}

				// Slots above the count are never written, which keeps the writes inside the
				// buffer the Inputs setter sized. With Inputs = 3 the buffer has 3 * 3 + 21 = 30
				// bytes, and slot 3 ends at byte 29, its last index.
				Int32 Inputs = (this as MultiplexBlockSA).Inputs;


				if (Inputs >= (1))
				{
					pin = GetPin("X1");
					if (pin != null && pin.Hide == false)
					{
						AddressXY1 = pin.AbsoluteAddress;
						MaskXY1 = pin.Bit;
					}
					else
					{
						AddressXY1 = 0;
						MaskXY1 = 0;
					}

				}

				if (Inputs >= (2))
				{
					pin = GetPin("X2");
					if (pin != null && pin.Hide == false)
					{
						AddressXY2 = pin.AbsoluteAddress;
						MaskXY2 = pin.Bit;
					}
					else
					{
						AddressXY2 = 0;
						MaskXY2 = 0;
					}
				}


				if (Inputs >= (3))
				{
					pin = GetPin("X3");
					if (pin != null && pin.Hide == false)
					{
						AddressXY3 = pin.AbsoluteAddress;
						MaskXY3 = pin.Bit;
					}
					else
					{
						AddressXY3 = 0;
						MaskXY3 = 0;
					}
				}

				if (Inputs >= (4))
				{
					pin = GetPin("X4");
					if (pin != null && pin.Hide == false)
					{
						AddressXY4 = pin.AbsoluteAddress;
						MaskXY4 = pin.Bit;
					}
					else
					{
						AddressXY4 = 0;
						MaskXY4 = 0;
					}
				}

				if (Inputs >= (5))
				{
					pin = GetPin("X5");
					if (pin != null && pin.Hide == false)
					{
						AddressXY5 = pin.AbsoluteAddress;
						MaskXY5 = pin.Bit;
					}
					else
					{
						AddressXY5 = 0;
						MaskXY5 = 0;
					}
				}

				if (Inputs >= (6))
				{
					pin = GetPin("X6");
					if (pin != null && pin.Hide == false)
					{
						AddressXY6 = pin.AbsoluteAddress;
						MaskXY6 = pin.Bit;
					}
					else
					{
						AddressXY6 = 0;
						MaskXY6 = 0;
					}
				}

				if (Inputs >= (7))
				{
					pin = GetPin("X7");
					if (pin != null && pin.Hide == false)
					{
						AddressXY7 = pin.AbsoluteAddress;
						MaskXY7 = pin.Bit;
					}
					else
					{
						AddressXY7 = 0;
						MaskXY7 = 0;
					}
				}

				if (Inputs >= (8))
				{
					pin = GetPin("X8");
					if (pin != null && pin.Hide == false)
					{
						AddressXY8 = pin.AbsoluteAddress;
						MaskXY8 = pin.Bit;
					}
					else
					{
						AddressXY8 = 0;
						MaskXY8 = 0;
					}
				}
			}

			else if (this is DemultiplexBlockSA)
			{
				pin = GetPin("X");
				if (pin != null && pin.Hide == false)
				{
					AddressXY = pin.AbsoluteAddress;
					MaskXY = pin.Bit;
				}
				else
				{
					AddressXY = 0;
					MaskXY = 0;
				}

				// Uses the demultiplexer's Outputs count. Each Yn check mirrors the Xn handling
				// above.
				Int32 Outputs = (this as DemultiplexBlockSA).Outputs;


				if (Outputs >= (1))
				{
					pin = GetPin("Y1");
					if (pin != null && pin.Hide == false)
					{
						AddressXY1 = pin.AbsoluteAddress;
						MaskXY1 = pin.Bit;
					}
					else
					{
						AddressXY1 = 0;
						MaskXY1 = 0;
					}

				}

				if (Outputs >= (2))
				{
					pin = GetPin("Y2");
					if (pin != null && pin.Hide == false)
					{
						AddressXY2 = pin.AbsoluteAddress;
						MaskXY2 = pin.Bit;
					}
					else
					{
						AddressXY2 = 0;
						MaskXY2 = 0;
					}
				}


				if (Outputs >= (3))
				{
					pin = GetPin("Y3");
					if (pin != null && pin.Hide == false)
					{
						AddressXY3 = pin.AbsoluteAddress;
						MaskXY3 = pin.Bit;
					}
					else
					{
						AddressXY3 = 0;
						MaskXY3 = 0;
					}
				}

				if (Outputs >= (4))
				{
					pin = GetPin("Y4");
					if (pin != null && pin.Hide == false)
					{
						AddressXY4 = pin.AbsoluteAddress;
						MaskXY4 = pin.Bit;
					}
					else
					{
						AddressXY4 = 0;
						MaskXY4 = 0;
					}
				}

				if (Outputs >= (5))
				{
					pin = GetPin("Y5");
					if (pin != null && pin.Hide == false)
					{
						AddressXY5 = pin.AbsoluteAddress;
						MaskXY5 = pin.Bit;
					}
					else
					{
						AddressXY5 = 0;
						MaskXY5 = 0;
					}
				}

				if (Outputs >= (6))
				{
					pin = GetPin("Y6");
					if (pin != null && pin.Hide == false)
					{
						AddressXY6 = pin.AbsoluteAddress;
						MaskXY6 = pin.Bit;
					}
					else
					{
						AddressXY6 = 0;
						MaskXY6 = 0;
					}
				}

				if (Outputs >= (7))
				{
					pin = GetPin("Y7");
					if (pin != null && pin.Hide == false)
					{
						AddressXY7 = pin.AbsoluteAddress;
						MaskXY7 = pin.Bit;
					}
					else
					{
						AddressXY7 = 0;
						MaskXY7 = 0;
					}
				}

				if (Outputs >= (8))
				{
					pin = GetPin("Y8");
					if (pin != null && pin.Hide == false)
					{
						AddressXY8 = pin.AbsoluteAddress;
						MaskXY8 = pin.Bit;
					}
					else
					{
						AddressXY8 = 0;
						MaskXY8 = 0;
					}
				}
			}

			// Selector slots are written for every block, including one that is neither subclass.
			// With a byte selector, S1 and S2 are hidden, so their slots hold address 0 and mask
			// 1.
			pin = GetPin("S0");
			if (pin != null && pin.Hide == false)
			{
				AddressSEL1 = pin.AbsoluteAddress;
				MaskSEL1 = pin.Bit;
			}
			else
			{
				AddressSEL1 = 0;
				MaskSEL1 = 0;
			}

			pin = GetPin("S1");
			if (pin != null && pin.Hide == false)
			{
				AddressSEL2 = pin.AbsoluteAddress;
				MaskSEL2 = pin.Bit;
			}
			else
			{
				AddressSEL2 = 0;
				MaskSEL2 = 0;
			}

			pin = GetPin("S2");
			if (pin != null && pin.Hide == false)
			{
				AddressSEL3 = pin.AbsoluteAddress;
				MaskSEL3 = pin.Bit;
			}
			else
			{
				AddressSEL3 = 0;
				MaskSEL3 = 0;
			}
		}
	}

	[LorleLor.Serialization.FileVersion("CFG_V01")]
	public class MultiplexBlockSA : MultiplexerBlockSA
	{
		/// <summary>
		/// Data input count, kept in bits 0x07 of byte 8 as count minus one, so the getter yields 1
		/// to 8. The setter raises values below 2 to 2. Above 8 only the low three bits of value
		/// minus one are kept: 9 is stored as 0 and reads back as 1, so only 2 to 8 read back
		/// unchanged.
		/// </summary>
		public Int32 Inputs
		{
			get { return (PrimitiveModule.ConfigurationBuffer[8] & 0x07) + 1; }
			set
			{
				Int32 i = Math.Max(2, value);
				PrimitiveModule.ConfigurationBuffer[8] &= (Byte)(PrimitiveModule.ConfigurationBuffer[8] & (0xFF - 0x07));
				PrimitiveModule.ConfigurationBuffer[8] |= (Byte)((i - 1) & 0x07);

				Pin X1 = GetPin("X1");
				Pin X2 = GetPin("X2");
				Pin X3 = GetPin("X3");
				Pin X4 = GetPin("X4");
				Pin X5 = GetPin("X5");
				Pin X6 = GetPin("X6");
				Pin X7 = GetPin("X7");
				Pin X8 = GetPin("X8");

				Pin S0 = GetPin("S0");
				Pin S1 = GetPin("S1");
				Pin S2 = GetPin("S2");

				// Every data and selector pin starts hidden, and pins are then shown cumulatively
				// by count. All eleven pins are used without null checks, so they must exist
				// before this setter runs.
				X1.Hide = X2.Hide = X3.Hide = X4.Hide = X5.Hide = X6.Hide = X7.Hide = X8.Hide = S0.Hide = S1.Hide = S2.Hide = true;
				if(i >= 0)
				{
					X1.Hide  = X2.Hide = false;
					if (PosDecoder && !DecoderByte)
						S0.Hide = false;
					else
						S0.Hide = false;
				}

				// With DecoderByte false and PosDecoder false, 2 inputs show S0, 3 or 4 show
				// S0-S1, and 5 to 8 show S0-S2. With PosDecoder true, S0-S1 appear at 3 and S0-S2
				// from 4. With DecoderByte true only S0, the byte selector, is shown.
				if (i >= 3)
				{
					X3.Hide =  false;
					if (PosDecoder && !DecoderByte)
						S0.Hide = S1.Hide = false;
					else if (!DecoderByte)
						S1.Hide = false;
				}

				if (i >= 4)
				{
					X4.Hide = false;
					if (PosDecoder && !DecoderByte)
						S0.Hide = S1.Hide = S2.Hide = false;
				}

				if (i >= 5)
				{
					X5.Hide = false;
					if (!DecoderByte)
						S2.Hide = false;
				}

				if (i >= 6)
				{ X6.Hide = false; }

				if (i >= 7)
				{ X7.Hide = false; }

				if (i >= 8)
				{ X8.Hide = false; }

				// Resizes to 21 bytes for the header, selectors and slot 0, plus three bytes per
				// input: 8 inputs give 45 and 2 give 27. Only the overlapping prefix is copied.
				// Shrinking drops the slots of removed inputs, growing adds zeroed slots, and byte
				// 8, updated above, survives because it lies in the prefix.
				Int32 buf_len = 3 * i + 21;
				Byte[] tmp = PrimitiveModule.ConfigurationBuffer;
				PrimitiveModule.ConfigurationBuffer = new Byte[buf_len];
				Array.Copy(tmp, PrimitiveModule.ConfigurationBuffer, Math.Min( PrimitiveModule.ConfigurationBuffer.Length, tmp.Length ));
			}
		}


		/// <summary>
		/// Builds the library template: an empty pin list, the twelve pins, then the flags. Pins
		/// are added before any setter runs because DecoderByte and Inputs look pins up by name.
		/// ExtendedType is set directly to MUX_SHORT_SHORT, which matches the SHORT pins created
		/// here. Inputs = 8 comes last, keeps the 45-byte buffer and sets pin visibility from the
		/// flags set just before.
		/// </summary>
		public static MultiplexBlockSA CreateForLibrary()
		{
			MultiplexBlockSA multiplexBlockSA = new MultiplexBlockSA()
			{
				Pins = new ArrayList()
			};
			multiplexBlockSA.Pins.Clear();
			multiplexBlockSA.Pins.Add(new Pin("X1", Pin.Types.SHORT, false, 1, 0, Pin.PinType.Input));
			multiplexBlockSA.Pins.Add(new Pin("X2", Pin.Types.SHORT, false, 2, 0, Pin.PinType.Input));
			multiplexBlockSA.Pins.Add(new Pin("X3", Pin.Types.SHORT, false, 3, 0, Pin.PinType.Input));
			multiplexBlockSA.Pins.Add(new Pin("X4", Pin.Types.SHORT, false, 4, 0, Pin.PinType.Input));
			multiplexBlockSA.Pins.Add(new Pin("X5", Pin.Types.SHORT, false, 5, 0, Pin.PinType.Input));
			multiplexBlockSA.Pins.Add(new Pin("X6", Pin.Types.SHORT, false, 6, 0, Pin.PinType.Input));
			multiplexBlockSA.Pins.Add(new Pin("X7", Pin.Types.SHORT, false, 7, 0, Pin.PinType.Input));
			multiplexBlockSA.Pins.Add(new Pin("X8", Pin.Types.SHORT, false, 8, 0, Pin.PinType.Input));
			multiplexBlockSA.Pins.Add(new Pin("S0", Pin.Types.DIGITAL, false, 9, 5, Pin.PinType.Input));
			multiplexBlockSA.Pins.Add(new Pin("S1", Pin.Types.DIGITAL, false, 9, 3, Pin.PinType.Input));
			multiplexBlockSA.Pins.Add(new Pin("S2", Pin.Types.DIGITAL, false, 9, 1, Pin.PinType.Input));
			multiplexBlockSA.Pins.Add(new Pin("Y", Pin.Types.SHORT, true, 1, 6, Pin.PinType.Input));
			multiplexBlockSA.Multiplex = true;
			multiplexBlockSA.PosDecoder = false;
			multiplexBlockSA.DecoderByte = false;
			multiplexBlockSA.BlockShape = RalroVio.Controls.Drawable.BlockShapes.Block;
			multiplexBlockSA.Name = "Multiplex?";
			multiplexBlockSA.ImageResource = "IMG_MUX";
			// Parses the hex text 7F, giving 127.
			multiplexBlockSA.Identifier = Byte.Parse("7F",System.Globalization.NumberStyles.HexNumber);
			multiplexBlockSA.ExtendedType = PLCSketch.MultiplexerBlockSA.Types.MUX_SHORT_SHORT;
			multiplexBlockSA.Inputs = 8;
			return multiplexBlockSA;
		}
	}
}
