/*
 * Configures a timer block through a 26-byte buffer. Byte 8 holds flags, byte 9 a power-of-two
 * time multiplier, bytes 10 to 24 the IN, setpoint, RESET and OUT fields, and byte 25 the setpoint
 * type. TimerType chooses icon and ISC, TBase sets time base and multiplier, and
 * AnalyzePinAndFillCfgBuffer writes pin addresses and masks, choosing a reset source when RESET is
 * hidden. GetProperties and GenerateHMINode derive elapsed-time scaling and HMI nodes from the
 * same byte 9 and time-base bit, so they follow whatever TBase last stored.
 */
using System;
using System.Collections;
using System.Text;
using LorleLor;
using LorleLor.Serialization;
using SelriVo.Runtime;
using RalroVio.Controls;

namespace PLCSketch
{
	[FileVersion ("CFG_V01")]
	public class TimerBlock : CodeBlock
	{
		private const int CONFIG_BUFFER = 26;

		/// <summary>
		/// Sub-codes that tell the setpoint node (1) from the elapsed-time node (2) within the
		/// block's HMI group.
		/// </summary>
		public enum TIMER_SUBIDS {CODE_T = 1, CODE_TE = 2};
		public enum TimerTypes {Type01 = 0, Type02 = 1, Type03 = 2};

		private TimerTypes m_timertype = TimerTypes.Type01;

		/// <summary>
		/// Values 0 to 7 use the 20 ms base and 8 to 15 the 100 ms base, each with multiplier 1, 2,
		/// 4 up to 128; the enum number itself is never stored.
		/// </summary>
		public enum TimeBases
		{
			T_20ms 		= 0,
			T_40ms 		= 1,
			T_80ms 		= 2,
			T_160ms 	= 3,
			T_320ms 	= 4,
			T_640ms 	= 5,
			T_1280ms 	= 6,
			T_2560ms 	= 7,
			T_100ms 	= 8,
			T_200ms 	= 9,
			T_400ms 	= 10,
			T_800ms 	= 11,
			T_1600ms 	= 12,
			T_3200ms 	= 13,
			T_6400ms 	= 14,
			T_12800ms 	= 15
		}

		/// <summary>
		/// Each type maps to its own ISC of 3, 4 or 5; any value other than Type01 or Type02 takes
		/// the Type03 branch.
		/// </summary>
		[BinSerializable (301)]
		public TimerTypes TimerType
		{
			get
			{
				return m_timertype;
			}
			set
			{
				m_timertype = value;
				if (value == TimerTypes.Type01)
				{
					ImageResource = "IMG_TIMER_01";
					PrimitiveModule.ISC = 3;
				}
				else if (value == TimerTypes.Type02)
				{
					ImageResource = "IMG_TIMER_02";
					PrimitiveModule.ISC = 4;
				}
				else 
				{
					ImageResource = "IMG_TIMER_03";
					PrimitiveModule.ISC = 5;
				}
			}
		}

		/// <summary>
		/// Reads and writes the T pin's type, so the T pin must exist; byte 25's low two bits get 2
		/// for INT, 1 for DINT and 0 for any other type.
		/// </summary>
		public RalroVio.Controls.Pin.Types SPType
		{
			get
			{
				return GetPin ("T").Type;
			}
			set
			{
				GetPin ("T").Type = value;
				PrimitiveModule.ConfigurationBuffer [25] &= 0xFC;
				if (value == RalroVio.Controls.Pin.Types.INT)
				{
					PrimitiveModule.ConfigurationBuffer [25] |= 0x02;
				}
				else if (value == RalroVio.Controls.Pin.Types.DINT)
				{
					PrimitiveModule.ConfigurationBuffer [25] |= 0x01;
				}
			}
		}
		/// <summary>
		/// Used as the setpoint value itself when the T pin is hidden; pin analysis writes its low
		/// three bytes into the SP field.
		/// </summary>
		[BinSerializable (300)]
		public int Setpoint;

