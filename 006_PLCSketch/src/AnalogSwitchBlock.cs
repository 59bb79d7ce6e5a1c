/*
 * Describes a switch block with value pins A, B, C and a select pin SEL, and packs its settings
 * into a 22-byte configuration buffer. Setting Type picks one of two wirings: A and B in with C
 * out, or A in with B and C out. The setter then sets the data type of the value pins, B's side
 * and place, the image and TimeToRun. AnalyzePinAndFillCfgBuffer adds the pin addresses and SEL's
 * bit mask. The buffer and the pins must exist before Type is set, because the setter writes to
 * the one and looks up the other.
 */
#region Using directives

using LorleLor.Serialization;
using RalroVio.Controls;
using System;
using System.Collections;

#endregion

namespace PLCSketch
{
	[FileVersion("CFG_V01")]
	public class AnalogSwitchBlock : CodeBlock
	{
		//
		// CONSTANTS
		// -------------------------------------------------------------------------
		private const int            CONFIG_BUFFER   = 22;
		
		//
		// ENUMS
		// -------------------------------------------------------------------------
		public enum Types
		{
			/// <summary>
			/// Bit 0 selects the wiring (0 for AB_C, 1 for A_BC), and bits 1 and 2 give the width:
			/// 0, 2, 4 or 6 for 8, 16, 24 or 32 bits. The high byte is 0 for plain types. Otherwise
			/// its upper nibble repeats the wiring (1 or 2) and its lower nibble gives 1 for
			/// unsigned and 2 for signed, so SW_A_BC_24s is 0x2205.
			/// </summary>
			SW_AB_C_8   = 0x0000,
			SW_AB_C_16  = 0x0002,
			SW_AB_C_24  = 0x0004,
			SW_AB_C_32  = 0x0006,
			
			SW_AB_C_8u  = 0x1100,
			SW_AB_C_16u = 0x1102,
			SW_AB_C_24u = 0x1104,
			SW_AB_C_32u = 0x1106,
			
			SW_AB_C_8s  = 0x1200,
			SW_AB_C_16s = 0x1202,
			SW_AB_C_24s = 0x1204,
			SW_AB_C_32s = 0x1206,
			
			SW_A_BC_8   = 0x0001,
			SW_A_BC_16  = 0x0003,
			SW_A_BC_24  = 0x0005,
			SW_A_BC_32  = 0x0007,
			
			SW_A_BC_8u  = 0x2101,
			SW_A_BC_16u = 0x2103,
			SW_A_BC_24u = 0x2105,
			SW_A_BC_32u = 0x2107,
			
			SW_A_BC_8s  = 0x2201,
			SW_A_BC_16s = 0x2203,
			SW_A_BC_24s = 0x2205,
			SW_A_BC_32s = 0x2207
		}

		//
		// ATTRIBUTES
		// -------------------------------------------------------------------------
		[BinSerializable(300)]
		public Types                        ExtendedType;

