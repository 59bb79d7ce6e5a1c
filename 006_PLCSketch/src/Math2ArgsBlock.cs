/*
 * Models a two-input math block in a graphical PLC editor. Choosing an operation sets the block's
 * pin types and run-time estimate, and writes the operation code into a 26-byte configuration
 * buffer. Before the block is emitted, the input, output and enable pin addresses are also written
 * into that buffer. Engineering-unit settings can be copied from input A onto B, Y and the pins
 * those enumerate. Each subclass builds a library instance, adding its pins before setting Type,
 * because the Type setter looks pins up by name. A separate Property record can copy the same
 * engineering-unit fields from any Pin.
 */
using System;

using SelriVo.Icons;
using CalvoRix.Lib;
using SelriVo.Runtime;
using LorleLor.Serialization;

using RalroVio.Controls;
using SelriVo.Designer;

namespace PLCSketch
{
	/// <summary>
	/// Holds one named value's memory location, type, engineering units, scaling formulas, limits
	/// and texts for the states 0 and 1.
	/// </summary>
	public class Property
	{
		public enum MemoryAreas
		{
			SETPOINT_AREA = 0,
			WORKBUFFER_AREA = 1,
			WORKBACKUPBUFFER_AREA = 2
		}
		
		public string Name;
		public string Remark;
		public MemoryAreas MemoryArea;
		public int Address;
		public byte Bit;		
		public bool ReadOnly;
		
		public Pin.Types Type;
		public string EU;
		public string Formula;
		public string InvFormula;
		public UInt16 Digits;
		public double Deadband;
		public double MinValue;
		public double MaxValue;

		public string ZeroText;
        public string OneText;

		/// <summary>
		/// Starts every text field as an empty string, not null. MinValue and MaxValue are not set
		/// here, so they keep the language default of 0.0.
		/// </summary>
		public Property()
		{
			Name = "";
			MemoryArea = MemoryAreas.SETPOINT_AREA;
			Address = 0;
			Remark = "";
			ReadOnly = false;
			Type = Pin.Types.BYTE;
			Bit = 0;
			EU="";
			Formula = "";
			InvFormula = "";
			ZeroText = "";
			OneText = "";
			Digits = 0;
			Deadband = 0.0;
		}
		
		/// <summary>
		/// Copies only the unit, formula, text, limit, digit and deadband settings from the pin.
		/// Name, Remark, memory area, address, bit, read-only flag and Type stay as they are.
		/// </summary>
		public void FillEU(Pin sourcepin)
		{
			this.Formula	= sourcepin.Formula;
			this.InvFormula	= sourcepin.InvFormula;
			this.ZeroText	= sourcepin.ZeroText;
			this.OneText	= sourcepin.OneText;
			this.MinValue	= sourcepin.MinValue;
			this.MaxValue	= sourcepin.MaxValue;
			this.Digits		= sourcepin.Digits;
			this.EU			= sourcepin.EU;
			this.Deadband   = sourcepin.Deadband;
		}
	}
	
	
	
	/// <summary>
	/// Reuses one configuration layout for every operation. Byte 8 holds the operation code. Bytes
	/// 9 to 20 hold three-byte addresses for A, B, Y and E, byte 21 holds the E bit mask, bytes 22
	/// to 24 hold the EO address and byte 25 holds the EO mask.
	/// </summary>
	[FileVersion("CFG_V01")]
	public class Math2ArgsBlock : CodeBlock
	{
		/// <summary>
		/// Matches the highest byte index this class writes, 25, plus one. Growing the layout means
		/// growing this constant first.
		/// </summary>
		private const int CONFIG_BUFFER = 26;
		
