/*
 * Models a counter function block whose settings live in a 32-byte configuration buffer on
 * PrimitiveModule. Properties read or write flag bits in byte 8, and they write 24-bit addresses
 * and one-hot bit masks into fixed offsets. The UP, DW, RESET, PR, S and OUT pins built by
 * CreateForLibrary supply those values, and AnalyzePinAndFillCfgBuffer copies each pin's address
 * and bit into its slot. Hidden inputs get DummyTrueAddress and DummyTrueBit instead. CounterType
 * must be set only after the pins exist, because its getter and setter reach them through GetPin.
 */
using System;
using RalroVio.Controls;
using LorleLor.Serialization;
using System.Collections;
using System.Xml.Serialization;


namespace PLCSketch
{
	#region CounterBlock
	/// <summary>
	/// Summary description for Code Blocks
	/// </summary>
	[FileVersion( "CFG_V01" )]
	public class CounterBlock : CodeBlock
	{
		/// <summary>
		/// Size of the configuration buffer; the highest offset written is 31, the last byte of the
		/// OUT address, so every slot below fits.
		/// </summary>
		const int CONFIG_BUFFER = 32;
    
    #region Enumerations
    public enum CounterTypes { UPDOWN, DOWN, UP };
		#endregion

		#region Properties
		/// <summary>
		/// Setpoint used when the PR pin is hidden; AnalyzePinAndFillCfgBuffer then writes this
		/// number into the SP address bytes 10 to 12 in place of a pin address, so only its low 24
		/// bits reach the buffer.
		/// </summary>
		[ BinSerializable(300) ]
		public int Setpoint;

		/// <summary>
		/// The getter reports the PR pin's type, while the setter also encodes it in bits 0 and 1
		/// of byte 8: Integer gives 2, Real gives 1, and any other type leaves both bits clear.
		/// </summary>
		public Pin.Types SPType
		{
			get{ 
				return( GetPin( "PR" ).Type );

			}
			set
			{ 
				GetPin( "PR" ).Type = value;

				// Both type bits are cleared first so that switching from Real to Integer cannot
				// leave the value 3 in the field.
				this.PrimitiveModule.ConfigurationBuffer[ 8 ] &= 0xfc;

				if( value == Pin.Types.Integer )
					this.PrimitiveModule.ConfigurationBuffer[ 8 ] |= 2;
				else
					if( value == Pin.Types.Real )
						this.PrimitiveModule.ConfigurationBuffer[ 8 ] |= 1;
			}
		}
	
		/// <summary>
		/// Bit 3 of byte 8 marks the setpoint as coming from the Setpoint field instead of a wired
		/// PR pin; the setter sets it with 8 and clears it with 0xf7, keeping the other bits.
		/// </summary>
		public bool SPinternal
		{
			get{ 
				if( ( this.PrimitiveModule.ConfigurationBuffer[ 8 ] & 0x08 ) != 0 ) return( true );
				return( false );
			}
		
			set
			{
				if( value )
					this.PrimitiveModule.ConfigurationBuffer[ 8 ] |= 8;
				else
					this.PrimitiveModule.ConfigurationBuffer[ 8 ] &= 0xf7;
			}
		}

		/// <summary>
		/// The counting mode is split between bit 2 of byte 8 and pin visibility: bit 2 set means
		/// DOWN, otherwise a visible DW pin means UPDOWN and a hidden one UP. The setter keeps the
		/// bit, the pin visibility and the block image in step.
		/// </summary>
		public CounterTypes CounterType
		{
			get{ 
				if( ( this.PrimitiveModule.ConfigurationBuffer[ 8 ] & 0x04 ) != 0 )	// if its down
					return( CounterTypes.DOWN );
				if( GetPin( "DW" ).Hide == false )
					return( CounterTypes.UPDOWN );
				return( CounterTypes.UP );
			}
			set{
				// The DOWN branch returns early, so bit 2 stays set.
				if( value == CounterTypes.DOWN )
				{
					GetPin( "UP" ).Hide = true;
					GetPin( "DW" ).Hide = false;
					this.PrimitiveModule.ConfigurationBuffer[ 8 ] |= 0x04;
					ImageResource = "IMG_COUNTER_DOWN";
					return;
				}
				else if( value == CounterTypes.UP ) 
				{
					ImageResource = "IMG_COUNTER_UP";
					GetPin("DW").Hide = true;
				}
				else
				{
					ImageResource = "IMG_COUNTER_UPDOWN";
					GetPin("DW").Hide = false;
				}

				// UP and UPDOWN both need UP visible and bit 2 cleared with 0xfb, otherwise the
				// getter would still report DOWN.
				GetPin( "UP" ).Hide = false;

				this.PrimitiveModule.ConfigurationBuffer[ 8 ] &= 0xfb;
			}
		}

