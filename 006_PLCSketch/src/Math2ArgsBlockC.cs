using System;
using System.Text;
using LorleLor.Serialization;
using RalroVio.Controls;
using static RalroVio.Controls.Drawable;

namespace PLCSketch
{
	/// <summary>
	/// The CFG_V01 file version is shared by every block in this family, so changing the persisted
	/// layout affects all of them.
	/// </summary>
	[FileVersion("CFG_V01")]
	public class Math2ArgsBlockC : CodeBlockc
	{
	
		/// <summary>
		/// Only the low byte of each value is the opcode sent to the controller, e.g. AND_8ux8u_8u
		/// = 0x117 sends 0x17. The high byte 0x1 or 0x2 only selects unsigned or signed pin types
		/// in the editor, so the three AND variants produce the same opcode byte.
		/// </summary>
		public enum Types
		{
			ADD_8ux8u_8u = 0x10,
			SUB_8ux8u_8u = 0x11,
			MUL_8ux8u_8u = 0x12,
			DIV_8ux8u_8u = 0x13,
			AVG_8ux8u_8u = 0x14,
			MIN_8ux8u_8u = 0x15,
			MAX_8ux8u_8u = 0x16,
			AND_8x8_8 = 0x17,
			OR_8x8_8 = 0x18,
			XOR_8x8_8 = 0x19,
			AND_8ux8u_8u = 0x117,
			OR_8ux8u_8u = 0x118,
			XOR_8ux8u_8u = 0x119,
			AND_8sx8s_8s = 0x217,
			OR_8sx8s_8s = 0x218,
			XOR_8sx8s_8s = 0x219,
			ADD_8sx8s_8s = 0x20,
			SUB_8sx8s_8s = 0x21,
			MUL_8sx8s_8s = 0x22,
			DIV_8sx8s_8s = 0x23,
			AVG_8sx8s_8s = 0x24,
			MIN_8sx8s_8s = 0x25,
			MAX_8sx8s_8s = 0x26,
			ADD_16ux16u_16u = 0x30,
			SUB_16ux16u_16u = 0x31,
			MUL_16ux16u_16u = 0x32,
			DIV_16ux16u_16u = 0x33,
			AVG_16ux16u_16u = 0x34,
			MIN_16ux16u_16u = 0x35,
			MAX_16ux16u_16u = 0x36,
			AND_16x16_16 = 0x37,
			OR_16x16_16 = 0x38,
			XOR_16x16_16 = 0x39,
			AND_16ux16u_16u = 0x137,
			OR_16ux16u_16u = 0x138,
			XOR_16ux16u_16u = 0x139,
			AND_16sx16s_16s = 0x237,
			OR_16sx16s_16s = 0x238,
			XOR_16sx16s_16s = 0x239,
			ADD_16sx16s_16s = 0x40,
			SUB_16sx16s_16s = 0x41,
			MUL_16sx16s_16s = 0x42,
			DIV_16sx16s_16s = 0x43,
			AVG_16sx16s_16s = 0x44,
			MIN_16sx16s_16s = 0x45,
			MAX_16sx16s_16s = 0x46
		}



		/// <summary>
		/// The enum is persisted, not the opcode byte, so the pin types and timing can be rebuilt
		/// from it.
		/// </summary>
		[BinSerializable(300)]
		public Types ExtendedType;

		/// <summary>
		/// The layout is 1 opcode byte plus three 2-byte addresses (A at 1, B at 3, Y at 5), which
		/// gives 7 bytes.
		/// </summary>
		const int CONFIG_BUFFER = 7;
		
		public Math2ArgsBlockC()
			: base()
		{
				// Les qualificatifs ISC
			PrimitiveModule.ISC = 9;
			// The buffer must exist before Type or any Address setter runs, since those setters
			// write into it by index.
			PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];
			Mask			= 0;				// No mask for this funciton
			MaskAddress		= 0;				// No mask for this funciton
			Cycles			= 0;				// One cycle
			QuantumTime		= 0;				// No consume any quantum time
			StackSegment	= 0;				// Its not a control block instruction.

			Help1 = "intro_4operationsSA.htm";
			Help2 = "configuration_math2argsSA.htm";
			
			Help3 = "";
		}
		