		/// <summary>
		/// Multiplier times base: byte 9 = 8 gives 800 ms with bit 4 set and 160 ms with it clear.
		/// </summary>
		public int Milliseconds ()
		{
			if ((PrimitiveModule.ConfigurationBuffer [8] & (1 << 4)) != 0)
			{
				return (PrimitiveModule.ConfigurationBuffer [9]*100);
			}
			else
			{
				return (PrimitiveModule.ConfigurationBuffer [9]*20);
			}
		}

		/// <summary>
		/// Bit 4 of byte 8 selects the 100 ms base; clear means 20 ms.
		/// </summary>
		public int BaseMilliseconds ()
		{
			if ((PrimitiveModule.ConfigurationBuffer [8] & (1 << 4)) != 0)
			{
				return 100;
			}
			else
			{
				return 20;
			}
		}

		public TimeBases TBase
		{
			get
			{
				if ((PrimitiveModule.ConfigurationBuffer [8] & (1 << 4)) != 0)
				{
					switch (PrimitiveModule.ConfigurationBuffer [9])
					{
						case 1:
							return TimeBases.T_100ms;

						case 2:
							return TimeBases.T_200ms;

						case 4:
							return TimeBases.T_400ms;

						case 8:
							return TimeBases.T_800ms;

						case 16:
							return TimeBases.T_1600ms;

						case 32:
							return TimeBases.T_3200ms;

						case 64:
							return TimeBases.T_6400ms;

						case 128:
							return TimeBases.T_12800ms;
					}
				}
				else
				{
					switch (PrimitiveModule.ConfigurationBuffer [9])
					{
						case 1:
							return TimeBases.T_20ms;

						case 2:
							return TimeBases.T_40ms;

						case 4:
							return TimeBases.T_80ms;

						case 8:
							return TimeBases.T_160ms;

						case 16:
							return TimeBases.T_320ms;

						case 32:
							return TimeBases.T_640ms;

						case 64:
							return TimeBases.T_1280ms;

						case 128:
							return TimeBases.T_2560ms;
					}
				}

				// A multiplier that is not a single power of two, such as 0 or 3, reads back as
				// T_100ms whatever bit 4 says.
				return TimeBases.T_100ms;
			}
			set
			{
				// Each case sets or clears bit 4 and stores the one-hot multiplier in byte 9;
				// T_3200ms, for instance, sets bit 4 and stores 0x20, and 32 × 100 = 3200.
				switch (value)
				{
					case TimeBases.T_100ms:
						PrimitiveModule.ConfigurationBuffer[8] |= 1 << 4;
						PrimitiveModule.ConfigurationBuffer[9] = 0x01;
						break;

					case TimeBases.T_20ms:
						PrimitiveModule.ConfigurationBuffer[8] &= 0xFF & ~(1 << 4);
						PrimitiveModule.ConfigurationBuffer[9] = 0x01;
						break;

					case TimeBases.T_200ms:
						PrimitiveModule.ConfigurationBuffer[8] |= 1 << 4;
						PrimitiveModule.ConfigurationBuffer[9] = 0x02;
						break;

					case TimeBases.T_40ms:
						PrimitiveModule.ConfigurationBuffer[8] &= 0xFF & ~(1 << 4);
						PrimitiveModule.ConfigurationBuffer[9] = 0x02;
						break;

					case TimeBases.T_400ms:
						PrimitiveModule.ConfigurationBuffer[8] |= 1 << 4;
						PrimitiveModule.ConfigurationBuffer[9] = 0x04;
						break;

					case TimeBases.T_80ms:
						PrimitiveModule.ConfigurationBuffer[8] &= 0xFF & ~(1 << 4);
						PrimitiveModule.ConfigurationBuffer[9] = 0x04;
						break;

					case TimeBases.T_800ms:
						PrimitiveModule.ConfigurationBuffer[8] |= 1 << 4;
						PrimitiveModule.ConfigurationBuffer[9] = 0x08;
						break;

					case TimeBases.T_160ms:
						PrimitiveModule.ConfigurationBuffer[8] &= 0xFF & ~(1 << 4);
						PrimitiveModule.ConfigurationBuffer[9] = 0x08;
						break;

					case TimeBases.T_1600ms:
						PrimitiveModule.ConfigurationBuffer[8] |= 1 << 4;
						PrimitiveModule.ConfigurationBuffer[9] = 0x10;
						break;

					case TimeBases.T_320ms:
						PrimitiveModule.ConfigurationBuffer[8] &= 0xFF & ~(1 << 4);
						PrimitiveModule.ConfigurationBuffer[9] = 0x10;
						break;

					case TimeBases.T_3200ms:
						PrimitiveModule.ConfigurationBuffer[8] |= 1 << 4;
						PrimitiveModule.ConfigurationBuffer[9] = 0x20;
						break;

					case TimeBases.T_640ms:
						PrimitiveModule.ConfigurationBuffer[8] &= 0xFF & ~(1 << 4);
						PrimitiveModule.ConfigurationBuffer[9] = 0x20;
						break;

					case TimeBases.T_6400ms:
						PrimitiveModule.ConfigurationBuffer[8] |= 1 << 4;
						PrimitiveModule.ConfigurationBuffer[9] = 0x40;
						break;

					case TimeBases.T_1280ms:
						PrimitiveModule.ConfigurationBuffer[8] &= 0xFF & ~(1 << 4);
						PrimitiveModule.ConfigurationBuffer[9] = 0x40;
						break;

					case TimeBases.T_12800ms:
						PrimitiveModule.ConfigurationBuffer[8] |= 1 << 4;
						PrimitiveModule.ConfigurationBuffer[9] = 0x80;
						break;

					case TimeBases.T_2560ms:
						PrimitiveModule.ConfigurationBuffer[8] &= 0xFF & ~(1 << 4);
						PrimitiveModule.ConfigurationBuffer[9] = 0x80;
						break;
				}

			}
		}