		/// <summary>
		/// Writes the first three bytes BitConverter gives for the value into bytes 21 to 23; on a
		/// little-endian host these are the low 24 bits, least significant first, so 0x012345
		/// becomes 45 23 01 and the top byte is dropped. The other Address setters use the same
		/// layout at their own offsets.
		/// </summary>
		public int AddressDOWN
		{
			set
			{
				int rep = 21;
				byte[] Addr24 = BitConverter.GetBytes ( value );
				this.PrimitiveModule.ConfigurationBuffer[ rep ] = Addr24[ 0 ];
				this.PrimitiveModule.ConfigurationBuffer[ rep + 1 ] = Addr24[ 1 ];
				this.PrimitiveModule.ConfigurationBuffer[ rep + 2 ] = Addr24[ 2 ];
			}
		}

		/// <summary>
		/// Stores the bit number as a one-hot mask in byte 24, so bit 3 gives 0x08; numbers of 8 or
		/// more shift past the byte and become 0 after the cast.
		/// </summary>
		public byte MaskDOWN
		{
			set{ this.PrimitiveModule.ConfigurationBuffer[ 24 ] = (byte) ( 1 << value ); }
		}

		/// <summary>
		/// UP input address in bytes 17 to 19, with its mask in byte 20.
		/// </summary>
		public int AddressUP
		{
			set
			{
				int rep = 17;
				byte[] Addr24 = BitConverter.GetBytes ( value );
				this.PrimitiveModule.ConfigurationBuffer[ rep ] = Addr24[ 0 ];
				this.PrimitiveModule.ConfigurationBuffer[ rep + 1 ] = Addr24[ 1 ];
				this.PrimitiveModule.ConfigurationBuffer[ rep + 2 ] = Addr24[ 2 ];
			}
		}

		public byte MaskUP
		{
			set{ this.PrimitiveModule.ConfigurationBuffer[ 20 ] = (byte) ( 1 << value ); }
		}

		/// <summary>
		/// SP slot in bytes 10 to 12; it holds either the PR pin address or the Setpoint value, as
		/// chosen by the internal flag.
		/// </summary>
		public int AddressSP
		{
			set
			{
				int rep = 10;
				byte[] Addr24 = BitConverter.GetBytes ( value );
				this.PrimitiveModule.ConfigurationBuffer[ rep ] = Addr24[ 0 ];
				this.PrimitiveModule.ConfigurationBuffer[ rep + 1 ] = Addr24[ 1 ];
				this.PrimitiveModule.ConfigurationBuffer[ rep + 2 ] = Addr24[ 2 ];
			}
		}

		/// <summary>
		/// Reset input address in bytes 13 to 15, with its mask in byte 16.
		/// </summary>
		public int AddressReset
		{
			set
			{
				int rep = 13;
				byte[] Addr24 = BitConverter.GetBytes ( value );
				this.PrimitiveModule.ConfigurationBuffer[ rep ] = Addr24[ 0 ];
				this.PrimitiveModule.ConfigurationBuffer[ rep + 1 ] = Addr24[ 1 ];
				this.PrimitiveModule.ConfigurationBuffer[ rep + 2 ] = Addr24[ 2 ];
			}
		}

		public byte MaskReset
		{
			set{ this.PrimitiveModule.ConfigurationBuffer[ 16 ] = (byte) ( 1 << value ); }
		}

		/// <summary>
		/// S output address in bytes 25 to 27, with its mask in byte 28.
		/// </summary>
		public int AddressS
		{
			set
			{
				int rep = 25;
				byte[] Addr24 = BitConverter.GetBytes ( value );
				this.PrimitiveModule.ConfigurationBuffer[ rep ] = Addr24[ 0 ];
				this.PrimitiveModule.ConfigurationBuffer[ rep + 1 ] = Addr24[ 1 ];
				this.PrimitiveModule.ConfigurationBuffer[ rep + 2 ] = Addr24[ 2 ];
			}
		}

		public byte MaskS
		{
			set{ this.PrimitiveModule.ConfigurationBuffer[ 28 ] = (byte) ( 1 << value ); }
		}

		/// <summary>
		/// OUT address in bytes 29 to 31; this output has no mask byte.
		/// </summary>
		public int AddressOut
		{
			set
			{
				int rep = 29;
				byte [] Addr24 = BitConverter.GetBytes ( value );
				this.PrimitiveModule.ConfigurationBuffer[ rep ] = Addr24[ 0 ];
				this.PrimitiveModule.ConfigurationBuffer[ rep + 1 ] = Addr24[ 1 ];
				this.PrimitiveModule.ConfigurationBuffer[ rep + 2 ] = Addr24[ 2 ];
			}
		}
		#endregion

