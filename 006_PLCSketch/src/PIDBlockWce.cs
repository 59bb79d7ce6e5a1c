/*
 * Models a PID block for the PLC sketch designer. It packs pin addresses and option flags into a
 * 60-byte configuration buffer and default tuning values into a 24-byte setpoint buffer, both held
 * by PrimitiveModule. The constructor allocates those buffers and writes defaults, and
 * CreateForLibrary adds the pins. AnalyzePinAndFillCfgBuffer turns each pin into an address,
 * putting dummy addresses in place of hidden pins, and writes it into the configuration buffer.
 * GetProperties and GenerateHMINode describe the same setpoint and work-buffer offsets to the
 * property grid and the HMI, scaling times by the loop period from PIDLoopMilliseconds, so the
 * offsets in all three places must stay in step.
 */
using System;
using System.Collections;

using SelriVo;
using SelriVo.Designer;
using LorleLor;
using LorleLor.IO;
using LorleLor.Serialization;
using RalroVio.Controls;
using RalroVio.Forms;

namespace PLCSketch
{
	/// <summary>
	/// Summary description for PIDBlockWce.
	/// </summary>
	[FileVersion("CFG_V01")]
	public class PIDBlockWce : CodeBlockWce
	{
		/// <summary>
		/// Sub-codes written into each HMI node's HMIID by GenerateHMINode, so each exported value
		/// of one block gets its own identifier; the group node itself uses sub-code 0, which no
		/// member here takes.
		/// </summary>
		public enum PID_SUBIDS {
			
			CODE_X = 1,
			CODE_Y = 2,
			CODE_XP = 3,
			CODE_E = 4,
			CODE_INV = 5,
			CODE_EC = 6,
			CODE_BP = 7,
			CODE_TI = 8,
			CODE_TD = 9,
			CODE_YMIN = 10,
			CODE_YMAX = 11,
			CODE_YMAN = 12,
			CODE_ERR = 13,
			CODE_WU = 14,
			CODE_XWP = 15,
			CODE_I = 16,
			CODE_AM = 17,
			CODE_SETPOINTS = 18,
			CODE_PROPERTIES = 19,
			CODE_XPI = 20

		};

		/// <summary>
		/// Field tagged for binary serialization with tag 300; the constructor sets it to
		/// TEMPERATURE_A.
		/// </summary>
		[BinSerializable(300)]
		public EU.Ranges			EURange;
		#region PIDCfg
		public override bool VariableWorkBuffer() {
			return true;
		}
		/// <summary>
		/// Asks for 18 bytes beyond whatever the base block needs; the read-only work-buffer
		/// properties in GetProperties sit at offsets 28 to 38 of that area.
		/// </summary>
		public override int LenVariableWorkBuffer() {
			return base.LenVariableWorkBuffer() + 18;
		}
		public override bool VariableBackupWorkBuffer() {
			return true;
		}
		/// <summary>
		/// Bytes 20 and 21 hold bit flags: byte 20 has ExternalXp (bit 0), CentralXp (bit 1) and
		/// DoubleXp (bit 2), and byte 21 has YToMin (bit 0) and XpChangeNotResetI (bit 1). Each
		/// setter ORs in or ANDs out a single bit, so the other flags in the same byte are kept.
		/// </summary>
		public bool YToMin
		{
			get {
				return (this.PrimitiveModule.ConfigurationBuffer[21] & 0x01) == 0x01;

			}
			set {
				if (value)
					this.PrimitiveModule.ConfigurationBuffer[21] = (byte)(this.PrimitiveModule.ConfigurationBuffer[21] | 0x01);
				else 
					this.PrimitiveModule.ConfigurationBuffer[21] = (byte)(this.PrimitiveModule.ConfigurationBuffer[21] & 0xFE);
			}
		}
		public bool CentralXp
		{
			get {
				return (this.PrimitiveModule.ConfigurationBuffer[20] & 0x02) == 0x02;
			}
			set {
				if (value)
					this.PrimitiveModule.ConfigurationBuffer[20] = (byte)(this.PrimitiveModule.ConfigurationBuffer[20] | 0x02);
				else
					this.PrimitiveModule.ConfigurationBuffer[20] = (byte)(this.PrimitiveModule.ConfigurationBuffer[20] & 0xFD);
			}
		}
		/// <summary>
		/// AnalyzePinAndFillCfgBuffer rewrites this same bit from the visibility of the Xp pin, so
		/// a value set here only lasts until that method runs.
		/// </summary>
		public bool ExternalXp
		{
			get {
				return (this.PrimitiveModule.ConfigurationBuffer[20] & 0x01) == 0x01;
			}
			set {
				if (value)
					this.PrimitiveModule.ConfigurationBuffer[20] = (byte)(this.PrimitiveModule.ConfigurationBuffer[20] | 0x01);
				else
					this.PrimitiveModule.ConfigurationBuffer[20] = (byte)(this.PrimitiveModule.ConfigurationBuffer[20] & 0xFE);
			}
		}
		public bool XpChangeNotResetI
		{
			get {
				return (this.PrimitiveModule.ConfigurationBuffer[21] & 0x02) == 0x02;
			}
			set {
				if (value)
					this.PrimitiveModule.ConfigurationBuffer[21] = (byte)(this.PrimitiveModule.ConfigurationBuffer[21] | 0x02);
				else
					this.PrimitiveModule.ConfigurationBuffer[21] = (byte)(this.PrimitiveModule.ConfigurationBuffer[21] & 0xFD);
			}
		}
		public bool DoubleXp
		{
			get {
				return (this.PrimitiveModule.ConfigurationBuffer[20] & 0x04) == 0x04;
			}
			set {
				if (value)
					this.PrimitiveModule.ConfigurationBuffer[20] = (byte)(this.PrimitiveModule.ConfigurationBuffer[20] | 0x04);
				else 
					this.PrimitiveModule.ConfigurationBuffer[20] = (byte)(this.PrimitiveModule.ConfigurationBuffer[20] & 0xFB);
			}
		}
		/// <summary>
		/// Raw byte 22 of the configuration buffer. The Td formulas in GetProperties multiply the
		/// loop time by (DerivateLoop + 1), so the full byte range 0..255 is allowed.
		/// </summary>
		public byte DerivateLoop
		{ 
			get {
				return this.PrimitiveModule.ConfigurationBuffer[22];
			}
			set {
				this.PrimitiveModule.ConfigurationBuffer[22] = value;
			}
		}
		/// <summary>
		/// Two bytes at offsets 55 and 56, in BitConverter's machine byte order; with the
		/// constructor default of 49, PIDLoopMilliseconds multiplies by 50. Offset 56 is the
		/// highest byte written in the 60-byte buffer.
		/// </summary>
		public ushort PIDLoopCycles	
		{
			get { 
				return BitConverter.ToUInt16(this.PrimitiveModule.ConfigurationBuffer, 55); 
			}
			set { 
				int					i;
				byte[]				b;

				i = 55;
				b = BitConverter.GetBytes(value);
				this.PrimitiveModule.ConfigurationBuffer[i] = b[0];
				this.PrimitiveModule.ConfigurationBuffer[i + 1] = b[1];
			} 
		}
		/// <summary>
		/// Write-only: stores the four-byte absolute address of the enable input at offsets 32 to
		/// 35. MaskE at 36 holds the bit within that address.
		/// </summary>
		public int E
		{
			set { 
				int					i;
				byte[]				b;

				i = 32;
				b = BitConverter.GetBytes(value);
				this.PrimitiveModule.ConfigurationBuffer[i] = b[0];
				this.PrimitiveModule.ConfigurationBuffer[i + 1] = b[1];
				this.PrimitiveModule.ConfigurationBuffer[i + 2] = b[2];
				this.PrimitiveModule.ConfigurationBuffer[i + 3] = b[3];
			} 
		}
		/// <summary>
		/// Stores a one-bit mask rather than the bit number; bit 3 becomes 0x08. Bit numbers 8 to
		/// 31 do not fit, because the shifted int is cut to a byte; 8 gives 256, which the cast
		/// turns into 0.
		/// </summary>
		public byte MaskE
		{
			set { 
				this.PrimitiveModule.ConfigurationBuffer[36] = (byte)(1 << value);
			} 
		}
		/// <summary>
		/// The write-only int properties share one layout of four bytes each: X at 24, Xp at 28, E
		/// at 32, Action at 37, Xc at 42, Ec at 46 and Y at 51. Y therefore ends at 54, just before
		/// PIDLoopCycles.
		/// </summary>
		public int X
		{
			set { 
				int					i;
				byte[]				b;

				i = 24;
				b = BitConverter.GetBytes(value);
				this.PrimitiveModule.ConfigurationBuffer[i] = b[0];
				this.PrimitiveModule.ConfigurationBuffer[i + 1] = b[1];
				this.PrimitiveModule.ConfigurationBuffer[i + 2] = b[2];
				this.PrimitiveModule.ConfigurationBuffer[i + 3] = b[3];
			} 
		}
		public int Y
		{
			set { 
				int					i;
				byte[]				b;

				i = 51;
				b = BitConverter.GetBytes(value);
				this.PrimitiveModule.ConfigurationBuffer[i] = b[0];
				this.PrimitiveModule.ConfigurationBuffer[i + 1] = b[1];
				this.PrimitiveModule.ConfigurationBuffer[i + 2] = b[2];
				this.PrimitiveModule.ConfigurationBuffer[i + 3] = b[3];
			} 
		}
		public int Xp
		{
			set { 
				int					i;
				byte[]				b;

				i = 28;
				b = BitConverter.GetBytes(value);
				this.PrimitiveModule.ConfigurationBuffer[i] = b[0];
				this.PrimitiveModule.ConfigurationBuffer[i + 1] = b[1];
				this.PrimitiveModule.ConfigurationBuffer[i + 2] = b[2];
				this.PrimitiveModule.ConfigurationBuffer[i + 3] = b[3];
			} 
		}
		public int Xc
		{
			set { 
				int					i;
				byte[]				b;

				i = 42;
				b = BitConverter.GetBytes(value);
				this.PrimitiveModule.ConfigurationBuffer[i] = b[0];
				this.PrimitiveModule.ConfigurationBuffer[i + 1] = b[1];
				this.PrimitiveModule.ConfigurationBuffer[i + 2] = b[2];
				this.PrimitiveModule.ConfigurationBuffer[i + 3] = b[3];
			} 
		}
		public int Action
		{
			set { 
				int					i;
				byte[]				b;

				i = 37;
				b = BitConverter.GetBytes(value);
				this.PrimitiveModule.ConfigurationBuffer[i] = b[0];
				this.PrimitiveModule.ConfigurationBuffer[i + 1] = b[1];
				this.PrimitiveModule.ConfigurationBuffer[i + 2] = b[2];
				this.PrimitiveModule.ConfigurationBuffer[i + 3] = b[3];
			} 
		}
		/// <summary>
		/// One-bit mask for the Inv input, placed at 41, right after Action's four bytes at 37 to
		/// 40.
		/// </summary>
		public byte MaskAction
		{
			set { 
				this.PrimitiveModule.ConfigurationBuffer[41] = (byte)(1 << value);
			} 
		}
		public int Ec
		{
			set { 
				int					i;
				byte[]				b;

				i = 46;
				b = BitConverter.GetBytes(value);
				this.PrimitiveModule.ConfigurationBuffer[i] = b[0];
				this.PrimitiveModule.ConfigurationBuffer[i + 1] = b[1];
				this.PrimitiveModule.ConfigurationBuffer[i + 2] = b[2];
				this.PrimitiveModule.ConfigurationBuffer[i + 3] = b[3];
			} 
		}
		/// <summary>
		/// One-bit mask for Ec, placed at 50, between Ec at 46 to 49 and Y, which starts at 51.
		/// </summary>
		public byte MaskEc
		{
			set { 
				this.PrimitiveModule.ConfigurationBuffer[50] = (byte)(1 << value);
			} 
		}
		#endregion
		#region PIDSp