		/// <summary>
		/// The setter writes the opcode and also retypes pins A, B and Y. Those three pins must
		/// already be in Pins when it is called, which is why the factories add the pins before
		/// setting Type.
		/// </summary>
		public Types Type
		{
			get
			{
				return ExtendedType;
			}
			set
			{ 
				ExtendedType = value;
				// The enum is truncated to its low byte, so 0x237 writes 0x37, the same byte as
				// AND_16x16_16.
				PrimitiveModule.ConfigurationBuffer[0] = (byte)((byte)ExtendedType & 0xFF);
				// AND_8x8_8, OR_8x8_8, XOR_8x8_8 and their 16-bit forms match no case here or
				// below. For them the pin types and TimeToRun keep whatever they held before.
				switch(ExtendedType)
				{
					case Types.ADD_8ux8u_8u:
					case Types.SUB_8ux8u_8u:
					case Types.MUL_8ux8u_8u:
					case Types.DIV_8ux8u_8u:
					case Types.AVG_8ux8u_8u:
					case Types.MIN_8ux8u_8u:
					case Types.MAX_8ux8u_8u:
					case Types.AND_8ux8u_8u:
					case Types.OR_8ux8u_8u:
					case Types.XOR_8ux8u_8u:
						GetPin("A").Type = Pin.Types.T_08U;
						GetPin("B").Type = Pin.Types.T_08U;
						GetPin("Y").Type = Pin.Types.T_08U;
						break;
					case Types.ADD_8sx8s_8s:
					case Types.SUB_8sx8s_8s:
					case Types.MUL_8sx8s_8s:
					case Types.DIV_8sx8s_8s:
					case Types.AVG_8sx8s_8s:
					case Types.MIN_8sx8s_8s:
					case Types.MAX_8sx8s_8s:
					case Types.AND_8sx8s_8s:
					case Types.OR_8sx8s_8s:
					case Types.XOR_8sx8s_8s:
						GetPin("A").Type = Pin.Types.T_08S;
						GetPin("B").Type = Pin.Types.T_08S;
						GetPin("Y").Type = Pin.Types.T_08S;
						break;
					case Types.ADD_16ux16u_16u:
					case Types.SUB_16ux16u_16u:
					case Types.MUL_16ux16u_16u:
					case Types.DIV_16ux16u_16u:
					case Types.AVG_16ux16u_16u:
					case Types.MIN_16ux16u_16u:
					case Types.MAX_16ux16u_16u:
					case Types.AND_16ux16u_16u:
					case Types.OR_16ux16u_16u:
					case Types.XOR_16ux16u_16u:
						GetPin("A").Type = Pin.Types.T_16U;
						GetPin("B").Type = Pin.Types.T_16U;
						GetPin("Y").Type = Pin.Types.T_16U;
						break;
					case Types.ADD_16sx16s_16s:
					case Types.SUB_16sx16s_16s:
					case Types.MUL_16sx16s_16s:
					case Types.DIV_16sx16s_16s:
					case Types.AVG_16sx16s_16s:
					case Types.MIN_16sx16s_16s:
					case Types.MAX_16sx16s_16s:
					case Types.AND_16sx16s_16s:
					case Types.OR_16sx16s_16s:
					case Types.XOR_16sx16s_16s:
						GetPin("A").Type = Pin.Types.T_16S;
						GetPin("B").Type = Pin.Types.T_16S;
						GetPin("Y").Type = Pin.Types.T_16S;
						break;
				}

				// TimeToRun depends on both the operation and the width. 16-bit is dearer than
				// 8-bit, signed division costs more than unsigned, and MIN/MAX cost 130 at every
				// width.
				switch(ExtendedType)
				{
					case Math2ArgsBlockC.Types.ADD_8ux8u_8u:
						TimeToRun		= 140;				// Runtime cost in ns
						break;
					case Math2ArgsBlockC.Types.ADD_8sx8s_8s:
						TimeToRun		= 140;				// Runtime cost in ns
						break;
					case Math2ArgsBlockC.Types.ADD_16ux16u_16u:
						TimeToRun		= 170;				// Runtime cost in ns
						break;
					case Math2ArgsBlockC.Types.ADD_16sx16s_16s:
						TimeToRun		= 170;				// Runtime cost in ns
						break;
					case Math2ArgsBlockC.Types.SUB_8ux8u_8u:
						TimeToRun		= 140;				// Runtime cost in ns
						break;
					case Math2ArgsBlockC.Types.SUB_8sx8s_8s:
						TimeToRun		= 140;				// Runtime cost in ns
						break;
					case Math2ArgsBlockC.Types.SUB_16ux16u_16u:
						TimeToRun		= 170;				// Runtime cost in ns
						break;
					case Math2ArgsBlockC.Types.SUB_16sx16s_16s:
						TimeToRun		= 170;				// Runtime cost in ns
						break;
					case Math2ArgsBlockC.Types.MUL_8ux8u_8u:
						TimeToRun		= 140;				// Runtime cost in ns
						break;
					case Math2ArgsBlockC.Types.MUL_8sx8s_8s:
						TimeToRun		= 140;				// Runtime cost in ns
						break;
					case Math2ArgsBlockC.Types.MUL_16ux16u_16u:
						TimeToRun		= 205;				// Runtime cost in ns
						break;
					case Math2ArgsBlockC.Types.MUL_16sx16s_16s:
						TimeToRun		= 215;				// Runtime cost in ns
						break;
					case Math2ArgsBlockC.Types.DIV_8ux8u_8u:
						TimeToRun		= 220;				// Runtime cost in ns
						break;
					case Math2ArgsBlockC.Types.DIV_8sx8s_8s:
						TimeToRun		= 240;				// Runtime cost in ns
						break;
					case Math2ArgsBlockC.Types.DIV_16ux16u_16u:
						TimeToRun		= 400;				// Runtime cost in ns
						break;
					case Math2ArgsBlockC.Types.DIV_16sx16s_16s:
						TimeToRun		= 420;				// Runtime cost in ns
						break;
					case Math2ArgsBlockC.Types.AND_8ux8u_8u:
						TimeToRun		= 130;				// Runtime cost in ns
						break;
					case Math2ArgsBlockC.Types.OR_8ux8u_8u:
						TimeToRun		= 130;				// Runtime cost in ns
						break;
					case Math2ArgsBlockC.Types.XOR_8ux8u_8u:
						TimeToRun		= 130;				// Runtime cost in ns
						break;
					case Math2ArgsBlockC.Types.AND_8sx8s_8s:
						TimeToRun		= 130;				// Runtime cost in ns
						break;
					case Math2ArgsBlockC.Types.OR_8sx8s_8s:
						TimeToRun		= 130;				// Runtime cost in ns
						break;
					case Math2ArgsBlockC.Types.XOR_8sx8s_8s:
						TimeToRun		= 130;				// Runtime cost in ns
						break;
					case Math2ArgsBlockC.Types.AND_16ux16u_16u:
						TimeToRun		= 170;				// Runtime cost in ns
						break;
					case Math2ArgsBlockC.Types.OR_16ux16u_16u:
						TimeToRun		= 170;				// Runtime cost in ns
						break;
					case Math2ArgsBlockC.Types.XOR_16ux16u_16u:
						TimeToRun		= 170;				// Runtime cost in ns
						break;
					case Math2ArgsBlockC.Types.AND_16sx16s_16s:
						TimeToRun		= 170;				// Runtime cost in ns
						break;
					case Math2ArgsBlockC.Types.OR_16sx16s_16s:
						TimeToRun		= 170;				// Runtime cost in ns
						break;
					case Math2ArgsBlockC.Types.XOR_16sx16s_16s:
						TimeToRun		= 170;				// Runtime cost in ns
						break;
					case Math2ArgsBlockC.Types.MIN_8ux8u_8u:
						TimeToRun		= 130;				// Runtime cost in ns
						// The MIN/MAX cases also set the icon, so switching a block between MIN
						// and MAX updates its picture. A caller that sets ImageResource after Type
						// overrides it.
						ImageResource = "IMG_MIN";
						break;
					case Math2ArgsBlockC.Types.MIN_8sx8s_8s:
						TimeToRun		= 130;				// Runtime cost in ns
						ImageResource = "IMG_MIN";
						break;
					case Math2ArgsBlockC.Types.MIN_16ux16u_16u:
						TimeToRun		= 130;				// Runtime cost in ns
						ImageResource = "IMG_MIN";
						break;
					case Math2ArgsBlockC.Types.MIN_16sx16s_16s:
						TimeToRun		= 130;				// Runtime cost in ns
						ImageResource = "IMG_MIN";
						break;
					case Math2ArgsBlockC.Types.MAX_8ux8u_8u:
						TimeToRun		= 130;				// Runtime cost in ns
						ImageResource = "IMG_MAX";
						break;
					case Math2ArgsBlockC.Types.MAX_8sx8s_8s:
						TimeToRun		= 130;				// Runtime cost in ns
						ImageResource = "IMG_MAX";
						break;
					case Math2ArgsBlockC.Types.MAX_16ux16u_16u:
						TimeToRun		= 130;				// Runtime cost in ns
						ImageResource = "IMG_MAX";
						break;
					case Math2ArgsBlockC.Types.MAX_16sx16s_16s:
						TimeToRun		= 130;				// Runtime cost in ns
						ImageResource = "IMG_MAX";
						break;
					case Math2ArgsBlockC.Types.AVG_8ux8u_8u:
						TimeToRun		= 130;				// Runtime cost in ns
						break;
					case Math2ArgsBlockC.Types.AVG_8sx8s_8s:
						TimeToRun		= 150;				// Runtime cost in ns
						break;
					case Math2ArgsBlockC.Types.AVG_16ux16u_16u:
						TimeToRun		= 170;				// Runtime cost in ns
						break;
					case Math2ArgsBlockC.Types.AVG_16sx16s_16s:
						TimeToRun		= 200;				// Runtime cost in ns
						break;
				}
			}
		}