		//
		// PROPERTIES
		// -------------------------------------------------------------------------
		public Types                        Type
		{
			get
			{
				return ExtendedType;
			}
			set
			{
				ExtendedType = value;
				// Only the low byte reaches the buffer, so the plain, u and s forms of one wiring
				// and width are stored alike: 0x0004, 0x1104 and 0x1204 all write 0x04.
				PrimitiveModule.ConfigurationBuffer[8] = (byte)((int)ExtendedType & 0xFF) ;
				// The plain variants without u or s are mapped to the matching u or s variant, which
				// keeps the sign of the current pin types.
				Types         _t_ = ExtendedType;
				if (((int)_t_ & 0xFF00) == 0)
				{
					Pin.Types _a_ = GetPin("A").Type;
					bool      _u_ = _a_ == Pin.Types.UNSIGNED_8 || _a_ == Pin.Types.UNSIGNED_16 || _a_ == Pin.Types.UNSIGNED_24 || _a_ == Pin.Types.UNSIGNED_32;
					// Trace: SW_A_BC_16 is 0x0003, and bit 0 is set, so 0x2000 is added. If A is
					// UNSIGNED_16, 0x0100 is added too, giving 0x2103, which is SW_A_BC_16u. Any
					// other A type, ANY included, selects signed. The result stays local, and
					// ExtendedType keeps the plain value.
					_t_ = (Types)((int)_t_ | ((((int)_t_ & 1) == 0) ? 0x1000 : 0x2000) | (_u_ ? 0x0100 : 0x0200));
				}
				// Each resolved type gives A, B and C the same width and sign. A value outside the
				// enum matches no case in any of the three switches, so pins, layout and TimeToRun
				// stay as they were.
				switch (_t_)
				{
					case Types.SW_AB_C_8u:
					case Types.SW_A_BC_8u:
						GetPin("A").Type = Pin.Types.UNSIGNED_8;
						GetPin("B").Type = Pin.Types.UNSIGNED_8;
						GetPin("C").Type = Pin.Types.UNSIGNED_8;
						break;

					case Types.SW_AB_C_8s:
					case Types.SW_A_BC_8s:
						GetPin("A").Type = Pin.Types.SIGNED_8;
						GetPin("B").Type = Pin.Types.SIGNED_8;
						GetPin("C").Type = Pin.Types.SIGNED_8;
						break;

					case Types.SW_AB_C_16u:
					case Types.SW_A_BC_16u:
						GetPin("A").Type = Pin.Types.UNSIGNED_16;
						GetPin("B").Type = Pin.Types.UNSIGNED_16;
						GetPin("C").Type = Pin.Types.UNSIGNED_16;
						break;

					case Types.SW_AB_C_16s:
					case Types.SW_A_BC_16s:
						GetPin("A").Type = Pin.Types.SIGNED_16;
						GetPin("B").Type = Pin.Types.SIGNED_16;
						GetPin("C").Type = Pin.Types.SIGNED_16;
						break;

					case Types.SW_AB_C_24u:
					case Types.SW_A_BC_24u:
						GetPin("A").Type = Pin.Types.UNSIGNED_24;
						GetPin("B").Type = Pin.Types.UNSIGNED_24;
						GetPin("C").Type = Pin.Types.UNSIGNED_24;
						break;

					case Types.SW_AB_C_24s:
					case Types.SW_A_BC_24s:
						GetPin("A").Type = Pin.Types.SIGNED_24;
						GetPin("B").Type = Pin.Types.SIGNED_24;
						GetPin("C").Type = Pin.Types.SIGNED_24;
						break;

					case Types.SW_AB_C_32u:
					case Types.SW_A_BC_32u:
						GetPin("A").Type = Pin.Types.UNSIGNED_32;
						GetPin("B").Type = Pin.Types.UNSIGNED_32;
						GetPin("C").Type = Pin.Types.UNSIGNED_32;
						break;

					case Types.SW_AB_C_32s:
					case Types.SW_A_BC_32s:
						GetPin("A").Type = Pin.Types.SIGNED_32;
						GetPin("B").Type = Pin.Types.SIGNED_32;
						GetPin("C").Type = Pin.Types.SIGNED_32;
						break;
				}

				// In AB_C wiring B becomes an input that must be connected, at column 0, row 2. In
				// A_BC wiring B becomes an output that need not be connected, at column 3, row 0,
				// with the other image.
				switch (_t_)
				{
					case Types.SW_AB_C_8u:
					case Types.SW_AB_C_16u:
					case Types.SW_AB_C_24u:
					case Types.SW_AB_C_32u:
					case Types.SW_AB_C_8s:
					case Types.SW_AB_C_16s:
					case Types.SW_AB_C_24s:
					case Types.SW_AB_C_32s:
						Pin b = GetPin("B");
						b.Output       = false;
						b.Column       = 0;
						b.HaveToConnect= true;
						b.Row          = 2;
						ImageResource = "IMG_SWITCHA";
						break;

					case Types.SW_A_BC_8u:
					case Types.SW_A_BC_16u:
					case Types.SW_A_BC_24u:
					case Types.SW_A_BC_32u:
					case Types.SW_A_BC_8s:
					case Types.SW_A_BC_16s:
					case Types.SW_A_BC_24s:
					case Types.SW_A_BC_32s:
						b              = GetPin("B");
						b.Output       = true;
						b.Column       = 3;
						b.HaveToConnect= false;
						b.Row          = 0;
						ImageResource = "IMG_SWITCHB";
						break;
				}

				// TimeToRun depends only on the width, from 66 for 8 bits up to 103 for 32 bits;
				// sign and wiring do not change it.
				switch (_t_)
				{
					case Types.SW_AB_C_8u:
					case Types.SW_AB_C_8s:
					case Types.SW_A_BC_8u:
					case Types.SW_A_BC_8s:
						TimeToRun    = 66;
						break;

					case Types.SW_AB_C_16u:
					case Types.SW_AB_C_16s:
					case Types.SW_A_BC_16u:
					case Types.SW_A_BC_16s:
						TimeToRun    = 78;
						break;

					case Types.SW_AB_C_24u:
					case Types.SW_AB_C_24s:
					case Types.SW_A_BC_24u:
					case Types.SW_A_BC_24s:
						TimeToRun    = 93;
						break;

					case Types.SW_AB_C_32u:
					case Types.SW_AB_C_32s:
					case Types.SW_A_BC_32u:
					case Types.SW_A_BC_32s:
						TimeToRun    = 103;
						break;
				}
			}
		}

