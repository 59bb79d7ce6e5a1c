/*
 * A PID control block for a PLC sketch editor. It keeps its settings in two byte buffers owned by
 * PrimitiveModule: a 15-byte configuration buffer (flags, loop count, pin addresses and bit masks)
 * and a 14-byte default setpoint buffer (Sp/Bp/Ti and the output limits). The constructor
 * allocates both buffers before any property setter writes into them. CreateForLibrary then builds
 * the pins, and AnalyzePinAndFillCfgBuffer copies pin addresses into the configuration buffer.
 * GetProperties and GenerateHMINode describe the same setpoint and work-buffer offsets for editing
 * and HMI export. Loops, stored in the high nibble of configuration byte 0, sets the loop time
 * that scales Ti and paces HMI sampling.
 */
using System;
using System.Xml.Serialization; 
using System.ComponentModel;
using System.Collections;
using System.Text;
using LorleLor;
using LorleLor.Serialization;
using RalroVio;
using RalroVio.Controls;
using static RalroVio.Controls.Drawable;
using System.Windows.Forms;

namespace PLCSketch
{ 
	[FileVersion("CFG_V01")]
	public class PIDBlockC : CodeBlockc
	{
		/// <summary>
		/// Sub-codes passed to HMIID_SetSubCode so that each exported HMI node of this block gets a
		/// distinct id. CODE_XWP is 15, the same value as CONFIG_BUFFER, which GenerateHMINode uses
		/// for the Xwp node.
		/// </summary>
		public enum PID_SUBIDS 
		{
			CODE_X = 1, CODE_Y = 2, CODE_XP = 3, CODE_E = 4, CODE_INV = 5, CODE_EC = 6, CODE_BP = 7,
			CODE_TI = 8, CODE_TD = 9, CODE_YMIN = 10, CODE_YMAX = 11, CODE_YMAN = 12,
			CODE_ERR = 13, CODE_WU = 14,CODE_XWP = 15,CODE_I = 16,CODE_AM=17,CODE_SETPOINTS=18,CODE_PROPERTIES=19
		}

		/// <summary>
		/// Engineering-unit range, defaulted to TEMPERATURE_A by the constructor; this class does
		/// not read it.
		/// </summary>
		[BinSerializable(300)]
		public EU.Ranges EURange;
		
		//buffer size
		private const int CONFIG_BUFFER = 15;
		/// <summary>
		/// Size of the default and field setpoint buffers: three shorts and three ushorts at
		/// offsets 0..11, the Auto flag byte at 12, and byte 13, which this class does not touch.
		/// It is also reused as the index of the last configuration byte, where MaskAction writes.
		/// </summary>
		private const int SP_BUFFER = 14;
		/// <summary>
		/// Factor applied to the loop time to get HMI sampling periods. It is applied twice more
		/// for slower nodes.
		/// </summary>
		internal const int PID_AI_LOOPMULTIPLIER = 2;
		public override bool  VariableWorkBuffer()
		{
			return true;
		}
		public override bool  VariableBackupWorkBuffer()
		{ 
			return true;
		}
		public override int  LenVariableWorkBuffer()
		{
			// 2 + 2 + 4 = 8 bytes of work buffer. GetProperties reads the INT Xwp at offset 0 and
			// the FLOAT integral at offset 2.
			return (2 + 2 + 4);
		}
		public override int  LenVariableBackupWorkBuffer()
		{
			return (0);
		}
		
		public override int SetpointAddress
		{
			get
			{
				int index = 10;
				// Configuration bytes 10-11 are zero-padded to four bytes before conversion, so
				// the result is always in 0..65535.
				return (BitConverter.ToInt32(new byte[] { PrimitiveModule.ConfigurationBuffer[index], PrimitiveModule.ConfigurationBuffer[index + 1], 0, 0 }, 0));
			}
			set
			{
				byte[] lo;
				int index = 10;
				// Only the two low bytes of the int are kept, so for example 70000 is stored and
				// read back as 4464.
				lo = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[index] = lo[0];
				PrimitiveModule.ConfigurationBuffer[index + 1] = lo[1];
			}
		}
		