		/// <summary>
		/// Bit 3 of byte 8: set when the SP field holds a constant setpoint, clear when it holds
		/// the T pin's address.
		/// </summary>
		public bool SPinternal
		{
			get
			{
				if ((PrimitiveModule.ConfigurationBuffer[8] & (1 << 3)) != 0)
					return true;
				else
					return false;
			}
			set
			{
				if (value == true)
					PrimitiveModule.ConfigurationBuffer[8] |= 1 << 3;
				else
					PrimitiveModule.ConfigurationBuffer[8] &= 0xFF & ~(1 << 3);
			}
		}

		/// <summary>
		/// TBase writes into the buffer, so it must follow the allocation; TimerType only touches
		/// icon and ISC and can run before it.
		/// </summary>
		public TimerBlock () : base ()
		{
			TimerType = TimerTypes.Type01;

			PrimitiveModule.ConfigurationBuffer = new byte [CONFIG_BUFFER];

			TBase = TimeBases.T_100ms;

			PrimitiveModule.ISC = 3;
			Mask = 0;
			MaskAddress = 0;
			TimeToRun = 100;
			Cycles = 0;
			QuantumTime = 0;
			StackSegment = 0;

			Help1 = "intro_timers.htm";
			Help2 = "configuration_timers.htm";
			Help3 = "";
		}

		/// <summary>
		/// IN address in bytes 10 to 12, the first three bytes BitConverter returns.
		/// </summary>
		public int AddressIN
		{
			set
			{
				int position = 10;
				byte[] b = BitConverter.GetBytes (value);

				PrimitiveModule.ConfigurationBuffer [position + 0] = b [0];
				PrimitiveModule.ConfigurationBuffer [position + 1] = b [1];
				PrimitiveModule.ConfigurationBuffer [position + 2] = b [2];
			}
		}

		/// <summary>
		/// One-hot mask for IN in byte 13.
		/// </summary>
		public byte MaskIN
		{
			set
			{
				PrimitiveModule.ConfigurationBuffer [13] = (byte) (1 << value);
			}	
		}