		#region HasProperties
		public override bool HasProperties() {
			return true;
		}
		#endregion

		#region Sp
		/// <summary>
		/// Setpoint buffer layout: Sp 0, Bp 2, Spi 4, Ti 6 and Td 8 are signed 16-bit values; Ymin
		/// 10, Ymax 12, Yman 14 and Windup 16 are unsigned; Auto is bit 0 of byte 18. These offsets
		/// are the Address values in GetProperties and the offsets added to SetpointsBufferAddress
		/// in GenerateHMINode.
		/// </summary>
		public short Sp
		{
			set { 
				int					i;
				byte[]				b;

				i = 0;
				b = BitConverter.GetBytes(value);
				this.PrimitiveModule.DefaultSetpointBuffer[i] = b[0];
				this.PrimitiveModule.DefaultSetpointBuffer[i + 1] = b[1];
			}
			get {
				int					i = 0;
				// Copies the two bytes into a new array and decodes from index 0, which gives the
				// same value as decoding in place.
				byte[]				b = new byte[] {this.PrimitiveModule.DefaultSetpointBuffer[i], this.PrimitiveModule.DefaultSetpointBuffer[i + 1]};

				return BitConverter.ToInt16(b, 0);
			}
		}
		#endregion
		#region Bp
		public short Bp
		{
			set { 
				int					i;
				byte[]				b;

				i = 2;
				b = BitConverter.GetBytes(value);
				this.PrimitiveModule.DefaultSetpointBuffer[i] = b[0];
				this.PrimitiveModule.DefaultSetpointBuffer[i + 1] = b[1];
			}
			get {
				int					i = 2;
				byte[]				b = new byte[] {this.PrimitiveModule.DefaultSetpointBuffer[i], this.PrimitiveModule.DefaultSetpointBuffer[i + 1]};

				return BitConverter.ToInt16(b, 0);
			}
		}
		#endregion
		#region Spi
        public short Spi
		{
			set { 
				int					i;
				byte[]				b;

				i = 4;
				b = BitConverter.GetBytes(value);
				this.PrimitiveModule.DefaultSetpointBuffer[i] = b[0];
				this.PrimitiveModule.DefaultSetpointBuffer[i + 1] = b[1];
			}
			get {
				int					i = 4;
				byte[]				b = new byte[] {this.PrimitiveModule.DefaultSetpointBuffer[i], this.PrimitiveModule.DefaultSetpointBuffer[i + 1]};

				return BitConverter.ToInt16(b, 0);
			}
		}
		#endregion
		#region Ti
        public short Ti
		{
			set { 
				int					i;
				byte[]				b;

				i = 6;
				b = BitConverter.GetBytes(value);
				this.PrimitiveModule.DefaultSetpointBuffer[i] = b[0];
				this.PrimitiveModule.DefaultSetpointBuffer[i + 1] = b[1];
			}
			get {
				int					i = 6;
				byte[]				b = new byte[] {this.PrimitiveModule.DefaultSetpointBuffer[i], this.PrimitiveModule.DefaultSetpointBuffer[i + 1]};

				return BitConverter.ToInt16(b, 0);
			}
		}
		#endregion
		#region Td
        public short Td
		{
			set { 
				int					i;
				byte[]				b;

				i = 8;
				b = BitConverter.GetBytes(value);
				this.PrimitiveModule.DefaultSetpointBuffer[i] = b[0];
				this.PrimitiveModule.DefaultSetpointBuffer[i + 1] = b[1];
			}
			get {
				int					i = 8;
				byte[]				b = new byte[] {this.PrimitiveModule.DefaultSetpointBuffer[i], this.PrimitiveModule.DefaultSetpointBuffer[i + 1]};

				return BitConverter.ToInt16(b, 0);
			}
		}
		#endregion
		#region Ymin
		/// <summary>
		/// The offset here is PID_AI_LOOPMULTIPLIER, which is 10. Changing that constant moves Ymin
		/// in this accessor, in GetProperties and in GenerateHMINode, and it also changes the HMI
		/// sampling period.
		/// </summary>
		public ushort Ymin
		{
			set { 
				int					i;
				byte[]				b;

				i = PID_AI_LOOPMULTIPLIER;
				b = BitConverter.GetBytes(value);
				this.PrimitiveModule.DefaultSetpointBuffer[i] = b[0];
				this.PrimitiveModule.DefaultSetpointBuffer[i + 1] = b[1];
			}
			get {
				int					i = PID_AI_LOOPMULTIPLIER;
				byte[]				b = new byte[] {this.PrimitiveModule.DefaultSetpointBuffer[i], this.PrimitiveModule.DefaultSetpointBuffer[i + 1]};

				return BitConverter.ToUInt16(b, 0);
			}
		}
		#endregion
		#region Ymax
		public ushort Ymax
		{
			set { 
				int					i;
				byte[]				b;

				i = 12;
				b = BitConverter.GetBytes(value);
				this.PrimitiveModule.DefaultSetpointBuffer[i] = b[0];
				this.PrimitiveModule.DefaultSetpointBuffer[i + 1] = b[1];
			}
			get {
				int					i = 12;
				byte[]				b = new byte[] {this.PrimitiveModule.DefaultSetpointBuffer[i], this.PrimitiveModule.DefaultSetpointBuffer[i + 1]};

				return BitConverter.ToUInt16(b, 0);
			}
		}
		#endregion
		#region Windup
        public ushort Windup
		{
			set { 
				int					i;
				byte[]				b;

				i = 16;
				b = BitConverter.GetBytes(value);
				this.PrimitiveModule.DefaultSetpointBuffer[i] = b[0];
				this.PrimitiveModule.DefaultSetpointBuffer[i + 1] = b[1];
			}
			get {
				int					i = 16;
				byte[]				b = new byte[] {this.PrimitiveModule.DefaultSetpointBuffer[i], this.PrimitiveModule.DefaultSetpointBuffer[i + 1]};

				return BitConverter.ToUInt16(b, 0);
			}
		}
		#endregion
		#region Yman
        public ushort Yman
		{
			set { 
				int					i;
				byte[]				b;

				i = 14;
				b = BitConverter.GetBytes(value);
				this.PrimitiveModule.DefaultSetpointBuffer[i] = b[0];
				this.PrimitiveModule.DefaultSetpointBuffer[i + 1] = b[1];
			}
			get {
				int					i = 14;
				byte[]				b = new byte[] {this.PrimitiveModule.DefaultSetpointBuffer[i], this.PrimitiveModule.DefaultSetpointBuffer[i + 1]};

				return BitConverter.ToUInt16(b, 0);
			}
		}
		#endregion
		#region Auto
		/// <summary>
		/// Only bit 0 of byte 18 is read or changed; the other seven bits of that byte are kept.
		/// </summary>
		public bool Auto
		{
			set { 
				int					i;

				i = 18;
				if (value)
					this.PrimitiveModule.DefaultSetpointBuffer[i] = (byte)(this.PrimitiveModule.DefaultSetpointBuffer[i] | 0x01);
				else 
					this.PrimitiveModule.DefaultSetpointBuffer[i] = (byte)(this.PrimitiveModule.DefaultSetpointBuffer[i] & 0xFE);
			}
			get {
				int					i = 18;
				byte				b = this.PrimitiveModule.DefaultSetpointBuffer[i];

				return (b & 0x01) == 0x01;
			}
		}
		#endregion