		public int          AddressA
		{
			set
			{
				// The first three bytes from BitConverter.GetBytes go to offsets 13 to 15. On a
				// little-endian host these are the low 24 bits, and the top byte is dropped.
				// AddressB, AddressC and AddressSel follow the same pattern at offsets 16, 19 and
				// 9.
				byte[]        _aux_       = BitConverter.GetBytes(value);
				int           _offset_    = 13;
				PrimitiveModule.ConfigurationBuffer[_offset_]     = _aux_[0];
				PrimitiveModule.ConfigurationBuffer[_offset_ + 1] = _aux_[1];
				PrimitiveModule.ConfigurationBuffer[_offset_ + 2] = _aux_[2];
			}
		}
		public int          AddressB
		{
			set
			{
				byte[]        _aux_       = BitConverter.GetBytes(value);
				int           _offset_    = 16;
				PrimitiveModule.ConfigurationBuffer[_offset_]     = _aux_[0];
				PrimitiveModule.ConfigurationBuffer[_offset_ + 1] = _aux_[1];
				PrimitiveModule.ConfigurationBuffer[_offset_ + 2] = _aux_[2];
			}
		}
		public int          AddressC
		{
			set
			{
				byte[]        _aux_       = BitConverter.GetBytes(value);
				int           _offset_    = 19;
				PrimitiveModule.ConfigurationBuffer[_offset_]     = _aux_[0];
				PrimitiveModule.ConfigurationBuffer[_offset_ + 1] = _aux_[1];
				PrimitiveModule.ConfigurationBuffer[_offset_ + 2] = _aux_[2];
			}
		}
		public int          AddressSel
		{
			set
			{
				byte[]        _aux_       = BitConverter.GetBytes(value);
				int           _offset_    = 9;
				PrimitiveModule.ConfigurationBuffer[_offset_]     = _aux_[0];
				PrimitiveModule.ConfigurationBuffer[_offset_ + 1] = _aux_[1];
				PrimitiveModule.ConfigurationBuffer[_offset_ + 2] = _aux_[2];
			}
		}
		public byte MaskSel
		{
			set
			{
				// Stores a one-hot mask of the SEL bit, so bit 3 gives 0x08. A bit number from 8
				// to 31 shifts the 1 out of the byte and stores 0.
				PrimitiveModule.ConfigurationBuffer[12] = (byte)(1<<value);
			}
		}