		/// <summary>
		/// SP field in bytes 14 to 16, holding either an address or the constant setpoint; on a
		/// little-endian host a setpoint of 1000 is stored as E8 03 00, and values above 16,777,215
		/// lose their top byte.
		/// </summary>
		public int AddressSP
		{
			set
			{
				int position = 14;
				byte[] b = BitConverter.GetBytes (value);

				PrimitiveModule.ConfigurationBuffer [position + 0] = b [0];
				PrimitiveModule.ConfigurationBuffer [position + 1] = b [1];
				PrimitiveModule.ConfigurationBuffer [position + 2] = b [2];
			}
		}

		/// <summary>
		/// Reset address in bytes 17 to 19, directly after the SP field with no mask byte between
		/// them.
		/// </summary>
		public int AddressReset
		{
			set
			{
				int position = 17;
				byte[] b = BitConverter.GetBytes (value);

				PrimitiveModule.ConfigurationBuffer [position + 0] = b [0];
				PrimitiveModule.ConfigurationBuffer [position + 1] = b [1];
				PrimitiveModule.ConfigurationBuffer [position + 2] = b [2];
			}
		}

		/// <summary>
		/// Reset mask in byte 20.
		/// </summary>
		public byte MaskReset
		{
			set
			{
				PrimitiveModule.ConfigurationBuffer [20] = (byte) (1 << value);
			}	
		}

		/// <summary>
		/// OUT address in bytes 21 to 23.
		/// </summary>
		public int AddressOut
		{
			set
			{
				int position = 21;
				byte[] b = BitConverter.GetBytes (value);

				PrimitiveModule.ConfigurationBuffer [position + 0] = b [0];
				PrimitiveModule.ConfigurationBuffer [position + 1] = b [1];
				PrimitiveModule.ConfigurationBuffer [position + 2] = b [2];
			}
		}

		/// <summary>
		/// OUT mask in byte 24, just before the setpoint type byte.
		/// </summary>
		public byte MaskOut
		{
			set
			{
				PrimitiveModule.ConfigurationBuffer [24] = (byte) (1 << value);
			}	
		}

		/// <summary>
		/// Template with IN, RESET, T and OUT pins; RESET and T start hidden, so a new timer uses
		/// the internal Setpoint of 1000 and an implicit reset chosen during pin analysis.
		/// </summary>
		public static TimerBlock CreateForLibrary (TimerBlock.TimerTypes type)
		{
			TimerBlock b = new TimerBlock ();

			b.Pins = new System.Collections.ArrayList ();
			b.Pins.Clear ();

			b.Pins.Add (new Pin (
				"IN", 
				Pin.Types.NONE, 
				false, 
				1, 
				0, 
				Pin.PinType.NINPUT));

			b.Pins.Add (new Pin (
				"RESET", 
				Pin.Types.NONE, 
				false, 
				3, 
				0, 
				Pin.PinType.OINPUT));

			b.Pins.Add (new Pin (
				"T", 
				Pin.Types.DINT, 
				false, 
				2, 
				0, 
				Pin.PinType.INPUT));

			b.Pins.Add (new Pin (
				"OUT", 
				Pin.Types.NONE, 
				true, 
				2, 
				4, 
				Pin.PinType.INPUT));			

			b.BlockShape = RalroVio.Controls.Drawable.BlockShapes.PENTAGONLEFTHIGHER;
			b.Name = "Timer?";

			b.GetPin ("RESET").Hide = true;
			b.GetPin ("T").Hide = true;

			if (type == TimerTypes.Type01)
				b.ImageResource = "IMG_TIMER_01";
			if (type == TimerTypes.Type02)
				b.ImageResource = "IMG_TIMER_02";
			else
				b.ImageResource = "IMG_TIMER_03";
			
			// Assigning TimerType sets the final icon and the ISC for the chosen type.
			b.TimerType = type;

			b.Identifier = 102;
			b.Setpoint = 1000;

			return b;
		}		