		/// <summary>
		/// The low byte of each value is the operation code that goes to the buffer. Values with
		/// 0x100 or 0x200 added share that code with their base entry and only select different pin
		/// types here. For example, AND_8sx8s_8s is 0x240, which writes 0x40, the same code as
		/// AND_8x8_8.
		/// </summary>
		public enum Types
		{
			ADD_8ux8u_8u = 0x00,
			ADD_8ux8u_16u = 0x01,
			ADD_8sx8s_8s = 0x02,
			ADD_16ux16u_16u = 0x03,
			ADD_16sx16s_16s = 0x04,
			ADD_24ux24u_24u = 0x05,
			ADD_24sx24s_24s = 0x06,
			ADD_32ux32u_32u = 0x07,
			ADD_32sx32s_32s = 0x08,
			
			SUB_8ux8u_8u = 0x10,
			SUB_8sx8s_8s = 0x11,
			SUB_16ux16u_16u = 0x12,
			SUB_16sx16s_16s = 0x13,
			SUB_24ux24u_24u = 0x14,
			SUB_24sx24s_24s = 0x15,
			SUB_32ux32u_32u = 0x16,
			SUB_32sx32s_32s = 0x17,
			
			MUL_8ux8u_8u = 0x20,
			MUL_8sx8s_8s = 0x21,
			MUL_8x8_16 = 0x22,
			MUL_8ux8u_16u  = MUL_8x8_16 + 256,
			MUL_16ux16u_16u = 0x23,
			MUL_16sx16s_16s = 0x24,
			MUL_16x16_32 = 0x25,
			MUL_16ux16u_32u = MUL_16x16_32 + 256,
			
			DIV_8ux8u_8u = 0x30,
			DIV_8sx8s_8s = 0x31,
			DIV_16ux16u_16u = 0x32,
			DIV_16sx16s_16s = 0x33,
			DIV_24ux24u_24u = 0x34,
			DIV_24sx24s_24s = 0x35,
			
			AND_8x8_8 = 0x40,
			AND_8ux8u_8u = AND_8x8_8 + 0x100,
			AND_8sx8s_8s = AND_8x8_8 + 0x200,
			
			OR_8x8_8 = 0x41,
			OR_8ux8u_8u = OR_8x8_8 + 0x100,
			OR_8sx8s_8s = OR_8x8_8 + 0x200,
			
			XOR_8x8_8 = 0x42,
			XOR_8ux8u_8u = XOR_8x8_8 + 0x100,
			XOR_8sx8s_8s = XOR_8x8_8 + 0x200,
			
			AND_16x16_16 = 0x44,
			AND_16ux16u_16u = AND_16x16_16 + 0x100,
			AND_16sx16s_16s = AND_16x16_16 + 0x200,
			
			OR_16x16_16 = 0x45,
			OR_16ux16u_16u = OR_16x16_16 + 0x100,
			OR_16sx16s_16s = OR_16x16_16 + 0x200,
			
			XOR_16x16_16 = 0x46,
			XOR_16ux16u_16u = XOR_16x16_16 + 0x100,
			XOR_16sx16s_16s = XOR_16x16_16 + 0x200,
			
			MIN_8ux8u_8u = 0x50,
			MIN_8sx8s_8s = 0x51,
			MIN_16ux16u_16u = 0x52,
			MIN_16sx16s_16s = 0x53,
			MIN_24ux24u_24u = 0x54,
			MIN_24sx24s_24s = 0x55,
			
			MAX_8ux8u_8u = 0x58,
			MAX_8sx8s_8s = 0x59,
			MAX_16ux16u_16u = 0x5A,
			MAX_16sx16s_16s = 0x5B,
			MAX_24ux24u_24u = 0x5C,
			MAX_24sx24s_24s = 0x5D,
			
			AVG_8ux8u_8u = 0x60,
			AVG_8sx8s_8s = 0x61,
			AVG_16ux16u_16u = 0x62,
			AVG_16sx16s_16s = 0x63
			
		};
		
		
		
