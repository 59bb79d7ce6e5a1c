/*
 * Maps named configuration fields of a code block onto fixed offsets of
 * PrimitiveModule.ConfigurationBuffer. Four-byte addresses sit at offsets 0, 8, 12 and 16, and
 * single bytes at 4 and 5; each is read and written through BitConverter, so getter and setter use
 * the same byte order. Quantum time and stack segment are not stored and read back as zero. The
 * block reports a 28-byte variable work buffer with a backup copy, and publishes five work-buffer
 * values for display. LogicGateBlockWce replaces the buffer with a larger one and adds its own
 * fields from byte 20.
 */
using System;
using System.Windows.Forms;
using System.Collections;

namespace PLCSketch {
	/* C# Block using. Configuration Buffer definition:
	 * 		0-3 Mask address
	 * 		4 Bit mask
	 * 		5 Cycles
	 * 		8-11 Worbbuffer address
	 * 		12-15 Setpoint address
	 * 		16-19 NVWorkbuffer address
	 * */
	[LorleLor.Serialization.FileVersion("CFG_V01")]
	public class CodeBlockWce: CodeBlock {
		
		public const uint NULL_ADDRESS = 0xFFFFFFFF;

		/// <summary>
		/// Reads bytes 12 to 15 as one int. The setter splits the value with BitConverter.GetBytes
		/// and writes the four bytes back in the same order, so a value that is set reads back
		/// unchanged.
		/// </summary>
		public override int SetpointAddress {
			get {
				int ini = 12;
				return BitConverter.ToInt32(new byte[] { PrimitiveModule.ConfigurationBuffer[ini],
				                                        PrimitiveModule.ConfigurationBuffer[ini + 1],
				                                        PrimitiveModule.ConfigurationBuffer[ini + 2],
				                                        PrimitiveModule.ConfigurationBuffer[ini + 3] }, 0);
			}
			set {
				int ind = 12;
				byte[] calc;
				calc = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[ind] = calc[0];
				PrimitiveModule.ConfigurationBuffer[ind + 1] = calc[1];
				PrimitiveModule.ConfigurationBuffer[ind + 2] = calc[2];
				PrimitiveModule.ConfigurationBuffer[ind + 3] = calc[3];
			}
		}
		
		/// <summary>
		/// Same four-byte pattern as SetpointAddress, at bytes 8 to 11.
		/// </summary>
		public int WorkBufferAddress {
			get {
				int ini = 8;
				return BitConverter.ToInt32(new byte[] { PrimitiveModule.ConfigurationBuffer[ini],
				                                        PrimitiveModule.ConfigurationBuffer[ini + 1],
				                                        PrimitiveModule.ConfigurationBuffer[ini + 2],
				                                        PrimitiveModule.ConfigurationBuffer[ini + 3] }, 0);
			}
			set {
				int ind = 8;
				byte[] calc;
				calc = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[ind] = calc[0];
				PrimitiveModule.ConfigurationBuffer[ind + 1] = calc[1];
				PrimitiveModule.ConfigurationBuffer[ind + 2] = calc[2];
				PrimitiveModule.ConfigurationBuffer[ind + 3] = calc[3];
			}
		}
		
		/// <summary>
		/// Same pattern at bytes 16 to 19, the last field of this layout before LogicGateBlockWce's
		/// fields start at byte 20.
		/// </summary>
		public int NVWorkBufferAddress {
			get {
				int ini = 16;
				return BitConverter.ToInt32(new byte[] { PrimitiveModule.ConfigurationBuffer[ini],
				                                        PrimitiveModule.ConfigurationBuffer[ini + 1],
				                                        PrimitiveModule.ConfigurationBuffer[ini + 2],
				                                        PrimitiveModule.ConfigurationBuffer[ini + 3] }, 0);
			}
			set {
				int ind = 16;
				byte[] calc;
				calc = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[ind] = calc[0];
				PrimitiveModule.ConfigurationBuffer[ind + 1] = calc[1];
				PrimitiveModule.ConfigurationBuffer[ind + 2] = calc[2];
				PrimitiveModule.ConfigurationBuffer[ind + 3] = calc[3];
			}
		}
		
		/// <summary>
		/// Not kept in the configuration buffer: the getter always returns 0 and the setter
		/// discards its value, so constructors that assign it change nothing.
		/// </summary>
		public override ushort QuantumTime {
			get {
				return 0;
			}
			set {
			}
		}
		
		public override byte StackSegment {
			get {
				return 0;
			}
			set {
			}
		}
		