		#endregion

		/// <summary>
		/// Loop period in milliseconds as the product of three factors; PLCCycle() and Cycles come
		/// from the base class. With PLCCycle() = 10, Cycles = 0 and the default PIDLoopCycles =
		/// 49, the result is 10 * 1 * 50 = 500.
		/// </summary>
		public int PIDLoopMilliseconds()
		{	
			return PLCCycle() * (this.Cycles + 1) * (this.PIDLoopCycles + 1);
		}

		/// <summary>
		/// The buffers must be allocated before any of the property setters run, because every
		/// setter writes straight into them.
		/// </summary>
		public PIDBlockWce()
		{

			PrimitiveModule.ISC = 9;

			// A new array is all zeros, so only the flags set below are on; after CentralXp =
			// true, byte 20 is 0x02.
			this.PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];

            this.PrimitiveModule.DefaultSetpointBuffer = new byte[SP_BUFFER];
            this.PrimitiveModule.FieldSetpointBuffer = new byte[SP_BUFFER];
			this.EURange = EU.Ranges.TEMPERATURE_A;
			this.Mask = 0;
			this.MaskAddress = 0;
			this.CentralXp = true;
			// Stored as 49 so that PIDLoopMilliseconds, which adds 1, multiplies the base period
			// by 50.
			this.PIDLoopCycles = 49;
			this.QuantumTime = 0; 
			this.StackSegment = 0; 
			this.TimeToRun = 620; 
			this.MultipleRun = 1;

			Help1 = "intro_pid.htm";
			Help2 = "configuration_pid.htm";
			Help3 ="setpoints_pid.htm";

			// Defaults are raw buffer values. Through the Me/655.35 scaling used for Y, Ymax 65535
			// and Windup 65535 show as 100.0% and Yman 32767 as about 50.0%.
			this.Sp = 2100;
			this.Spi = 1900;
			this.Bp = 800;
			// Ti is stored in loop periods: with a 500 ms loop, the Ti formula built in
			// GetProperties shows 200 * 0.5 = 100.0 sec.
			this.Ti = 200;
			this.Td = 0;
			this.Ymin = 0;
			this.Ymax = 65535;
			this.Yman = 32767;
			this.Auto = true;
			this.Windup = 65535;
		}

