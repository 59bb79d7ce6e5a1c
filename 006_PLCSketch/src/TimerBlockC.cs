/*
 * Timer blocks keep their settings in a 13-byte configuration record: flag byte 0, time-base byte
 * 1, then slots for IN, setpoint, RESET and OUT. TimerType picks the image and ISC, while TBase
 * and SPType edit bytes 1 and 0 directly. AnalyzePinAndFillCfgBuffer rewrites the flags and slots
 * from the current pins. GetProperties derives an elapsed-time property whose scaling formula
 * comes from byte 1. GenerateHMINode builds HMI nodes from that property, and adds a writable T
 * node only when the setpoint comes from a pin.
 */
using System;
using System.Windows.Forms;
using System.ComponentModel;
using System.Globalization;
using System.Collections;

using LorleLor;
using LorleLor.Serialization;

using RalroVio;
using RalroVio.Controls;

namespace PLCSketch
{
	[LorleLor.Serialization.FileVersion("CFG_V01")]
	public class TimerBlockC: CodeBlockc
	{
		/// <summary>
		/// Sub codes placed in HMI node IDs: 1 for the setpoint node and 2 for elapsed time; the
		/// group itself uses 0.
		/// </summary>
		public enum TIMER_SUBIDS { CODE_T = 1, CODE_TE };

		public enum TimerTypes  { Type01 = 0, Type02, Type03 };

		private const int CONFIG_BUFFER = 13;
		private TimerTypes m_timertype;

		/// <summary>
		/// When pin T is hidden, this value itself, not an address, is written into the setpoint
		/// slot at bytes 5–6. Only its low 16 bits reach the record.
		/// </summary>
		[BinSerializable(300)]
		public int Setpoint;

		/// <summary>
		/// Each type sets its image and the primitive module's ISC: Type01 gives 3, Type02 gives 4,
		/// and anything else gives 5. The setter never touches ConfigurationBuffer, so it can run
		/// before the buffer exists.
		/// </summary>
		[BinSerializable(301)]
		public TimerTypes TimerType 
		{
			get { return m_timertype; }
			set 
			{
				m_timertype = value;
				if (value == TimerTypes.Type01) 
				{
					this.ImageResource = "IMG_TIMER_01";
					this.PrimitiveModule.ISC =3;
				}
				else if(value==TimerTypes.Type02) 
				{
					this.ImageResource = "IMG_TIMER_02";
					this.PrimitiveModule.ISC =4;
				}
				else 
				{
					this.ImageResource = "IMG_TIMER_03";
					this.PrimitiveModule.ISC =5;
				}
			}
		}
		public override bool VariableWorkBuffer() { return true; }
		public override bool VariableBackupWorkBuffer() { return true;}
		/// <summary>
		/// Three units of variable working buffer, none for backup.
		/// </summary>
		public override int LenVariableWorkBuffer() { return 3;}
		public override int LenVariableBackupWorkBuffer() { return 0;}

		/// <summary>
		/// Changing pin T's type also rewrites bit 4 (0x10) of byte 0: set for CANONICAL_INT,
		/// cleared otherwise. AnalyzePinAndFillCfgBuffer later sets this bit again whenever T is
		/// visible.
		/// </summary>
		public Pin.Types SPType
		{
			get { return GetPin("T").Type; }
			set 
			{
				GetPin("T").Type = value;
				PrimitiveModule.ConfigurationBuffer[0] &= 0xEF;
				if (value == Pin.Types.CANONICAL_INT)
					PrimitiveModule.ConfigurationBuffer[0] |= 0x10;
			}
		}

		public enum TimeBases { T_20ms, T_40ms, T_80ms, T_160ms, T_320ms, T_640ms, T_1280ms, T_2560ms };

		/// <summary>
		/// Byte 1 holds a one-hot time-base code, so multiplying it by 20 gives the period. For
		/// example 0x04 (T_80ms) gives 80 ms, 0x80 gives 2560 ms, and a zero byte gives 0.
		/// </summary>
		public int Milliseconds() { return PrimitiveModule.ConfigurationBuffer[1] * 20;}
		
