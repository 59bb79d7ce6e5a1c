/*
 * A configurable switch block for the sketch editor, with pins A, B, C and SEL. The Type setter
 * picks a variant that sets the data type of A, B and C, decides whether B is an input or an
 * output, and writes a variant code into the configuration buffer. AnalyzePinAndFillCfgBuffer then
 * writes the pin addresses and the SEL bit mask into fixed buffer offsets. FillPinsbyHMI copies
 * settings from pin A to the output pins and to the pins linked to them, recursing into the blocks
 * that own those pins.
 */
using System;
using System.Collections;
using System.Drawing;
using LorleLor.Serialization;
using RalroVio.Controls;
using SelriVo.Designer;

namespace PLCSketch
{
	[FileVersion("CFG_V01")]
	public class AnalogSwitchBlockWce: CodeBlockWce
	{
		/// <summary>
		/// Size of the configuration buffer: byte 20 holds the variant code, bytes 24 to 39 hold
		/// four 4-byte addresses, and byte 40 holds the SEL mask.
		/// </summary>
		const int CONFIG_BUFFER = 44;

		#region Types

		/// <summary>
		/// Only the low byte of a variant reaches the buffer, so variants with the same layout and
		/// width share a code: SW_AB_C_16u and SW_AB_C_16s both write 0x02, while the A_BC variants
		/// add 0x80.
		/// </summary>
		public enum Types { SW_AB_C_8 = 0x01, SW_AB_C_16 = 0x02, SW_AB_C_32 = 0x04,
			SW_AB_C_8u = 0x1101, SW_AB_C_16u = 0x1102 , SW_AB_C_32u = 0x1104,
			SW_AB_C_8s = 0x1201, SW_AB_C_16s = 0x1202, SW_AB_C_32s = 0x1204,
			SW_AB_C_F  = 0x1304,
			SW_A_BC_8 = 0x81, SW_A_BC_16 = 0x82, SW_A_BC_32 = 0x84,
			SW_A_BC_8u = 0x2181, SW_A_BC_16u = 0x2182, SW_A_BC_32u = 0x2184,
			SW_A_BC_8s = 0x2281, SW_A_BC_16s = 0x2282, SW_A_BC_32s = 0x2284,
			SW_A_BC_F  = 0x2384 };

		#endregion

		/// <summary>
		/// Serialized backing field; assigning it directly skips the pin and buffer updates that
		/// Type performs.
		/// </summary>
		[BinSerializable(300)] public Types ExtendedType;

		#region Properties

		public Types Type
		{
			get { return ExtendedType; }
			set
			{
				ExtendedType = value;

				// Masks to the low byte, so SW_A_BC_32s (0x2284) stores 0x84.
				PrimitiveModule.ConfigurationBuffer[20] = (byte)(((int)ExtendedType) & 0xFF) ;

				// Sign & Format
				Pin.Types PType;
				// The variants without a sign suffix (for example SW_AB_C_8) match no case here or
				// in the UI switch, so they leave the pin types and the layout of B unchanged.
				switch ( ExtendedType)
				{
					case Types.SW_AB_C_8u: case Types.SW_A_BC_8u:	PType = Pin.Types.Input_8;
						GetPin("A").Type = PType;
						GetPin("B").Type = PType;
						GetPin("C").Type = PType;
						break;
					case Types.SW_AB_C_8s: case Types.SW_A_BC_8s:	PType = Pin.Types.Input_8s;
						GetPin("A").Type = PType;
						GetPin("B").Type = PType;
						GetPin("C").Type = PType;
						break;
					case Types.SW_AB_C_16u: case Types.SW_A_BC_16u:	PType = Pin.Types.Input_16;
						GetPin("A").Type = PType;
						GetPin("B").Type = PType;
						GetPin("C").Type = PType;
						break;
					case Types.SW_AB_C_16s: case Types.SW_A_BC_16s:	PType = Pin.Types.Input_16s;
						GetPin("A").Type = PType;
						GetPin("B").Type = PType;
						GetPin("C").Type = PType;
						break;
					case Types.SW_AB_C_F: case Types.SW_A_BC_F:	PType = Pin.Types.Input_F;
						GetPin("A").Type = PType;
						GetPin("B").Type = PType;
						GetPin("C").Type = PType;
						break;
					case Types.SW_AB_C_32u: case Types.SW_A_BC_32u:	PType = Pin.Types.Input_32;
						GetPin("A").Type = PType;
						GetPin("B").Type = PType;
						GetPin("C").Type = PType;
						break;
					case Types.SW_AB_C_32s: case Types.SW_A_BC_32s:	PType = Pin.Types.Input_32s;
						GetPin("A").Type = PType;
						GetPin("B").Type = PType;
						GetPin("C").Type = PType;
						break;
				}

				// UI
				switch (ExtendedType)
				{
					case Types.SW_AB_C_8u: case Types.SW_AB_C_16u: case Types.SW_AB_C_32u:
					case Types.SW_AB_C_8s: case Types.SW_AB_C_16s: case Types.SW_AB_C_32s:
					case Types.SW_AB_C_F:
						// AB_C layout: B becomes a required input at column 0, row 2, so A and B
						// feed the block and C is the only output.
						GetPin("B").Output = false;
						GetPin("B").Column = 0;
						GetPin("B").HaveToConnect = true;
						GetPin("B").Row = 2;
						ImageResource = "IMG_SWITCHA";
						break;
					case Types.SW_A_BC_8u: case Types.SW_A_BC_16u: case Types.SW_A_BC_32u:
					case Types.SW_A_BC_8s: case Types.SW_A_BC_16s: case Types.SW_A_BC_32s:
					case Types.SW_A_BC_F:
						// A_BC layout: B becomes an optional output at column 3, beside C.
						GetPin("B").Output = true;
						GetPin("B").Column = 3;
						GetPin("B").HaveToConnect = false;
						GetPin("B").Row = 0;
						ImageResource = "IMG_SWITCHB";
						break;
				}

			}
		}