		/// <summary>
		/// Builds a block ready for the library palette: a fresh instance with the constructor
		/// defaults, the seven pins, the shape and image, and three pins hidden.
		/// </summary>
		public static PIDBlockWce CreateForLibrary()
		{
			PIDBlockWce			b = new PIDBlockWce();
			Pin					p;
			b.Pins = new ArrayList();
			b.Pins.Clear();	
			
			#region Pins
			p = new Pin("X", Pin.Types.LINT, false, 1, 0, Pin.PinType.NORMAL_PIN);
			b.Pins.Add(p);
			p = new Pin("Xp", Pin.Types.LINT, false, 0, 0, Pin.PinType.NORMAL_PIN);
			b.Pins.Add(p);
			p = new Pin("Xc", Pin.Types.LINT, false, 3, 2, Pin.PinType.NORMAL_PIN);
			b.Pins.Add(p);
			p = new Pin("E", Pin.Types.BOOL, false, 3, 0, Pin.PinType.NORMAL_PIN);
			b.Pins.Add(p);
			p = new Pin("Inv", Pin.Types.BOOL, false, 0, 5, Pin.PinType.NORMAL_PIN);
			b.Pins.Add(p);
			p = new Pin("Ec", Pin.Types.BOOL, false, 3, 5, Pin.PinType.NORMAL_PIN);
			b.Pins.Add(p);
			// The Y output is raw 0 to 65535 shown as a percentage with one digit; for example,
			// 32767 / 655.35 gives about 50.0.
			p = new Pin("Y", Pin.Types.REAL, true, 2, 6, Pin.PinType.NORMAL_PIN); 
			b.Pins.Add(p);
			p.EU = "%";
			p.Formula = "Me/655.35";
			p.InvFormula = "Me*655.35";
			p.MinValue = 0.0; 
			p.MaxValue = 65535.0; 
			p.Digits = 1;
			// p now refers to Y, so the Inv pin added earlier is looked up by name to set its
			// texts.
			p = b.GetPin("Inv"); 
			p.EU = "";
			p.ZeroText = "DIR";
			p.OneText = "INV";
			#endregion

			b.BlockShape = Drawable.BlockShapes.ANALOG_SINGLE_BLOCK;
			b.Name = "PID?";
			b.ImageResource = "IMG_PID";
			// With Ec, Xp and Xc hidden, AnalyzePinAndFillCfgBuffer gives them dummy addresses,
			// and GenerateHMINode adds the Xp and Xpi setpoint nodes, which it only does while the
			// Xp pin is hidden.
			b.GetPin("Ec").Hide = true; 
			b.GetPin("Xp").Hide = true; 
			b.GetPin("Xc").Hide = true; 
			
			return b;
		}