		public int BaseMilliseconds() { return 20;}
		
		
		/// <summary>
		/// Maps between the enum and the one-hot code in byte 1 (T_20ms = 0x01 up to T_2560ms =
		/// 0x80). Any other stored value, including 0 in a fresh buffer, reads back as T_20ms. The
		/// setter leaves the byte unchanged for an out-of-range enum.
		/// </summary>
		public TimeBases TBase 
		{ 
			get 
			{ 
				switch (this.PrimitiveModule.ConfigurationBuffer[1]) 
				{
					case 0x01:
						return TimeBases.T_20ms;
					case 0x02:
						return TimeBases.T_40ms;
					case 0x04:
						return TimeBases.T_80ms;
					case 0x08:
						return TimeBases.T_160ms;
					case 0x10:
						return TimeBases.T_320ms;
					case 0x20:
						return TimeBases.T_640ms;
					case 0x40:
						return TimeBases.T_1280ms;
					case 0x80:
						return TimeBases.T_2560ms;
					default:
						return TimeBases.T_20ms;
				} 
			}
			set 
			{
				switch (value) 
				{
					case TimeBases.T_20ms:
						this.PrimitiveModule.ConfigurationBuffer[1] = 0x01;
						break;
					case TimeBases.T_40ms:
						this.PrimitiveModule.ConfigurationBuffer[1] = 0x02;
						break;
					case TimeBases.T_80ms:
						this.PrimitiveModule.ConfigurationBuffer[1] = 0x04;
						break;
					case TimeBases.T_160ms:
						this.PrimitiveModule.ConfigurationBuffer[1] = 0x08;
						break;
					case TimeBases.T_320ms:
						this.PrimitiveModule.ConfigurationBuffer[1] = 0x10;
						break;
					case TimeBases.T_640ms:
						this.PrimitiveModule.ConfigurationBuffer[1] = 0x20;
						break;
					case TimeBases.T_1280ms:
						this.PrimitiveModule.ConfigurationBuffer[1] = 0x40;
						break;
					case TimeBases.T_2560ms:
						this.PrimitiveModule.ConfigurationBuffer[1] = 0x80;
						break;
					default:
						break;
				}	
			}
		}

		/// <summary>
		/// Bit 3 (0x08) of byte 0; the mask 0xF7 clears only that bit.
		/// </summary>
		public bool SPinternal 
		{
			get 
			{
				if ((this.PrimitiveModule.ConfigurationBuffer[0] & 0x08) != 0) return true;
				else return false;
			}
			set 
			{
				if (value == true) this.PrimitiveModule.ConfigurationBuffer[0] |=  0x08;
				else this.PrimitiveModule.ConfigurationBuffer[0] &= 0xF7;
			}
		}

		public int AddressIN
		{
			set 
			{
				byte[] ba;
			    				
				int m = 2;
				ba = BitConverter.GetBytes(value);
				this.PrimitiveModule.ConfigurationBuffer[m] = ba[0];
				this.PrimitiveModule.ConfigurationBuffer[m+1] = ba[1];
			}
		}

		public byte MaskIN 
		{ 
			set 
			{
				this.PrimitiveModule.ConfigurationBuffer[4] = (byte)(0x01 << value); 
			}
		}

		/// <summary>
		/// This slot has no mask byte: it holds either pin T's address or the Setpoint value.
		/// </summary>
		public int AddressSP
		{
			set 
			{
				byte[] ba;
			    				
				int m = 5;
				ba = BitConverter.GetBytes(value);
				this.PrimitiveModule.ConfigurationBuffer[m] = ba[0];
				this.PrimitiveModule.ConfigurationBuffer[m+1] = ba[1];
			}
		}

		public int AddressReset
		{
			set 
			{
				byte[] ba;
			    				
				int m = 7;
				ba = BitConverter.GetBytes(value);
				this.PrimitiveModule.ConfigurationBuffer[m] = ba[0];
				this.PrimitiveModule.ConfigurationBuffer[m+1] = ba[1];			}
		}

		public byte MaskReset 
		{ 
			set 
			{ 				
				this.PrimitiveModule.ConfigurationBuffer[9] = (byte)(0x01 << value); 
			}
		}

		public int AddressOut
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

		public byte MaskOut 
		{ 
			set 
			{ 
				this.PrimitiveModule.ConfigurationBuffer[12] = (byte)(0x01 << value); 
			}
		}
		
		/// <summary>
		/// TimerType is assigned before the buffer exists, which works because its setter touches
		/// only the image and ISC. TBase must follow the allocation since it writes byte 1, which
		/// gives an 80 ms base by default.
		/// </summary>
		public TimerBlockC()
		{
			TimerType = TimerTypes.Type01;

			this.PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];
			TBase = TimeBases.T_80ms;
			this.PrimitiveModule.ISC = 3;
			this.Mask = 0x00;
			this.MaskAddress = 0x00;
			this.TimeToRun = 100;
			this.Cycles = 0;
			this.QuantumTime = 0;
			this.StackSegment = 0;
			this.Help1 = "intro_timers.htm";
			this.Help2 = "configuration_timers.htm";
			this.Help3 = "";
		}