		/// <summary>
		/// Only this field carries the serialization attribute. The Type property wraps it and adds
		/// the side effects.
		/// </summary>
		[BinSerializable(300)]
		public Types ExtendedType;
		public Types Type
		{
			get
			{
				return ExtendedType;
			}
			// Needs ConfigurationBuffer already allocated by the constructor, and the pins A, B
			// and Y already present, or GetPin will find nothing to set.
			set
			{
				ExtendedType = value;
				// Keeps only the low byte. For example, MUL_16ux16u_32u is 0x125, so byte 8
				// receives 0x25.
				PrimitiveModule.ConfigurationBuffer[8] = (byte)(((Int32)ExtendedType) & 0x000000FF);
				Pin.Types tipo;
				
				// Gives A, B and Y the width and signedness named in the operation. Values without
				// a case here, such as the bare MUL_8x8_16 or AND_16x16_16, leave the pin types
				// unchanged. MUL_16ux16u_32u is the only case whose output is wider than its
				// 16-bit inputs.
				switch(ExtendedType)
				{
					case Types.ADD_8ux8u_8u:
					case Types.SUB_8ux8u_8u:
					case Types.MUL_8ux8u_8u:
					case Types.DIV_8ux8u_8u:
					case Types.MIN_8ux8u_8u:
					case Types.MAX_8ux8u_8u:
					case Types.AVG_8ux8u_8u:
					case Types.AND_8ux8u_8u:
					case Types.OR_8ux8u_8u:
					case Types.XOR_8ux8u_8u:
						tipo = Pin.Types.BYTE;
						GetPin("A").Type = tipo; 
						GetPin("B").Type = tipo; 
						GetPin("Y").Type = tipo;
						break;
					
					case Types.ADD_8ux8u_16u:
					case Types.MUL_8ux8u_16u:
						tipo = Pin.Types.BYTE;
						GetPin("A").Type = tipo; 
						GetPin("B").Type = tipo; 
						GetPin("Y").Type = Pin.Types.WORD;
						break;
					
					case Types.ADD_8sx8s_8s:
					case Types.SUB_8sx8s_8s:
					case Types.MUL_8sx8s_8s:
					case Types.DIV_8sx8s_8s:
					case Types.MIN_8sx8s_8s:
					case Types.MAX_8sx8s_8s:
					case Types.AVG_8sx8s_8s:
					case Types.AND_8sx8s_8s:
					case Types.OR_8sx8s_8s:
					case Types.XOR_8sx8s_8s:
						tipo = Pin.Types.SBYTE;
						GetPin("A").Type = tipo; 
						GetPin("B").Type = tipo; 
						GetPin("Y").Type = tipo;
						break;
					
					case Types.ADD_16ux16u_16u:
					case Types.SUB_16ux16u_16u:
					case Types.MUL_16ux16u_16u:
					case Types.DIV_16ux16u_16u:
					case Types.MIN_16ux16u_16u:
					case Types.MAX_16ux16u_16u:
					case Types.AVG_16ux16u_16u:
					case Types.AND_16ux16u_16u:
					case Types.OR_16ux16u_16u:
					case Types.XOR_16ux16u_16u:
						tipo = Pin.Types.WORD;
						GetPin("A").Type = tipo; 
						GetPin("B").Type = tipo; 
						GetPin("Y").Type = tipo;
						break;
						
					case Types.ADD_16sx16s_16s:
					case Types.SUB_16sx16s_16s:
					case Types.MUL_16sx16s_16s:
					case Types.DIV_16sx16s_16s:
					case Types.MIN_16sx16s_16s:
					case Types.MAX_16sx16s_16s:
					case Types.AVG_16sx16s_16s:
					case Types.AND_16sx16s_16s:
					case Types.OR_16sx16s_16s:
					case Types.XOR_16sx16s_16s:
						tipo = Pin.Types.SWORD;
						GetPin("A").Type = tipo; 
						GetPin("B").Type = tipo; 
						GetPin("Y").Type = tipo;
						break;

					case Types.ADD_24ux24u_24u:
					case Types.SUB_24ux24u_24u:
					case Types.DIV_24ux24u_24u:
					case Types.MIN_24ux24u_24u:
					case Types.MAX_24ux24u_24u:
						tipo = Pin.Types.BYTE3;
						GetPin("A").Type = tipo; 
						GetPin("B").Type = tipo; 
						GetPin("Y").Type = tipo;
						break;
						
					case Types.ADD_24sx24s_24s:
					case Types.SUB_24sx24s_24s:
					case Types.DIV_24sx24s_24s:
					case Types.MIN_24sx24s_24s:
					case Types.MAX_24sx24s_24s:
						tipo = Pin.Types.SBYTE3;
						GetPin("A").Type = tipo; 
						GetPin("B").Type = tipo; 
						GetPin("Y").Type = tipo;
						break;						
						
					case Types.ADD_32ux32u_32u:
					case Types.SUB_32ux32u_32u:
						tipo = Pin.Types.BYTE4;
						GetPin("A").Type = tipo; 
						GetPin("B").Type = tipo; 
						GetPin("Y").Type = tipo;
						break;
						
					case Types.ADD_32sx32s_32s:
					case Types.SUB_32sx32s_32s:
						tipo = Pin.Types.SBYTE4;
						GetPin("A").Type = tipo; 
						GetPin("B").Type = tipo; 
						GetPin("Y").Type = tipo;
						break;
						
					case Types.MUL_16ux16u_32u:
						GetPin("A").Type = Pin.Types.WORD; 
						GetPin("B").Type = Pin.Types.WORD; 
						GetPin("Y").Type = Pin.Types.BYTE4;
						break;
				}
				
				// Sets the run-time figure for each operation. A value that matches no case keeps
				// the previous TimeToRun.
				switch(ExtendedType)
				{
					case Types.ADD_8ux8u_8u:
						TimeToRun = 143;
						break;

					case Types.ADD_8ux8u_16u:
						TimeToRun = 108;
						break;
						
					case Types.ADD_8sx8s_8s:
						TimeToRun = 152;
						break;
					case Types.ADD_16ux16u_16u:
						TimeToRun = 168;
						break;
						
					case Types.ADD_16sx16s_16s:
						TimeToRun = 177;
						break;
						
					case Types.ADD_24ux24u_24u:
						TimeToRun = 178;
						break;
						
					case Types.ADD_24sx24s_24s:
						TimeToRun = 189;
						break;
					case Types.ADD_32ux32u_32u:
						TimeToRun = 219;
						break;
						
					case Types.ADD_32sx32s_32s:
						TimeToRun = 228;
						break;
						
					case Types.SUB_8ux8u_8u:
						TimeToRun = 150;
						break;
						
					case Types.SUB_8sx8s_8s:
						TimeToRun = 159;
						break;
						
					case Types.SUB_16ux16u_16u:
						TimeToRun = 177;
						break;
						
					case Types.SUB_16sx16s_16s:
						TimeToRun = 196;
						break;
					
					case Types.SUB_24ux24u_24u:
						TimeToRun = 188;
						break;
						
					case Types.SUB_24sx24s_24s:
						TimeToRun = 212;
						break;
						
					case Types.SUB_32ux32u_32u:
						TimeToRun = 228;
						break;
						
					case Types.SUB_32sx32s_32s:
						TimeToRun = 260;
						break;
						
						
					case Types.MUL_8ux8u_8u:
						TimeToRun = 162;
						break;

					case Types.MUL_8ux8u_16u:
						TimeToRun = 127;
						break;						

					case Types.MUL_8sx8s_8s:
						TimeToRun = 148;
						break;
					
					case Types.MUL_16ux16u_16u:
						TimeToRun = 275;
						break;
					
					case Types.MUL_16sx16s_16s:
						TimeToRun = 291;
						break;
						
					case Types.MUL_16ux16u_32u:
						TimeToRun = 291;
						break;
						
					
					case Types.DIV_8ux8u_8u:
						TimeToRun = 609;
						break;
						
					case Types.DIV_8sx8s_8s:
						TimeToRun = 750;
						break;
						
					case Types.DIV_16ux16u_16u:
						TimeToRun = 638;
						break;
						
					case Types.DIV_16sx16s_16s:
						TimeToRun = 770;
						break;
						
					case Types.DIV_24ux24u_24u:
						TimeToRun = 645;
						break;
						
					case Types.DIV_24sx24s_24s:
						TimeToRun = 760;
						break;						
					
					
					// MIN and MAX are the only operations that change the icon. The library
					// factories set ImageResource after Type, so their own icon is not
					// overwritten.
					case Types.MIN_8ux8u_8u:
						TimeToRun = 131;
						ImageResource = "IMG_MIN";
						break;
						
					case Types.MIN_8sx8s_8s:
						TimeToRun = 139;
						ImageResource = "IMG_MIN";
						break;
						
					case Types.MIN_16ux16u_16u:
						TimeToRun = 160;
						ImageResource = "IMG_MIN";
						break;
						
					case Types.MIN_16sx16s_16s:
						TimeToRun = 167;
						ImageResource = "IMG_MIN";
						break;
						
					case Types.MIN_24ux24u_24u:
						TimeToRun = 179;
						ImageResource = "IMG_MIN";
						break;
						
					case Types.MIN_24sx24s_24s:
						TimeToRun = 186;
						ImageResource = "IMG_MIN";
						break;
						
						
					case Types.MAX_8ux8u_8u:
						TimeToRun = 131;
						ImageResource = "IMG_MAX";
						break;
						
					case Types.MAX_8sx8s_8s:
						TimeToRun = 139;
						ImageResource = "IMG_MAX";
						break;
						
					case Types.MAX_16ux16u_16u:
						TimeToRun = 160;
						ImageResource = "IMG_MAX";
						break;
						
					case Types.MAX_16sx16s_16s:
						TimeToRun = 167;
						ImageResource = "IMG_MAX";
						break;
						
					case Types.MAX_24ux24u_24u:
						TimeToRun = 179;
						ImageResource = "IMG_MAX";
						break;
						
					case Types.MAX_24sx24s_24s:
						TimeToRun = 186;
						ImageResource = "IMG_MAX";
						break;
						
						
					case Types.AVG_8ux8u_8u:
						TimeToRun = 136;
						break;
						
					case Types.AVG_8sx8s_8s:
						TimeToRun = 159;
						break;
						
					case Types.AVG_16ux16u_16u:
						TimeToRun = 165;
						break;
						
					case Types.AVG_16sx16s_16s:
						TimeToRun = 188;
						break;
						
						
					case Types.AND_8ux8u_8u:
					case Types.AND_8sx8s_8s:
						TimeToRun = 130;
						break;
						
					case Types.AND_16ux16u_16u:
					case Types.AND_16sx16s_16s:
						TimeToRun = 146;
						break;
						
						
					case Types.OR_8ux8u_8u:
					case Types.OR_8sx8s_8s:
						TimeToRun = 135;
						break;
						
					case Types.OR_16ux16u_16u:
					case Types.OR_16sx16s_16s:
						TimeToRun = 151;
						break;

					case Types.XOR_8ux8u_8u:
					case Types.XOR_8sx8s_8s:
						TimeToRun = 140;
						break;

					case Types.XOR_16ux16u_16u:
					case Types.XOR_16sx16s_16s:
						TimeToRun = 155;
						break;						
				}
			}
		}		
		