		public RalroVio.Controls.Pin.Types YType
		{
			get
			{
				Pin pin;
				pin = GetPin("Y");
				return pin.Type;
			}
			set
			{
				Pin pin;
                pin = GetPin("Y");
				// Y takes the requested type; a UINT pin is scaled as a
				// percentage: raw 0..65535 maps to 0..100.0 with one digit (32767 reads as 50.0).
				pin.Type = value;
				// For any other type only pin.Type changes; the formula, range and digits set
				// earlier stay as they were.
				if (value == Pin.Types.UINT)
				{
					pin.Formula = "Me/655.35";
					pin.MinValue = 0;
					pin.MaxValue = 65535;
					pin.Digits = 1;
				}
			}
		}
		public bool EY
		{
			get
			{
				// Bit 3 of configuration byte 0 holds this flag; the setter clears it with mask
				// 0xF7.
				return ((PrimitiveModule.ConfigurationBuffer[0] & 0x08) == 0x08);
			}
			set
			{
				if (value)
					PrimitiveModule.ConfigurationBuffer[0] = (byte)(PrimitiveModule.ConfigurationBuffer[0] | 0x08);
				else
					PrimitiveModule.ConfigurationBuffer[0] = (byte)(PrimitiveModule.ConfigurationBuffer[0] & 0xF7);
			}
		}
		public int Loops
		{
			get
			{
				// The high nibble of byte 0 holds the loop count, 0..15.
				return (PrimitiveModule.ConfigurationBuffer[0] >> 4);
			}
			set
			{
				// The low nibble is kept so that the flag bits 0-3 survive. Only the low 4 bits of
				// value fit after the byte cast: Loops = 5 turns byte 0x0C into 0x5C, while 16
				// would write 0.
				PrimitiveModule.ConfigurationBuffer[0] = (byte)(PrimitiveModule.ConfigurationBuffer[0] & 0x0F);
				PrimitiveModule.ConfigurationBuffer[0] = (byte)(PrimitiveModule.ConfigurationBuffer[0] | (value << 4));
			}
		}
		public bool CentralXp
		{
			get
			{
				// Bit 2 of configuration byte 0; cleared with 0xFB.
				return ((PrimitiveModule.ConfigurationBuffer[0] & 0x04) == 0x04);
			}
			set
			{
				if (value)
					PrimitiveModule.ConfigurationBuffer[0] = (byte)(PrimitiveModule.ConfigurationBuffer[0] | 0x04);
				else
					PrimitiveModule.ConfigurationBuffer[0] = (byte)(PrimitiveModule.ConfigurationBuffer[0] & 0xFB);
			}
		}
		public bool XpChangeNotResetI
		{
			get
			{
				// Bit 0 of configuration byte 0, read inverted: the property is true when the bit
				// is clear, and the setter sets the bit for false.
				return ((PrimitiveModule.ConfigurationBuffer[0] & 0x01) != 0x01);
			}
			set
			{
				if (!value)
					PrimitiveModule.ConfigurationBuffer[0] = (byte)(PrimitiveModule.ConfigurationBuffer[0] | 0x01);
				else
					PrimitiveModule.ConfigurationBuffer[0] = (byte)(PrimitiveModule.ConfigurationBuffer[0] & 0xFE);
			}
		}
		public int E
		{
			set
			{
				byte[] lo;
				// Bytes 1-2 hold the low 16 bits of the E pin's absolute address; the E bit mask
				// follows in byte 3.
				int index = 1;
				lo = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[index] = lo[0];
				PrimitiveModule.ConfigurationBuffer[index + 1] = lo[1];
			}
		}
		public byte MaskE
		{
			set
			{
				// The bit number is stored as a one-hot mask, for example bit 3 becomes 0x08. A
				// bit of 8 or more shifts out of the byte and leaves 0.
				PrimitiveModule.ConfigurationBuffer[3] = (byte)(1 << value);
			}
		}
        public int X
		{
			set
			{
				byte[] lo;
				// Bytes 4-5 take the X address, then 6-7 Y, 8-9 Xp, 10-11 SetpointAddress and
				// 12-13 Action. All of them are written as the low two bytes of the int.
				int index = 4;
				lo = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[index] = lo[0];
				PrimitiveModule.ConfigurationBuffer[index + 1] = lo[1];
			}
		}
		public int Y
		{
			set
			{
				byte[] lo;
				int index = 6;
				lo = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[index] = lo[0];
				PrimitiveModule.ConfigurationBuffer[index + 1] = lo[1];
			}
		}
		
		public int Xp
		{
			set
			{
				byte[] lo;
				int index = 8;
				lo = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[index] = lo[0];
				PrimitiveModule.ConfigurationBuffer[index + 1] = lo[1];
			}
		}
		public int Action
		{
			set
			{
				byte[] lo;
				int index = 12;
				lo = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[index] = lo[0];
				PrimitiveModule.ConfigurationBuffer[index + 1] = lo[1];
			}
		}
		public byte MaskAction
		{
			set
			{
				// SP_BUFFER is 14 here, so the Inv pin's one-hot bit mask lands in the last
				// configuration byte, right after the Action address.
				PrimitiveModule.ConfigurationBuffer[SP_BUFFER] = (byte)(1 << value);
			}
		}
		public override bool HasProperties()
		{
			return true;
		}
		