		public override bool HasProperties ()
		{
			return true;
		}

		/// <summary>
		/// Builds one read-only Te property at address 1 of the work backup area; the formulas
		/// scale by byte 9 times the base, so with T_200ms (2 × 100) they read Me/1000*200 and
		/// Me*1000/200.
		/// </summary>
		public override System.Collections.ArrayList GetProperties ()
		{
			System.Collections.ArrayList l = new System.Collections.ArrayList ();

			Property p = new Property ();
			p.MemoryArea = Property.MemoryAreas.WORKBACKUPBUFFER_AREA;
			p.Name = "Te";
			p.Address = 1;
			p.Type = Pin.Types.UDINT;
			p.Remark = App.Resources.GetString ("STRING_BLOCK_TIMER_TIMEELAPSED");
			p.EU = "sec";
			p.Digits = 2;
			p.MinValue = 0;
			p.MaxValue = 4294967295;
			p.ReadOnly = true;
			p.Formula = "Me/1000*" + (PrimitiveModule.ConfigurationBuffer [9] * BaseMilliseconds ());
			p.InvFormula = "Me*1000/" + (PrimitiveModule.ConfigurationBuffer [9] * BaseMilliseconds ());

			l.Add (p);

			return l;
		}			

		/// <summary>
		/// Builds a group holding an optional setpoint node and the elapsed-time node, each
		/// identified by PLC, block and sub-code.
		/// </summary>
		public override HMINodeGroup GenerateHMINode (PLC plc, bool page, HMI.ExportTypes type)
		{
			// Group for timer block
			HMINodeGroup group = new HMINodeGroup (Name);

			// Code for this block
			HMINode.HMIID_SetPLCCode (ref group.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode (ref group.HMIID, UniqueID);
			HMINode.HMIID_SetSubCode (ref group.HMIID, 0);

			group.Category = HMI.Categories.TIMER_NODE;
			group.Syncronize = true;

			// Fifty base ticks: 5000 for the 100 ms base, 1000 for the 20 ms base.
			int suggestedsampling = BaseMilliseconds () * 50;

			group.Export = true;
			HMIAnalogNode node;

			// Setpoint
			if (SPinternal == false)
			{
				// A setpoint node exists only when the setpoint comes from the T pin, and it takes
				// that pin's type.
				Pin spp = GetPin ("T");

				node = new HMIAnalogNode ();
				HMINode.HMIID_SetPLCCode (ref node.HMIID, plc.UniqueID);
				HMINode.HMIID_SetBlockCode (ref node.HMIID, UniqueID);
				HMINode.HMIID_SetSubCode (ref node.HMIID, (int) TIMER_SUBIDS.CODE_T);
				node.Export = false;
				node.FillFromProperty (GetProperties ("Te"));
				node.Name = "T";
				node.AccessRights = HMI.AccessRights.READWRITE;
				node.Remark = App.Resources.GetString ("STRING_BLOCK_TIMER_TIMEOUT");
				node.SamplingTime = suggestedsampling;
				node.Digits = 1;
				node.Code = plc.Code;
				node.Type = spp.Type;
				group.AddNode (node);
			}

			// Timer elapsed
			node = new HMIAnalogNode ();
			HMINode.HMIID_SetPLCCode (ref node.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode (ref node.HMIID, UniqueID);
			HMINode.HMIID_SetSubCode (ref node.HMIID, (int) TIMER_SUBIDS.CODE_TE);
			node.Export = true;
			node.FillFromProperty (GetProperties ("Te"));
			node.Code = plc.Code;
			node.AccessRights = HMI.AccessRights.READABLE;
			node.CanonicalType = Pin.Types.TIME;
			node.Digits = 1;
			// Offset 1 matches the Address of the Te property.
			node.Address = PrimitiveModule.BackupWorkingBufferAddress + 1;
			node.SamplingTime = suggestedsampling;

			if (type == HMI.ExportTypes.OPC_DATABASETELE)
			{
				FillBlockAnalogNodeXaml (node, type, this);
			}
			else 
			{
				FillBlockAnalogNodeXaml (node, type, this);
			}

			group.AddNode (node);

			group.DisplayString = group.Name;
			// StartData1 is the space left after the standard display string in a 40-wide (page)
			// or 20-wide field: a 12-character string on a page gives 28.
			foreach (HMINode i in group.Nodes)
			{
				string ostring = i.GetStandardDisplayString ();
				i.DisplayString = i.Name;

				if (page)
					i.StartData1 = 40 - ostring.Length;
				else
					i.StartData1 = 20 - ostring.Length;
			}

			return group;
		}

		public override void		AnalyzePinAndFillCfgBuffer ()
		{		
			PLC plc = GetPLC ();

			MultipleRun = 0;
			// Mask 0x18 keeps bits 3 and 4 (setpoint source and time base) and clears the IN,
			// reset and OUT flags recomputed below.
			PrimitiveModule.ConfigurationBuffer [8] &= 0x18;

			Pin p = GetPin ("IN");
			AddressIN = p.AbsoluteAddress;
			MaskIN = p.Bit;
			// Tests for any bit shared with OINPUT rather than equality, unlike the checks on the
			// other pins.
			if ((p.Shape & Pin.PinType.OINPUT) != 0)
			{
				PrimitiveModule.ConfigurationBuffer [8] |= 1 << 0;
			}

			p = GetPin ("T");
			// A hidden T pin means the constant Setpoint goes into the SP field.
			SPinternal = p.Hide;
			if (SPinternal == true)
			{
				AddressSP = Setpoint;
			}
			else
			{
				AddressSP = p.AbsoluteAddress;
			}

			p = GetPin ("RESET");
			// A visible RESET pin supplies its own address and mask; a hidden one gets its shape
			// overwritten and a source chosen by timer type.
			if (p.Hide == false)
			{
				AddressReset = p.AbsoluteAddress;
				MaskReset = p.Bit;
			}
			else
			{
				p.Shape = Pin.PinType.OINPUT;
				if (TimerType == TimerTypes.Type01)
				{
					// Type01 resets from the IN signal itself; the reset counts as non-inverted
					// only when IN has the NOI shape.
					Pin ped = GetPin ("IN");
					if (ped.Shape == Pin.PinType.NOI)
						p.Shape = Pin.PinType.INPUT;
					else
						p.Shape = Pin.PinType.OINPUT;
					AddressReset = ped.AbsoluteAddress;
					MaskReset = ped.Bit;
				}
				else if (TimerType == TimerTypes.Type02)
				{
					p.Shape = Pin.PinType.OINPUT;
					// Type02 and Type03 share fixed reset address and bit pairs, one for
					// StandAlonePLC and another for other PLCs.
					if (plc is StandAlonePLC)
					{
						AddressReset = 1330;
						MaskReset = 0;
					}
					else
					{
						AddressReset = 193537;
						MaskReset = 4;
					}
				}
				else if (TimerType == TimerTypes.Type03)
				{
					p.Shape = Pin.PinType.OINPUT;
					if (plc is StandAlonePLC)
					{
						AddressReset = 1330;
						MaskReset = 0;
					}
					else
					{
						AddressReset = 193537;
						MaskReset = 4;
					}
				}
			}

			// Bit 1 records a non-inverted reset; hidden resets of Type02 and Type03 are OINPUT
			// and leave it clear.
			if (p.Shape == Pin.PinType.INPUT)
				PrimitiveModule.ConfigurationBuffer [8] |= 1 << 1;

			p = GetPin ("OUT");
			AddressOut = p.AbsoluteAddress;
			MaskOut = p.Bit;
			// Bit 2 marks a negated OUT.
			if (p.Shape == Pin.PinType.OINPUT)
				PrimitiveModule.ConfigurationBuffer [8] |= 1 << 2;
		}
	}
}