		/// <summary>
		/// Showing or hiding the E pin is the enable flag; there is no separate field behind it.
		/// </summary>
		public bool Enable
		{
			set
			{
				GetPin("E").Hide = !value;
			}
			get
			{
				return !GetPin("E").Hide;
			}
		}

		/// <summary>
		/// Works the same way as Enable, but for the EO pin.
		/// </summary>
		public bool EnableOut
		{
			set
			{
				GetPin("EO").Hide = !value;
			}
			get
			{
				return !GetPin("EO").Hide;
			}
		}			


		/// <summary>
		/// Writes only the three low bytes of the address, in BitConverter's machine byte order,
		/// which is least significant first on little-endian hosts. Any bits above 24 are dropped.
		/// The setters for B, Y, E and EO follow the same pattern.
		/// </summary>
		public Int32 AddressA
		{
			set
			{
				const int idx = 9;				
				byte[] source = BitConverter.GetBytes(value);
				
				PrimitiveModule.ConfigurationBuffer[idx] = source[0];
				PrimitiveModule.ConfigurationBuffer[idx + 1] = source[1];
				PrimitiveModule.ConfigurationBuffer[idx + 2] = source[2];
			}
		}


		public Int32 AddressB
		{
			set
			{
				const int idx = 12;				
				byte[] source = BitConverter.GetBytes(value);
				
				PrimitiveModule.ConfigurationBuffer[idx] = source[0];
				PrimitiveModule.ConfigurationBuffer[idx + 1] = source[1];
				PrimitiveModule.ConfigurationBuffer[idx + 2] = source[2];
			}
		}
		