		#region GetProperties
		/// <summary>
		/// Adds the block's own entries to the base list. Setpoint entries use the same offsets as
		/// the accessors above, work-buffer entries are read-only, and Ti and Td get formulas built
		/// from the current loop period, so the list must be rebuilt after that period changes.
		/// </summary>
		public override ArrayList GetProperties()
		{
			ArrayList			arr = new ArrayList();			
			Property			property;
			Pin					xp;
			Pin					yp;
			
			arr.AddRange(base.GetProperties());
			// The X and Y pins lend their engineering units and formulas to several entries
			// through FillEU.
			xp = this.GetPin("X"); //for formulas calculatetion
			yp = this.GetPin("Y"); //for formulas calculatetion;
			
			#region Xp
			property = new Property();
			property.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
			property.Name = "Xp";
			// Offset 0 is the bytes that the Sp accessor writes, which default to 2100.
			property.Address = 0;
			property.Type = Pin.Types.LINT;	//Me
			property.Remark = App.Resources.GetString("STRING_BLOCK_PID_XP"); 
			property.FillEU(xp);
			arr.Add(property);
			#endregion
            #region Bp
			property = new Property();
			property.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
			property.Name = "Bp";
			property.Address = 2;
			property.Type = Pin.Types.LINT;	//Me
			property.Remark = App.Resources.GetString("STRING_BLOCK_PID_BP"); 
			property.FillEU(xp);
			
			arr.Add(property);
			#endregion
			#region Spi
			property = new Property();
			property.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
			// Shown as Xpi, but it reads offset 4, the bytes the Spi accessor writes.
			property.Name = "Xpi";
			property.Address = 4;
			property.Type = Pin.Types.LINT;	//Me
			property.Remark = App.Resources.GetString("STRING_BLOCK_PID_XPI"); 
			property.FillEU(xp);
			
			arr.Add(property);
			#endregion
			#region Ti
			property = new Property();
			property.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
			property.Name = "Ti";
			property.Address = 6;
			property.Type = Pin.Types.REAL;	
			property.Remark = App.Resources.GetString("STRING_BLOCK_PID_TI"); 
			property.EU = "sec";
			// The limits are in raw loop periods, so the smallest Ti is 20 periods whatever the
			// loop time is.
			property.MinValue = 20; 
			property.MaxValue = 32767; 
			// Seconds per loop are written into the formula text. A 500 ms loop gives "Me*0.5"; in
			// a culture with a comma decimal separator ToString gives "0,5", so the Replace keeps
			// the formula text using a dot.
			property.InvFormula = "Me/" + ((float)(this.PIDLoopMilliseconds()) / 1000).ToString();
			property.InvFormula = property.InvFormula.Replace(",", ".");
			property.Formula = "Me*" + ((float)(this.PIDLoopMilliseconds()) / 1000).ToString();
			property.Formula = property.Formula.Replace(",", ".");
			property.Digits = 1; 
			property.Deadband = 0;
			arr.Add(property);
			#endregion 
			#region Td
			property = new Property();
			property.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
			property.Name = "Td";
			property.Address = 8;
			property.Type = Pin.Types.REAL;	
			property.Remark = App.Resources.GetString("STRING_BLOCK_PID_TD"); 
			property.EU = "sec";
			property.MinValue = 0; 
			property.MaxValue = 32767; 
			// The derivative runs every (DerivateLoop + 1) PID steps. For example, with a 500 ms
			// loop and DerivateLoop = 1, the factor is 500*2/1000 = 1.
			property.InvFormula = "Me/" + ((float)(this.PIDLoopMilliseconds()) * (this.DerivateLoop + 1) / 1000f).ToString();
			property.InvFormula = property.InvFormula.Replace(",", ".");
			property.Formula = "Me*" + ((float)(this.PIDLoopMilliseconds()) * (this.DerivateLoop + 1) / 1000f).ToString();
			property.Formula = property.Formula.Replace(",", ".");;
			property.Digits = 1; 
			property.Deadband = 0;
			arr.Add(property);
			#endregion 
            #region Ymin
			property = new Property();
			property.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
			property.Name = "Ymin";
			property.Address = PID_AI_LOOPMULTIPLIER;
			property.Type = Pin.Types.REAL;	//Me
			property.Remark = App.Resources.GetString("STRING_BLOCK_PID_YMIN"); 
			property.FillEU(yp);
			arr.Add(property);
			#endregion
			#region Ymax
			property = new Property();
			property.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
			property.Name = "Ymax";
			property.Address = 12;
			property.Type = Pin.Types.REAL;	//Me
			property.Remark = App.Resources.GetString("STRING_BLOCK_PID_YMAX"); 
			property.FillEU(yp);
			arr.Add(property);
			#endregion
			#region Err
			property = new Property();
			// Work-buffer offsets 30 (Err), 28 (Xwp), 32 (I) and 38 (D) match the
			// WorkingBufferAddress offsets used for the HMI nodes.
			property.MemoryArea = Property.MemoryAreas.WORKBUFFER_AREA;
			property.Name = "Err";
			property.Address = 30;
			property.Type = Pin.Types.LINT;	//Me
			property.ReadOnly = true;
			property.Remark = App.Resources.GetString("STRING_BLOCK_PID_ERROR"); 
			property.FillEU(xp);
			arr.Add(property);
			#endregion
			#region Xwp
			property = new Property();
			property.MemoryArea = Property.MemoryAreas.WORKBUFFER_AREA;
			property.Name = "Xwp";
			property.Address = 28;
			property.Type = Pin.Types.LINT;	//Me
			property.ReadOnly = true;
			property.Remark = App.Resources.GetString("STRING_BLOCK_PID_XWP"); 
			property.FillEU(xp);
			arr.Add(property);
			#endregion
			#region I
			property = new Property();
			property.MemoryArea = Property.MemoryAreas.WORKBUFFER_AREA;
			property.Name = "I";
			property.Address = 32;
			property.Type = Pin.Types.LREAL;	//Me
			property.ReadOnly = true;
			property.Remark = App.Resources.GetString("STRING_BLOCK_PID_INTEGRAL"); 
			arr.Add(property);
			#endregion
			#region D
			property = new Property();
			property.MemoryArea = Property.MemoryAreas.WORKBUFFER_AREA;
			property.Name = "D";
			property.Address = 38;
			property.Type = Pin.Types.LREAL;	//Me
			property.ReadOnly = true;
			property.Remark = App.Resources.GetString("STRING_BLOCK_PID_INTEGRAL"); 
			arr.Add(property);
			#endregion
			#region Yman
			property = new Property();
			property.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
			property.Name = "Yman";
			property.Address = 14;
			property.Type = Pin.Types.REAL;	//Me
			property.Remark = App.Resources.GetString("STRING_BLOCK_PID_YMAN"); 
			property.FillEU(yp);
			arr.Add(property);
			#endregion
			#region Auto
			property = new Property();
			property.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
			property.Name = "Auto";
			property.Address = 18;
			property.Type = Pin.Types.BOOL;	//Me
			// Read-only in this list, while GenerateHMINode exposes the same bit as the READ_WRITE
			// AutoMan node.
			property.ReadOnly = true;
			property.Bit = 0;
			property.Remark = App.Resources.GetString("STRING_BLOCK_PID_AUTO"); 
			property.ZeroText = "MAN";
			property.OneText = "AUTO";
			arr.Add(property);
			#endregion

			return arr;
		}
		#endregion
		#region AnalyzePinAndFillCfgBuffer
		/// <summary>
		/// Writes every input's address and bit mask into the configuration buffer. It also writes
		/// dummy addresses and bits back onto hidden pins, which later readers of those pins, such
		/// as the E node in GenerateHMINode, then see.
		/// </summary>
		public override void AnalyzePinAndFillCfgBuffer()
		{
			Pin					p; 

			//
			//retrieve field values
			//	
			this.X = this.GetPin("X").AbsoluteAddress;
			this.Y = this.GetPin("Y").AbsoluteAddress;
			this.Action = this.GetPin("Inv").AbsoluteAddress;
			this.MaskAction = this.GetPin("Inv").Bit;
			p = this.GetPin("Xp");
            if (p.Hide)
            {
                // Same bit as ExternalXp. A hidden Xp pin clears the flag and is pointed at the
                // dummy zero address, while a visible pin sets the flag and keeps its wired
                // address.
                PrimitiveModule.ConfigurationBuffer[20] = (byte)(PrimitiveModule.ConfigurationBuffer[20] & 0xFE);
                p.AbsoluteAddress = DummyShortZeroAddress;
                this.Xp = p.AbsoluteAddress;
            }
            else
            {
                PrimitiveModule.ConfigurationBuffer[20] = (byte)(PrimitiveModule.ConfigurationBuffer[20] | 0x01);
                this.Xp = p.AbsoluteAddress;
            }
			p = this.GetPin("Ec");
			Pin					p1;
			p1 = this.GetPin("Xc");
			// Ec and Xc both hidden: Ec reads the dummy false address and bit, and Xc reads the
			// dummy zero address.
			if (p.Hide && p1.Hide) {
				p.AbsoluteAddress = DummyFalseAddress;
				p.Bit = DummyFalseBit;
				p1.AbsoluteAddress = DummyShortZeroAddress;
				this.Ec = p.AbsoluteAddress;
				this.MaskEc = p.Bit;
				this.Xc = p1.AbsoluteAddress;
			}
			else if (p.Hide && !p1.Hide) {
				// Only Ec hidden: Ec reads the dummy true address and bit, while Xc keeps its
				// wired address.
				p.AbsoluteAddress = DummyTrueAddress;
				p.Bit = DummyTrueBit;
				this.Ec = p.AbsoluteAddress;
				this.MaskEc = p.Bit;
				this.Xc = p1.AbsoluteAddress;
			}
			else {
				// Ec visible, whether Xc is hidden or not: both use the addresses already on the
				// pins.
				this.Ec = p.AbsoluteAddress;
				this.MaskEc = p.Bit;
				this.Xc = p1.AbsoluteAddress;
			}

			p = this.GetPin("E");
			// A hidden enable input is tied to the dummy true address and bit before they are
			// written to offsets 32 and 36.
			if (p.Hide) {
				p.AbsoluteAddress = DummyTrueAddress;
				p.Bit = DummyTrueBit;
			}
			this.E = p.AbsoluteAddress;
			this.MaskE = p.Bit;
		}

		#endregion
		#region GenerateHMINode