		/// <summary>
		/// One byte at offset 4, stored as given; the pin mask setters in the derived classes
		/// instead store a shifted bit.
		/// </summary>
		public override byte Mask {
			get {
				return PrimitiveModule.ConfigurationBuffer[4];
			}
			set {
				PrimitiveModule.ConfigurationBuffer[4] = value;
			}
		}
		
		/// <summary>
		/// The getter reads bytes 0 to 3 straight from the buffer. The setter writes the same four
		/// bytes highest index first, which gives the same result as writing them in order.
		/// </summary>
		public override int  MaskAddress {
			get {
				return BitConverter.ToInt32(PrimitiveModule.ConfigurationBuffer, 0);
			}
			set {
				byte[] calc = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[3] = calc[3];
				PrimitiveModule.ConfigurationBuffer[2] = calc[2];
				PrimitiveModule.ConfigurationBuffer[1] = calc[1];
				PrimitiveModule.ConfigurationBuffer[0] = calc[0];
			}
		}

		public override byte Cycles {
			get {
				return PrimitiveModule.ConfigurationBuffer[5];
			}
			set {
				PrimitiveModule.ConfigurationBuffer[5] = value;
			}
		}
		
		public override bool VariableWorkBuffer() {
			return true;
		}

		/// <summary>
		/// Every offset listed by GetProperties, from 4 up to 20, lies below this length.
		/// </summary>
		public override int LenVariableWorkBuffer() {
			return 28; //12 + 16
		}
		
		public override bool VariableBackupWorkBuffer() {
			return true;
		}
		
		public override bool HasProperties() {
			return true;
		}
		
		/// <summary>
		/// Converts the PLC cycle from microseconds to whole milliseconds, e.g. 10500 us gives 10.
		/// A diagram whose parent is not an FBDProgram gets 0.
		/// </summary>
		public override byte PLCCycle() {
			if (Diagram.Parent is FBDProgram)
				return (byte)((((FBDProgram)Diagram.Parent).PLC as DDCWce).PLCCycleus / 1000);
			else
				return 0;
		}
		
		/// <summary>
		/// Builds a new list on every call of the runtime values shown for the block. Each value is
		/// located by its offset in the work buffer and labelled with a localized remark; the three
		/// timing values carry the unit us and the two state values carry none.
		/// </summary>
		public override ArrayList GetProperties() {
			ArrayList al = new ArrayList();
			Property p = new Property();
			p.MemoryArea = Property.MemoryAreas.WORKBUFFER_AREA;
			p.Name = "ExeTus";
			p.Address = 12;
			p.Type = RalroVio.Controls.Pin.Types.Double;
			p.Remark = App.Resources.GetString("STRING_BLOCK_WCEBLOCK_EXETIME");
			p.EU = "us";
			al.Add(p);
			
			p = new Property();
			p.MemoryArea = Property.MemoryAreas.WORKBUFFER_AREA;
			p.Name = "MaxExeTus";
			p.Address = 16;
			p.Type = RalroVio.Controls.Pin.Types.Double;
			
			p.Remark = App.Resources.GetString("STRING_BLOCK_WCEBLOCK_MAXEXETIME");
			p.EU = "us";
			al.Add(p);
			
			p = new Property();
			p.MemoryArea = Property.MemoryAreas.WORKBUFFER_AREA;
			p.Name = "MinExeTus";
			p.Address = 20;
			p.Type = RalroVio.Controls.Pin.Types.Double;
			p.Remark = App.Resources.GetString("STRING_BLOCK_WCEBLOCK_MINEXETIME");
			p.EU = "us";
			al.Add(p);
			
			p = new Property();
			p.MemoryArea = Property.MemoryAreas.WORKBUFFER_AREA;
			p.Name = "States";
			p.Address = 4;
			p.Type = RalroVio.Controls.Pin.Types.Double;
			p.Remark = App.Resources.GetString("STRING_BLOCK_WCEBLOCK_STATE");
			p.EU = "";
			al.Add(p);
			
			p = new Property();
			p.MemoryArea = Property.MemoryAreas.WORKBUFFER_AREA;
			p.Name = "PStates";
			p.Address = 8;
			p.Type = RalroVio.Controls.Pin.Types.Double;
				
			p.Remark = App.Resources.GetString("STRING_BLOCK_WCEBLOCK_PERSSTATE");
			p.EU = "";
			al.Add(p);
			
			
			return al;
		}
	}
}