		public Int32 AddressY
		{
			set
			{
				const int idx = 15;				
				byte[] source = BitConverter.GetBytes(value);
				
				PrimitiveModule.ConfigurationBuffer[idx] = source[0];
				PrimitiveModule.ConfigurationBuffer[idx + 1] = source[1];
				PrimitiveModule.ConfigurationBuffer[idx + 2] = source[2];
			}
		}
		
		
		public Int32 AddressE
		{
			set
			{
				const int idx = 18;				
				byte[] source = BitConverter.GetBytes(value);
				
				PrimitiveModule.ConfigurationBuffer[idx] = source[0];
				PrimitiveModule.ConfigurationBuffer[idx + 1] = source[1];
				PrimitiveModule.ConfigurationBuffer[idx + 2] = source[2];
			}
		}
		
				
		/// <summary>
		/// Turns a bit number into a one-hot mask. For example, bit 3 gives 0x08. A value of 8 or
		/// more shifts past the byte, and the cast turns 1 &lt;&lt; 8 = 256 into 0.
		/// </summary>
		public byte MaskE
		{
			set
			{
				PrimitiveModule.ConfigurationBuffer[21] = (byte)(1 << value);
			}
		}
		
		
		public Int32 AddressEO
		{
			set
			{
				const int idx = 22;				
				byte[] source = BitConverter.GetBytes(value);
				
				PrimitiveModule.ConfigurationBuffer[idx] = source[0];
				PrimitiveModule.ConfigurationBuffer[idx + 1] = source[1];
				PrimitiveModule.ConfigurationBuffer[idx + 2] = source[2];
			}
		}
		
				
		/// <summary>
		/// Uses the same bit-to-mask conversion as MaskE, but stores the result in byte 25.
		/// </summary>
		public byte MaskEO
		{
			set
			{
				PrimitiveModule.ConfigurationBuffer[25] = (byte)(1 << value);
			}
		}
		
		
		