		/// <summary>
		/// RESET and T start hidden, so a fresh timer uses the internal Setpoint of 1000 and a
		/// dummy reset. The final TimerType assignment sets ImageResource and ISC from type,
		/// replacing whatever the preceding if statements chose.
		/// </summary>
		public static TimerBlockC CreateForLibrary(TimerTypes type)
		{
			TimerBlockC tb = new TimerBlockC();
			
			tb.Pins = new ArrayList();
			tb.Pins.Clear();

			tb.Pins.Add(new Pin("IN", Pin.Types.BIT, false, 1, 0, Pin.PinType.THInput));
			tb.Pins.Add(new Pin("RESET", Pin.Types.BIT, false, 3, 0, Pin.PinType.NHInput|Pin.PinType.Negative));
			tb.Pins.Add(new Pin("T", Pin.Types.CANONICAL_INT, false,2, 0, Pin.PinType.NHInput));
			tb.Pins.Add(new Pin("OUT", Pin.Types.BIT, true, 2, 4, Pin.PinType.NHInput));
			tb.BlockShape = Drawable.BlockShapes.BalloonLeft;
			tb.Name = "Timer?";
			tb.GetPin("RESET").Hide  = true;
			tb.GetPin("T").Hide  = true;
			if (type == TimerTypes.Type01) 
				tb.ImageResource = "IMG_TIMER_01";
			if (type == TimerTypes.Type02) 
				tb.ImageResource = "IMG_TIMER_02";
			else 
				tb.ImageResource = "IMG_TIMER_03";

			tb.TimerType = type;
			tb.Identifier = 102;
			tb.Setpoint = 1000;
			return tb;
		}

		public override bool HasProperties() { return true;}
		/// <summary>
		/// Elapsed time "Te" is read from working-buffer offset 1 as a read-only integer from 0 to
		/// 65535. Both formulas embed the current base period. With byte 1 = 0x04, Formula is
		/// "Me/1000*80" and InvFormula is "Me*1000/80". The strings reflect TBase at call time, so
		/// TBase must be set before this is called.
		/// </summary>
		public override System.Collections.ArrayList GetProperties()
		{
				System.Collections.ArrayList al = new System.Collections.ArrayList();
				
				Property tc = new Property();
				tc.MemoryArea = Property.MemoryAreas.WORKBUFFER_AREA;
				tc.Name = "Te";
				tc.Address = 1;
				tc.Type = Pin.Types.CANONICAL_INT;
				tc.Remark = App.Resources.GetString("STRING_BLOCK_TIMER_TIMEELAPSED");
				tc.EU = "sec";
				tc.Digits = 2;
				tc.MinValue = 0;
				tc.MaxValue = 65535;
				tc.ReadOnly = true;
				tc.Formula = "Me/1000*" + (PrimitiveModule.ConfigurationBuffer[1]*BaseMilliseconds()).ToString(CultureInfo.InvariantCulture);		
				tc.InvFormula = "Me*1000" + "/" + (PrimitiveModule.ConfigurationBuffer[1]*BaseMilliseconds()).ToString(CultureInfo.InvariantCulture);		
				
				al.Add(tc);
				return al;
		}