		/// <summary>
		/// Only the low two bytes of the int are stored, in the machine's byte order (low byte
		/// first on x86). For example 0x12345 stores 0x45, 0x23, and the 0x1 is lost.
		/// </summary>
		public int AddressA
		{
			set
			{ 
				byte[] bytes;
				int		offset=1;
				bytes = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[offset+0] = bytes[0];
				PrimitiveModule.ConfigurationBuffer[offset+1] = bytes[1];
			}
		}
		public int AddressB
		{
			set
			{ 
				byte[] bytes;
				int		offset=3;
				bytes = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[offset+0] = bytes[0];
				PrimitiveModule.ConfigurationBuffer[offset+1] = bytes[1];
			}
		}
		
		public int AddressY
		{
			set
			{ 
				byte[] bytes;
				int		offset=5;
				bytes = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[offset+0] = bytes[0];
				PrimitiveModule.ConfigurationBuffer[offset+1] = bytes[1];
			}
		}

		/// <summary>
		/// Copies each pin's absolute address into the buffer. Run it after addresses are assigned,
		/// or the buffer keeps stale values.
		/// </summary>
		public override void AnalyzePinAndFillCfgBuffer()
		{
			AddressA = GetPin("A").AbsoluteAddress;
			AddressB = GetPin("B").AbsoluteAddress;
			AddressY = GetPin("Y").AbsoluteAddress;
		}
		