		/// <summary>
		/// Allocates the buffer before any Type or address setter can run, because they all index
		/// into it. The mask, cycle, timing and stack fields start at zero.
		/// </summary>
		public Math2ArgsBlock():base()
		{
			PrimitiveModule.ISC = 9;
			PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];

			Mask = 0;
			MaskAddress = 0;
			
			Cycles = 0;
			QuantumTime = 0;
			
			StackSegment = 0;
			
			Help1 = "intro_4operations.htm";
			Help2 = "configuration_math2args.htm";
			Help3 = "";
		}
		
		/// <summary>
		/// Assumes pin addresses have already been resolved, because it only copies AbsoluteAddress
		/// and Bit into the buffer.
		/// </summary>
		public override void AnalyzePinAndFillCfgBuffer()
		{
			Pin pin;
			
			AddressA = GetPin("A").AbsoluteAddress;
			AddressB = GetPin("B").AbsoluteAddress;
			AddressY = GetPin("Y").AbsoluteAddress;
			
			// A hidden enable pin is redirected to the shared dummy address and bit before being
			// written, so its buffer slots never hold an unresolved address. This also changes the
			// pin object itself, not just the buffer.
			pin = GetPin("E");			
			if(pin.Hide == true)
			{
				pin.AbsoluteAddress = CodeBlock.DummyTrueAddress;
				pin.Bit = CodeBlock.DummyTrueBit;
			}
			AddressE = pin.AbsoluteAddress;
			MaskE = pin.Bit;
			
			
			pin = GetPin("EO");
			if(pin.Hide == true)
			{
				pin.AbsoluteAddress = CodeBlock.DummyTrueAddress;
				pin.Bit = CodeBlock.DummyTrueBit;
			}
			AddressEO = pin.AbsoluteAddress;
			MaskEO = pin.Bit;			
		}
		