		public int AddressA
		{
			set
			{
				int i = 24;
				// BitConverter writes bytes in host order, so on a little-endian host the low byte
				// lands at offset 24.
				byte[] b = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[i] = b[0];
				PrimitiveModule.ConfigurationBuffer[i+1] = b[1];
				PrimitiveModule.ConfigurationBuffer[i+2] = b[2];
				PrimitiveModule.ConfigurationBuffer[i+3] = b[3];
			}
		}
		public int AddressB
		{
			set
			{
				int i = 28;
				byte[] b = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[i] = b[0];
				PrimitiveModule.ConfigurationBuffer[i+1] = b[1];
				PrimitiveModule.ConfigurationBuffer[i+2] = b[2];
				PrimitiveModule.ConfigurationBuffer[i+3] = b[3];
			}
		}
		public int AddressC
		{
			set
			{
				int i = 32;
				byte[] b = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[i] = b[0];
				PrimitiveModule.ConfigurationBuffer[i+1] = b[1];
				PrimitiveModule.ConfigurationBuffer[i+2] = b[2];
				PrimitiveModule.ConfigurationBuffer[i+3] = b[3];
			}
		}
		public int AddressSel
		{
			set
			{
				int i = 36;
				byte[] b = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[i] = b[0];
				PrimitiveModule.ConfigurationBuffer[i+1] = b[1];
				PrimitiveModule.ConfigurationBuffer[i+2] = b[2];
				PrimitiveModule.ConfigurationBuffer[i+3] = b[3];
			}
		}
		public byte MaskSel
		{
			set
			{
				int i = 40;
				// Stores a one-bit mask for the SEL bit position; for example, bit 3 gives 0x08.
				PrimitiveModule.ConfigurationBuffer[i] = (byte)(1 << value);
			}
		}

		#endregion

		public static AnalogSwitchBlockWce CreateForLibrary()
		{
			AnalogSwitchBlockWce a = new AnalogSwitchBlockWce();

			// The pins must exist before Type is set below, because its setter looks up A, B and C
			// by name.
			a.Pins = new ArrayList();
			a.Pins.Clear();
			a.Pins.Add(new Pin("A", Pin.Types.Input_16s, false, 0, 0, Pin.PinType.Pin));
			a.Pins.Add(new Pin("B", Pin.Types.Input_16s, false, 1, 0, Pin.PinType.Pin));
			a.Pins.Add(new Pin("SEL", Pin.Types.Input_1, false, 3, 0, Pin.PinType.Pin));
			a.Pins.Add(new Pin("C", Pin.Types.Input_16s, true, 1, 3, Pin.PinType.Pin));

			a.BlockShape = Drawable.BlockShapes.Rectangle;
			a.Name = "Switch?";
			// Sets A, B and C to Input_16s and puts B in the input layout.
			a.Type = Types.SW_AB_C_16s;
			a.ImageResource = "IMG_SWITCHA";
			return a;
		}

	    public AnalogSwitchBlockWce()
		{
			PrimitiveModule.ISC = 4;
			// Allocated before any property setter runs, since every setter writes into this
			// buffer.
			PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];
			Mask = 0x00;
			MaskAddress = 0;
			Cycles = 0;
			QuantumTime = 0;
			StackSegment = 0;
			Help1 = @"intro_analogswitch.htm";
			Help2 = @"configuration_analogswitch.htm";
			Help3 = @"";
		}

		public override void AnalyzePinAndFillCfgBuffer()
		{
			// Needs the pins to have their absolute addresses assigned already; each value goes to
			// its fixed buffer offset.
			AddressA = GetPin("A").AbsoluteAddress;
			AddressB = GetPin("B").AbsoluteAddress;
			AddressC = GetPin("C").AbsoluteAddress;
			Pin SEL = GetPin("SEL");
			AddressSel = SEL.AbsoluteAddress;
			MaskSel = SEL.Bit;
		}

		public override void FillPinsbyHMI()
		{
			// The flag stops endless recursion when linked blocks call back into this block; it is
			// cleared at the end so later calls run again.
			if (EUHMIParsed) return;
			EUHMIParsed = true;

			Pin PinA = GetPin("A");
			Pin PinB = GetPin("B");
			// B takes its settings from A only when it is an output, which is the A_BC layout.
			if (PinB.Output)
			{
				SketchBlock.FillPinByPin(PinB, PinA);
				// Enumerating a pin yields its linked pins; each is filled from A, and its owning
				// block, if it is a different block, passes the settings on.
				foreach (Pin fPin in PinB)
				{
					SketchBlock.FillPinByPin(fPin, PinA);
					if (fPin.Parent != this) fPin.Parent.FillPinsbyHMI();
				}
			}

			// Reuses the variable for output C, which is filled the same way in both layouts.
			PinB = GetPin("C");
			SketchBlock.FillPinByPin(PinB, PinA);
			foreach (Pin fPin in PinB)
			{
				SketchBlock.FillPinByPin(fPin, PinA);
				if (fPin.Parent != this) fPin.Parent.FillPinsbyHMI();
			}

			EUHMIParsed = false;
		}

	}
}