		//
		// STATIC FUNCTIONS
		// -------------------------------------------------------------------------
		public static AnalogSwitchBlock    CreateForLibrary()
		{
			AnalogSwitchBlock   _block_ = new AnalogSwitchBlock();
			// The pins are added before Type is set, because the Type setter looks up A, B and C
			// by name and moves B.
			_block_.Pins = new ArrayList();
			_block_.Pins.Clear();
			_block_.Pins.Add(new Pin("A", Pin.Types.SIGNED_16, false, 0, 0, Pin.PinType.NOT_USED_IN_INPUTS));
			_block_.Pins.Add(new Pin("B", Pin.Types.SIGNED_16, false, 1, 0, Pin.PinType.NOT_USED_IN_INPUTS));
			_block_.Pins.Add(new Pin("SEL", Pin.Types.ANY, false, 3, 0, Pin.PinType.NOT_USED_IN_INPUTS));
			_block_.Pins.Add(new Pin("C", Pin.Types.SIGNED_16, true, 1, 3, Pin.PinType.NOT_USED_IN_INPUTS));

			_block_.BlockShape   = Drawable.BlockShapes.RECTANGLE_1X2;
			_block_.Name         = "Switch?";
			_block_.Type         = Types.SW_AB_C_16s;
			_block_.ImageResource = "IMG_SWITCHA";
			return _block_;
		}

		//
		// C'TOR
		// -------------------------------------------------------------------------
		public AnalogSwitchBlock () : base()
		{
			// The buffer is allocated before any setter can write to it. Its 22 bytes end with C's
			// address at offsets 19 to 21.
			PrimitiveModule.ISC                  = 16;
			PrimitiveModule.ConfigurationBuffer  = new byte[CONFIG_BUFFER];
			Mask        = 0;
			MaskAddress = 0;
			Cycles      = 0;
			QuantumTime = 0;
			StackSegment= 0;

			Help1        = "intro_analogswitch.htm";
			Help2        = "configuration_analogswitch.htm";
			Help3        = "";
		}

		//
		// Analyze pins and fill the configuration buffer
		// -------------------------------------------------------------------------
		public override void AnalyzePinAndFillCfgBuffer ()
		{
			// Fills offsets 9 to 21 from the pins' current addresses; offset 8 is written only by
			// the Type setter.
			AddressA    = GetPin("A").AbsoluteAddress;
			AddressB    = GetPin("B").AbsoluteAddress;
			AddressC    = GetPin("C").AbsoluteAddress;
			Pin     pin = GetPin("SEL");
			AddressSel  = pin.AbsoluteAddress;
			MaskSel     = pin.Bit;
		}

		//
		// Functions that allow the reading of buffers using the HMI.
		// -------------------------------------------------------------------------
		public override void FillPinsbyHMI ()
		{
			// The flag stops re-entry. Propagation calls FillPinsbyHMI on connected blocks, and a
			// chain of connections that leads back here returns at once instead of recursing
			// without end.
			if (EUHMIParsed)
				return;
			EUHMIParsed= true; // this line is to avoid loop clocks

			Pin     pinSource   = GetPin ("A");
			Pin     pinDestine  = GetPin ("B");

			// B is filled only in A_BC wiring, where it is an output. A is the source for both B
			// and C, and SEL is not read here.
			if (pinDestine.Output == true)
			{
				SketchBlock.FillPinByPin(pinDestine, pinSource);
				// Each pin enumerated from the destination also gets A's value, and if it belongs
				// to another block, that block is asked to propagate further.
				foreach (Pin pin in pinDestine)
				{
					SketchBlock.FillPinByPin(pin, pinSource);
					if (pin.Parent != this)
						pin.Parent.FillPinsbyHMI();
				}
			}
			pinDestine = GetPin ("C");
			SketchBlock.FillPinByPin(pinDestine, pinSource);
			foreach (Pin pin in pinDestine)
			{
				SketchBlock.FillPinByPin(pin, pinSource);
				if (pin.Parent != this)
					pin.Parent.FillPinsbyHMI();
			}
			EUHMIParsed= false;
		}
	}
}
