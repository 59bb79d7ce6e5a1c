/*
 * Builds the 52-byte configuration buffer that a counter block stores on PrimitiveModule. The
 * constructor allocates the buffer, and CreateForLibrary adds six named pins before setting the
 * counter type. Setting the type hides or shows the UP and DW pins, picks an image and sets or
 * clears bit 0x04 of byte 20. AnalyzePinAndFillCfgBuffer later writes pin addresses and bit masks
 * into fixed slots through setter-only properties. A hidden UP, DW or RESET input gets the dummy
 * true address and bit in its slot instead.
 */
using System;

using System.Collections;
using System.Collections.Generic;
using System.Text;

using LorleLor.Serialization;

using RalroVio.Controls;
using static RalroVio.Controls.Drawable;


namespace PLCSketch
{
	[FileVersion("CFG_V01")]
	public class CounterBlockWce : CodeBlockWce
	{
		#region [Configuration buffer]
		/// <summary>
		/// Sized to end right after the last slot: AddressOut fills bytes 48..51, so 52 bytes hold
		/// every field the setters write.
		/// </summary>
		const int CONFIG_BUFFER=52;
		#endregion

		#region [Publics]
		/// <summary>
		/// Stored only as bit 0x08 of byte 8. The setter clears it with 247 (0xF7, the complement
		/// of 0x08), so the other seven bits of that byte stay as they were.
		/// </summary>
		public bool SPinternal
		{
			get
			{
				if (((PrimitiveModule.ConfigurationBuffer[8] & 0x08)>0))
					return true;
				else
					return false;
			}
			set
			{
				if (value)
				{
					PrimitiveModule.ConfigurationBuffer[8] |= 0x08;
				}
				else
				{
					PrimitiveModule.ConfigurationBuffer[8] &= 247;
				}

			}
		}

		public enum CounterTypes
		{
			UPDOWN=0,
			DOWN,
			UP
		};

		/// <summary>
		/// Only DOWN is stored in the buffer, as bit 0x04 of byte 20. UP and UPDOWN both leave that
		/// bit clear, so the getter tells them apart by whether the DW pin is hidden.
		/// </summary>
		public CounterTypes CounterType
		{
			get
			{
				if ((PrimitiveModule.ConfigurationBuffer[20] & 0x04) > 0)
				{
					return CounterTypes.DOWN;
				}
				else
				{
					if (!(GetPin("DW").Hide))
						return CounterTypes.UPDOWN;
					else
						return CounterTypes.UP;
				}
			}
			set
			{
				if (value == CounterTypes.DOWN)
				{
					// DOWN hides UP, so AnalyzePinAndFillCfgBuffer later fills the UP slot with
					// the dummy true address.
					GetPin("UP").Hide = true;
					GetPin("DW").Hide = false;
					PrimitiveModule.ConfigurationBuffer[20] |= 0x04;
					ImageResource = "IMG_COUNTER_DOWN";
				}
				else
				{
					if (value == CounterTypes.UP)
					{
						ImageResource = "IMG_COUNTER_UP";
						GetPin("DW").Hide = true;
					}
					else
					{
						ImageResource = "IMG_COUNTER_UPDOWN";
						GetPin("DW").Hide = false;
					}
					GetPin("UP").Hide = false;
					// 251 is 0xFB, which clears only bit 2 (0x04), the DOWN flag, for both UP and
					// UPDOWN.
					PrimitiveModule.ConfigurationBuffer[20] &= 251;
				}
			}
		}

		/// <summary>
		/// Each address slot copies the four bytes from BitConverter.GetBytes, in that order, into
		/// consecutive bytes; DOWN takes 29..32, next to its mask at 33.
		/// </summary>
		public int AddressDOWN
		{
			set
			{
				byte[] aux;
				int start=29;
				aux = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[start] = aux[0];
				PrimitiveModule.ConfigurationBuffer[start+1] = aux[1];
				PrimitiveModule.ConfigurationBuffer[start+2] = aux[2];
				PrimitiveModule.ConfigurationBuffer[start+3] = aux[3];
			}
		}