		/// <summary>
		/// Builds one HMI group for the block, with a node for each exported value. Each node gets
		/// a three-part HMIID, a sampling time derived from the loop period, and either pin
		/// formatting or explicit scaling. The group's Info string records the Xp and Xc options
		/// for the HMI side.
		/// </summary>
		public override HMINodeGroup GenerateHMINode(PLC plc, bool page, HMI.ExportTypes type)
		{
			HMINodeGroup		group = new HMINodeGroup(this.Name); 
			HMIAnalogNode		an;
			HMIDigitalNode		dn;
			Pin						hmiPin;

			#region Generate Group node data
			HMINode.HMIID_SetPLCCode(ref group.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref group.HMIID, this.UniqueID);
			HMINode.HMIID_SetSubCode(ref group.HMIID, 0);
			group.Category = HMI.Categories.PID_NODE;
			group.Syncronize = true;
			// Ten loop periods, clamped to between 1000 and 3000 ms; a 500 ms loop gives 5000,
			// which becomes 3000, and a 50 ms loop gives 500, which becomes 1000.
			int				milliseconds = this.PIDLoopMilliseconds() * PID_AI_LOOPMULTIPLIER;

			if (milliseconds > 3000)
				milliseconds = 3000;
			if (milliseconds < 1000) 
				milliseconds = 1000;
			// Info ends up as three characters: "0" for CentralXp or "1" otherwise, then a fixed
			// "1", and then a third character added in the Xc section. CentralXp with Xc hidden
			// gives "010".
			group.Info = (0).ToString();
			if (CentralXp)
				group.Info = (0).ToString();
			else
				group.Info = (1).ToString();
			group.Info = group.Info + (1).ToString();
			group.Xaml = SelriVo.Designer.XamlCreator.GetParametrizedXaml(SelriVo.Designer.XamlCreator.ObjType.HMI_PID_DATA, this.Remark);
			#endregion
			#region X
			hmiPin = this.GetPin("X");
			an = new HMIAnalogNode();
			HMINode.HMIID_SetPLCCode(ref an.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref an.HMIID, this.UniqueID);
			HMINode.HMIID_SetSubCode(ref an.HMIID, (int)PID_SUBIDS.CODE_X);
			an.Export = true;
			an.Name = "X";
			an.AccessRights = HMI.AccessRights.READABLE;
			an.Remark = App.Resources.GetString("STRING_BLOCK_PID_X");
			an.SamplingTime = milliseconds;
			an.Code = plc.Code;
			this.FillAnalogNode(ref an, ref hmiPin);
			CodeBlock.FillBlockAnalogNodeXaml(an, type, this);
			group.AddNode(an);
			#endregion
			#region Y
			hmiPin = this.GetPin("Y");
			an = new HMIAnalogNode();
			HMINode.HMIID_SetPLCCode(ref an.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref an.HMIID, this.UniqueID);
			HMINode.HMIID_SetSubCode(ref an.HMIID, (int)PID_SUBIDS.CODE_Y);
			an.Export = true;
			an.Name = "Y";
			an.AccessRights = HMI.AccessRights.READABLE;
			an.Remark = App.Resources.GetString("STRING_BLOCK_PID_Y");
			an.Code = plc.Code;
			an.SamplingTime = milliseconds;
			this.FillAnalogNode(ref an, ref hmiPin);
			CodeBlock.FillBlockAnalogNodeXaml(an, type, this);
			group.AddNode(an);
			#endregion
			#region Err
			// Formatted like X, but the address and the -32768 to 32767 range are set after
			// FillAnalogNode, so these values replace whatever it filled in.
			hmiPin = this.GetPin("X");
			an = new HMIAnalogNode();
			HMINode.HMIID_SetPLCCode(ref an.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref an.HMIID, this.UniqueID);
			HMINode.HMIID_SetSubCode(ref an.HMIID, (int)PID_SUBIDS.CODE_ERR);
			an.Export = false;
			an.Name = "Err";
			an.Remark = App.Resources.GetString("STRING_BLOCK_PID_ERROR");
			an.Code = plc.Code;
			an.AccessRights = HMI.AccessRights.READABLE;
			this.FillAnalogNode(ref an, ref hmiPin);
			an.Address = this.PrimitiveModule.WorkingBufferAddress + 30;
			an.MinValue = -32768;
			an.MaxValue = 32767;
			an.SamplingTime = milliseconds;
			CodeBlock.FillBlockAnalogNodeXaml(an, type, this);
			group.AddNode(an);
			#endregion
			#region Xp
			hmiPin = this.GetPin("Xp");
			// Xp and Xpi are exposed as writable setpoints only while the Xp pin is hidden, at
			// setpoint offsets 0 and 4, and they are sampled at twice the base period.
			if (hmiPin.Hide) {
				an = new HMIAnalogNode();
				HMINode.HMIID_SetPLCCode(ref an.HMIID, plc.UniqueID);
				HMINode.HMIID_SetBlockCode(ref an.HMIID, this.UniqueID);
				HMINode.HMIID_SetSubCode(ref an.HMIID, (int)PID_SUBIDS.CODE_XP);
				an.Export = true;
				an.Name = "Xp";
				an.Remark = App.Resources.GetString("STRING_BLOCK_PID_XP");
				an.Code = plc.Code;
				an.AccessRights = HMI.AccessRights.READ_WRITE;
				this.FillAnalogNode(ref an, ref hmiPin);
				an.Address = this.PrimitiveModule.SetpointsBufferAddress;
				an.SamplingTime = milliseconds * 2;
				CodeBlock.FillBlockAnalogNodeXaml(an, type, this);
				group.AddNode(an);
				an = new HMIAnalogNode();
				HMINode.HMIID_SetPLCCode(ref an.HMIID, plc.UniqueID);
				HMINode.HMIID_SetBlockCode(ref an.HMIID, this.UniqueID);
				HMINode.HMIID_SetSubCode(ref an.HMIID, (int)PID_SUBIDS.CODE_XPI);
				an.Export = true;
				an.Name = "Xpi";
				an.Remark = App.Resources.GetString("STRING_BLOCK_PID_XPI");
				an.Code = plc.Code;
				an.AccessRights = HMI.AccessRights.READ_WRITE;
				this.FillAnalogNode(ref an, ref hmiPin);
				an.Address = this.PrimitiveModule.SetpointsBufferAddress + 4;
				an.SamplingTime = milliseconds * 2;
				CodeBlock.FillBlockAnalogNodeXaml(an, type, this);
				group.AddNode(an);
			}
			#endregion
			#region Xwp
			// The working-buffer offset is assigned after FillAnalogNode, so it replaces the
			// address taken from the X pin.
			hmiPin = this.GetPin("X");
			an = new HMIAnalogNode();
			HMINode.HMIID_SetPLCCode(ref an.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref an.HMIID, this.UniqueID);
			HMINode.HMIID_SetSubCode(ref an.HMIID, (int)PID_SUBIDS.CODE_XWP);
			an.Export = true;
			an.Name = "Xwp";
			an.Remark = App.Resources.GetString("STRING_BLOCK_PID_XWP");
			an.Code = plc.Code;
			an.AccessRights = HMI.AccessRights.READABLE;
			this.FillAnalogNode(ref an, ref hmiPin);
			an.Address = this.PrimitiveModule.WorkingBufferAddress + 28;
			an.SamplingTime = milliseconds * 2;
			CodeBlock.FillBlockAnalogNodeXaml(an, type, this);
			group.AddNode(an);
			#endregion
			#region Bp
			// No pin is fetched here; hmiPin still holds the X pin from the Xwp section, so moving
			// sections would change where Bp takes its formatting from.
			an = new HMIAnalogNode();
			HMINode.HMIID_SetPLCCode(ref an.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref an.HMIID, this.UniqueID);
			HMINode.HMIID_SetSubCode(ref an.HMIID, (int)PID_SUBIDS.CODE_BP);
			an.Export = true;
			an.Name = "Bp";
			an.Remark = App.Resources.GetString("STRING_BLOCK_PID_BP");
			an.Code = plc.Code;
			an.AccessRights = HMI.AccessRights.READ_WRITE;
			this.FillAnalogNode(ref an, ref hmiPin);
			an.Address = this.PrimitiveModule.SetpointsBufferAddress + 2;
			an.MinValue = 20;
			an.MaxValue = 32767;
			an.SamplingTime = milliseconds;
			CodeBlock.FillBlockAnalogNodeXaml(an, type, this);
			group.AddNode(an);
			#endregion
			#region Ti
			an = new HMIAnalogNode();
			HMINode.HMIID_SetPLCCode(ref an.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref an.HMIID, this.UniqueID);
			HMINode.HMIID_SetSubCode(ref an.HMIID, (int)PID_SUBIDS.CODE_TI);
			an.Export = true;
			// The name and scaling come from the Ti entry that GetProperties builds; the address,
			// access and canonical type are then set here.
			an.FillFromProperty(this.GetProperties("Ti"));
			an.Code = plc.Code;
			an.AccessRights = HMI.AccessRights.READ_WRITE;
			an.CanonicalType = Pin.Types.ANALOG;
			an.Address = this.PrimitiveModule.SetpointsBufferAddress + 6;
			an.SamplingTime = milliseconds;
			CodeBlock.FillBlockAnalogNodeXaml(an, type, this);
			group.AddNode(an);
			#endregion
			#region Td
			an = new HMIAnalogNode();
			HMINode.HMIID_SetPLCCode(ref an.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref an.HMIID, this.UniqueID);
			HMINode.HMIID_SetSubCode(ref an.HMIID, (int)PID_SUBIDS.CODE_TD);
			an.Export = true;
			an.FillFromProperty(this.GetProperties("Td"));
			an.Code = plc.Code;
			an.AccessRights = HMI.AccessRights.READ_WRITE;
			an.CanonicalType = Pin.Types.ANALOG;
			an.Address = this.PrimitiveModule.SetpointsBufferAddress + 8;
			an.SamplingTime = milliseconds;
			CodeBlock.FillBlockAnalogNodeXaml(an, type, this);
			group.AddNode(an);
			#endregion
			#region Windup
			an = new HMIAnalogNode();
			HMINode.HMIID_SetPLCCode(ref an.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref an.HMIID, this.UniqueID);
			HMINode.HMIID_SetSubCode(ref an.HMIID, (int)PID_SUBIDS.CODE_WU);
			an.Export = true;
			an.Name = "Windup";
			an.Remark = App.Resources.GetString("STRING_BLOCK_PID_WINDUP");
			an.Code = plc.Code;
			an.AccessRights = HMI.AccessRights.READ_WRITE;
			
			// Uses the same raw 0 to 65535 percent scaling as the Y pin.
			an.Type = Pin.Types.REAL;
			an.CanonicalType = Pin.Types.ANALOG;
			an.EU = "%";
			an.MinValue = 0;
			an.MaxValue = 65535;
			an.Formula = "Me/655.35";
			an.InvFormula = "Me*655.35";
			an.Digits = 1;
			an.Deadband = 0;

			an.Address = this.PrimitiveModule.SetpointsBufferAddress + 16;
			an.SamplingTime = milliseconds;
			CodeBlock.FillBlockAnalogNodeXaml(an, type, this);
			group.AddNode(an);
			#endregion
			#region I
			// Uses X's units and formulas with a fixed range of ±600000, and reads eight bytes as
			// LREAL at working-buffer offset 32.
			hmiPin = this.GetPin("X");
			an = new HMIAnalogNode();
			HMINode.HMIID_SetPLCCode(ref an.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref an.HMIID, this.UniqueID);
			HMINode.HMIID_SetSubCode(ref an.HMIID, (int)PID_SUBIDS.CODE_I);
			an.Export = false;
			an.Name = "I";
			an.Remark = App.Resources.GetString("STRING_BLOCK_PID_INTEGRAL");
			an.Code = plc.Code;
			an.AccessRights = HMI.AccessRights.READ_WRITE;
			
			an.Type = Pin.Types.LREAL;
			an.CanonicalType = Pin.Types.ANALOG;
			an.EU = hmiPin.EU;
			an.MinValue = -600000;
			an.MaxValue = 600000;
			an.Formula = hmiPin.Formula;
			an.InvFormula = hmiPin.InvFormula;
			an.Digits = 1;
			an.Deadband = 0;

			an.Address = this.PrimitiveModule.WorkingBufferAddress + 32;
			an.SamplingTime = milliseconds;
			group.AddNode(an); // no from page
			#endregion
			#region Ymin
			an = new HMIAnalogNode();
			HMINode.HMIID_SetPLCCode(ref an.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref an.HMIID, this.UniqueID);
			HMINode.HMIID_SetSubCode(ref an.HMIID, (int)PID_SUBIDS.CODE_YMIN);
			an.Export = true;
			an.Name = "Ymin";
			an.Remark = App.Resources.GetString("STRING_BLOCK_PID_YMIN");
			an.Code = plc.Code;
			an.AccessRights = HMI.AccessRights.READ_WRITE;
			
			an.Type = Pin.Types.REAL;
			an.CanonicalType = Pin.Types.ANALOG;
			an.EU = "%";
			an.MinValue = 0;
			an.MaxValue = 65535;
			an.Formula = "Me/655.35";
			an.InvFormula = "Me*655.35";
			an.Digits = 1;
			an.Deadband = 0;

			an.Address = this.PrimitiveModule.SetpointsBufferAddress + PID_AI_LOOPMULTIPLIER;
			an.SamplingTime = milliseconds;
			CodeBlock.FillBlockAnalogNodeXaml(an, type, this);
			group.AddNode(an);
			#endregion
			#region Ymax
			an = new HMIAnalogNode();
			HMINode.HMIID_SetPLCCode(ref an.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref an.HMIID, this.UniqueID);
			HMINode.HMIID_SetSubCode(ref an.HMIID, (int)PID_SUBIDS.CODE_YMAX);
			an.Export = true;
			an.Name = "Ymax";
			an.Remark = App.Resources.GetString("STRING_BLOCK_PID_YMAX");
			an.Code = plc.Code;
			an.AccessRights = HMI.AccessRights.READ_WRITE;
			
			an.Type = Pin.Types.REAL;
			an.CanonicalType = Pin.Types.ANALOG;
			an.EU = "%";
			an.MinValue = 0;
			an.MaxValue = 65535;
			an.Formula = "Me/655.35";
			an.InvFormula = "Me*655.35";
			an.Digits = 1;
			an.Deadband = 0;

			an.Address = this.PrimitiveModule.SetpointsBufferAddress + 12;
			an.SamplingTime = milliseconds;
			CodeBlock.FillBlockAnalogNodeXaml(an, type, this);
			group.AddNode(an);
			#endregion
			#region Yman
			an = new HMIAnalogNode();
			HMINode.HMIID_SetPLCCode(ref an.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref an.HMIID, this.UniqueID);
			HMINode.HMIID_SetSubCode(ref an.HMIID, (int)PID_SUBIDS.CODE_YMAN);
			an.Export = true;
			an.Name = "Yman";
			an.Remark = App.Resources.GetString("STRING_BLOCK_PID_YMAN");
			an.Code = plc.Code;
			an.AccessRights = HMI.AccessRights.READ_WRITE;
			
			an.Type = Pin.Types.REAL;
			an.CanonicalType = Pin.Types.ANALOG;
			an.EU = "%";
			an.MinValue = 0;
			an.MaxValue = 65535;
			an.Formula = "Me/655.35";
			an.InvFormula = "Me*655.35";
			an.Digits = 1;
			an.Deadband = 0;

			an.Address = this.PrimitiveModule.SetpointsBufferAddress + 14;
			an.SamplingTime = milliseconds;
			CodeBlock.FillBlockAnalogNodeXaml(an, type, this);
			group.AddNode(an);
			#endregion
			#region Auto
			dn = new HMIDigitalNode();
			HMINode.HMIID_SetPLCCode(ref dn.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref dn.HMIID, this.UniqueID);
			HMINode.HMIID_SetSubCode(ref dn.HMIID, (int)PID_SUBIDS.CODE_AM);
			
			dn.Export = true;
			dn.Name = "AutoMan";
			dn.Remark = App.Resources.GetString("STRING_BLOCK_PID_AUTOSTATE");
			dn.Code = plc.Code;
			dn.AccessRights = HMI.AccessRights.READ_WRITE;

			dn.Type = Pin.Types.BOOL;	//Me
			dn.CanonicalType = Pin.Types.DIGITAL;
			dn.ZeroText = "MAN";
			dn.OneText = "AUTO";
			
			// Same byte and bit as the Auto accessor and property, at setpoint offset 18, bit 0.
			dn.Address = this.PrimitiveModule.SetpointsBufferAddress + 18;
			dn.Bit = 0;
			dn.SamplingTime = milliseconds;
			CodeBlock.FillBlockDigitalNodeXaml(dn, type, this);
			group.AddNode(dn);
			#endregion
			#region Enable
			hmiPin = this.GetPin("E");
			dn = new HMIDigitalNode();
			HMINode.HMIID_SetPLCCode(ref dn.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref dn.HMIID, this.UniqueID);
			HMINode.HMIID_SetSubCode(ref dn.HMIID, (int)PID_SUBIDS.CODE_E);
			dn.Export = true;
			dn.Name = "State";
			dn.Remark = App.Resources.GetString("STRING_BLOCK_PID_STATE");
			dn.Code = plc.Code;
			dn.AccessRights = HMI.AccessRights.READABLE;
			
			dn.Type = Pin.Types.BOOL;	//Me
			dn.CanonicalType = Pin.Types.DIGITAL;
			dn.ZeroText = "Disable";
			dn.OneText = "Enable";
			
			// Reads the address and bit stored on the E pin; once AnalyzePinAndFillCfgBuffer has
			// run, a hidden E pin holds the dummy true address.
			dn.Address = hmiPin.AbsoluteAddress;
			dn.Bit = hmiPin.Bit; 
			dn.SamplingTime = milliseconds;
			CodeBlock.FillBlockDigitalNodeXaml(dn, type, this);
			group.AddNode(dn);
			#endregion
			#region Inv
			hmiPin = this.GetPin("Inv");
			dn = new HMIDigitalNode();
			HMINode.HMIID_SetPLCCode(ref dn.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref dn.HMIID, this.UniqueID);
			HMINode.HMIID_SetSubCode(ref dn.HMIID, (int)PID_SUBIDS.CODE_INV);
			dn.Export = true;
			dn.Name = "Inv";
			dn.Remark = App.Resources.GetString("STRING_BLOCK_PID_INV");
			
			dn.Code = plc.Code;
			dn.AccessRights = HMI.AccessRights.READABLE;
			
			dn.Type = Pin.Types.BOOL;	//Me
			dn.CanonicalType = Pin.Types.DIGITAL;
			dn.ZeroText = "Direct";
			dn.OneText = "Inverse";

			dn.Address = hmiPin.AbsoluteAddress;
			dn.Bit = hmiPin.Bit;
			// Sampled at four times the base period, so with the 3000 ms maximum it is read every
			// 12000 ms.
			dn.SamplingTime = milliseconds * 4; 
			CodeBlock.FillBlockDigitalNodeXaml(dn, type, this);
			group.AddNode(dn);
			#endregion
			#region Xc
			hmiPin = this.GetPin("Xc");
			// No node is added for Xc; its visibility only supplies the third character of Info.
			if (hmiPin.Hide)
				group.Info = group.Info + (0).ToString();
			else
				group.Info = group.Info + (1).ToString();
			#endregion
			#region Correct
			hmiPin = this.GetPin("EC");
			dn = new HMIDigitalNode();
			HMINode.HMIID_SetPLCCode(ref dn.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref dn.HMIID, this.UniqueID);
			HMINode.HMIID_SetSubCode(ref dn.HMIID, (int)PID_SUBIDS.CODE_EC);
			dn.Export = false;
			dn.Name = "EC";
			dn.Remark = App.Resources.GetString("STRING_BLOCK_PID_EC");
			dn.Code = plc.Code;
			dn.AccessRights = HMI.AccessRights.READABLE;
			
			dn.Type = Pin.Types.BOOL;	
			dn.CanonicalType = Pin.Types.DIGITAL;
			dn.ZeroText = "Correct";
			dn.OneText = "No Correct";
			
			// Like Inv, this node takes its address and bit from the pin and is sampled at four
			// times the base period, but it is not exported.
			dn.Address = hmiPin.AbsoluteAddress;
			dn.Bit = hmiPin.Bit;
			dn.SamplingTime = milliseconds * 4; 
			CodeBlock.FillBlockDigitalNodeXaml(dn, type, this);
			group.AddNode(dn);
			#endregion
			#region Setpoints
			HMIBufferNode	bn = new HMIBufferNode();
			HMINode.HMIID_SetPLCCode(ref bn.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref bn.HMIID, this.UniqueID);
			HMINode.HMIID_SetSubCode(ref bn.HMIID, (int)PID_SUBIDS.CODE_SETPOINTS);
			bn.Export = true;
			bn.Name = "Setpoints";
			// Nineteen bytes cover setpoint offsets 0 to 18, from Sp through the Auto byte, out of
			// the 24-byte buffer. The buffer is sampled every 10000 ms, regardless of the clamped
			// period.
			bn.Len = 19;
			bn.AccessRights = HMI.AccessRights.READ_WRITE;
			bn.Remark = "";
			bn.SamplingTime = 10000;
			bn.Code = plc.Code;
			bn.Type = Pin.Types.ARR_OF_BYTE;
			bn.CanonicalType = Pin.Types.ARR_OF_BYTE;
			bn.Address = this.SetpointAddress;
			group.AddNode(bn);
			#endregion
			
			group.Remark = this.Remark;
			// The group shows the block's Remark, or its Name when Remark is empty.
			if (group.Remark == "")
				group.SetDisplayString(group.Name, page);
			else 
				group.SetDisplayString(group.Remark, page);
			// Each node is shown by its Name, and StartData1 is 40 (page) or 20 minus the length
			// of its standard display string; a string longer than that gives a negative value.
			foreach (HMINode iter in group.Nodes) {
				string s = iter.GetStandardDisplayString();
				iter.DisplayString = iter.Name;
				if (page)
					iter.StartData1 = 40 - s.Length;
				else
					iter.StartData1 = 20 - s.Length;
			}

			return group;
		}
		#endregion

		
		#region FillPinbyHMI
		/// <summary>
		/// Copies the X pin's data onto Xp and Xc and onto every pin reached by iterating them.
		/// Each linked pin that belongs to another block makes that block refresh its own pins, so
		/// the copy spreads along the connections.
		/// </summary>
		public override void FillPinsbyHMI()
		{
			Pin 				px = this.GetPin("X");
			Pin					pxp = this.GetPin("Xp");
			
			SketchBlock.FillPinByPin(pxp, px);
			// Iterating a pin yields the pins linked to it.
			foreach (Pin iter in pxp) {
				SketchBlock.FillPinByPin(iter, px);
				if ((iter.Parent as SketchBlock) != this)
					(iter.Parent as SketchBlock).FillPinsbyHMI();
			}
			Pin pxc = this.GetPin("Xc");
			SketchBlock.FillPinByPin(pxc, px);
			foreach (Pin iter in pxc) {
				SketchBlock.FillPinByPin(iter, px);
				if ((iter.Parent as SketchBlock) != this)
					(iter.Parent as SketchBlock).FillPinsbyHMI();
			}
		}
		#endregion

		/// <summary>
		/// CONFIG_BUFFER must cover offset 56, the high byte of PIDLoopCycles, and SP_BUFFER must
		/// cover offset 18, the Auto byte. PID_AI_LOOPMULTIPLIER is both the Ymin offset and the
		/// HMI sampling multiplier.
		/// </summary>
		private const int	CONFIG_BUFFER = 60;
		private const int	SP_BUFFER = 24;
		internal const int PID_AI_LOOPMULTIPLIER = 10;

	}
}
