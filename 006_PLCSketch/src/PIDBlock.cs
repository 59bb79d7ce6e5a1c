/*
 * Models a PID control block for a PLC sketch designer by keeping its runtime image in two byte
 * arrays on PrimitiveModule. One is a 37-byte configuration buffer of pin addresses, bit masks and
 * option flags; the other is a 17-byte setpoint buffer of tuning values. Typed properties read and
 * write fixed offsets of those arrays, packing addresses as three bytes and setpoints as two, in
 * the byte order BitConverter uses on the host. CreateForLibrary builds the pins and
 * AnalyzePinAndFillCfgBuffer turns the wiring into configuration bytes, putting dummy addresses in
 * place of hidden pins. GetProperties and GenerateHMINode describe the setpoint and working
 * buffers to the editor and the HMI, scaling times by PIDLoopMilliseconds.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using SelriVo.Designer;
using SelriVo.Runtime;
using LorleLor.Serialization;

namespace PLCSketch
{
	using RalroVio = RalroVio.Controls;
	[FileVersion("CFG_V01")]
	public class PIDBlock : CodeBlock
	{
		#region CONSTANTS
		/// <summary>
		/// Size of ConfigurationBuffer; the properties below use offsets 8 to 36, and MaskEc at
		/// offset 36 is the last byte.
		/// </summary>
		private const int CONFIG_BUFFER = 37;
		/// <summary>
		/// Size of the default and field setpoint buffers and the Len of the Setpoints HMI buffer;
		/// the Auto flag at offset 16 is the last byte. The same value is also used as the offset
		/// of the Y address in ConfigurationBuffer.
		/// </summary>
		private const int SP_BUFFER = 17;
		/// <summary>
		/// GenerateHMINode multiplies the PID loop time by this to get the base HMI sampling time.
		/// The same value 10 also serves as the offset of the E address in ConfigurationBuffer and
		/// of Ymax in the setpoint buffer.
		/// </summary>
		internal const int PID_AI_LOOPMULTIPLIER = 10;
		#endregion

		#region CLASS FIELDS

		/// <summary>
		/// Engineering-unit range of the block, set to TEMPERATURE_A by the constructor.
		/// </summary>
		[BinSerializable(300)]
		public EU.Ranges EURange;
		#endregion

		#region PROPERTIES

		/// <summary>
		/// Address of the setpoint area, kept in configuration bytes 23 to 25. The getter rebuilds
		/// an int from those three bytes with a zero high byte, so it ranges from 0 to 16777215.
		/// The setter keeps only the low three bytes, so 0x01000010 reads back as 0x10.
		/// GenerateHMINode uses this for the Setpoints buffer node.
		/// </summary>
		public override int SetpointAddress
		{
			get 
			{ 
				int i = 23;
				return  BitConverter.ToInt32(new byte[] { this.PrimitiveModule.ConfigurationBuffer[i], this.PrimitiveModule.ConfigurationBuffer[i + 1], this.PrimitiveModule.ConfigurationBuffer[i + 2], 0 }, 0); 
			}
			set 
			{
				byte[] buf;
				int i = 23;
				buf = BitConverter.GetBytes(value);
				this.PrimitiveModule.ConfigurationBuffer[i] = buf[0];
				this.PrimitiveModule.ConfigurationBuffer[i + 1] = buf[1];
				this.PrimitiveModule.ConfigurationBuffer[i + 2] = buf[2];				
			}
		}

		/// <summary>
		/// Setting the output pin type also rescales Y so that its full raw range reads as 0 to 100
		/// percent: a WORD of 65535 / 655.35 gives 100.0, and any other type gives 255 / 2.55 =
		/// 100.0. The getter only reports the pin type; the WORD flag in configuration byte 8 is
		/// written by AnalyzePinAndFillCfgBuffer.
		/// </summary>
		public RalroVio.Pin.Types YType
		{
			set
			{
				RalroVio.Pin y = this.GetPin("Y");
				y.Type = value;
				if (value == RalroVio.Pin.Types.WORD)
				{
					y.Formula="Me/655.35";
					y.MinValue=0;
					y.MaxValue=65535;
					y.Digits=1;
				}
				else
				{
					y.Formula="Me/2.55";
					y.MinValue=0;
					y.MaxValue=255;
					y.Digits=1;
				}
			}
			get 
			{ 
				return this.GetPin("Y").Type; 
			}
		}

		/// <summary>
		/// Configuration byte 8 is a flag byte shared by several members: bit 0 Y is WORD, bit 1 Xp
		/// is wired, bit 2 CentralXp, bit 3 EY, bit 4 XpChangeNotResetI. Each setter ORs its own
		/// bit in or ANDs it out with the complement mask and leaves the other bits as they were.
		/// </summary>
		public bool EY
		{
			set { if (value) this.PrimitiveModule.ConfigurationBuffer[8] |= 0x08; else this.PrimitiveModule.ConfigurationBuffer[8] &= 0xF7; }
			get { return (this.PrimitiveModule.ConfigurationBuffer[8] & 0x08) == 0x08; }
		}

		/// <summary>
		/// Bit 2 of byte 8. The constructor sets it, and GenerateHMINode reports it as the first
		/// character of the group's Info string, with 0 meaning set.
		/// </summary>
		public bool CentralXp
		{
			set { if (value) this.PrimitiveModule.ConfigurationBuffer[8] |= 0x04; else this.PrimitiveModule.ConfigurationBuffer[8] &= 0xFB; }
			get { return (this.PrimitiveModule.ConfigurationBuffer[8] & 0x04) == 0x04; }
		}

		public bool XpChangeNotResetI
		{
			set { if (value) this.PrimitiveModule.ConfigurationBuffer[8] |= 0x10; else this.PrimitiveModule.ConfigurationBuffer[8] &= 0xEF; }
			get	{ return (this.PrimitiveModule.ConfigurationBuffer[8] & 0x10) == 0x10; }
		}

		/// <summary>
		/// Raw byte 9. GetProperties scales Td by DerivateLoop + 1 loop times, so changing this
		/// value changes the seconds shown for Td.
		/// </summary>
		public byte DerivateLoop
		{
			set { this.PrimitiveModule.ConfigurationBuffer[9] = value; }
			get { return this.PrimitiveModule.ConfigurationBuffer[9]; }
		}
		
		/// <summary>
		/// Write-only: stores the address of the E pin in bytes 10 to 12, keeping only the low
		/// three bytes of the value. AnalyzePinAndFillCfgBuffer fills it.
		/// </summary>
		public int E
		{
			set
			{
				byte[] buf;
				int i = PID_AI_LOOPMULTIPLIER;
				buf = BitConverter.GetBytes(value);
				this.PrimitiveModule.ConfigurationBuffer[i] = buf[0];
				this.PrimitiveModule.ConfigurationBuffer[i + 1] = buf[1];
				this.PrimitiveModule.ConfigurationBuffer[i + 2] = buf[2];				
			}
		}

		/// <summary>
		/// Byte 13 holds a one-hot mask built from the pin's bit number: bit 3 gives 1&lt;&lt;3 =
		/// 0x08. A bit number of 8 or more shifts past the byte, and the cast then leaves 0.
		/// </summary>
		public byte MaskE
		{
			set
			{
				this.PrimitiveModule.ConfigurationBuffer[13] = (byte)(1<<value);
			}
		}

		/// <summary>
		/// Bytes 14 to 16 hold the address of the X pin.
		/// </summary>
		public int X
		{
			set
			{
				byte[] buf;
				int i = 14;
				buf = BitConverter.GetBytes(value);
				this.PrimitiveModule.ConfigurationBuffer[i] = buf[0];				
				this.PrimitiveModule.ConfigurationBuffer[i + 1] = buf[1];
				this.PrimitiveModule.ConfigurationBuffer[i + 2] = buf[2];				
			}
		}

		/// <summary>
		/// Bytes 17 to 19 hold the address of the Y pin.
		/// </summary>
		public int Y
		{
			set
			{
				byte[] buf;
				int i = SP_BUFFER;
				buf = BitConverter.GetBytes(value);
				this.PrimitiveModule.ConfigurationBuffer[i] = buf[0];
				this.PrimitiveModule.ConfigurationBuffer[i + 1] = buf[1];
				this.PrimitiveModule.ConfigurationBuffer[i + 2] = buf[2];				
			}
		}

		/// <summary>
		/// Bytes 20 to 22 hold the Xp address. When the Xp pin is hidden,
		/// AnalyzePinAndFillCfgBuffer writes a dummy zero address here.
		/// </summary>
		public int Xp
		{
			set
			{
				byte[] buf;
				int i = 20;
				buf = BitConverter.GetBytes(value);
				this.PrimitiveModule.ConfigurationBuffer[i] = buf[0];
				this.PrimitiveModule.ConfigurationBuffer[i + 1] = buf[1];
				this.PrimitiveModule.ConfigurationBuffer[i + 2] = buf[2];				
			}
		}

		/// <summary>
		/// Bytes 26 to 28 hold the Xc address. When both Ec and Xc are hidden, this is a dummy zero
		/// address.
		/// </summary>
		public int Xc
		{
			set
			{
				byte[] buf;
				int i = 26;
				buf = BitConverter.GetBytes(value);
				this.PrimitiveModule.ConfigurationBuffer[i] = buf[0];
				this.PrimitiveModule.ConfigurationBuffer[i + 1] = buf[1];
				this.PrimitiveModule.ConfigurationBuffer[i + 2] = buf[2];				
			}
		}

		/// <summary>
		/// Bytes 29 to 31, together with the mask in byte 32, locate the bit of the Inv pin, which
		/// is labelled DIR or INV.
		/// </summary>
		public int Action
		{
			set
			{
				byte[] buf;
				int i = 29;
				buf = BitConverter.GetBytes(value);
				this.PrimitiveModule.ConfigurationBuffer[i] = buf[0];
				this.PrimitiveModule.ConfigurationBuffer[i + 1] = buf[1];
				this.PrimitiveModule.ConfigurationBuffer[i + 2] = buf[2];				
			}
		}

		/// <summary>
		/// Uses the same one-hot encoding as MaskE, stored in byte 32.
		/// </summary>
		public byte MaskAction
		{
			set
			{
				this.PrimitiveModule.ConfigurationBuffer[32] = (byte)(1<<value);
			}

		}

		/// <summary>
		/// Bytes 33 to 35, together with the mask in byte 36, locate the Ec bit.
		/// </summary>
		public int Ec
		{
			set
			{
				byte[] buf;
				int i = 33;
				buf = BitConverter.GetBytes(value);                
				this.PrimitiveModule.ConfigurationBuffer[i] = buf[0];
				this.PrimitiveModule.ConfigurationBuffer[i + 1] = buf[1];
				this.PrimitiveModule.ConfigurationBuffer[i + 2] = buf[2];				
			}
		}

		public byte MaskEc
		{
			set
			{
				this.PrimitiveModule.ConfigurationBuffer[36] = (byte)(1<<value);
			}
		}

		#endregion

		#region CONSTRUCTOR
		
		/// <summary>
		/// Always true; GetProperties supplies the entries.
		/// </summary>
		public override bool HasProperties()
		{
			return true;
		}

		/// <summary>
		/// Setpoint offsets 0 and 1 hold Sp. Each setpoint property writes two bytes from
		/// BitConverter and reads them back the same way, so a getter returns exactly what its
		/// setter stored. GetProperties lists this same offset under the name Xp, and so does the
		/// hidden-Xp HMI node.
		/// </summary>
		public short Sp
		{
			set
			{
				byte[] buf;
				int i = 0;
				buf = BitConverter.GetBytes(value);
				this.PrimitiveModule.DefaultSetpointBuffer[i] = buf[0];
				this.PrimitiveModule.DefaultSetpointBuffer[i + 1] = buf[1];
			}
			get 
			{ 
				int i = 0;
				return BitConverter.ToInt16( new byte[] { this.PrimitiveModule.DefaultSetpointBuffer[i], this.PrimitiveModule.DefaultSetpointBuffer[i + 1] }, 0 ); 
			}
		}
		
		/// <summary>
		/// Offsets 2 and 3 hold Bp. The HMI shows it with X's scaling and a minimum of 20.
		/// </summary>
		public short Bp
		{
			set
			{
				byte[] buf;
				int i = 2;
				buf = BitConverter.GetBytes(value);
				this.PrimitiveModule.DefaultSetpointBuffer[i] = buf[0];
				this.PrimitiveModule.DefaultSetpointBuffer[i + 1] = buf[1];
			}
			get 
			{ 
				int i = 2;
				return BitConverter.ToInt16( new byte[] { this.PrimitiveModule.DefaultSetpointBuffer[i], this.PrimitiveModule.DefaultSetpointBuffer[i + 1] }, 0 ); 
			}
		}
		
		/// <summary>
		/// Offsets 4 and 5 hold Ti as a count of loops. GetProperties multiplies it by the loop
		/// time in seconds, so the default 100 at a 10 ms loop reads as 1.0 s.
		/// </summary>
		public short Ti
		{
			set
			{
				byte[] buf;
				int i = 4;
				buf = BitConverter.GetBytes(value);
				this.PrimitiveModule.DefaultSetpointBuffer[i] = buf[0];
				this.PrimitiveModule.DefaultSetpointBuffer[i + 1] = buf[1];
			}
			get 
			{ 
				int i = 4;
				return BitConverter.ToInt16( new byte[] { this.PrimitiveModule.DefaultSetpointBuffer[i], this.PrimitiveModule.DefaultSetpointBuffer[i + 1] }, 0 ); 
			}
		}				

		/// <summary>
		/// Offsets 6 and 7 hold Td, counted in units of DerivateLoop + 1 loops.
		/// </summary>
		public short Td
		{
			set
			{
				byte[] buf;
				int i = 6;
				buf = BitConverter.GetBytes(value);
				this.PrimitiveModule.DefaultSetpointBuffer[i] = buf[0];
				this.PrimitiveModule.DefaultSetpointBuffer[i + 1] = buf[1];
			}
			get 
			{ 
				int i = 6;
				return BitConverter.ToInt16( new byte[] { this.PrimitiveModule.DefaultSetpointBuffer[i], this.PrimitiveModule.DefaultSetpointBuffer[i + 1] }, 0 ); 
			}
		}

		/// <summary>
		/// Offsets 8 and 9 hold the lower output limit. It is unsigned, so the full 0 to 65535
		/// range is available, and the HMI shows it as a percent.
		/// </summary>
		public ushort Ymin
		{
			set
			{
				byte[] buf;
				int i = 8;
				buf = BitConverter.GetBytes(value);
				this.PrimitiveModule.DefaultSetpointBuffer[i] = buf[0];
				this.PrimitiveModule.DefaultSetpointBuffer[i + 1] = buf[1];
			}
			get 
			{ 
				int i = 8;
				return BitConverter.ToUInt16( new byte[] { this.PrimitiveModule.DefaultSetpointBuffer[i], this.PrimitiveModule.DefaultSetpointBuffer[i + 1] }, 0 ); 
			}
		}
		
		/// <summary>
		/// Offsets 10 and 11 hold the upper output limit.
		/// </summary>
		public ushort Ymax
		{
			set
			{
				byte[] buf;
				int i = PID_AI_LOOPMULTIPLIER;
				buf = BitConverter.GetBytes(value);
				this.PrimitiveModule.DefaultSetpointBuffer[i] = buf[0];
				this.PrimitiveModule.DefaultSetpointBuffer[i + 1] = buf[1];
			}
			get 
			{ 
				int i = PID_AI_LOOPMULTIPLIER;
				return BitConverter.ToUInt16( new byte[] { this.PrimitiveModule.DefaultSetpointBuffer[i], this.PrimitiveModule.DefaultSetpointBuffer[i + 1] }, 0 ); 
			}
		}

		/// <summary>
		/// Offsets 12 and 13 hold Windup, shown through Me/655.35 so that 65535 reads as 100.0.
		/// </summary>
		public ushort Windup
		{
			set
			{
				byte[] buf;
				int i = 12;
				buf = BitConverter.GetBytes(value);
				this.PrimitiveModule.DefaultSetpointBuffer[i] = buf[0];
				this.PrimitiveModule.DefaultSetpointBuffer[i + 1] = buf[1];
			}
			get 
			{ 
				int i = 12;
				return BitConverter.ToUInt16( new byte[] { this.PrimitiveModule.DefaultSetpointBuffer[i], this.PrimitiveModule.DefaultSetpointBuffer[i + 1] }, 0 ); 
			}
		}

		/// <summary>
		/// Offsets 14 and 15 hold the manual output value.
		/// </summary>
		public ushort Yman
		{
			set
			{
				byte[] buf;
				int i = 14;
				buf = BitConverter.GetBytes(value);
				this.PrimitiveModule.DefaultSetpointBuffer[i] = buf[0];
				this.PrimitiveModule.DefaultSetpointBuffer[i + 1] = buf[1];
			}
			get 
			{ 
				int i = 14;
				return BitConverter.ToUInt16( new byte[] { this.PrimitiveModule.DefaultSetpointBuffer[i], this.PrimitiveModule.DefaultSetpointBuffer[i + 1] }, 0 ); 
			}
		}

		/// <summary>
		/// Bit 0 of offset 16, the last setpoint byte; the HMI labels 0 as MAN and 1 as AUTO. The
		/// clear mask 0xFE keeps the other seven bits.
		/// </summary>
		public bool Auto
		{
			set 
			{ 
				if( value ) this.PrimitiveModule.DefaultSetpointBuffer[16 ] |= 0x01; 
				else 
					this.PrimitiveModule.DefaultSetpointBuffer[16] &= 0xFE;
			} 
			get
			{
				return (this.PrimitiveModule.DefaultSetpointBuffer[16] & 0x01) == 0x01;
			}
		}
		#endregion

		/// <summary>
		/// Loop time in ms: 5 times the PLC cycle (raised to at least 2) times Cycles + 1. A
		/// PLCCycle of 1 or 2 with Cycles 0 gives 5*2*1 = 10 ms; a PLCCycle of 4 with Cycles 1
		/// gives 5*4*2 = 40 ms.
		/// </summary>
		public int PIDLoopMilliseconds()
		{
			//Valore in ms
			return 5 * Math.Max((int)this.PLCCycle(), 2) * (this.Cycles + 1);
		}



		/// <summary>
		/// Sets defaults: Sp 2100, Bp 800, Ti 100, Td 0, the full 0 to 65535 output range, Windup
		/// 65535, automatic mode and CentralXp set.
		/// </summary>
		public PIDBlock()
		{
			// Init code
			this.PrimitiveModule.ISC = 13;
			// The buffers must be allocated first, because CentralXp and every setpoint setter
			// below write straight into these arrays.
			this.PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];
			this.PrimitiveModule.DefaultSetpointBuffer = new byte[SP_BUFFER];
			// The field setpoint buffer has the same size as the default one, but nothing here
			// fills it.
			this.PrimitiveModule.FieldSetpointBuffer = new byte[SP_BUFFER];
			
			this.EURange = EU.Ranges.TEMPERATURE_A;
			
			this.Mask = 0;
			this.MaskAddress = 0;
			this.CentralXp = true;
			this.Cycles = 0;
			this.QuantumTime = 0;
			this.StackSegment = 0;
			this.TimeToRun = 620;
			this.MultipleRun = 5;
			this.Help1="intro_pid.htm";
			this.Help2="configuration_pid.htm";
			this.Help3="setpoints_pid.htm";
			this.Sp = 2100;
			this.Bp = 800;
			this.Ti = 100;
			this.Td = 0;
			this.Ymin = 0;
			this.Ymax = ushort.MaxValue;
			// Integer division gives 32767, which the percent scaling shows as 50.0.
			this.Yman = ushort.MaxValue/2;
			this.Auto = true;
			this.Windup = ushort.MaxValue;
		}

		/// <summary>
		/// Builds the block as the library shows it, with seven pins. Y is the only pin created
		/// with true as its third argument, and it is scaled as a WORD percent. Ec, Xp and Xc start
		/// hidden, so AnalyzePinAndFillCfgBuffer maps them to dummy addresses until they are shown.
		/// </summary>
		public static PIDBlock CreateForLibrary()
		{
			PIDBlock blk = new PIDBlock();
			// A new list replaces whatever Pins held, so GetPin below finds only these seven pins.
			blk.Pins = new ArrayList();
			blk.Pins.Clear();
			blk.Pins.Add(new RalroVio.Pin("X" ,RalroVio.Pin.Types.FLOAT, false, 1, 0));
			blk.Pins.Add(new RalroVio.Pin("Xp" ,RalroVio.Pin.Types.FLOAT, false, 0, 0));
			blk.Pins.Add(new RalroVio.Pin("Xc" ,RalroVio.Pin.Types.FLOAT, false, 3, 2));
			blk.Pins.Add(new RalroVio.Pin("E" ,RalroVio.Pin.Types.BIT, false, 3, 0));
			blk.Pins.Add(new RalroVio.Pin("Inv" ,RalroVio.Pin.Types.BIT, false, 0, 5));
			blk.Pins.Add(new RalroVio.Pin("Ec" ,RalroVio.Pin.Types.BIT, false, 3, 5));
			blk.Pins.Add(new RalroVio.Pin("Y" ,RalroVio.Pin.Types.WORD, true, 2, 6));
			// Y's scaling repeats the WORD branch of YType and adds the inverse formula Me*655.35
			// for writing.
			RalroVio.Pin y = blk.GetPin("Y");
			y.EU="%";
			y.Formula="Me/655.35";
			y.InvFormula="Me*655.35";
			y.MinValue=0;
			y.MaxValue=65535;
			y.Digits=1;
			// Inv is a bit pin labelled DIR for 0 and INV for 1.
			RalroVio.Pin inv = blk.GetPin("Inv");
			inv.EU="";
			inv.ZeroText="DIR";
			inv.OneText="INV";
			
			blk.BlockShape = RalroVio.Drawable.BlockShapes.AI_B3;
			blk.Name="PID?";
			blk.ImageResource="IMG_PID";
			blk.GetPin("Ec").Hide = true;
		    blk.GetPin("Xp").Hide = true;
		    blk.GetPin("Xc").Hide = true;
			return blk;
		}

		#region HMI VIEWER
		/// <summary>
		/// Sub-codes of the HMI nodes. GenerateHMINode passes the same numbers as literals, for
		/// example 13 for Err (CODE_ERR) and 19 for the Properties buffer (CODE_PROPERTIES).
		/// </summary>
		public enum PID_SUBIDS
		{
			CODE_X = 1,
			CODE_Y,
			CODE_XP,
			CODE_E,
			CODE_INV,
			CODE_EC,
			CODE_BP,
			CODE_TI,
			CODE_TD,
			CODE_YMIN,
			CODE_YMAX,
			CODE_YMAN,
			CODE_ERR,
			CODE_WU,
			CODE_XWP,
			CODE_I,
			CODE_AM,
			CODE_SETPOINTS,
			CODE_PROPERTIES
		}

		public override ArrayList GetProperties()
		{
			ArrayList list = new ArrayList();
			Property p;
			RalroVio.Pin x = this.GetPin("X");
			RalroVio.Pin y = this.GetPin("Y");
			
			p = new Property();
			p.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
			// Offset 0 is where Sp is stored; here it is listed under the name Xp.
			p.Name = "Xp";
			p.Address = 0;
			p.Type = RalroVio.Pin.Types.FLOAT;
			p.Remark = App.Resources.GetString("STRING_BLOCK_PID_XP");
			p.FillEU(x);
			list.Add(p);

			p = new Property();
			p.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
			p.Name = "Bp";
			p.Address = 2;
			p.Type = RalroVio.Pin.Types.FLOAT;
			p.Remark = App.Resources.GetString("STRING_BLOCK_PID_BP");
			p.FillEU(x);
			list.Add(p);

			p = new Property();
			p.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
			p.Name = "Ti";
			p.Address = 4;
			p.Type = RalroVio.Pin.Types.WORD;
			p.Remark = App.Resources.GetString("STRING_BLOCK_PID_TI");
			p.EU="sec";
			p.MinValue=20;
			p.MaxValue=32767;
			// Ti is stored as a loop count, so the display formula multiplies by the loop time in
			// seconds and the inverse formula divides by it. float.ToString follows the current
			// culture, so any comma is replaced to keep a dot in the formula text. At a 10 ms loop
			// the result is Me*0.01.
			p.InvFormula="Me/" + (this.PIDLoopMilliseconds() / (float)1000).ToString();
			p.InvFormula = p.InvFormula.Replace(",", ".");
			p.Formula="Me*" + (this.PIDLoopMilliseconds() / (float)1000).ToString();
			p.Formula = p.Formula.Replace(",", ".");
			p.Digits=1;
			p.Deadband=0;
			list.Add(p);

			p = new Property();
			p.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
			p.Name = "Td";
			p.Address = 6;
			p.Type = RalroVio.Pin.Types.WORD;
			p.Remark = App.Resources.GetString("STRING_BLOCK_PID_TD");
			p.EU="sec";
			p.MinValue=0;
			p.MaxValue=32767;

			// Derivative ticks are DerivateLoop+1 loops long. With a 10 ms loop and DerivateLoop
			// 4, this gives 10*5/1000 = 0.05 s per unit.
			float sp = this.PIDLoopMilliseconds() * (this.DerivateLoop + 1) / 1000f;

			p.InvFormula="Me/" + sp.ToString();
			p.InvFormula = p.InvFormula.Replace(",", ".");
			p.Formula="Me*" + sp.ToString();
			p.Formula = p.Formula.Replace(",", ".");
			p.Digits=1;
			p.Deadband=0;
			list.Add(p);

			p = new Property();
			p.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
			p.Name = "Ymin";
			p.Address = 8;
			p.Type = RalroVio.Pin.Types.WORD;
			p.Remark = App.Resources.GetString("STRING_BLOCK_PID_YMIN");
			p.FillEU(y);
			list.Add(p);

			p = new Property();
			p.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
			p.Name = "Ymax";
			p.Address = 10;
			p.Type = RalroVio.Pin.Types.WORD;
			p.Remark = App.Resources.GetString("STRING_BLOCK_PID_YMAX");
			p.FillEU(y);
			list.Add(p);

			p = new Property();
			p.MemoryArea = Property.MemoryAreas.WORKBUFFER_AREA;
			p.Name = "Err";
			p.Address = 6;
			p.Type = RalroVio.Pin.Types.FLOAT;
			p.ReadOnly = true;
			p.Remark = App.Resources.GetString("STRING_BLOCK_PID_ERROR");
			p.FillEU(x);
			list.Add(p);

			p = new Property();
			p.MemoryArea = Property.MemoryAreas.WORKBUFFER_AREA;
			p.Name = "Xwp";
			p.Address = 8;
			p.Type = RalroVio.Pin.Types.FLOAT;
			p.ReadOnly = true;
			p.Remark = App.Resources.GetString("STRING_BLOCK_PID_XWP");
			p.FillEU(x);
			list.Add(p);

			p = new Property();
			p.MemoryArea = Property.MemoryAreas.WORKBUFFER_AREA;
			p.Name = "I";
			p.Address = 10;
			p.Type = RalroVio.Pin.Types.INTEGER;
			p.ReadOnly = true;
			p.Remark = App.Resources.GetString("STRING_BLOCK_PID_INTEGRAL");
			list.Add(p);

			p = new Property();
			p.MemoryArea = Property.MemoryAreas.WORKBUFFER_AREA;
			// Byte 4 of the working buffer holds two read-only status bits: bit 4 labelled IN/OUT
			// here, and bit 3 labelled SX/DX below.
			p.Name = "OutBP";
			p.Address = 4;
			p.Type = RalroVio.Pin.Types.BIT;
			p.ReadOnly = true;
			p.Bit = 4;
			p.Remark = App.Resources.GetString("STRING_BLOCK_PID_OUTBP");
			p.ZeroText = "IN";
			p.OneText = "OUT";
			list.Add(p);
			
			p = new Property();
			p.MemoryArea = Property.MemoryAreas.WORKBUFFER_AREA;
			p.Name = "OutBPSide";
			p.Address = 4;
			p.Type = RalroVio.Pin.Types.BIT;
			p.ReadOnly = true;
			p.Bit = 3;
			p.Remark = App.Resources.GetString("STRING_BLOCK_PID_OUTDX");
			p.ZeroText = "SX";
			p.OneText = "DX";
			list.Add(p);

			p = new Property();
			p.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
			p.Name = "Yman";
			p.Address = 14;
			p.Type = RalroVio.Pin.Types.WORD;
			p.Remark = App.Resources.GetString("STRING_BLOCK_PID_YMAN");
			p.FillEU(y);
			list.Add(p);

			p = new Property();
			p.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
			p.Name = "Auto";
			p.Address = 16;
			p.Type = RalroVio.Pin.Types.BIT;
			// Read-only here; the AutoMan HMI node exposes the same bit as writable.
			p.ReadOnly = true;
			p.Bit = 0;
			p.Remark = App.Resources.GetString("STRING_BLOCK_PID_AUTO");
			p.ZeroText = "MAN";
			p.OneText = "AUTO";
			list.Add(p);

			// Bits 1 and 2 of working byte 5 are labelled Ymin and Ymax. Their zero text is empty,
			// so nothing is shown while a bit is 0.
			p = new Property();
			p.MemoryArea = Property.MemoryAreas.WORKBUFFER_AREA;
			p.Name = "YSatMin";
			p.Address = 5;
			p.Type = RalroVio.Pin.Types.BIT;
			p.ReadOnly = true;
			p.Bit = 1;
			p.Remark = App.Resources.GetString("STRING_BLOCK_PID_YMINSAT");
			p.ZeroText = "";
			p.OneText = "Ymin";
			list.Add(p);

			p = new Property();
			p.MemoryArea = Property.MemoryAreas.WORKBUFFER_AREA;
			p.Name = "YSatMax";
			p.Address = 5;
			p.Type = RalroVio.Pin.Types.BIT;
			p.ReadOnly = true;
			p.Bit = 2;
			p.Remark = App.Resources.GetString("STRING_BLOCK_PID_YMAXSAT");
			p.ZeroText = "";
			p.OneText = "Ymax";
			list.Add(p);

			return list;
		}

		/// <summary>
		/// Turns the wiring into configuration bytes: Y's type goes into bit 0 of byte 8, followed
		/// by the addresses and bit masks of X, Y, Inv, Xp, Ec, Xc and E. Hidden pins get dummy
		/// addresses from CodeBlock, and these are written back onto the pins themselves. Anything
		/// that reads AbsoluteAddress later, such as the State node in GenerateHMINode, therefore
		/// sees the dummy.
		/// </summary>
		public override void AnalyzePinAndFillCfgBuffer()
		{
			RalroVio.Pin pin = this.GetPin("Y");
			// Only BYTE and WORD change bit 0; any other Y type leaves the bit as it was.
			switch (pin.Type)
			{
				case RalroVio.Pin.Types.BYTE:
					this.PrimitiveModule.ConfigurationBuffer[8] &= 0xFE;
					break;
				case RalroVio.Pin.Types.WORD:
					this.PrimitiveModule.ConfigurationBuffer[8] |= 0x01;
					break;
			}	
			
			this.X = this.GetPin("X").AbsoluteAddress;
			this.Y = this.GetPin("Y").AbsoluteAddress;

			this.Action = this.GetPin("Inv").AbsoluteAddress;
			this.MaskAction = this.GetPin("Inv").Bit;
			
			pin = this.GetPin("Xp");
			// A hidden Xp clears bit 1 and points at the shared dummy zero address. A wired Xp
			// sets bit 1 and uses its own address.
			if( pin.Hide )
			{
				this.PrimitiveModule.ConfigurationBuffer[8] &= 0xFD;
				// non verra utilizzata
				pin.AbsoluteAddress = CodeBlock.DummyShortZeroAddress;

				this.Xp = pin.AbsoluteAddress;
			}
			else
			{
				this.PrimitiveModule.ConfigurationBuffer[8] |= 0x02;

				this.Xp = pin.AbsoluteAddress;
			}

			pin = this.GetPin("Ec");
			RalroVio.Pin xcp = this.GetPin("Xc");
			// Three cases. If both are hidden, Ec gets the dummy false bit and Xc the dummy zero
			// address. If only Ec is hidden, Ec gets the dummy true bit and Xc keeps its address.
			// If Ec is visible, Ec keeps its own address and bit, and Xc is written as it is,
			// hidden or not.
			if( pin.Hide && xcp.Hide)
			{
				pin.AbsoluteAddress = CodeBlock.DummyFalseAddress;
				pin.Bit = CodeBlock.DummyFalseBit;
				xcp.AbsoluteAddress = CodeBlock.DummyShortZeroAddress;
				this.Ec = pin.AbsoluteAddress;
				this.MaskEc = pin.Bit;
				this.Xc = xcp.AbsoluteAddress;
			}
			else if (pin.Hide && !xcp.Hide)
			{
				pin.AbsoluteAddress = CodeBlock.DummyTrueAddress;
				pin.Bit = CodeBlock.DummyTrueBit;
				this.Ec = pin.AbsoluteAddress;
				this.MaskEc = pin.Bit;
				this.Xc = xcp.AbsoluteAddress;
			}
			else
			{
				this.Ec = pin.AbsoluteAddress;
				this.MaskEc = pin.Bit;
				this.Xc = xcp.AbsoluteAddress;
			}

			pin = this.GetPin("E");
			// A hidden E is tied to the dummy true address and bit before its address and mask are
			// stored.
			if( pin.Hide )
			{	
				pin.AbsoluteAddress = CodeBlock.DummyTrueAddress;
				pin.Bit = CodeBlock.DummyTrueBit;
			}
			this.E = pin.AbsoluteAddress;
			this.MaskE = pin.Bit;
		}
		
		/// <summary>
		/// Builds the HMI group, whose ID comes from the PLC and block IDs with sub-code 0. It
		/// holds analog nodes for X, Y, Err, Xp (only when that pin is hidden), Xwp, Bp, Ti, Td,
		/// Windup, I, Ymin, Ymax and Yman. It also holds digital nodes for AutoMan, State, Inv and
		/// EC, and two raw buffer nodes. Addresses come either from pins or from
		/// SetpointsBufferAddress and WorkingBufferAddress plus the offsets GetProperties uses.
		/// </summary>
		public override HMINodeGroup GenerateHMINode(PLC plc, bool page,HMI.ExportTypes type)
		{
			HMINodeGroup group = new HMINodeGroup(this.Name);
			HMINode.HMIID_SetPLCCode(ref group.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref group.HMIID, this.UniqueID);
			HMINode.HMIID_SetSubCode(ref group.HMIID, 0);
			group.Category = HMI.Categories.PID_NODE;
			group.Syncronize = true;

			// Base sampling is ten loop times with a floor of 1000 ms. A 10 ms loop gives 100,
			// which is raised to 1000; a 200 ms loop gives 2000. Some nodes use twice or four
			// times this value.
			int SamplingTime = this.PIDLoopMilliseconds() * PID_AI_LOOPMULTIPLIER;
			if (SamplingTime < 1000) SamplingTime = 1000;

			//Update configuration string
			group.Info = "0"; //For application
			// Info becomes a three-character flag string. The first character is CentralXp (0 set,
			// 1 clear), the second is the Y type (0 BYTE, 1 otherwise), and a third is added later
			// for Xc (0 hidden, 1 shown). The library defaults give 010.
			if (this.CentralXp) group.Info = "0"; else group.Info = "1";
			if (this.YType == RalroVio.Pin.Types.BYTE) group.Info = group.Info + "0"; else group.Info = group.Info + "1";
			group.Xaml = XamlCreator.GetParametrizedXaml(XamlCreator.ObjType.PIDBlock, this.Remark);
			
			RalroVio.Pin pin;
			HMIAnalogNode analog;
			HMIDigitalNode digital;
			pin = GetPin("X");
			analog = new HMIAnalogNode();
			HMINode.HMIID_SetPLCCode(ref analog.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref analog.HMIID, this.UniqueID);
			HMINode.HMIID_SetSubCode(ref analog.HMIID, 1);
			analog.Export = true;
			analog.Name = "X";
			analog.AccessRights = HMI.AccessRights.READABLE;
			analog.Remark = App.Resources.GetString("STRING_BLOCK_PID_X");
			analog.SamplingTime = SamplingTime;
			analog.Code = plc.Code;
			this.FillAnalogNode(ref analog, ref pin);
			CodeBlock.FillBlockAnalogNodeXaml(analog, type, this);
			group.AddNode(analog);
			pin = GetPin("Y");
			analog = new HMIAnalogNode();
			HMINode.HMIID_SetPLCCode(ref analog.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref analog.HMIID, this.UniqueID);
			HMINode.HMIID_SetSubCode(ref analog.HMIID, 2);
			analog.Export = true;
			analog.Name = "Y";
			analog.AccessRights = HMI.AccessRights.READABLE;
			analog.Remark = App.Resources.GetString("STRING_BLOCK_PID_Y");
			analog.Code = plc.Code;
			analog.SamplingTime = SamplingTime;
			this.FillAnalogNode(ref analog, ref pin);
			CodeBlock.FillBlockAnalogNodeXaml(analog, type, this);
			group.AddNode(analog);
			pin = GetPin("X");
			analog = new HMIAnalogNode();
			HMINode.HMIID_SetPLCCode(ref analog.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref analog.HMIID, this.UniqueID);
			HMINode.HMIID_SetSubCode(ref analog.HMIID, 13);
			analog.Export = false;
			analog.Name = "Err";
			analog.Remark = App.Resources.GetString("STRING_BLOCK_PID_ERROR");
			analog.Code = plc.Code;
			analog.AccessRights = HMI.AccessRights.READABLE;
			this.FillAnalogNode(ref analog, ref pin);
			// FillAnalogNode gives Err the scaling of X. Its address is then moved to working
			// offset 6 and its range widened to the signed 16-bit limits.
			analog.Address = this.PrimitiveModule.WorkingBufferAddress+6; 
			analog.MinValue = Int16.MinValue;
			analog.MaxValue = Int16.MaxValue;
			analog.SamplingTime = SamplingTime;
			CodeBlock.FillBlockAnalogNodeXaml(analog, type, this);
			group.AddNode(analog);
			pin = GetPin("Xp");
			// Only a hidden Xp gets a node: setpoint offset 0 then becomes readable and writable
			// from the HMI. When Xp is wired, no node is added.
			if (pin.Hide)
			{
				analog = new HMIAnalogNode();
				HMINode.HMIID_SetPLCCode(ref analog.HMIID, plc.UniqueID);
				HMINode.HMIID_SetBlockCode(ref analog.HMIID, this.UniqueID);
				HMINode.HMIID_SetSubCode(ref analog.HMIID, 3);
				analog.Export = true;
				analog.Name = "Xp";
				analog.Remark = App.Resources.GetString("STRING_BLOCK_PID_XP");
				analog.Code = plc.Code;
				analog.AccessRights = HMI.AccessRights.READABLE_WRITEABLE;
				this.FillAnalogNode(ref analog, ref pin);
				analog.Address = this.PrimitiveModule.SetpointsBufferAddress;
				analog.SamplingTime = SamplingTime * 2;
				CodeBlock.FillBlockAnalogNodeXaml(analog, type, this);
				group.AddNode(analog);
			}
			pin = GetPin("X");
			analog = new HMIAnalogNode();
			HMINode.HMIID_SetPLCCode(ref analog.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref analog.HMIID, this.UniqueID);
			HMINode.HMIID_SetSubCode(ref analog.HMIID, 15);
			analog.Export = true;
			analog.Name = "Xwp";
			analog.Remark = App.Resources.GetString("STRING_BLOCK_PID_XWP");
			analog.Code = plc.Code;
			analog.AccessRights = HMI.AccessRights.READABLE;
			this.FillAnalogNode(ref analog, ref pin);
			analog.Address = this.PrimitiveModule.WorkingBufferAddress+8;
			analog.SamplingTime = SamplingTime * 2;
			CodeBlock.FillBlockAnalogNodeXaml(analog, type, this);
			group.AddNode(analog);
			analog = new HMIAnalogNode();
			HMINode.HMIID_SetPLCCode(ref analog.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref analog.HMIID, this.UniqueID);
			HMINode.HMIID_SetSubCode(ref analog.HMIID, 7);
			analog.Export = true;
			analog.Name = "Bp";
			analog.Remark = App.Resources.GetString("STRING_BLOCK_PID_BP");
			analog.Code = plc.Code;
			analog.AccessRights = HMI.AccessRights.READABLE_WRITEABLE;
			// pin is still X here, so Bp takes X's scaling before its address and limits are
			// overridden.
			this.FillAnalogNode(ref analog, ref pin);
			analog.Address = this.PrimitiveModule.SetpointsBufferAddress + 2; 
			analog.MinValue = 20;
			analog.MaxValue = Int16.MaxValue;
			analog.SamplingTime = SamplingTime;
			CodeBlock.FillBlockAnalogNodeXaml(analog, type, this);
			group.AddNode(analog);
			analog = new HMIAnalogNode();
			HMINode.HMIID_SetPLCCode(ref analog.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref analog.HMIID, this.UniqueID);
			HMINode.HMIID_SetSubCode(ref analog.HMIID, 8);
			analog.Export = true;
			// Ti is filled from the property named Ti, then placed at setpoint offset 4; Td below
			// does the same at offset 6.
			analog.FillFromProperty(this.GetProperties("Ti"));
			analog.Code = plc.Code;
			analog.AccessRights = HMI.AccessRights.READABLE_WRITEABLE;
			analog.CanonicalType = RalroVio.Pin.Types.ANALOG;
			analog.Address = this.PrimitiveModule.SetpointsBufferAddress + 4; 
			analog.SamplingTime = SamplingTime;
			CodeBlock.FillBlockAnalogNodeXaml(analog, type, this);
			group.AddNode(analog);
			analog = new HMIAnalogNode();
			HMINode.HMIID_SetPLCCode(ref analog.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref analog.HMIID, this.UniqueID);
			HMINode.HMIID_SetSubCode(ref analog.HMIID, 9);
			analog.Export = true;
			analog.FillFromProperty(this.GetProperties("Td"));
			analog.Code = plc.Code;
			analog.AccessRights = HMI.AccessRights.READABLE_WRITEABLE;
			analog.CanonicalType = RalroVio.Pin.Types.ANALOG;
			analog.Address = this.PrimitiveModule.SetpointsBufferAddress + 6; 
			analog.SamplingTime = SamplingTime;
			CodeBlock.FillBlockAnalogNodeXaml(analog, type, this);
			group.AddNode(analog);
			analog = new HMIAnalogNode();
			HMINode.HMIID_SetPLCCode(ref analog.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref analog.HMIID, this.UniqueID);
			HMINode.HMIID_SetSubCode(ref analog.HMIID, 14);
			analog.Export = true;
			analog.Name = "Windup" ;
			analog.Remark = App.Resources.GetString("STRING_BLOCK_PID_WINDUP");
			analog.Code = plc.Code;
			analog.AccessRights = HMI.AccessRights.READABLE_WRITEABLE;
			analog.Type = RalroVio.Pin.Types.WORD;
			analog.CanonicalType = RalroVio.Pin.Types.ANALOG;
			analog.EU="%";
			analog.MinValue=0;
			analog.MaxValue=65535;
			analog.Formula="Me/655.35";
			analog.InvFormula="Me*655.35";
			analog.Digits=1;
			analog.Deadband=0;
			analog.Address = this.PrimitiveModule.SetpointsBufferAddress + 12; 
			analog.SamplingTime = SamplingTime;
			CodeBlock.FillBlockAnalogNodeXaml(analog, type, this);
			group.AddNode(analog);
			pin = GetPin("X");
			analog = new HMIAnalogNode();
			HMINode.HMIID_SetPLCCode(ref analog.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref analog.HMIID, this.UniqueID);
			HMINode.HMIID_SetSubCode(ref analog.HMIID, 16);
			analog.Export = false;
			analog.Name = "I";
			analog.Remark = App.Resources.GetString("STRING_BLOCK_PID_INTEGRAL");
			analog.Code = plc.Code;
			analog.AccessRights = HMI.AccessRights.READABLE_WRITEABLE;
			analog.Type = RalroVio.Pin.Types.INTEGER;
			analog.CanonicalType = RalroVio.Pin.Types.ANALOG;
			analog.EU=pin.EU;
			// The integral is a working-buffer INTEGER at offset 10, bounded at plus or minus
			// 600000, shown with X's units and formulas, and not exported.
			analog.MinValue=-600000;
			analog.MaxValue=600000;
			analog.Formula=pin.Formula;
			analog.InvFormula=pin.InvFormula;
			analog.Digits=1;
			analog.Deadband=0;
			analog.Address = this.PrimitiveModule.WorkingBufferAddress + 10; 
			analog.SamplingTime = SamplingTime;
			group.AddNode(analog);
			analog = new HMIAnalogNode();
			HMINode.HMIID_SetPLCCode(ref analog.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref analog.HMIID, this.UniqueID);
			HMINode.HMIID_SetSubCode(ref analog.HMIID, 10);
			analog.Export = true;
			analog.Name = "Ymin";
			analog.Remark = App.Resources.GetString("STRING_BLOCK_PID_YMIN");
			analog.Code = plc.Code;
			analog.AccessRights = HMI.AccessRights.READABLE_WRITEABLE;
			analog.Type = RalroVio.Pin.Types.WORD;
			analog.CanonicalType = RalroVio.Pin.Types.ANALOG;
			analog.EU="%";
			analog.MinValue=0;
			analog.MaxValue=65535;
			analog.Formula="Me/655.35";
			analog.InvFormula="Me*655.35";
			analog.Digits=1;
			analog.Deadband=0;
			analog.Address = this.PrimitiveModule.SetpointsBufferAddress + 8; 
			analog.SamplingTime = SamplingTime;
			CodeBlock.FillBlockAnalogNodeXaml(analog, type, this);
			group.AddNode(analog);
			analog = new HMIAnalogNode();
			HMINode.HMIID_SetPLCCode(ref analog.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref analog.HMIID, this.UniqueID);
			HMINode.HMIID_SetSubCode(ref analog.HMIID, 11);
			analog.Export = true;
			analog.Name = "Ymax";
			analog.Remark = App.Resources.GetString("STRING_BLOCK_PID_YMAX");
			analog.Code = plc.Code;
			analog.AccessRights = HMI.AccessRights.READABLE_WRITEABLE;
			analog.Type = RalroVio.Pin.Types.WORD;
			analog.CanonicalType = RalroVio.Pin.Types.ANALOG;
			analog.EU="%";
			analog.MinValue=0;
			analog.MaxValue=65535;
			analog.Formula="Me/655.35";
			analog.InvFormula="Me*655.35";
			analog.Digits=1;
			analog.Deadband=0;
			analog.Address = this.PrimitiveModule.SetpointsBufferAddress + 10; 
			analog.SamplingTime = SamplingTime;
			CodeBlock.FillBlockAnalogNodeXaml(analog, type, this);
			group.AddNode(analog);
			analog = new HMIAnalogNode();
			HMINode.HMIID_SetPLCCode(ref analog.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref analog.HMIID, this.UniqueID);
			HMINode.HMIID_SetSubCode(ref analog.HMIID, 12);
			analog.Export = true;
			analog.Name = "Yman";
			analog.Remark = App.Resources.GetString("STRING_BLOCK_PID_YMAN");
			analog.Code = plc.Code;
			analog.AccessRights = HMI.AccessRights.READABLE_WRITEABLE;
			analog.Type = RalroVio.Pin.Types.WORD;
			analog.CanonicalType = RalroVio.Pin.Types.ANALOG;
			analog.EU="%";
			analog.MinValue=0;
			analog.MaxValue=65535;
			analog.Formula="Me/655.35";
			analog.InvFormula="Me*655.35";
			analog.Digits=1;
			analog.Deadband=0;
			analog.Address = this.PrimitiveModule.SetpointsBufferAddress + 14; 
			analog.SamplingTime = SamplingTime;
			CodeBlock.FillBlockAnalogNodeXaml(analog, type, this);
			group.AddNode(analog);
			digital = new HMIDigitalNode();
			HMINode.HMIID_SetPLCCode(ref digital.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref digital.HMIID, this.UniqueID);
			HMINode.HMIID_SetSubCode(ref digital.HMIID, 17);
			digital.Export = true;
			digital.Name = "AutoMan";
			digital.Remark = App.Resources.GetString("STRING_BLOCK_PID_AUTOSTATE");
			digital.Code = plc.Code;
			digital.AccessRights = HMI.AccessRights.READABLE_WRITEABLE;
			digital.Type = RalroVio.Pin.Types.BIT;
			digital.CanonicalType = RalroVio.Pin.Types.DIGITAL;
			digital.ZeroText="MAN";
			digital.OneText="AUTO";
			// AutoMan writes bit 0 of setpoint offset 16, the same bit as the Auto property, and
			// is polled four times less often than the base rate.
			digital.Address = this.PrimitiveModule.SetpointsBufferAddress + 16; 
			digital.Bit = 0;
			digital.SamplingTime = 4 * SamplingTime;
			CodeBlock.FillBlockDigitalNodeXaml(digital, type, this);
			group.AddNode(digital);
			pin = GetPin("E");
			digital = new HMIDigitalNode();
			HMINode.HMIID_SetPLCCode(ref digital.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref digital.HMIID, this.UniqueID);
			HMINode.HMIID_SetSubCode(ref digital.HMIID, 4);
			digital.Export = true;
			digital.Name = "State";
			digital.Remark = App.Resources.GetString("STRING_BLOCK_PID_STATE");
			digital.Code = plc.Code;
			digital.AccessRights = HMI.AccessRights.READABLE;
			digital.Type = RalroVio.Pin.Types.BIT;
			digital.CanonicalType = RalroVio.Pin.Types.DIGITAL;
			digital.ZeroText="Disable";
			digital.OneText="Enable";
			// State reads whatever address the E pin holds at this point. That is the dummy true
			// bit if E was hidden when AnalyzePinAndFillCfgBuffer ran.
			digital.Address = pin.AbsoluteAddress;
			digital.Bit = pin.Bit;
			digital.SamplingTime = SamplingTime;
			CodeBlock.FillBlockDigitalNodeXaml(digital, type, this);
			group.AddNode(digital);
			pin = GetPin("Inv");
			digital = new HMIDigitalNode();
			HMINode.HMIID_SetPLCCode(ref digital.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref digital.HMIID, this.UniqueID);
			HMINode.HMIID_SetSubCode(ref digital.HMIID, 5);
			digital.Export = true;
			digital.Name = "Inv";
			digital.Remark = App.Resources.GetString("STRING_BLOCK_PID_INV");
			digital.Code = plc.Code;
			digital.AccessRights = HMI.AccessRights.READABLE;
			digital.Type = RalroVio.Pin.Types.BIT;
			digital.CanonicalType = RalroVio.Pin.Types.DIGITAL;
			digital.ZeroText="Direct";
			digital.OneText="Inverse";
			digital.Address = pin.AbsoluteAddress;
			digital.Bit = pin.Bit;
			digital.SamplingTime = 4 * SamplingTime;
			CodeBlock.FillBlockDigitalNodeXaml(digital, type, this);
			group.AddNode(digital);
			pin = GetPin("Xc");
			if (pin.Hide)
			{
				group.Info = group.Info + "0";
			} else
			{
				group.Info = group.Info + "1";
			}
			pin = GetPin("EC");
			digital = new HMIDigitalNode();
			HMINode.HMIID_SetPLCCode(ref digital.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref digital.HMIID, this.UniqueID);
			HMINode.HMIID_SetSubCode(ref digital.HMIID, 6);
			digital.Export = false;
			digital.Name = "EC";
			digital.Remark = App.Resources.GetString("STRING_BLOCK_PID_EC");
			digital.Code = plc.Code;
			digital.AccessRights = HMI.AccessRights.READABLE;
			digital.Type = RalroVio.Pin.Types.BIT;
			digital.CanonicalType = RalroVio.Pin.Types.DIGITAL;
			digital.ZeroText="Correct";
			digital.OneText="No Correct";
			digital.Address = pin.AbsoluteAddress;
			digital.Bit = pin.Bit;
			digital.SamplingTime = 4 * SamplingTime;
			CodeBlock.FillBlockDigitalNodeXaml(digital, type, this);
			group.AddNode(digital);

			HMIBufferNode buffer;
			#region Setpoints
			buffer = new HMIBufferNode();
			HMINode.HMIID_SetPLCCode(ref buffer.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref buffer.HMIID, this.UniqueID);
			HMINode.HMIID_SetSubCode(ref buffer.HMIID, 18);
			buffer.Export = true;
			buffer.Name = "Setpoints";
			// Setpoints exposes the whole 17-byte setpoint area as raw bytes, located by the
			// address held in configuration bytes 23 to 25 and polled every 10000 ms.
			buffer.Len = PIDBlock.SP_BUFFER;
			buffer.AccessRights = HMI.AccessRights.READABLE_WRITEABLE;
			buffer.Remark = "";
			buffer.SamplingTime = 10000;
			buffer.Code = plc.Code;
			buffer.Type = RalroVio.Pin.Types.BUFFER;
			buffer.CanonicalType = RalroVio.Pin.Types.BUFFER;
			buffer.Address = this.SetpointAddress;
			group.AddNode(buffer);
			#endregion

			#region Properties
			buffer = new HMIBufferNode();
			HMINode.HMIID_SetPLCCode(ref buffer.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref buffer.HMIID, this.UniqueID);
			HMINode.HMIID_SetSubCode(ref buffer.HMIID, 19);
			buffer.Export = true;
			buffer.Name = "Properties";
			// Properties covers working-buffer offsets 6 through 12, which spans Err, Xwp and the
			// start of I.
			buffer.Len = 7;
			buffer.AccessRights = HMI.AccessRights.READABLE_WRITEABLE;
			buffer.Remark = "";
			buffer.SamplingTime = 10000;
			buffer.Code = plc.Code;
			buffer.Type = RalroVio.Pin.Types.BUFFER;
			buffer.CanonicalType = RalroVio.Pin.Types.BUFFER;
			buffer.Address = this.PrimitiveModule.WorkingBufferAddress + 6;
			group.AddNode(buffer);
			#endregion

			group.Remark = this.Remark;
			// An empty Remark falls back to the block name for the group's display string.
			if (group.Remark == "")
			{
				group.SetDisplayString(group.Name, page);
			}
			else
			{
				group.SetDisplayString(group.Remark, page);
			}
			// Each node displays its bare name. StartData1 is 40 minus the length of its standard
			// display string on a page, and 20 minus that length otherwise, so a 12-character
			// string gives 28 or 8.
			foreach (HMINode node in group.Nodes)
			{
				string toolong = node.GetStandardDisplayString();
				node.DisplayString = node.Name;
				if (page)
				{
					node.StartData1 = 40 - toolong.Length;
				}
				else
				{
					node.StartData1 = 20 - toolong.Length;
				}
			}
			return group;
		}

		/// <summary>
		/// Copies X's pin settings onto Xp and Xc, and onto every pin that enumerating each of them
		/// yields. For each such pin whose parent is another block, it then calls that block's
		/// FillPinsbyHMI.
		/// </summary>
		public override void FillPinsbyHMI()
		{
			RalroVio.Pin pin = this.GetPin("X");
			RalroVio.Pin next = this.GetPin("Xp");
			SketchBlock.FillPinByPin(next, pin);
			foreach (RalroVio.Pin p in next)
			{
				SketchBlock.FillPinByPin(p, pin);
				if (p.Parent != this)
				{
					p.Parent.FillPinsbyHMI();
				}
			}
			next = this.GetPin("Xc");
			SketchBlock.FillPinByPin(next, pin);
			foreach (RalroVio.Pin p in next)
			{
				SketchBlock.FillPinByPin(p, pin);
				if (p.Parent != this)
				{
					p.Parent.FillPinsbyHMI();
				}
			}
		}
		#endregion
	}
}