		/// <summary>
		/// Turns a bit index into a one-byte mask, e.g. 3 gives 1&lt;&lt;3 = 0x08. The byte cast
		/// keeps only the low eight bits, so only indices 0..7 give a nonzero mask.
		/// </summary>
		public byte MaskDOWN
		{
			set
			{
				PrimitiveModule.ConfigurationBuffer[33]=(byte) (1<<value);
			}
		}
		
		public int AddressUP
		{
			set
			{
				byte[] aux;
				int start=24;
				aux = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[start] = aux[0];
				PrimitiveModule.ConfigurationBuffer[start+1] = aux[1];
				PrimitiveModule.ConfigurationBuffer[start+2] = aux[2];
				PrimitiveModule.ConfigurationBuffer[start+3] = aux[3];
			}
		}

		public byte MaskUP
		{
			set
			{
				PrimitiveModule.ConfigurationBuffer[28]=(byte) (1<<value);
			}
		}

		/// <summary>
		/// This slot takes a uint so it can hold NULL_ADDRESS when PR is hidden. It has no mask
		/// byte, so Reset starts right after it at 38.
		/// </summary>
		public uint AddressSP
		{
			set
			{
				byte[] aux;
				int start=34;
				aux = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[start] = aux[0];
				PrimitiveModule.ConfigurationBuffer[start+1] = aux[1];
				PrimitiveModule.ConfigurationBuffer[start+2] = aux[2];
				PrimitiveModule.ConfigurationBuffer[start+3] = aux[3];
			}
		}
		
		public int AddressReset
		{
			set
			{
				byte[] aux;
				int start=38;
				aux = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[start] = aux[0];
				PrimitiveModule.ConfigurationBuffer[start+1] = aux[1];
				PrimitiveModule.ConfigurationBuffer[start+2] = aux[2];
				PrimitiveModule.ConfigurationBuffer[start+3] = aux[3];
			}
		}

		public byte MaskReset
		{
			set
			{
				PrimitiveModule.ConfigurationBuffer[42]=(byte) (1<<value);
			}
		}

		public int AddressS
		{
			set
			{
				byte[] aux;
				int start=43;
				aux = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[start] = aux[0];
				PrimitiveModule.ConfigurationBuffer[start+1] = aux[1];
				PrimitiveModule.ConfigurationBuffer[start+2] = aux[2];
				PrimitiveModule.ConfigurationBuffer[start+3] = aux[3];
			}
		}

		public byte MaskS
		{
			set
			{
				PrimitiveModule.ConfigurationBuffer[47]=(byte) (1<<value);
			}
		}
		
		public int AddressOut
		{
			set
			{
				byte[] aux;
				int start=48;
				aux = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[start] = aux[0];
				PrimitiveModule.ConfigurationBuffer[start+1] = aux[1];
				PrimitiveModule.ConfigurationBuffer[start+2] = aux[2];
				PrimitiveModule.ConfigurationBuffer[start+3] = aux[3];
			}
		}
		#endregion

		#region [Constructors]
		/// <summary>
		/// The buffer is allocated here, before any setter indexes into it, so every new instance
		/// starts with 52 zero bytes.
		/// </summary>
		public CounterBlockWce()
		{
			//Inherited property not serialized
			PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];
			PrimitiveModule.ISC = 21;
			Mask = 0;
			MaskAddress = 0;
			Cycles = 0;
			QuantumTime = 0;
			StackSegment = 0;

			Help1 = "intro_counters.htm";
			Help2 = "configuration_counters.htm";
			Help3 = "";
		}

		/// <summary>
		/// The pins are added before CounterType is set because its setter looks up UP and DW by
		/// name.
		/// </summary>
		public static CounterBlockWce CreateForLibrary(CounterTypes type)
		{
			CounterBlockWce b = new CounterBlockWce()
			{
				//Assign the pins as the descriptor attributes
				Pins=new ArrayList()
			};
			//Clear the pins and assign them specifically
			b.Pins.Clear();
			b.Pins.Add(new Pin("UP", Pin.Types.BOOL,false,0,0,Pin.PinType.ON_OFF));
			b.Pins.Add(new Pin("DW", Pin.Types.BOOL,false,1,0,Pin.PinType.ON_OFF));
			b.Pins.Add(new Pin("RESET", Pin.Types.BOOL,false,4,0,Pin.PinType.ON));
			b.Pins.Add(new Pin("PR", Pin.Types.INT,false,3,0,Pin.PinType.NONE));
			b.Pins.Add(new Pin("S", Pin.Types.BOOL,true,4,4,Pin.PinType.NONE));
			b.Pins.Add(new Pin("OUT", Pin.Types.INT,true,1,4,Pin.PinType.NONE));
			b.CounterType = type;
			b.BlockShape = Drawable.BlockShapes.SQUARE_SISM;
			//Reassign the default label with the name passed
			b.Name="Counter?";
			return b;
		}
		#endregion

