/*
 * Configures a two-pin conversion block (move, promote, invert, change sign, absolute value)
 * through a 13-byte configuration buffer. Setting Type writes the type code to byte 8, retypes
 * pins X and Y and sets TimeToRun. AnalyzePinAndFillCfgBuffer then writes the pin addresses to
 * bytes 9..12. FillPinsbyHMI carries pin data on into linked blocks, but only for the invert,
 * change and move subclasses.
 */
using System;
using RalroVio.Controls;
using LorleLor.Serialization;
using LorleLor.IO;
namespace PLCSketch
{
	[FileVersion ("CFG_V01")]
	public class PromoterBlockSA:CodeBlock
	{
		/// <summary>
		/// Indices 0..12. This class writes byte 8 (type code), bytes 9..10 (X address) and bytes
		/// 11..12 (Y address).
		/// </summary>
		const int CONFIG_BUFFER = 13;

		/// <summary>
		/// True while FillPinsbyHMI runs on this block, so a linked loop does not enter it again.
		/// </summary>
		private bool fillingPins;

		public enum Types {
			MOVE_8_8= 0x0, MOVE_8u_8u = 0x100,MOVE_8s_8s = 0x200,
			MOVE_16_16 = 0x20, MOVE_16u_16u = 0x120, MOVE_16s_16s = 0x220,
			PROMOTE_8u_16u = 0x22, PROMOTE_8s_16s = 0x30,
			PROMOTE_16_8 = 0x41, PROMOTE_16u_8u = 0x141,PROMOTE_16s_8s = 0x241,
			INVERT_8_8 = 0x1, INVERT_8u_8u=0x101, INVERT_8s_8s=0x201,
			INVERT_16_16 = 0x21, INVERT_16u_16u=0x121, INVERT_16s_16s= 0x221,
			CHANGE_8s_8s=0x10,CHANGE_16s_16s = 0x31,
			ABS_8s_8s = 0x11, ABS_16s_16s = 0x32,
			MOVE_8s_8u = 0x300, MOVE_8u_8s = 0x400, MOVE_16s_16u = 0x301, MOVE_16u_16s = 0x401
		}
		
		/// <summary>
		/// Holds the full code, high byte included. Assigning the field directly skips the buffer
		/// write, pin retyping and TimeToRun update that the Type setter does.
		/// </summary>
		[BinSerializable(300)]
		public Types ExtendedType;
		