		/// <summary>
		/// Takes A as the source and copies its unit settings onto B and Y, then onto each pin that
		/// B and Y enumerate.
		/// </summary>
		public override void FillPinsbyHMI()
		{
			Pin sourcepin;
			

			// This flag stops re-entry: the loops below call FillPinsbyHMI on other blocks, and
			// those calls can lead back here.
			if (EUHMIParsed == true)
				return;

			EUHMIParsed = true;

			// Only these four subclasses spread A's units; MulBlock and any other subclass skip
			// this step.
			if ((this is AddBlock)				|| 
				(this is SubBlock)				|| 
				(this is MinMaxBlock)			||
				(this is AVGBlock)				)
			{
				sourcepin = GetPin("A"); 
				Pin pinB = GetPin("B");
				SketchBlock.FillPinByPin(pinB, sourcepin);
				// For each enumerated pin owned by another block, that block's own FillPinsbyHMI
				// runs next, so the units continue through the diagram.
				foreach (Pin pin in pinB) 
				{ 
					SketchBlock.FillPinByPin(pin, sourcepin);
					if (pin.Parent != this)
						pin.Parent.FillPinsbyHMI();
				}

				Pin pinY = GetPin("Y");
				SketchBlock.FillPinByPin(pinY, sourcepin);
				foreach (Pin pin in pinY) 
				{ 
					SketchBlock.FillPinByPin(pin, sourcepin);
					if (pin.Parent != this)
						pin.Parent.FillPinsbyHMI();
				}
			}
			
			// Clears the guard on the way out, so a later, separate call will run again.
			EUHMIParsed = false;
		}
	}
	
	
	
	/// <summary>
	/// Defaults to signed 16-bit addition, with the enable pins hidden.
	/// </summary>
	[FileVersion( "CFG_V01" )]
	public class AddBlock : Math2ArgsBlock
	{
		public AddBlock():base()
		{
		}
		
		public static new AddBlock CreateForLibrary()
		{
			AddBlock thisInstance;

			thisInstance = new AddBlock();
			// Replaces any pin list the base class may hold with exactly these five pins, in this
			// order. A and B are added before Type is assigned because the Type setter reads them.
			thisInstance.Pins = new System.Collections.ArrayList();
			thisInstance.Pins.Clear();
			thisInstance.Pins.Add(new Pin("A", Pin.Types.SWORD, false, 0, 0, Pin.PinType.INPUT) );
			thisInstance.Pins.Add(new Pin("B", Pin.Types.SWORD, false, 1, 0, Pin.PinType.INPUT) );
			thisInstance.Pins.Add(new Pin("E", Pin.Types.BOOL, false, 3, 0, Pin.PinType.INPUT) );
			thisInstance.Pins.Add(new Pin("EO", Pin.Types.BOOL, true, 3, 3, Pin.PinType.INPUT) );
			thisInstance.Pins.Add(new Pin("Y", Pin.Types.SWORD, true, 1, 3, Pin.PinType.INPUT) );
			
			thisInstance.BlockShape = RalroVio.Controls.Drawable.BlockShapes.ROUND;
			thisInstance.Name = "Adder?";
			// Setting Type here also writes byte 8 and sets all three data pins to SWORD,
			// replacing the types they were created with.
			thisInstance.Type = Types.ADD_16sx16s_16s;
			// Assigned after Type so the icon is kept; ADD is not one of the operations whose
			// setter changes ImageResource.
			thisInstance.ImageResource = "IMG_ADD";
			thisInstance.Identifier = 121;
			
			thisInstance.GetPin("EO").HaveToConnect = false;
			// Both enable pins start hidden, so AnalyzePinAndFillCfgBuffer points them at the
			// dummy address until a user turns them on.
			thisInstance.GetPin("E").Hide = true;
			thisInstance.GetPin("EO").Hide = true;
			
			return thisInstance;
		}
	}
	
	


	/// <summary>
	/// Builds the same five pins and hidden enables as AddBlock, but defaults to signed 16-bit
	/// subtraction with its own name, icon and identifier.
	/// </summary>
	[FileVersion( "CFG_V01" )]
	public class SubBlock : Math2ArgsBlock
	{
		public SubBlock():base()
		{
		}
		
		public static new SubBlock CreateForLibrary()
		{
			SubBlock thisInstance;

			thisInstance = new SubBlock();
			thisInstance.Pins = new System.Collections.ArrayList();
			thisInstance.Pins.Clear();
			thisInstance.Pins.Add(new Pin("A", Pin.Types.SWORD, false, 0, 0, Pin.PinType.INPUT) );
			thisInstance.Pins.Add(new Pin("B", Pin.Types.SWORD, false, 1, 0, Pin.PinType.INPUT) );
			thisInstance.Pins.Add(new Pin("E", Pin.Types.BOOL, false, 3, 0, Pin.PinType.INPUT) );
			thisInstance.Pins.Add(new Pin("EO", Pin.Types.BOOL, true, 3, 3, Pin.PinType.INPUT) );
			thisInstance.Pins.Add(new Pin("Y", Pin.Types.SWORD, true, 1, 3, Pin.PinType.INPUT) );
			
			thisInstance.BlockShape = RalroVio.Controls.Drawable.BlockShapes.ROUND;
			thisInstance.Name = "Sub?";
			thisInstance.Type = Types.SUB_16sx16s_16s;
			thisInstance.ImageResource = "IMG_SUB";
			thisInstance.Identifier = 101;
			
			thisInstance.GetPin("EO").HaveToConnect = false;
			thisInstance.GetPin("E").Hide = true;
			thisInstance.GetPin("EO").Hide = true;
			
			return thisInstance;
		}
	}
	
	
	


	/// <summary>
	/// Builds the same pin set as the other factories with signed 16-bit multiplication. Because it
	/// is not one of the types listed in FillPinsbyHMI, A's units are not copied to B or Y.
	/// </summary>
	[FileVersion( "CFG_V01" )]
	public class MulBlock : Math2ArgsBlock
	{
		public MulBlock():base()
		{
		}
		
		public static new MulBlock CreateForLibrary()
		{
			MulBlock thisInstance;

			thisInstance = new MulBlock();
			thisInstance.Pins = new System.Collections.ArrayList();
			thisInstance.Pins.Clear();
			thisInstance.Pins.Add(new Pin("A", Pin.Types.SWORD, false, 0, 0, Pin.PinType.INPUT) );
			thisInstance.Pins.Add(new Pin("B", Pin.Types.SWORD, false, 1, 0, Pin.PinType.INPUT) );
			thisInstance.Pins.Add(new Pin("E", Pin.Types.BOOL, false, 3, 0, Pin.PinType.INPUT) );
			thisInstance.Pins.Add(new Pin("EO", Pin.Types.BOOL, true, 3, 3, Pin.PinType.INPUT) );
			thisInstance.Pins.Add(new Pin("Y", Pin.Types.SWORD, true, 1, 3, Pin.PinType.INPUT) );
			
			thisInstance.BlockShape = RalroVio.Controls.Drawable.BlockShapes.ROUND;
			thisInstance.Name = "Mul?";
			thisInstance.Type = Types.MUL_16sx16s_16s;
			thisInstance.ImageResource = "IMG_MUL";
			thisInstance.Identifier = 101;
			
			thisInstance.GetPin("EO").HaveToConnect = false;
			thisInstance.GetPin("E").Hide = true;
			thisInstance.GetPin("EO").Hide = true;
			
			return thisInstance;
		}
	}	
}
