/*
 * A diagram block that carries a PrimitiveModule and exposes its eight-byte configuration buffer
 * through typed properties: bytes 0 to 2 hold MaskAddress, byte 3 Mask, byte 4 Cycles, the low
 * nibble of byte 5 StackSegment, and bytes 6 to 7 QuantumTime. The parameterless constructor
 * creates that buffer before assigning these properties, because each accessor indexes into it.
 * The virtual members return fixed defaults (no properties, no variable work buffers, equality by
 * runtime type) that a block kind can override. GetPLC and PLCCycle reach the owning PLC through
 * the diagram's FBDProgram parent, and BlockExecutionOrderComparer sorts blocks by ExecutionOrder.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Text;
using System.Windows.Forms;
using SelriVo.Designer;
using RalroVio;
using LorleLor;
using LorleLor.Serialization;
using RalroVio.Controls;
using static RalroVio.Controls.Drawable;

namespace PLCSketch
{
	/// <summary>
	/// Bloque de codigo generico.
	/// </summary>
	[FileVersion("CFG_V01")]
	public class CodeBlock : SketchBlock
	{
		#region Enumeraciones
		public enum Identifiers
		{
			LogicGate = 100,
			Comparer = 101,
			Timer = 102,
			
			Compensator = 121,
			Inserter = 122,
			DataLogger = 123,
			Populator = 124,
			Message = 125,
			FlipFlop = 126,
			Multiplex = 127,
			Slicer = 128,

			Or = 0x02,
			Xor = 0x03,
			Add_1616 = 0x05,
			Sub_1616 = 0x05,
			Mul_1616 = 0x05,
			Div_1616 = 0x05,
			Add_2424 = 0x06,
			
			Abs = 0xC8,	// 200
			VolMemory = 1000,
			NVolMemory = 1001,

			AI = 2000,
			AO = 2001,
			DI = 2002,
			DO = 2003,
		}

		#endregion

		#region Constantes
		public const byte ISC_COMPARERBLOCK  = 0x01;
		public const byte ISC_LOGICGATEBLOCK = 0x02;
		public const byte ISC_TIMERTYPE01    = 0x03;
		public const byte ISC_TIMERTYPE02    = 0x04;
		public const byte ISC_TIMERTYPE03    = 0x05;
		public const byte ISC_COUNTER		 = 0x06;
		public const byte ISC_MOVEDATA		 = 0x07;
		public const byte ISC_PONOFF		 = 0x08;
		public const byte ISC_MATH2ARGS		 = 0x09;
		public const byte ISC_PROMOTER		 = 0x0A;
		public const byte ISC_ENTHALPY		 = 0x0B;
		public const byte ISC_MOVEDATA1		 = 0x0C;
		public const byte ISC_PID			 = 0x0D;
		public const byte ISC_RONOFF		 = 0x0E;
		public const byte ISC_PWM			 = 0x0F;
		public const byte ISC_ANALOGSWITCH	 = 0x10;
		public const byte ISC_COMPENSATOR	 = 0x11;
		public const byte ISC_INSERTER1		 = 0x12;
		public const byte ISC_INSERTER2		 = 0x13;
		public const byte ISC_CONV3P		 = 0x14;
		public const byte ISC_DATALOGGER	 = 0x15;
		public const byte ISC_POPULATOR		 = 0x16;
		public const byte ISC_BITMANAGER	 = 0x17;
		public const byte ISC_FLIPFLOP		 = 0x18;
		public const byte ISC_MULTIPLEX		 = 0x19;
		public const byte ISC_SLICER		 = 0x1A;
		public const byte ISC_SERIALBLOCK    = 0x1B;
		public const byte ISC_SCREEN1        = 0x30;
		public const byte ISC_SCREEN2        = 0x31;

		// Variables dummy para referencia de funcionamiento global
		public static int DummyShortZeroAddress;

		public static int DummyTrueAddress;
		public static byte DummyTrueBit;

		public static int DummyFalseAddress;
		public static byte DummyFalseBit;
		#endregion

		#region Internas
		public int MaxPacked;

		[BinSerializable(200)] public PrimitiveModule PrimitiveModule;
		[BinSerializable(201)] public int TimeToRun;

		public int MultipleRun;
		public int EntryPoint;
		public int TypeListPosition;
		public int RunMode;
		public ArrayList PackedBlocks;
		public bool Packed;

		public virtual byte Cycles
		{
			set {PrimitiveModule.ConfigurationBuffer[4] = value;}
			get {return PrimitiveModule.ConfigurationBuffer[4];}
		}
		#endregion
		
		#region Interfaces Especializables
		/// <summary>
		/// Returns null when the diagram's parent is not an FBDProgram, so callers must handle a
		/// block that sits outside a program.
		/// </summary>
		public PLC GetPLC()
		{
			if (Diagram.Parent is FBDProgram)
				return ((FBDProgram)Diagram.Parent).PLC;
			return null;
		}

		/// <summary>
		/// Same parent test as GetPLC, but it falls back to 0 rather than null and otherwise reads
		/// the scheduler cycle from the PLC settings.
		/// </summary>
		public virtual byte PLCCycle()
		{
			if (Diagram.Parent is FBDProgram)
				return ((FBDProgram)Diagram.Parent).PLC.Settings.Scheduler.SchedulerCycle;
			return 0;
		}

		public virtual byte Mask
		{
			set {PrimitiveModule.ConfigurationBuffer[3] = value;}
			get {return PrimitiveModule.ConfigurationBuffer[3];}
		}

		/// <summary>
		/// Packs a 24-bit value into bytes 0 to 2 in BitConverter order, low byte first on
		/// little-endian hosts. The fourth byte is dropped on write and is zero on read, so values
		/// map into 0..16777215. For example, 0x012345 stores 45 23 01, and -1 reads back as
		/// 16777215.
		/// </summary>
		public virtual int MaskAddress
		{
			set
			{
				byte[] Buf = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[2] = Buf[2];
				PrimitiveModule.ConfigurationBuffer[1] = Buf[1];
				PrimitiveModule.ConfigurationBuffer[0] = Buf[0];
			}
			get
			{
				byte[] Buf = new byte[4] {0,0,0,0};
				Buf[2] = PrimitiveModule.ConfigurationBuffer[2];
				Buf[1] = PrimitiveModule.ConfigurationBuffer[1];
				Buf[0] = PrimitiveModule.ConfigurationBuffer[0];
				return BitConverter.ToInt32(Buf, 0);
			}
		}

		/// <summary>
		/// Uses only the low nibble of byte 5 and keeps the high nibble. Values of 16 or more are
		/// ignored without error. Example: with byte 5 = 0xA3, setting 7 gives 0xA7, which reads
		/// back as 7.
		/// </summary>
		public virtual byte StackSegment
		{
			get {return (byte)(PrimitiveModule.ConfigurationBuffer[5] & 0x0F);}
			set 
			{
				if (value < 16)
					PrimitiveModule.ConfigurationBuffer[5] = (byte)((PrimitiveModule.ConfigurationBuffer[5] & 0xF0) | value);
			}
		}

		/// <summary>
		/// Bytes 6 and 7 are read and written as one ushort in BitConverter order, so any value
		/// from 0 to 65535 round-trips.
		/// </summary>
		public virtual ushort QuantumTime
		{
			get {return BitConverter.ToUInt16(new byte[2] {PrimitiveModule.ConfigurationBuffer[6], PrimitiveModule.ConfigurationBuffer[7]}, 0);}
			set
			{
				byte[] BufPos = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[7] = BufPos[1];
				PrimitiveModule.ConfigurationBuffer[6] = BufPos[0];
			}
		}

		public virtual bool HasProperties()
		{
			return false;
		}

		public virtual ArrayList GetProperties()
		{
			return null;
		}

		/// <summary>
		/// Linear search that returns the first Property with exactly this name. It returns null
		/// when HasProperties is false or nothing matches. An override that returns true from
		/// HasProperties must also return a non-null list, or the foreach throws.
		/// </summary>
		public virtual Property GetProperties(string name)
		{
			if (HasProperties())
			{
				foreach (Property PI in GetProperties())
					if (PI.Name == name)
						return PI;
				return null;
			}
			else
				return null;
		}
		#endregion

		#region Metodos
		/// <summary>
		/// The buffer must exist before Mask, MaskAddress, Cycles, QuantumTime and StackSegment are
		/// set, since each of those setters writes into it. On the fresh zeroed array, these calls
		/// leave all eight bytes at 0.
		/// </summary>
		public CodeBlock() : base()
		{
			this.MultipleRun = 1;
			this.PrimitiveModule = new PrimitiveModule();
			this.MaxPacked = 0;

			this.Remark = "";
			this.PrimitiveModule.ConfigurationBuffer = new byte[8];
			this.Mask = 0;
			this.MaskAddress = 0;
			this.Cycles = 0;
			this.QuantumTime = 0;
			this.StackSegment = 0;
			this.PackedBlocks = null;
			this.RunningProgram = true;

			this.TimeToRun = 50;
		}

		/// <summary>
		/// Sets only the naming and drawing fields and RunningProgram. It does not create
		/// PrimitiveModule or apply any of the defaults of the parameterless constructor.
		/// </summary>
		public CodeBlock(
			string name, 
			BlockShapes blockshape, 
			ArrayList pins,
			string imageresource) : base()
		{
			Name = name;
			BlockShape = blockshape;
			Pins = pins;
			ImageResource = imageresource;
			RunningProgram = true;
		}

		public virtual int SetpointAddress
		{
			set {}
			get {return 0;}
		}

		/// <summary>
		/// Builds one line for the name, one for a non-empty Remark, and one per PrimitiveModule
		/// buffer whose length is above zero. Each buffer line shows the address as six hex digits
		/// plus H and the length in parentheses; for example, address 0x1A2 with length 8 gives
		/// CFGB:0001A2H (8).
		/// </summary>
		public override string GetToolTip()
		{
			string s;
			s = Name + "\n";
			if (Remark != "")
				s += Remark + "\n";
			if (PrimitiveModule.ConfigurationBufferLen > 0)
				s += String.Format("CFGB:{0:X6}H ({1})", PrimitiveModule.ConfigurationBufferAddress, PrimitiveModule.ConfigurationBufferLen) + "\n";
		
			if (PrimitiveModule.WorkingBufferLen > 0)
				s += String.Format("WRKB:{0:X6}H ({1})", PrimitiveModule.WorkingBufferAddress, PrimitiveModule.WorkingBufferLen) + "\n";
			if (PrimitiveModule.BackupWorkingBufferLen > 0)
				s += String.Format("BWKB:{0:X6}H ({1})", PrimitiveModule.BackupWorkingBufferAddress, PrimitiveModule.BackupWorkingBufferLen) + "\n";
			if (PrimitiveModule.SetpointsBufferLen > 0)
				s += String.Format("STPB:{0:X6}H ({1})", PrimitiveModule.SetpointsBufferAddress, PrimitiveModule.SetpointsBufferLen) + "\n";
			return s;
		}

		public virtual byte[] GetConfigurationBuffer()
		{
			return PrimitiveModule.ConfigurationBuffer;
		}

		public virtual bool VariableWorkBuffer()
		{
			return false;
		}

		public virtual int LenVariableWorkBuffer()
		{
			return 18;
		}

		public virtual bool VariableBackupWorkBuffer()
		{
			return false;
		}

		public virtual int LenVariableBackupWorkBuffer()
		{
			return 0;
		}

		/// <summary>
		/// Acts only for the OPC_DATABASETELE export; any other type leaves Xaml unchanged.
		/// Readable nodes use the Analogica template and all others AnalogicaSetpoint, both named
		/// as block remark, dash, node remark. The format passes the text {0} into the first slot
		/// so the result still contains that placeholder. It then adds EU, a number pattern built
		/// from Digits (2 gives 0.00, 0 gives 0), and min and max written with the invariant
		/// culture, independent of the current one.
		/// </summary>
		protected static void FillBlockAnalogNodeXaml(HMIAnalogNode analognode, HMI.ExportTypes type, Block block)
		{
			if (type == HMI.ExportTypes.OPC_DATABASETELE)
			{
				if (analognode.AccessRights == HMI.AccessRights.READABLE)
				{
					analognode.Xaml = string.Format(global::SelriVo.Designer.XamlCreator.GetParametrizedXaml(global::SelriVo.Designer.XamlCreator.ObjType.Analogica, block.Remark + "-" + analognode.Remark), 
						"{0}",
						analognode.EU, 
						analognode.Digits == 0 ? "0" : "0." + new string('0', analognode.Digits),
						analognode.MinFormulaValue.ToString(System.Globalization.NumberFormatInfo.InvariantInfo),
						analognode.MaxFormulaValue.ToString(System.Globalization.NumberFormatInfo.InvariantInfo));
				}
				else
				{
					analognode.Xaml = string.Format(global::SelriVo.Designer.XamlCreator.GetParametrizedXaml(global::SelriVo.Designer.XamlCreator.ObjType.AnalogicaSetpoint, block.Remark + "-" + analognode.Remark), 
						"{0}",
						analognode.EU, 
						analognode.Digits == 0 ? "0" : "0." + new string('0', analognode.Digits),
						analognode.MinFormulaValue.ToString(System.Globalization.NumberFormatInfo.InvariantInfo),
						analognode.MaxFormulaValue.ToString(System.Globalization.NumberFormatInfo.InvariantInfo));
				}
			}
		}

		/// <summary>
		/// Readable nodes get the Digitalica template unformatted. Writable nodes get the
		/// DigitalSetPoint template, named by the node remark alone, with {0} kept as a placeholder
		/// and the OneText and ZeroText labels filled in. Other export types leave Xaml unchanged.
		/// </summary>
		protected static void FillBlockDigitalNodeXaml(HMIDigitalNode digitalnode, HMI.ExportTypes type, Block block)
		{
			if (type == HMI.ExportTypes.OPC_DATABASETELE)
			{
				if (digitalnode.AccessRights == HMI.AccessRights.READABLE)
				{
					digitalnode.Xaml = XamlCreator.GetParametrizedXaml(XamlCreator.ObjType.Digitalica, block.Remark + "-" + digitalnode.Remark);
				}
				else
				{
					digitalnode.Xaml = string.Format(global::SelriVo.Designer.XamlCreator.GetParametrizedXaml(global::SelriVo.Designer.XamlCreator.ObjType.DigitalSetPoint, digitalnode.Remark), 
						"{0}",
						digitalnode.OneText,
						digitalnode.ZeroText);
				}
			}
		}

		#region Fast Packing
		// Devuelve true si los bloques son funcionalmente identicos
		internal virtual bool IsEqualToPack(CodeBlock CompareBlock)
		{
			// The base test treats any two blocks of the same runtime type as identical. A
			// subclass can override it to also compare its own settings.
			return (this.GetType() == CompareBlock.GetType());
		}
		#endregion
		#endregion
	}

	#region Comparadores para codigo
	/// <summary>
	/// Orders by PrimitiveModule.ExecutionOrder. A CodeBlock compares greater than any
	/// non-CodeBlock, so non-CodeBlocks, null included, sort first and compare equal to each other.
	/// </summary>
	public class BlockExecutionOrderComparer : IComparer
	{
		int IComparer.Compare( Object x, Object y )
		{
			if( (x is CodeBlock) && (y is CodeBlock) )
				return ((CodeBlock)x).PrimitiveModule.ExecutionOrder.CompareTo(((CodeBlock)y).PrimitiveModule.ExecutionOrder);
			else if ((x is CodeBlock) && !(y is CodeBlock))
				return 1;
			else if (!(x is CodeBlock) && (y is CodeBlock))
				return -1;
			else if (!(x is CodeBlock))
				return 0;

			return 0;
		}
	}
	#endregion
}