		/// <summary>
		/// Sampling time is fixed at 20 × 50 = 1000 ms, whatever TBase is.
		/// </summary>
		public override HMINodeGroup GenerateHMINode(PLC plc, bool page, HMI.ExportTypes type)
		{
			HMINodeGroup group = new HMINodeGroup(this.Name);

			HMINode.HMIID_SetPLCCode(ref group.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref group.HMIID, this.UniqueID);
			HMINode.HMIID_SetSubCode(ref group.HMIID, 0);
			
			group.Category = HMI.Categories.TIMER_NODE; 
			group.Syncronize = true;

			int samplingtime = BaseMilliseconds() * 50;

			group.Export = true;

			HMIAnalogNode node;
			// Only an external setpoint (pin T shown) gets a read-write T node. The node starts
			// from the Te property, then overrides its name, rights, remark, digits and type with
			// pin T's values, and it is not exported.
			if(!this.SPinternal)
			{
				Pin pn = this.GetPin("T");

				node = new HMIAnalogNode();
			
				HMINode.HMIID_SetPLCCode(ref node.HMIID, plc.UniqueID);
				HMINode.HMIID_SetBlockCode(ref node.HMIID, this.UniqueID);
				HMINode.HMIID_SetSubCode(ref node.HMIID, (byte)TIMER_SUBIDS.CODE_T);
				
				node.Export = false;
				node.FillFromProperty(GetProperties("Te"));
				node.Name = "T";
				node.AccessRights = HMI.AccessRights.READWRITE;
				node.Remark = App.Resources.GetString("STRING_BLOCK_TIMER_TIMEOUT");
				node.SamplingTime = samplingtime;
				node.Digits = 1;
				node.Code = plc.Code;
				node.Type = pn.Type;
				group.AddNode(node);
			}

			// The elapsed-time node is always added and exported, carrying the PLC's code.
			node = new HMIAnalogNode();
			
			HMINode.HMIID_SetPLCCode(ref node.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref node.HMIID, this.UniqueID);
			HMINode.HMIID_SetSubCode(ref node.HMIID, (byte)TIMER_SUBIDS.CODE_TE);
			
			node.Export = true;
			node.FillFromProperty(GetProperties("Te"));
			node.Code = plc.Code;
			node.AccessRights = HMI.AccessRights.READABLE;
			node.CanonicalType = Pin.Types.NUMERIC;
			node.Digits = 1;
			// Elapsed time sits one word past the start of the working buffer.
			node.Address = this.PrimitiveModule.WorkingBufferAddress+1;
			node.SamplingTime = samplingtime;
			if (type == HMI.ExportTypes.OPC_DATABASETELE)
				FillBlockAnalogNodeXaml(node, type, this);
			else
				FillBlockAnalogNodeXaml(node, type, this);
			group.AddNode(node);

			group.DisplayString = group.Name;
			// StartData1 places the value after the standard display string in a field 40 or 20
			// wide. A 12-character string gives 28 on a page and 8 otherwise; a string longer than
			// the width gives a negative start.
			foreach (HMINode hn in group.Nodes) 
			{
				string s;
				s = hn.GetStandardDisplayString() ;
				hn.DisplayString = hn.Name;
				if (page) hn.StartData1 = 40-s.Length;
				else hn.StartData1 = 20-s.Length;		
			}
			return group;
		}

		/// <summary>
		/// The mask 0xE8 clears bits 0, 1, 2 and 4 of byte 0 and keeps bit 3, which SPinternal
		/// rewrites from T's visibility just below.
		/// </summary>
		public override void AnalyzePinAndFillCfgBuffer()
		{
			GetPLC();
			MultipleRun = 0;

			this.PrimitiveModule.ConfigurationBuffer[0] &= 0xE8;
			
			Pin p = GetPin("IN");
			AddressIN = p.AbsoluteAddress;
			MaskIN = p.Bit;
			// Bit 0 marks a negated IN pin.
			if ((p.Shape & Pin.PinType.Negative) != 0) 
				this.PrimitiveModule.ConfigurationBuffer[0] |= 0x01;

			p = GetPin("T");
			SPinternal = p.Hide;
			if (SPinternal == true) 
			{
				AddressSP = this.Setpoint;
			}
			else 
			{
				// Bit 4 (16) marks an external setpoint, read from pin T's address.
				this.PrimitiveModule.ConfigurationBuffer[0] |= 16;
				AddressSP = p.AbsoluteAddress;
			} 

			p = GetPin("RESET");
			if (p.Hide == false) 
			{
				AddressReset = p.AbsoluteAddress;
				MaskReset = p.Bit;
				// Bit 1 is set only for a visible RESET whose shape is exactly NHInput, without
				// Negative.
				if (p.Shape == Pin.PinType.NHInput) 
					this.PrimitiveModule.ConfigurationBuffer[0] |= 2;
			}
			else 
			{
				// A hidden RESET is rebound on the Pin itself to the dummy-true source with a
				// negated shape, and bit 1 stays clear.
				p.Shape = Pin.PinType.NHInput|Pin.PinType.Negative;
				p.AbsoluteAddress = CodeBlock.DummyTrueAddress;
				p.Bit = CodeBlock.DummyTrueBit;
				AddressReset = p.AbsoluteAddress;
				MaskReset = p.Bit;
			}

			p = GetPin("OUT");
			AddressOut = p.AbsoluteAddress;
			MaskOut = p.Bit;
			// Bit 2 marks an OUT whose shape is exactly NHInput|Negative; any other combination
			// leaves it clear.
			if (p.Shape == (Pin.PinType.NHInput|Pin.PinType.Negative)) 
				this.PrimitiveModule.ConfigurationBuffer[0] |= 4;
		}
				
	}
}