		//-------------------------------------------------------
		public CounterBlock()
		{
			// A zeroed buffer means every flag and slot starts at 0 until the properties or
			// AnalyzePinAndFillCfgBuffer fill them.
			this.PrimitiveModule.ConfigurationBuffer = new byte[ CONFIG_BUFFER ];
			this.PrimitiveModule.ISC = 6;

			Mask = 0;
			MaskAddress = 0;
			Cycles = 0;
			QuantumTime = 0;
			StackSegment = 0;

			// Must supply this for each block
			Help1				= "intro_counters.htm";
			Help2				= "configuration_counters.htm";
			Help3				= "";
		}

		//-------------------------------------------------------
		/// <summary>
		/// Method to create a Counter with the given configuration
		/// which will be used in the Library
		/// </summary>
		/// <param name="type"></param>
		/// <returns></returns>
		public static CounterBlock CreateForLibrary( CounterTypes type )
		{ 
			CounterBlock counter = new CounterBlock(); 
			counter.Pins					= new ArrayList();
			counter.Pins.Clear();

			counter.Pins.Add(new Pin("UP", Pin.Types.Boolean, false, 0, 0, Pin.PinType.BigArrow) );
			counter.Pins.Add(new Pin("DW", Pin.Types.Boolean, false, 1, 0, Pin.PinType.BigArrow) );
			counter.Pins.Add(new Pin("RESET", Pin.Types.Boolean, false, 4, 0, Pin.PinType.ClosedCircle) );
			counter.Pins.Add(new Pin("PR", Pin.Types.IntegerFromPLC, false, 3, 0, Pin.PinType.Normal) );
			counter.Pins.Add(new Pin("S", Pin.Types.Boolean, true, 4, 4, Pin.PinType.Normal) );
			counter.Pins.Add(new Pin("OUT", Pin.Types.IntegerFromPLC, true, 1, 4, Pin.PinType.Normal) );

			// This is assigned after the pins are added, because the CounterType setter looks up
			// UP and DW through GetPin to hide or show them.
			counter.CounterType = type;
			counter.BlockShape = Drawable.BlockShapes.Rectangle;
			counter.Name = "Counter?";

			return counter;
		}

		//-------------------------------------------------------
		public override void AnalyzePinAndFillCfgBuffer()
		{
			// Each hidden input among UP, DW and RESET is routed to DummyTrueAddress and
			// DummyTrueBit instead of a pin address.
			Pin pin = GetPin("UP");

			if(!pin.Hide)
			{
				this.AddressUP = pin.AbsoluteAddress;
				this.MaskUP	= pin.Bit; 
			}
			else
			{
				this.AddressUP = DummyTrueAddress; 
				this.MaskUP	= DummyTrueBit; 
			}
			
			pin = GetPin("DW");
			if(!pin.Hide)
			{
				this.AddressDOWN = pin.AbsoluteAddress;
				this.MaskDOWN	= pin.Bit;
			}
			else
			{
				this.AddressDOWN = DummyTrueAddress; 
				this.MaskDOWN	= DummyTrueBit; 
			}
			
			// OUT gets only an address, while S gets both an address and a mask.
			pin = GetPin("OUT");
			this.AddressOut = pin.AbsoluteAddress;

			pin = GetPin("S");
			this.AddressS = pin.AbsoluteAddress;
			this.MaskS = pin.Bit;

			// UP is written again from the pin itself only when it is visible, so the dummy-true
			// value chosen above when UP is hidden is kept.
			pin = GetPin("UP");
			if(!pin.Hide)
			{
				this.AddressUP = pin.AbsoluteAddress;
				this.MaskUP = pin.Bit;
			}
			
			pin = GetPin("PR");
			// A hidden PR pin sets the internal flag (bit 3), and the Setpoint number itself is
			// then written into the SP address bytes; a visible PR writes its pin address instead.
			this.SPinternal = pin.Hide;
			if(this.SPinternal)
			{
				this.AddressSP = this.Setpoint;
			}
			else
			{
				this.AddressSP	= pin.AbsoluteAddress;
			}

			pin = GetPin("RESET");
			if(!pin.Hide)
			{
				this.AddressReset = pin.AbsoluteAddress;
				this.MaskReset	= pin.Bit;
			}
			else
			{
				this.AddressReset = DummyTrueAddress;
				this.MaskReset	= DummyTrueBit;
			}
		}

    
	}
	#endregion
}
