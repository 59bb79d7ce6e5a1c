/*
 * Flip-flop blocks turn their pins into a fixed 22-byte configuration record for the block's
 * primitive module. The three subclasses differ only in the pins their CreateForLibrary builds.
 * The shared AnalyzePinAndFillCfgBuffer checks the runtime type and maps the D, T or J/K inputs
 * onto the same J and K slots. Each Address/Mask setter pair fills one slot, two address bytes
 * then a one-hot bit mask, pin after pin from byte 1. The subclass constructors allocate the
 * buffer, and every setter and the analysis write into it.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Collections;

using LorleLor;
using LorleLor.Serialization;

using RalroVio;
using RalroVio.Controls;

namespace PLCSketch
{
	[LorleLor.Serialization.FileVersion("CFG_V01")]
	public class FlipFlopBlockC: CodeBlockc
	{
		[BinSerializable(301)]
		public int InternalSP;

		/// <summary>
		/// Reports a variable working buffer of one unit and no backup buffer to CodeBlockc.
		/// </summary>
		public override bool VariableWorkBuffer() { return true; }
		public override bool VariableBackupWorkBuffer() { return true;}
		public override int LenVariableWorkBuffer() { return 1;}
		public override int LenVariableBackupWorkBuffer() { return 0;}
		
		/// <summary>
		/// True while pin "E" is shown; setting it shows or hides that pin.
		/// </summary>
		public bool Enable 
		{ 
			get {return !GetPin("E").Hide;} 
			set {GetPin("E").Hide = !value;} 
		}

		/// <summary>
		/// Stores the first two bytes of BitConverter.GetBytes(value) at bytes 1–2, which are the
		/// low 16 bits on a little-endian host; higher bits are dropped. The other Address setters
		/// work the same way at their own offsets.
		/// </summary>
		public int AddressPR
		{
			set 
			{
				byte[] ba;
			    				
				int m = 1;
				ba = BitConverter.GetBytes(value);
				this.PrimitiveModule.ConfigurationBuffer[m] = ba[0];
				this.PrimitiveModule.ConfigurationBuffer[m+1] = ba[1];
			}
		}
		
		/// <summary>
		/// Turns a bit number into a one-hot mask at byte 3: bit 3 gives 0x08, while numbers 8 and
		/// up truncate to 0 in the byte cast (8 → 0x100 → 0). Each other Mask setter writes the
		/// byte right after its address pair.
		/// </summary>
		public byte MaskPR 
		{ 
			set 
			{ 
				this.PrimitiveModule.ConfigurationBuffer[3] = (byte)(0x01 << value); 
			}
		}

		public int AddressCL
		{
			set 
			{
				byte[] ba;
			    				
				int m = 4;
				ba = BitConverter.GetBytes(value);
				this.PrimitiveModule.ConfigurationBuffer[m] = ba[0];
				this.PrimitiveModule.ConfigurationBuffer[m+1] = ba[1];
			}
		}

		public byte MaskCL 
		{ 
			set 
			{ 
				this.PrimitiveModule.ConfigurationBuffer[6] = (byte)(0x01 << value); 
			}
		}

		public int AddressCK
		{
			set 
			{
				byte[] ba;
				    				
				int m = 7;
				ba = BitConverter.GetBytes(value);
				this.PrimitiveModule.ConfigurationBuffer[m] = ba[0];
				this.PrimitiveModule.ConfigurationBuffer[m+1] = ba[1];
			}
		}

		public byte MaskCK 
		{ 
			set 
			{ 
				this.PrimitiveModule.ConfigurationBuffer[9] = (byte)(0x01 << value); 
			}
		}

		/// <summary>
		/// The slots at bytes 10–12 and 13–15 are shared: JK uses them for J and K, D puts D in the
		/// J slot, and T puts T in both.
		/// </summary>
		public int AddressJ
		{
			set 
			{
				byte[] ba;
			    				
				int m = 10;
				ba = BitConverter.GetBytes(value);
				this.PrimitiveModule.ConfigurationBuffer[m] = ba[0];
				this.PrimitiveModule.ConfigurationBuffer[m+1] = ba[1];
			}
		}

		public byte MaskJ 
		{ 
			set 
			{
				this.PrimitiveModule.ConfigurationBuffer[12] = (byte)(0x01 << value); 
			}
		}
		
		public int AddressK
		{
			set 
			{
				byte[] ba;
			    				
				int m = 13;
				ba = BitConverter.GetBytes(value);
				this.PrimitiveModule.ConfigurationBuffer[m] = ba[0];
				this.PrimitiveModule.ConfigurationBuffer[m+1] = ba[1];
			}
		}

		public byte MaskK 
		{ 
			set 
			{ 
				this.PrimitiveModule.ConfigurationBuffer[15] = (byte)(0x01 << value); 
			}
		}
		
		public int AddressQ1
		{
			set 
			{
				byte[] ba;
				    				
				int m = 16;
				ba = BitConverter.GetBytes(value);
				this.PrimitiveModule.ConfigurationBuffer[m] = ba[0];
				this.PrimitiveModule.ConfigurationBuffer[m+1] = ba[1];
			}
		}
		
		public byte MaskQ1 
		{ 
			set 
			{ 
				this.PrimitiveModule.ConfigurationBuffer[18] = (byte)(0x01 << value); 
			}
		}
		
		public int AddressQ2
		{
			set 
			{
				byte[] ba;
				    				
				int m = 19;
				ba = BitConverter.GetBytes(value);
				this.PrimitiveModule.ConfigurationBuffer[m] = ba[0];
				this.PrimitiveModule.ConfigurationBuffer[m+1] = ba[1];
			}
		}
		
		public byte MaskQ2 
		{ 
			set 
			{
				this.PrimitiveModule.ConfigurationBuffer[21] = (byte)(0x01 << value); 
			}
		}
		
		/// <summary>
		/// 22 bytes: flag byte 0 plus seven 3-byte slots (PR, CL, CK, J, K, Q, /Q) running from
		/// byte 1 to byte 21. The subclass constructors size the buffer from this value.
		/// </summary>
		protected int CONFIG_BUFFER = 22;
		
		/// <summary>
		/// Sets only the shared runtime defaults. It does not allocate ConfigurationBuffer; that is
		/// done by the subclass constructors, which run after this one.
		/// </summary>
		public FlipFlopBlockC()
		{
			this.PrimitiveModule.ISC = 24;

			this.Mask = 0x00;
			this.MaskAddress = 0x00;
			this.Cycles = 0;
			this.QuantumTime = 0;
			this.StackSegment = 0;
			this.TimeToRun = 100;
			this.Help1 = "intro_flipflop.htm";
			this.Help2 = "configuration_flipflop.htm";
			this.Help3 = "";
		}

		/// <summary>
		/// Rebuilds the whole record from the current pin bindings. Byte 0 is cleared first and
		/// only the D branch sets it to 1, so it stays 0 for JK and T.
		/// </summary>
		public override void AnalyzePinAndFillCfgBuffer()
		{
			this.PrimitiveModule.ConfigurationBuffer[0] = 0;
			
			Pin p = GetPin("PR");
			// A hidden preset or clear pin is rebound to the dummy-false address and bit before it
			// is written. This changes the Pin object itself, not just the buffer.
			if (p.Hide == true) 
			{
				p.AbsoluteAddress = CodeBlock.DummyFalseAddress;
				p.Bit = CodeBlock.DummyFalseBit;
			}
			AddressPR = p.AbsoluteAddress;
			MaskPR = p.Bit;

			p = GetPin("CL");
			if (p.Hide == true) 
			{ 
				p.AbsoluteAddress = CodeBlock.DummyFalseAddress;
				p.Bit = CodeBlock.DummyFalseBit;
			}
			AddressCL = p.AbsoluteAddress;
			MaskCL = p.Bit;
			
			// CK, Q and /Q are written as bound, with no hidden-pin check.
			p = GetPin("CK");
			AddressCK = p.AbsoluteAddress;
			MaskCK = p.Bit;

			p = GetPin("Q");
			AddressQ1 = p.AbsoluteAddress;
			MaskQ1 = p.Bit;

			p = GetPin("/Q");
			AddressQ2 = p.AbsoluteAddress;
			MaskQ2 = p.Bit;

			// The type tests are separate ifs, not else-ifs. For the three subclasses here exactly
			// one matches, since none derives from another.
			if (this is FlipFlopJKBlockC) 
			{
				p = GetPin("J");
				AddressJ = p.AbsoluteAddress;
				MaskJ = p.Bit;			
				p = GetPin("K");
				AddressK = p.AbsoluteAddress;
				MaskK = p.Bit;			
			}
			if (this is FlipFlopDBlockC) 
			{
				p = GetPin("D");
				AddressJ = p.AbsoluteAddress;
				MaskJ = p.Bit;	
				// In D mode the flag byte is 1 and the K address is 0. MaskK = 0 writes 1 << 0 =
				// 0x01 into byte 15, not zero.
				this.PrimitiveModule.ConfigurationBuffer[0] = 1;
				AddressK = 0;
				MaskK = 0;
			}
			if (this is FlipFlopTBlockC) 
			{
				// T feeds the same address and mask into both the J and K slots.
				p = GetPin("T");
				AddressJ = p.AbsoluteAddress;
				MaskJ = p.Bit;			
				AddressK = p.AbsoluteAddress;
				MaskK = p.Bit;			
			}
		}
	}

	[LorleLor.Serialization.FileVersion("CFG_V01")]
	public class FlipFlopJKBlockC: FlipFlopBlockC
	{
		public FlipFlopJKBlockC() 
		{
			this.PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];
			this.PrimitiveModule.ISC = 24;
		}

		/// <summary>
		/// Builds the palette prototype with J, CK and K inputs, a Q output and a negated /Q
		/// output. PR and CL start hidden, so analysis binds them to dummy-false. All three
		/// flip-flop prototypes share Identifier 126 and the name "FF?"; only their class tells
		/// them apart in AnalyzePinAndFillCfgBuffer.
		/// </summary>
		public static FlipFlopJKBlockC CreateForLibrary()
		{
			FlipFlopJKBlockC fb = new FlipFlopJKBlockC();
			
			fb.Pins = new ArrayList();
			fb.Pins.Clear();

			fb.Pins.Add(new Pin("J", Pin.Types.BIT, false, 0, 0, Pin.PinType.NHInput));
			fb.Pins.Add(new Pin("CK", Pin.Types.BIT, false, 1, 0, Pin.PinType.THInput));
			fb.Pins.Add(new Pin("K", Pin.Types.BIT, false, 2, 0, Pin.PinType.NHInput));
			fb.Pins.Add(new Pin("Q", Pin.Types.BIT, true,  0, 2, Pin.PinType.NHInput));
			fb.Pins.Add(new Pin("/Q", Pin.Types.BIT, true,  2, 2, Pin.PinType.NHInput|Pin.PinType.Negative));
			fb.Pins.Add(new Pin("PR", Pin.Types.BIT, false, 0, 1, Pin.PinType.NHInput));
			fb.Pins.Add(new Pin("CL", Pin.Types.BIT, false, 2, 1, Pin.PinType.NHInput));

			fb.GetPin("CL").Hide = true;
			fb.GetPin("PR").Hide = true;
			fb.BlockShape = Drawable.BlockShapes.Rectangle;
			fb.Name = "FF?";
			fb.ImageResource = "";

			fb.Identifier = 126;
			return fb;
		}
	}

	[LorleLor.Serialization.FileVersion("CFG_V01")]
	public class FlipFlopTBlockC: FlipFlopBlockC
	{
		public FlipFlopTBlockC() 
		{
			this.PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];
			this.PrimitiveModule.ISC = 24;
		}

		/// <summary>
		/// Same layout as the JK prototype, with a single T input in place of J and K.
		/// </summary>
		public static FlipFlopTBlockC CreateForLibrary()
		{
			FlipFlopTBlockC fb = new FlipFlopTBlockC();
			
			fb.Pins = new ArrayList();
			fb.Pins.Clear();

			fb.Pins.Add(new Pin("T", Pin.Types.BIT, false, 0, 0, Pin.PinType.NHInput));
			fb.Pins.Add(new Pin("CK", Pin.Types.BIT, false, 1, 0, Pin.PinType.THInput));
			fb.Pins.Add(new Pin("Q", Pin.Types.BIT, true,  0, 2, Pin.PinType.NHInput));
			fb.Pins.Add(new Pin("/Q", Pin.Types.BIT, true,  2, 2, Pin.PinType.NHInput|Pin.PinType.Negative));
			fb.Pins.Add(new Pin("PR", Pin.Types.BIT, false, 0, 1, Pin.PinType.NHInput));
			fb.Pins.Add(new Pin("CL", Pin.Types.BIT, false, 2, 1, Pin.PinType.NHInput));

			fb.GetPin("CL").Hide = true;
			fb.GetPin("PR").Hide = true;
			fb.BlockShape = Drawable.BlockShapes.Rectangle;
			fb.Name = "FF?";
			fb.ImageResource = "";

			fb.Identifier = 126;
			return fb;
		}
	}

	[LorleLor.Serialization.FileVersion("CFG_V01")]
	public class FlipFlopDBlockC: FlipFlopBlockC
	{
		public FlipFlopDBlockC() 
		{
			this.PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];
			this.PrimitiveModule.ISC = 24;
		}

		/// <summary>
		/// Same as the T prototype, with D as the data input.
		/// </summary>
		public static FlipFlopDBlockC CreateForLibrary()
		{
			FlipFlopDBlockC fb = new FlipFlopDBlockC();
			
			fb.Pins = new ArrayList();
			fb.Pins.Clear();

			fb.Pins.Add(new Pin("D", Pin.Types.BIT, false, 0, 0, Pin.PinType.NHInput));
			fb.Pins.Add(new Pin("CK", Pin.Types.BIT, false, 1, 0, Pin.PinType.THInput));
			fb.Pins.Add(new Pin("Q", Pin.Types.BIT, true,  0, 2, Pin.PinType.NHInput));
			fb.Pins.Add(new Pin("/Q", Pin.Types.BIT, true,  2, 2, Pin.PinType.NHInput|Pin.PinType.Negative));
			fb.Pins.Add(new Pin("PR", Pin.Types.BIT, false, 0, 1, Pin.PinType.NHInput));
			fb.Pins.Add(new Pin("CL", Pin.Types.BIT, false, 2, 1, Pin.PinType.NHInput));

			fb.GetPin("CL").Hide = true;
			fb.GetPin("PR").Hide = true;
			fb.BlockShape = Drawable.BlockShapes.Rectangle;
			fb.Name = "FF?";
			fb.ImageResource = "";

			fb.Identifier = 126;
			return fb;
		}
	}
}