		#region [CodeBlock virtuals]
		public override bool VariableWorkBuffer()
		{
			return true;
		}
		public override int LenVariableWorkBuffer()
		{
			//COUNTER=0
			return (base.LenVariableWorkBuffer());
		}
		public override bool VariableBackupWorkBuffer()
		{
			return (true);
		}
		/// <summary>
		/// Reserves 4 + 4 = 8 bytes: a uint followed by a float.
		/// </summary>
		public override int LenVariableBackupWorkBuffer()
		{
			//TCOUNTER = 8
			return (sizeof(uint)+sizeof(float));
		}
		#endregion

		#region [Static descriptor]
		public override ArrayList GetProperties()
		{
			ArrayList set = new ArrayList();
			//General properties
			set.AddRange(base.GetProperties());
			//Specific properties
			Property temp = new Property();
			// Exposes the counter as an INT at offset 0 of the backup work buffer, listed after
			// the base class's properties.
			temp.MemoryArea = Property.MemoryAreas.WORKBACKUPBUFFER_AREA;
			temp.Name = "Counter";
			temp.Address = 0; //COUNTER
			temp.Type = Pin.Types.INT;
			temp.Remark = App.Resources.GetString("STRING_BLOCK_COUNTERWCE_CNT");
			set.Add(temp);
			return set;
		}
		#endregion
		#region [CodeBlock virtual]
		/// <summary>
		/// Needs final pin addresses and bits, and the pin visibility chosen by CounterType, since
		/// a hidden pin changes what goes into its slot.
		/// </summary>
		public override void AnalyzePinAndFillCfgBuffer()
		{
			Pin p = GetPin("UP");
			if (!(p.Hide))
			{
				AddressUP = p.AbsoluteAddress;
				MaskUP = p.Bit;
			}
			else
			{
				//ADDR STATIC_TRUE DUMMY
				AddressUP = DummyTrueAddress;
				MaskUP = DummyTrueBit;
			}

			p = GetPin("DW");
			if (!(p.Hide))
			{
				AddressDOWN = p.AbsoluteAddress;
				MaskDOWN = p.Bit;
			}
			else
			{
				//ADDR STATIC_TRUE DUMMY
				AddressDOWN = DummyTrueAddress;
				MaskDOWN = DummyTrueBit;
			}
		

			// OUT gets only an address, while the boolean S also gets its mask at byte 47.
			p = GetPin("OUT");
			AddressOut=p.AbsoluteAddress;
			p = GetPin("S");
			AddressS=p.AbsoluteAddress;
			MaskS=p.Bit;
						

			// This writes bytes 24..28 a second time with the UP pin's own address and bit,
			// only when UP is visible, so the dummy values set above stay when UP is hidden.
			p = GetPin("UP");
			if (!(p.Hide))
			{
				AddressUP=p.AbsoluteAddress;
				MaskUP=p.Bit;
			}
			p = GetPin("PR");
			// A hidden PR has no address to store, so slot 34..37 gets NULL_ADDRESS rather than a
			// dummy true address.
			if (p.Hide)
			{
				AddressSP = NULL_ADDRESS;
			}
			else
			{
				AddressSP = (uint) p.AbsoluteAddress;
			}

			p = GetPin("RESET");
			if (!(p.Hide))
			{
				AddressReset=p.AbsoluteAddress;
				MaskReset=p.Bit;
			}
			else
			{
				//ADDR STATIC_TRUE DUMMY
				AddressReset=DummyTrueAddress;
				MaskReset=DummyTrueBit;
			}
				
		}
		#endregion
	}
}