		/// <summary>
		/// The setter calls GetPin for X and Y, so both pins must exist first. It also indexes the
		/// configuration buffer, which the constructor allocates.
		/// </summary>
		public Types Type {
			get { return ExtendedType; }
			set {
				ExtendedType =  value;
				// Only the low byte of the type code goes to the controller at offset 8. The high
				// byte only separates variants that share a low byte, e.g. MOVE_8u_8s 0x400 and
				// MOVE_8_8 0x0 both write 0x00.
				// The 16-bit signed/unsigned moves send the MOVE_16_16 code.
				int code = (int)ExtendedType;
				if (ExtendedType == Types.MOVE_16s_16u || ExtendedType == Types.MOVE_16u_16s)
					code = (int)Types.MOVE_16_16;
				this.PrimitiveModule.ConfigurationBuffer[8] = (byte) (code & 0x00FF);
				
				
				// The five codes with no case here (MOVE_8_8, MOVE_16_16, PROMOTE_16_8,
				// INVERT_8_8, INVERT_16_16) leave both pin types unchanged.
				switch (ExtendedType) {
				case Types.MOVE_8u_8u:
				case Types.INVERT_8u_8u:
					GetPin("X").Type = Pin.Types.BIT_8;
					GetPin("Y").Type = Pin.Types.BIT_8;
					break;
				case Types.CHANGE_8s_8s:
				case Types.ABS_8s_8s:
				case Types.MOVE_8s_8s :
				case Types.INVERT_8s_8s: 
					GetPin("X").Type = Pin.Types.INT_8;
					GetPin("Y").Type = Pin.Types.INT_8;
					break; 
				case Types.MOVE_16u_16u:
				case Types.INVERT_16u_16u: 
					GetPin("X").Type =  Pin.Types.BIT_16;
					GetPin("Y").Type =  Pin.Types.BIT_16;
					break;
				case Types.CHANGE_16s_16s:
				case Types.ABS_16s_16s:
				case Types.MOVE_16s_16s: 
				case Types.INVERT_16s_16s: 
					GetPin("X").Type =  Pin.Types.INT_16;
					GetPin("Y").Type =  Pin.Types.INT_16;
					break;
				case Types.PROMOTE_8s_16s:	
					GetPin("X").Type =  Pin.Types.INT_8;
					GetPin("Y").Type =  Pin.Types.INT_16;
					break;
				case Types.PROMOTE_8u_16u:	
					GetPin("X").Type =  Pin.Types.BIT_8;
					GetPin("Y").Type =  Pin.Types.BIT_16;
					break;
				case Types.PROMOTE_16u_8u:	
					GetPin("X").Type =  Pin.Types.BIT_16;
					GetPin("Y").Type =  Pin.Types.BIT_8;
					break;
				case Types.PROMOTE_16s_8s:	
					GetPin("X").Type =  Pin.Types.INT_16;
					GetPin("Y").Type =  Pin.Types.INT_8;
					break;
				case Types.MOVE_8s_8u:	
					GetPin("X").Type =  Pin.Types.INT_8;
					GetPin("Y").Type =  Pin.Types.BIT_8;
					break;
				case Types.MOVE_8u_8s:	
					GetPin("X").Type =  Pin.Types.BIT_8;
					GetPin("Y").Type =  Pin.Types.INT_8;
					break;
				case Types.MOVE_16s_16u:	
					GetPin("X").Type =  Pin.Types.INT_16;
					GetPin("Y").Type =  Pin.Types.BIT_16;
					break;
				case Types.MOVE_16u_16s:	
					GetPin("X").Type =  Pin.Types.BIT_16;
					GetPin("Y").Type =  Pin.Types.INT_16;
					break;
					
				}
				// Codes with no case here, among them PROMOTE_16s_8s and MOVE_8_8, keep whatever
				// TimeToRun held before. The 16-bit variants take longer, e.g. ABS gets 101
				// against 83.
				switch (ExtendedType)
				{
				case Types.MOVE_8u_8s:
					TimeToRun=52;
					break;
				case Types.MOVE_16u_16s:
					TimeToRun=64;
					break;
					
				case Types.MOVE_8s_8u:
					TimeToRun=52;
					break;
				case Types.MOVE_16s_16u:
					TimeToRun=64;
					break;
					
				case Types.MOVE_8u_8u:
					TimeToRun=52;
					break;
				case Types.MOVE_8s_8s:
					TimeToRun=52;
					break;
				case Types.MOVE_16u_16u:
					TimeToRun=64;
					break;
				case Types.MOVE_16s_16s:
					TimeToRun=64;
					break;
				case Types.PROMOTE_8u_16u:
					TimeToRun=62;
					break;
				case Types.PROMOTE_8s_16s:
					TimeToRun=73;
					break;
				case Types.PROMOTE_16u_8u:
					TimeToRun=102;
					break;
				case Types.INVERT_8u_8u:
					TimeToRun=89;
					break;
				case Types.INVERT_8s_8s:
					TimeToRun=89;
					break;
				case Types.INVERT_16u_16u:
					TimeToRun=107;
					break;
				case Types.INVERT_16s_16s:
					TimeToRun=107;
					break;
				case Types.CHANGE_8s_8s:
					TimeToRun=89;
					break;
				case Types.CHANGE_16s_16s:
					TimeToRun=107;
					break;
				case Types.ABS_8s_8s:
					TimeToRun=83;
					break;
				case Types.ABS_16s_16s:
					TimeToRun=101;
					break;
				}
			}
		}
		
		
		/// <summary>
		/// Keeps the low two bytes in host byte order, as BitConverter does. For example, 0x1234 on
		/// a little-endian machine stores 0x34 at offset 9 and 0x12 at offset 10; higher bits are
		/// dropped.
		/// </summary>
		public int AddressX {
			set {
				
				int Pos=9;
				byte[] Temp = System.BitConverter.GetBytes(value);
				this.PrimitiveModule.ConfigurationBuffer[Pos] = Temp[0];
				this.PrimitiveModule.ConfigurationBuffer[Pos+1] = Temp[1];
			}
		}

		/// <summary>
		/// Same layout as AddressX, at offsets 11..12.
		/// </summary>
		public int AddressY {
			set {
				int Pos=11;
				byte[] Temp = System.BitConverter.GetBytes(value);
				this.PrimitiveModule.ConfigurationBuffer[Pos] = Temp[0];
				this.PrimitiveModule.ConfigurationBuffer[Pos+1] = Temp[1];
			}
		}
		
		/// <summary>
		/// Allocates the buffer that Type, AddressX and AddressY write into, so those setters work
		/// only after this runs.
		/// </summary>
		public PromoterBlockSA()
		{
			PrimitiveModule.ISC=10;
			PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];
			Mask = 0;
			MaskAddress = 0;
			Cycles = 0;
			QuantumTime = 0;
			StackSegment = 0;
		}

		/// <summary>
		/// Reads each pin's AbsoluteAddress, so addresses must already be assigned to X and Y. Only
		/// the low 16 bits of each reach the buffer.
		/// </summary>
		public override void AnalyzePinAndFillCfgBuffer()
		{
			AddressX = GetPin("X").AbsoluteAddress;
			AddressY = GetPin("Y").AbsoluteAddress;
		}
		
		public override void FillPinsbyHMI()
		{
			if (fillingPins)
				return;
			// The flag is cleared in finally, so an exception part-way still lets the block fill
			// again on a later call.
			fillingPins = true;
			try
			{
			// Other subclasses do nothing here beyond setting and clearing the flag.
			if (this is InvertBlockSA || this is ChangeBlockSA || 
			    this is MoveBlockSA)
			{
				Pin DestPin = GetPin("X");
				Pin SrcPin = GetPin("Y");
				SketchBlock.FillPinByPin (SrcPin, DestPin);
				// Each element enumerated from Y is passed with X to FillPinByPin. When it belongs
				// to another block, that block's FillPinsbyHMI runs next, carrying the fill along
				// the chain.
				foreach (Pin u in SrcPin)
				{
					SketchBlock.FillPinByPin(u,DestPin);
					if (u.Parent != this)
						u.Parent.FillPinsbyHMI();
				}
			}
			}
			finally
			{
				fillingPins = false;
			}
		}

	}
}