		public short Sp
		{
			get
			{
				int index = 0;
				// Setpoint bytes 0-1 as a signed short. GetProperties exposes the same offset
				// under the name Xp.
				return (BitConverter.ToInt16(new byte[] {PrimitiveModule.DefaultSetpointBuffer[index], PrimitiveModule.DefaultSetpointBuffer[index + 1]}, 0));
			}
			set
			{
				byte[] lo;
				int index = 0;
				lo = BitConverter.GetBytes(value);
				PrimitiveModule.DefaultSetpointBuffer[index] = lo[0];
				PrimitiveModule.DefaultSetpointBuffer[index + 1] = lo[1];
			}
		}
		public short Bp
		{
			get
			{
				int index = 2;
				return (BitConverter.ToInt16(new byte[] {PrimitiveModule.DefaultSetpointBuffer[index], PrimitiveModule.DefaultSetpointBuffer[index + 1]}, 0));
			}
			set
			{
				byte[] lo;
				int index = 2;
				lo = BitConverter.GetBytes(value);
				PrimitiveModule.DefaultSetpointBuffer[index] = lo[0];
				PrimitiveModule.DefaultSetpointBuffer[index + 1] = lo[1];
			}
		}
		public short Ti
		{
			get
			{
				int index = 4;
				return (BitConverter.ToInt16(new byte[] {PrimitiveModule.DefaultSetpointBuffer[index], PrimitiveModule.DefaultSetpointBuffer[index + 1]}, 0));
             }
			set
			{
				byte[] lo;
				int index = 4;
				lo = BitConverter.GetBytes(value);
				PrimitiveModule.DefaultSetpointBuffer[index] = lo[0];
				PrimitiveModule.DefaultSetpointBuffer[index + 1] = lo[1];
			}
		}
		public ushort Ymin
		{
			get
			{
				int index = 6;
				// Ymin, Ymax and Yman are unsigned 0..65535 raw values. The Y formula Me/655.35
				// shows them as 0..100.0 %.
				return (BitConverter.ToUInt16(new byte[] {PrimitiveModule.DefaultSetpointBuffer[index], PrimitiveModule.DefaultSetpointBuffer[index + 1]}, 0));
			}
			set
			{
				byte[] lo;
				int index = 6;
				lo = BitConverter.GetBytes(value);
				PrimitiveModule.DefaultSetpointBuffer[index] = lo[0];
				PrimitiveModule.DefaultSetpointBuffer[index + 1] = lo[1];
			}
		}  
		public ushort Ymax
		{
			get
			{
				int index = 8;
				return (BitConverter.ToUInt16(new byte[] { PrimitiveModule.DefaultSetpointBuffer[index], PrimitiveModule.DefaultSetpointBuffer[index + 1] }, 0));
			}
			set
			{
				byte[] lo;
				int index = 8;
				lo = BitConverter.GetBytes(value);
				PrimitiveModule.DefaultSetpointBuffer[index] = lo[0];
				PrimitiveModule.DefaultSetpointBuffer[index + 1] = lo[1];
			}
		}
		public ushort Yman
		{
			get
			{
				int index = 10;
				return (BitConverter.ToUInt16(new byte[] { PrimitiveModule.DefaultSetpointBuffer[index], PrimitiveModule.DefaultSetpointBuffer[index + 1] }, 0));
			}
			set
			{
				byte[] lo;
				int index = 10;
				lo = BitConverter.GetBytes(value);
				PrimitiveModule.DefaultSetpointBuffer[index] = lo[0];
				PrimitiveModule.DefaultSetpointBuffer[index + 1] = lo[1];
			}
		}
		public bool Auto
		{
            get
            {
                // SP_BUFFER - 2 is setpoint byte 12, and bit 0 of that byte is the auto flag. The
                // other bits of the byte are left untouched by the setter.
                return ((PrimitiveModule.DefaultSetpointBuffer[SP_BUFFER-2] & 0x01) == 0x01);
            }
            set 
            {
                if (value)
                    PrimitiveModule.DefaultSetpointBuffer[SP_BUFFER-2] = (byte)(PrimitiveModule.DefaultSetpointBuffer[SP_BUFFER - 2] | 0x01);
                else
                    PrimitiveModule.DefaultSetpointBuffer[SP_BUFFER - 2] = (byte)(PrimitiveModule.DefaultSetpointBuffer[SP_BUFFER - 2] & 0xFE);
            }
		}
		//Utility function
		public int PIDLoopMilliseconds()
		{
			// Loop time in milliseconds: 10 ms when Loops is 0, otherwise 100 ms per step. Loops =
			// 5 gives 500 ms, and the maximum of 15 gives 1500 ms.
			if (Loops == 0)
				return (10);
			else
				return (100 * Loops);
		}
		public PIDBlockC()
		{
			this.PrimitiveModule.ISC = 13;
			// The buffers must exist before the property setters below, since every one of them
			// writes straight into these arrays.
			PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];
			PrimitiveModule.DefaultSetpointBuffer = new byte[SP_BUFFER];
			// The field setpoint buffer gets the same size as the default one but no values here.
			PrimitiveModule.FieldSetpointBuffer = new byte[SP_BUFFER];
			EURange = EU.Ranges.TEMPERATURE_A;
			
			Mask = 0;
    		MaskAddress = 0;
			
			// Loops is not set here and stays 0 (10 ms) unless CreateForLibrary or a caller sets
			// it.
			CentralXp = true;
			Cycles = 49;
			QuantumTime = 0;
			StackSegment = 0;
				
			// 1400 * 2 = 2800.
			TimeToRun = 1400*2;


			Help1="intro_pidsa.htm";
			Help2="configuration_pidsa.htm";
			Help3="setpoints_pidsa.htm";