		/// <summary>
		/// Pushes type information from pin A to B, Y and every pin connected to them, then asks
		/// each connected block to do the same. Mul, Div and OPL blocks are not covered by the type
		/// check and do nothing here.
		/// </summary>
		public override void FillPinsbyHMI()
		{
			// This guard stops endless recursion when a connected block propagates back into this
			// one through a cycle of links.
			if (EUHMIParsed == true)
				return;
			EUHMIParsed=true;
			if ((this is AddBlockC) || (this is SubBlockC) || (this is MinMaxBlockC) || (this is AVGBlockC))
			{
				// Start from in pin
				Pin pin = GetPin("A");
				Pin next = GetPin("B");
				// A is the source: B and Y are filled from A, never the reverse.
				SketchBlock.FillPinByPin(next, pin);
				foreach (Pin t in next)
				{
					SketchBlock.FillPinByPin(t, pin);
					// Skipping self avoids re-entering this method through our own pins; the guard
					// above covers longer loops.
					if(t.Parent!=this)
						t.Parent.FillPinsbyHMI();
				}
				// Start from out pin
				next = GetPin("Y");
				SketchBlock.FillPinByPin(next, pin);
				foreach (Pin t in next)
				{
					SketchBlock.FillPinByPin(t, pin);
					if (t.Parent != this)
						t.Parent.FillPinsbyHMI();
				}
			}
		// The flag is cleared again so a later call can propagate afresh. If an exception is
		// thrown before this line, the flag stays set and later calls return early.
		EUHMIParsed=false;
		}
	}
}