			Sp = 2100;
			Bp = 800;
			Ti = 100;
			Ymin = 0;
			// Output defaults: Ymin 0 shows as 0.0 %, Ymax 65535 as 100.0 %, and Yman 32767 as
			// 50.0 % (32767 / 655.35 rounds to 50.0 at one digit).
			Ymax = 65535;
            Yman = 32767;
            Auto = true;
		}
		/// <summary>
		/// Builds the library prototype: a default block whose pin list is replaced by X, Xp, E,
		/// Inv and Y, with display scaling on Y and text labels on Inv.
		/// </summary>
		public static PIDBlockC CreateForLibrary()
		{
			PIDBlockC r;
			
			r = new PIDBlockC();

			//overrided settings
			r.Pins = new ArrayList();
			r.Pins.Clear();
			r.Pins.Add(new Pin ("X",Pin.Types.INT,false,1,0));
			r.Pins.Add(new Pin ("Xp", Pin.Types.INT, false, 0, 0));
			r.Pins.Add(new Pin("E", Pin.Types.BIT, false, 3, 0));
			r.Pins.Add(new Pin ("Inv", Pin.Types.BIT, false, 0, 5));
			r.Pins.Add(new Pin ("Y",Pin.Types.UINT,true,2,6));
			
			Pin pin;
			pin = r.GetPin("Y"); 
			pin.EU = "%";
			// Y reads as a percentage and writes back through the inverse formula. For example,
			// 50.0 % becomes 32767.5 raw.
			pin.Formula = "Me/655.35";
			pin.InvFormula = "Me*655.35";
			pin.MinValue = 0;
			pin.MaxValue = 65535;
			pin.Digits = 1;
			pin = r.GetPin("Inv");
			pin.EU = "";
			pin.ZeroText = "DIR";
            pin.OneText = "INV";

			r.BlockShape = Drawable.BlockShapes.CLEAN;
			r.Name = "PID?";
            r.ImageResource = "IMG_PID";
            // A hidden Xp makes AnalyzePinAndFillCfgBuffer clear the Xp flag and point Xp at the
            // dummy zero address. It also makes GenerateHMINode add a writable Xp node at the
            // setpoint area instead.
            r.GetPin("Xp").Hide = true;
            // 5 * 100 ms = 500 ms loop time per PIDLoopMilliseconds.
            r.Loops = 5;//every 500 ms
			return r;
		}
		/// <summary>
		/// Builds a new list on every call. Addresses are byte offsets into the memory area given
		/// by each property, and they follow the setpoint layout that Sp/Bp/Ti/Ymin/Ymax/Yman/Auto
		/// write. Ti's scaling depends on the current Loops, so the list must be rebuilt after
		/// Loops changes.
		/// </summary>
		public override ArrayList GetProperties()
		{
			ArrayList list = new ArrayList();
			Property prop;
            Pin pinX = GetPin("X");
            Pin pinY = GetPin("Y");
			//0
			prop = new Property();
			prop.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
			// Offset 0 of the setpoint area is the value the Sp property writes; here it takes X's
			// engineering units.
			prop.Name = "Xp";
			prop.Address = 0;
			prop.Type = Pin.Types.INT;
			prop.Remark = global::PLCSketch.App.Resources.GetString("STRING_BLOCK_PID_XP");
			prop.FillEU(pinX);
			list.Add(prop);
			//2
			prop = new Property();
			prop.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
			prop.Name = "Bp";
			prop.Address = 2;
			prop.Type = Pin.Types.INT;
			prop.Remark = global::PLCSketch.App.Resources.GetString("STRING_BLOCK_PID_BP");
			prop.FillEU(pinX);
			list.Add(prop);
			//4
            prop = new Property();
            prop.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
            prop.Name = "Ti";
            prop.Address = 4;
            prop.Type = Pin.Types.UINT;
            prop.Remark = global::PLCSketch.App.Resources.GetString("STRING_BLOCK_PID_TI");
            prop.EU = "sec";
            prop.MinValue = 20;
            prop.MaxValue = 32767;
            // Ti is stored in loop counts and shown in seconds. With Loops = 5 the factor is 0.5,
            // so Formula is Me*0.5, InvFormula is Me/0.5, and the default raw 100 shows as 50.0
            // sec.
            prop.InvFormula = "Me/" + ((PIDLoopMilliseconds() / 1000f)).ToString();
            // float.ToString follows the current culture and may write a comma decimal separator.
            // The comma is replaced so the formula text always uses a dot.
            prop.InvFormula = prop.InvFormula.Replace(",", ".");
            prop.Formula = "Me*" + ((PIDLoopMilliseconds() / 1000f)).ToString();
            prop.Formula = prop.Formula.Replace(",", ".");
            prop.Digits = 1;
            prop.Deadband = 0.0; //the value must change post change
			list.Add(prop);
			//6
			prop = new Property();
			prop.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
			prop.Name = "Ymin";
			prop.Address = 6;
			prop.Type = Pin.Types.UINT;
			prop.Remark = global::PLCSketch.App.Resources.GetString("STRING_BLOCK_PID_YMIN");
			prop.FillEU(pinY);
			list.Add(prop);

			//8
			prop = new Property();
			prop.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
			prop.Name = "Ymax";
			prop.Address = 8;
			prop.Type = Pin.Types.UINT;
			prop.Remark = global::PLCSketch.App.Resources.GetString("STRING_BLOCK_PID_YMAX");
			prop.FillEU(pinY);
			list.Add(prop);
           
            prop = new Property();
            prop.MemoryArea = Property.MemoryAreas.WORKBUFFER_AREA;
            prop.Name = "Xwp";
            prop.Address = 0;
            prop.Type = Pin.Types.INT;
            prop.ReadOnly = true;
            prop.Remark = global::PLCSketch.App.Resources.GetString("STRING_BLOCK_PID_XWP");
            prop.FillEU(pinX);
            list.Add(prop);

            prop = new Property();
            prop.MemoryArea = Property.MemoryAreas.WORKBUFFER_AREA;
            prop.Name = "I";
            prop.Address = 2;
            prop.Type = Pin.Types.FLOAT;
            prop.ReadOnly = true;
            prop.Remark = global::PLCSketch.App.Resources.GetString("STRING_BLOCK_PID_INTEGRAL");
            list.Add(prop);
            //10
            prop = new Property();
            prop.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
            prop.Name = "Yman";
            prop.Address = 10;
            prop.Type = Pin.Types.UINT;
            prop.Remark = global::PLCSketch.App.Resources.GetString("STRING_BLOCK_PID_YMAN");
            prop.FillEU(pinY);
            list.Add(prop);
            //12
            prop = new Property();
            prop.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
            prop.Name = "Auto";
            // Byte 12, bit 0, the same bit the Auto property reads. It is marked read-only in this
            // list; the HMI exposes it as the writable AutoMan node.
            prop.Address = 12;
            prop.Type = Pin.Types.BIT;
            prop.ReadOnly = true;
            prop.Bit = 0;
            prop.Remark = global::PLCSketch.App.Resources.GetString("STRING_BLOCK_PID_AUTO");
            prop.ZeroText = "MAN";
            prop.OneText = "AUTO";
            list.Add(prop);
			return list;
		}
		/// <summary>
		/// Copies the current pin settings into the configuration buffer. It must run after pin
		/// addresses are known. It also changes the Xp and E pins themselves when they are hidden,
		/// so later calls such as GenerateHMINode see the dummy addresses.
		/// </summary>
		public override void AnalyzePinAndFillCfgBuffer()
		{
			//Analyze pins
			/* Y - 1 or 16 bit */
			Pin pin = GetPin("Y");
			// Only BOOL and UINT change bit 0 of byte 0; any other Y type leaves it as it was.
			switch (pin.Type)
			{
				case Pin.Types.BOOL:
					PrimitiveModule.ConfigurationBuffer[0] = (byte)(PrimitiveModule.ConfigurationBuffer[0] & 0xfe);//Y==>bit
					break;
				case Pin.Types.UINT:
					PrimitiveModule.ConfigurationBuffer[0] = (byte)(PrimitiveModule.ConfigurationBuffer[0] | 0x01);//Y==>uint
					break;
			}
			
			X = GetPin("X").AbsoluteAddress;
			Y = GetPin("Y").AbsoluteAddress;
			
			/* Action */
			Action = GetPin("Inv").AbsoluteAddress;
			MaskAction = GetPin("Inv").Bit;
			
            
            /* Xp */
			pin = GetPin("Xp");
			// Bit 1 of byte 0 tells whether Xp comes from a pin. A hidden Xp is pointed at the
			// dummy zero address, and that address is written to bytes 8-9.
			if (pin.Hide)
			{
                PrimitiveModule.ConfigurationBuffer[0] = (byte)(PrimitiveModule.ConfigurationBuffer[0] & 0xfd);
				pin.AbsoluteAddress = CodeBlock.DummyShortZeroAddress;
				Xp = pin.AbsoluteAddress;
             }
			else
            {
                PrimitiveModule.ConfigurationBuffer[0] = (byte)(PrimitiveModule.ConfigurationBuffer[0] | 0x02);
				Xp = pin.AbsoluteAddress;
            }

			
			/* E */
			pin = GetPin("E");
			// A hidden E pin is redirected to the dummy true address and bit from CodeBlock before
			// its address and one-hot mask go to bytes 1-3.
			if (pin.Hide)
			{
				pin.AbsoluteAddress = CodeBlock.DummyTrueAddress;
				pin.Bit = CodeBlock.DummyTrueBit;
			}
			E = pin.AbsoluteAddress;
			MaskE = pin.Bit;
		}
		/// <summary>
		/// Builds one synchronized HMI group with a node for each exported value. Each node gets
		/// PLC, block and sub-code ids, and an address taken from a pin, the setpoint area or the
		/// work buffer. The Xp node appears only when the Xp pin is hidden, and the integral node
		/// is built but not exported or given XAML.
		/// </summary>
		public override HMINodeGroup GenerateHMINode(PLC plc, bool page, HMI.ExportTypes type)
		{
            HMINodeGroup group = new HMINodeGroup(Name);
			HMINodeGroup.HMIID_SetPLCCode(ref group.HMIID,plc.UniqueID);
			HMINodeGroup.HMIID_SetBlockCode(ref group.HMIID,UniqueID);
			HMINodeGroup.HMIID_SetSubCode(ref group.HMIID,0);
			group.Category = HMI.Categories.PID_NODE;
			group.Syncronize = true;

			//Time 
            int well = PIDLoopMilliseconds();
            
            // Base sampling period is twice the loop time, with a floor of 1000 ms. Loops 0 gives
            // 20, which becomes 1000; Loops 5 gives 1000; Loops 15 gives 3000.
            well = well * PID_AI_LOOPMULTIPLIER;
            well = Math.Max(1000, well);
            group.Info = "0";
            // Info is a two-character code. The first character is 0 for CentralXp and 1
            // otherwise; the second is 0 for a BOOL Y and 1 otherwise. For example, CentralXp with
            // a UINT Y gives "01".
            if(CentralXp) group.Info = "0";else group.Info = "1";
            if(YType == RalroVio.Controls.Pin.Types.BOOL) group.Info = group.Info + "0";else group.Info = group.Info + "1";
			group.Xaml = global::SelriVo.Designer.XamlCreator.GetParametrizedXaml(SelriVo.Designer.XamlCreator.ObjType.PID,Remark);
            
			
			HMIAnalogNode node;
			HMIDigitalNode bnode;
			Pin pin;
			/*X*/
			pin = GetPin("X");
			node = new HMIAnalogNode();
			HMINodeGroup.HMIID_SetPLCCode(ref node.HMIID,plc.UniqueID);
			HMINodeGroup.HMIID_SetBlockCode(ref node.HMIID,UniqueID);
			HMINodeGroup.HMIID_SetSubCode(ref node.HMIID,(byte)PID_SUBIDS.CODE_X);
			node.Export = true;
			node.Name = "X";
			node.AccessRights = HMI.AccessRights.READABLE;
			node.Remark = global::PLCSketch.App.Resources.GetString("STRING_BLOCK_PID_X");
			node.SamplingTime = well;
			node.Code = plc.Code;
			/* CODE */
			FillAnalogNode(ref node,ref pin);
			CodeBlock.FillBlockAnalogNodeXaml(node,type,this);
			group.AddNode(node);
			
			/*Y*/
			//Y----------------------------------------
			pin = GetPin("Y");
			node = new HMIAnalogNode();
			HMINodeGroup.HMIID_SetPLCCode(ref node.HMIID,plc.UniqueID);
			HMINodeGroup.HMIID_SetBlockCode(ref node.HMIID,UniqueID);
			HMINodeGroup.HMIID_SetSubCode(ref node.HMIID,(byte)PID_SUBIDS.CODE_Y);
			node.Export = true;
			node.Name = "Y";
			node.AccessRights = HMI.AccessRights.READABLE;
			node.Remark = global::PLCSketch.App.Resources.GetString("STRING_BLOCK_PID_Y");
			/* CODE */
			node.Code = plc.Code;
			node.SamplingTime = well;
			FillAnalogNode(ref node,ref pin);
			CodeBlock.FillBlockAnalogNodeXaml(node,type,this);
			group.AddNode(node);
			
			/*Xp*/
			pin = GetPin("Xp");
			// Only a hidden Xp is editable from the HMI: it is written at setpoint offset 0
			// instead of being read from a pin.
			if (pin.Hide)
			{
				node = new HMIAnalogNode();
				HMINodeGroup.HMIID_SetPLCCode(ref node.HMIID,plc.UniqueID);
				HMINodeGroup.HMIID_SetBlockCode(ref node.HMIID,UniqueID);
				HMINodeGroup.HMIID_SetSubCode(ref node.HMIID,(byte)PID_SUBIDS.CODE_XP);
				node.Export = true;
				node.Name = "Xp";
				node.Remark = global::PLCSketch.App.Resources.GetString("STRING_BLOCK_PID_XP");
				node.Code = plc.Code;
				node.AccessRights = HMI.AccessRights.WRITEONLY;
				FillAnalogNode(ref node,ref pin);
				
				node.Address = PrimitiveModule.SetpointsBufferAddress;
				node.SamplingTime = well * PID_AI_LOOPMULTIPLIER;
				CodeBlock.FillBlockAnalogNodeXaml(node,type,this);
				group.AddNode(node);
			}	
			/*WBuffer*/
			pin = GetPin("X");
			node = new HMIAnalogNode();
			HMINodeGroup.HMIID_SetPLCCode(ref node.HMIID,plc.UniqueID);
			HMINodeGroup.HMIID_SetBlockCode(ref node.HMIID,UniqueID);
			// CONFIG_BUFFER is 15, the same sub-code as CODE_XWP.
			HMINodeGroup.HMIID_SetSubCode(ref node.HMIID,CONFIG_BUFFER);
			node.Export = true;
            node.Name = "Xwp";
            node.Remark = global::PLCSketch.App.Resources.GetString("STRING_BLOCK_PID_XWP");
			node.Code = plc.Code;
			node.AccessRights = HMI.AccessRights.READABLE;
			FillAnalogNode(ref node,ref pin);
			
			node.Address = PrimitiveModule.WorkingBufferAddress;
			node.SamplingTime = well * PID_AI_LOOPMULTIPLIER;
			CodeBlock.FillBlockAnalogNodeXaml(node,type,this);
			group.AddNode(node);

			/*BP*/
			node = new HMIAnalogNode();
			HMINodeGroup.HMIID_SetPLCCode(ref node.HMIID, plc.UniqueID);
			HMINodeGroup.HMIID_SetBlockCode(ref node.HMIID, UniqueID);
			HMINodeGroup.HMIID_SetSubCode(ref node.HMIID, (byte)PID_SUBIDS.CODE_BP);
			node.Export = true;
			node.Name = "Bp";
			node.Remark = global::PLCSketch.App.Resources.GetString("STRING_BLOCK_PID_BP");
			node.Code = plc.Code;
			node.AccessRights = HMI.AccessRights.WRITEONLY;
			FillAnalogNode(ref node, ref pin);

			node.Address = PrimitiveModule.SetpointsBufferAddress + 2;
            node.MinValue = 20;
            node.MaxValue = 32767;
			node.SamplingTime = well;
			CodeBlock.FillBlockAnalogNodeXaml(node, type, this);
			group.AddNode(node);
			
			/*TI*/
			node = new HMIAnalogNode();
			HMINodeGroup.HMIID_SetPLCCode(ref node.HMIID,plc.UniqueID);
			HMINodeGroup.HMIID_SetBlockCode(ref node.HMIID,UniqueID);
			HMINodeGroup.HMIID_SetSubCode(ref node.HMIID,(byte)PID_SUBIDS.CODE_TI);
			node.Export = true;
			// Copies name, units and the loop-time-dependent formulas from the Ti entry of
			// GetProperties, then overrides access, type and address.
			node.FillFromProperty(GetProperties("Ti"));
			node.Code = plc.Code;
			node.AccessRights = HMI.AccessRights.WRITEONLY;
			node.CanonicalType = RalroVio.Controls.Pin.Types.INTEGER;
			
			node.Address = PrimitiveModule.SetpointsBufferAddress + 4;
			node.SamplingTime = well;
			CodeBlock.FillBlockAnalogNodeXaml(node,type,this);
			group.AddNode(node);
				
			
			
			/*integral*/
			pin = GetPin("X");
			node = new HMIAnalogNode();
			HMINodeGroup.HMIID_SetPLCCode(ref node.HMIID,plc.UniqueID);
			HMINodeGroup.HMIID_SetBlockCode(ref node.HMIID,UniqueID);
			HMINodeGroup.HMIID_SetSubCode(ref node.HMIID,(byte)PID_SUBIDS.CODE_I);
			// Not exported and not given XAML, unlike the other nodes; its units and formulas come
			// from X.
			node.Export = false;
			node.Name = "I";
			node.Remark = global::PLCSketch.App.Resources.GetString("STRING_BLOCK_PID_INTEGRAL");
            node.Code = plc.Code;
			node.AccessRights = HMI.AccessRights.WRITEONLY;
			node.Type = Pin.Types.FLOAT;
			node.CanonicalType = RalroVio.Controls.Pin.Types.INTEGER;
			node.EU = pin.EU;
			// Range is -600000..600000.
			node.MinValue = -600*1000;
			node.MaxValue = 600*1000;
			node.Formula = pin.Formula;
			node.InvFormula = pin.InvFormula;
			node.Digits = 1;
            node.Deadband = 0.0; //the value must change post change
            node.Address = PrimitiveModule.WorkingBufferAddress+5;
			node.SamplingTime = well;
			group.AddNode(node);
			
			
			/*Ymin*/
			node = new HMIAnalogNode();
			HMINodeGroup.HMIID_SetPLCCode(ref node.HMIID,plc.UniqueID);
			HMINodeGroup.HMIID_SetBlockCode(ref node.HMIID,UniqueID);
			HMINodeGroup.HMIID_SetSubCode(ref node.HMIID,(byte)PID_SUBIDS.CODE_YMIN);
			node.Export = true;
			node.Name = "Ymin";
			node.Remark = global::PLCSketch.App.Resources.GetString("STRING_BLOCK_PID_YMIN");

			node.Code = plc.Code;

			node.AccessRights = HMI.AccessRights.WRITEONLY;
			node.Type = Pin.Types.UINT;
			node.CanonicalType = RalroVio.Controls.Pin.Types.INTEGER;
			node.EU = "%";
			node.MinValue = 0;
			node.MaxValue = 65535;
			node.Formula = "Me/655.35";
			node.InvFormula = "Me*655.35";
			node.Digits = 1;
            node.Deadband = 0.0; //the value must change post change
			node.Address = PrimitiveModule.SetpointsBufferAddress + 6;
			node.SamplingTime = well;
			CodeBlock.FillBlockAnalogNodeXaml(node,type,this);
			group.AddNode(node);
			
			/*Ymax*/
			node = new HMIAnalogNode();
			HMINodeGroup.HMIID_SetPLCCode(ref node.HMIID,plc.UniqueID);
			HMINodeGroup.HMIID_SetBlockCode(ref node.HMIID,UniqueID);
			HMINodeGroup.HMIID_SetSubCode(ref node.HMIID,(byte)PID_SUBIDS.CODE_YMAX);
			node.Export = true;
			node.Name = "Ymax";
			node.Remark = global::PLCSketch.App.Resources.GetString("STRING_BLOCK_PID_YMAX");

			node.Code = plc.Code;

			node.AccessRights = HMI.AccessRights.WRITEONLY;
			node.Type = Pin.Types.UINT;
			node.CanonicalType = RalroVio.Controls.Pin.Types.INTEGER;
			node.EU = "%";
			node.MinValue = 0;
			node.MaxValue = 65535;
			node.Formula = "Me/655.35";
			node.InvFormula = "Me*655.35";
			node.Digits = 1;
            node.Deadband = 0.0; //the value must change post change
			node.Address = PrimitiveModule.SetpointsBufferAddress + 8;
			node.SamplingTime = well;
			CodeBlock.FillBlockAnalogNodeXaml(node,type,this);
			group.AddNode(node);
			
			/* manual value*/
			node = new HMIAnalogNode();
			HMINodeGroup.HMIID_SetPLCCode(ref node.HMIID,plc.UniqueID);
			HMINodeGroup.HMIID_SetBlockCode(ref node.HMIID,UniqueID);
			HMINodeGroup.HMIID_SetSubCode(ref node.HMIID,(byte)PID_SUBIDS.CODE_YMAN);
			node.Export = true;
			node.Name = "Yman";
			node.Remark = global::PLCSketch.App.Resources.GetString("STRING_BLOCK_PID_YMAN");

			node.Code = plc.Code;

			node.AccessRights = HMI.AccessRights.WRITEONLY;
			node.Type = Pin.Types.UINT;
			node.CanonicalType = RalroVio.Controls.Pin.Types.INTEGER;
			node.EU = "%";
			node.MinValue = 0;
			node.MaxValue = 65535;
			node.Formula = "Me/655.35";
			node.InvFormula = "Me*655.35";
			node.Digits = 1;
            node.Deadband = 0.0; //the value must change post change
			node.Address = PrimitiveModule.SetpointsBufferAddress + 10;//10
			node.SamplingTime = well;
			CodeBlock.FillBlockAnalogNodeXaml(node,type,this);
			group.AddNode(node);
            //Auto/Manual
            bnode = new HMIDigitalNode();
            HMINodeGroup.HMIID_SetPLCCode(ref bnode.HMIID, plc.UniqueID);
            HMINodeGroup.HMIID_SetBlockCode(ref bnode.HMIID, UniqueID);
            HMINodeGroup.HMIID_SetSubCode(ref bnode.HMIID, (byte)PID_SUBIDS.CODE_AM);
            bnode.Export = true;
            bnode.Name = "AutoMan";
            bnode.Remark = global::PLCSketch.App.Resources.GetString("STRING_BLOCK_PID_AUTOSTATE");
            /* CODE */
            bnode.Code = plc.Code;
            bnode.AccessRights = HMI.AccessRights.WRITEONLY;

            bnode.Type = Pin.Types.BIT;
            bnode.CanonicalType = RalroVio.Controls.Pin.Types.BOOLEAN;
            bnode.ZeroText = "MAN";
            bnode.OneText = "AUTO";
            bnode.Address = PrimitiveModule.SetpointsBufferAddress + 12;
            bnode.Bit = 0;
            // Polled at four times the loop-based period: 2000 ms for Loops 0..5.
            bnode.SamplingTime = well * PID_AI_LOOPMULTIPLIER * PID_AI_LOOPMULTIPLIER;
            CodeBlock.FillBlockDigitalNodeXaml(bnode, type, this);
            group.AddNode(bnode);

			
			/*E*/
			pin = GetPin("E");
			bnode = new HMIDigitalNode();
			HMINodeGroup.HMIID_SetPLCCode(ref bnode.HMIID,plc.UniqueID);
			HMINodeGroup.HMIID_SetBlockCode(ref bnode.HMIID,UniqueID);
			HMINodeGroup.HMIID_SetSubCode(ref bnode.HMIID,(byte)PID_SUBIDS.CODE_E);
			bnode.Export = true;
			bnode.Name = "State";
			bnode.Remark = global::PLCSketch.App.Resources.GetString("STRING_BLOCK_PID_STATE");

			/* CODE */
			bnode.Code = plc.Code;

			bnode.AccessRights = HMI.AccessRights.READABLE;
			bnode.Type = Pin.Types.BIT;
			bnode.CanonicalType = RalroVio.Controls.Pin.Types.BOOLEAN;
			bnode.ZeroText = "Disable"; //Translated on the fly;
			bnode.OneText = "Enable";//Translated on the fly
			// Uses the pin's address as it stands; after AnalyzePinAndFillCfgBuffer, a hidden E
			// points at the dummy true address and bit.
			bnode.Address = pin.AbsoluteAddress;
			bnode.Bit = pin.Bit;
			bnode.SamplingTime = well;
			CodeBlock.FillBlockDigitalNodeXaml(bnode,type,this);
			group.AddNode(bnode);
			
			/*Inv*/
			pin = GetPin("Inv");
			bnode = new HMIDigitalNode();
			HMINodeGroup.HMIID_SetPLCCode(ref bnode.HMIID,plc.UniqueID);
			HMINodeGroup.HMIID_SetBlockCode(ref bnode.HMIID,UniqueID);
			HMINodeGroup.HMIID_SetSubCode(ref bnode.HMIID,(byte)PID_SUBIDS.CODE_INV);
			bnode.Export = true;
			bnode.Name = "Inv";
			bnode.Remark = global::PLCSketch.App.Resources.GetString("STRING_BLOCK_PID_INV");
			/* CODE */

			bnode.Code = plc.Code;

			bnode.AccessRights = HMI.AccessRights.READABLE;
			bnode.Type = Pin.Types.BIT;
			bnode.CanonicalType = RalroVio.Controls.Pin.Types.BOOLEAN;
			bnode.ZeroText = "Direct"; //Translated on the fly;
			bnode.OneText = "Inverse";//Translated on the fly
			bnode.Address = pin.AbsoluteAddress;
			bnode.Bit = pin.Bit;
			bnode.SamplingTime = well;
			CodeBlock.FillBlockDigitalNodeXaml(bnode,type,this);
			group.AddNode(bnode);
			
			
			group.Remark = Remark;
			// The group label is the remark, or the name when the remark is empty.
			if (group.Remark == "")
				group.SetDisplayString(group.Name,page);
			else
				group.SetDisplayString(group.Remark,page);
			//now to the left we have the remark and to the right the name
			foreach (HMINode node2 in group.Nodes)
			{
				string check;
				check = node2.GetStandardDisplayString();
				node2.DisplayString = node2.Name;
				if (page)
					node2.StartData1 = 40 - check.Length;
				else
					node2.StartData1 = 20 - check.Length;
			}
			return group;
		}
		
		/// <summary>
		/// Copies X's settings onto the Xp pin, then onto each pin enumerated from Xp. Any of those
		/// pins that belongs to another block makes that block refresh its own pins in turn.
		/// </summary>
		public override void FillPinsbyHMI()
		{
			Pin pinX;
			Pin pinXp;
			
			pinX = GetPin("X");

			pinXp = GetPin("Xp");
			SketchBlock.FillPinByPin(pinXp, pinX);
			
			foreach (Pin pin in pinXp)
			{
				SketchBlock.FillPinByPin(pin, pinX);
                if (pin.Parent != this)
                    pin.Parent.FillPinsbyHMI();
			}
		}
	}
}
