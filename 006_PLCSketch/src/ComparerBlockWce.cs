/*
 * Configures a comparison block that compares inputs A and B and drives three digital result pins,
 * by packing pin addresses and bit masks into a 52-byte configuration buffer. CreateForLibrary
 * builds the prototype and its pins, and the constructor allocates the buffer before any setter
 * writes into it. AnalyzePinAndFillCfgBuffer writes the input data-type code and every address and
 * mask through write-only setters at fixed offsets. It reads each pin's AbsoluteAddress, so it
 * must run after those addresses are assigned. FillPinsbyHMI spreads A's data type to B and to the
 * blocks wired to B.
 */
using System;
using System.Windows.Forms;
using System.Collections;
using System.Text;
using System.Resources;
using System.Drawing.Design;
using System.Drawing.Drawing2D;

using RalroVio.Controls;
using LorleLor.Serialization;
using SelriVo.IO;

namespace PLCSketch
{
	[Serializable,FileVersion("CFG_V01")]
	public class ComparerBlockWce : CodeBlockWce
	{ 
		/// <summary>
		/// Covers offsets 0..51; the highest byte written is the equal-result mask at 51, so the
		/// buffer cannot be made smaller.
		/// </summary>
		private const int CONFIG_BUFFER = 52;

		///Property for config socket
		public Boolean Enable
		{
			// Enable is true while pin E is visible; hiding E makes the fill step point E at the
			// dummy address and bit instead of a wire.
			get {return !GetPin("E").Hide;}
			set	{GetPin("E").Hide=!value;}
		}
		
		public RalroVio.Controls.Pin.Types Type
		{
			get {return GetPin("A").Type;}
			// A and B always share one data type, because the block describes both with a single
			// type code at byte 20.
			set {
				GetPin("A").Type=value;
				GetPin("B").Type=value;
			}
		}

		public int AddressA
		{
			set
			{
				// Each address setter writes the int as four bytes in platform order (low byte
				// first on little-endian machines): A at 24, B at 28, E at 32, greater at 37, less
				// at 42 and equal at 47. Each mask byte directly follows its address.
				int pos = 24;
				byte[]	v = System.BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[pos]=v[0];
				PrimitiveModule.ConfigurationBuffer[pos+1]=v[1];
				PrimitiveModule.ConfigurationBuffer[pos+2]=v[2];
				PrimitiveModule.ConfigurationBuffer[pos+3]=v[3];
			}
		}

		public int AddressB
		{
			set
			{
				int pos = 28;
				byte[]	v = System.BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[pos]=v[0];
				PrimitiveModule.ConfigurationBuffer[pos+1]=v[1];
				PrimitiveModule.ConfigurationBuffer[pos+2]=v[2];
				PrimitiveModule.ConfigurationBuffer[pos+3]=v[3];
			}
		}

		public int AddressGreater
		{
			set
			{
				int pos = 37;
				byte[]	v = System.BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[pos]=v[0];
				PrimitiveModule.ConfigurationBuffer[pos+1]=v[1];
				PrimitiveModule.ConfigurationBuffer[pos+2]=v[2];
				PrimitiveModule.ConfigurationBuffer[pos+3]=v[3];
			}
		}
		
		public byte MaskGreater
		{
			set
			{
				// Turns a bit index into a one-hot byte: index 3 gives 1<<3 = 0x08. An index of 8
				// or more shifts past the byte, and the cast leaves 0.
				PrimitiveModule.ConfigurationBuffer[41]=(byte)(1<<value);
			}
		}

		public int AddressLess
		{
			set
			{
				int pos = 42;
				byte[]	v = System.BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[pos]=v[0];
				PrimitiveModule.ConfigurationBuffer[pos+1]=v[1];
				PrimitiveModule.ConfigurationBuffer[pos+2]=v[2];
				PrimitiveModule.ConfigurationBuffer[pos+3]=v[3];
			}
		}
		
		public byte MaskLess
		{
			set
			{
				PrimitiveModule.ConfigurationBuffer[46]=(byte)(1<<value);
			}
		}

		public int AddressEqual
		{
			set
			{
				int pos = 47;
				byte[]	v = System.BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[pos]=v[0];
				PrimitiveModule.ConfigurationBuffer[pos+1]=v[1];
				PrimitiveModule.ConfigurationBuffer[pos+2]=v[2];
				PrimitiveModule.ConfigurationBuffer[pos+3]=v[3];
			}
		}
		
		public byte MaskEqual
		{
			set
			{
				PrimitiveModule.ConfigurationBuffer[51]=(byte)(1<<value);
			}
		}
		
		public int AddressE
		{
			set
			{
				int pos = 32;
				byte[]	v = System.BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[pos]=v[0];
				PrimitiveModule.ConfigurationBuffer[pos+1]=v[1];
				PrimitiveModule.ConfigurationBuffer[pos+2]=v[2];
				PrimitiveModule.ConfigurationBuffer[pos+3]=v[3];
			}
		}
		
		public byte MaskE
		{
			set
			{
				PrimitiveModule.ConfigurationBuffer[36]=(byte)(1<<value);
			}
		}
		
		public ComparerBlockWce(): base()
		{
			//General Properties
			PrimitiveModule.ISC = 6;
			// Allocated zeroed so that every setter has a buffer of the right size to write into.
			PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];
			Mask = 0x0000;
			MaskAddress = 0x0000;
			Cycles = 0;
			QuantumTime = 0;
			StackSegment=0;
			//To avoid PLCTimeout with 1ms cycle slowdown
			TimeToRun=250;

			Help1="intro_comparer.htm";
			Help2="configuration_comparer.htm";
			Help3="";
		}
	
		//To fill globaly configuration for module sintetization
		public static ComparerBlockWce CreateForLibrary()
		{
			ComparerBlockWce cmpc = new ComparerBlockWce();
			
			// A fresh list replaces any list the base set up, so the prototype has exactly these
			// six pins.
			cmpc.Pins=new ArrayList(); //Local list of Pins;
			cmpc.Pins.Clear();
			// A and B start as INT16, so a new comparator encodes type code 0x03 until Type is
			// changed.
			cmpc.Pins.Add(new Pin("A",RalroVio.Controls.Pin.Types.INT16,false,0,0,RalroVio.Controls.Pin.PinType.OVAL));
			cmpc.Pins.Add(new Pin("B",RalroVio.Controls.Pin.Types.INT16,false,2,0,RalroVio.Controls.Pin.PinType.OVAL));
			cmpc.Pins.Add(new Pin("E",RalroVio.Controls.Pin.Types.DIGITAL,false,4,0,RalroVio.Controls.Pin.PinType.OVAL));
			cmpc.Pins.Add(new Pin("A=B",RalroVio.Controls.Pin.Types.DIGITAL,true,0,4,RalroVio.Controls.Pin.PinType.OVAL));
			cmpc.Pins.Add(new Pin("A>B",RalroVio.Controls.Pin.Types.DIGITAL,true,1,4,RalroVio.Controls.Pin.PinType.OVAL));
			cmpc.Pins.Add(new Pin("A<B",RalroVio.Controls.Pin.Types.DIGITAL,true,2,4,RalroVio.Controls.Pin.PinType.OVAL));

			cmpc.BlockShape=RalroVio.Controls.Drawable.BlockShapes.ROUNDED_RECTAGLE;
			cmpc.Name="Comparator?";
			cmpc.ImageResource = "IMG_CMP";			
			cmpc.Identifier = 101;

			// The three result pins are not required to be connected, so a design can use only the
			// results it needs.
			cmpc.GetPin("A<B").HaveToConnect=false;
			cmpc.GetPin("A>B").HaveToConnect=false;
			cmpc.GetPin("A=B").HaveToConnect=false;
			return cmpc;

		}

		//Fill the variables with needed information
		public override void AnalyzePinAndFillCfgBuffer()
		{
			//INIT buffer
			PrimitiveModule.ConfigurationBuffer[20]=0;
           
			//Test input data type and possible connections
			switch (GetPin("A").Type)
			{
				// Byte 20 was zeroed first, so each case's OR leaves exactly its own code, for
				// example INT16 gives 0x03 and FLOAT gives 0x06. Any type not listed, such as
				// DIGITAL, leaves 0, which is the same code as BYTE.
				case RalroVio.Controls.Pin.Types.BYTE:
					PrimitiveModule.ConfigurationBuffer[20]|=0x00;
					break;
				case RalroVio.Controls.Pin.Types.SBYTE:
					PrimitiveModule.ConfigurationBuffer[20]|=0x01;
					break;
				case RalroVio.Controls.Pin.Types.UINT16:
					PrimitiveModule.ConfigurationBuffer[20]|=0x02;
					break;
				case RalroVio.Controls.Pin.Types.INT16:
					PrimitiveModule.ConfigurationBuffer[20]|=0x03;
					break;
				case RalroVio.Controls.Pin.Types.UINT32:
					PrimitiveModule.ConfigurationBuffer[20]|=0x04;
					break;
				case RalroVio.Controls.Pin.Types.INT32:
					PrimitiveModule.ConfigurationBuffer[20]|=0x05;
					break;
				case RalroVio.Controls.Pin.Types.FLOAT:
					PrimitiveModule.ConfigurationBuffer[20]|=0x06;
					break;
				default:
					break;
			}

			AddressA=GetPin("A").AbsoluteAddress;
			AddressB=GetPin("B").AbsoluteAddress;
			
			Pin pin=GetPin("E");
			// A hidden E has no wire to read from, so its address and bit are replaced with
			// CodeBlock's dummy true address and bit before they are written.
			if (pin.Hide) 
			{
				pin.AbsoluteAddress=CodeBlock.DummyTrueAddress;
				pin.Bit=CodeBlock.DummyTrueBit;
			}
			AddressE=pin.AbsoluteAddress;
			MaskE=pin.Bit;

			// Each result pin gets its own address and mask slot; the slots do not overlap, so the
			// order of these writes does not matter.
			pin=GetPin("A<B");
			AddressLess=pin.AbsoluteAddress;
			MaskLess=pin.Bit;

			pin=GetPin("A>B");
			AddressGreater=pin.AbsoluteAddress;
			MaskGreater=pin.Bit;
	
			pin=GetPin("A=B");
			AddressEqual=pin.AbsoluteAddress;
			MaskEqual=pin.Bit;
			
		}  
	
		//Transfer the type of the pin A to the B pin, and all other connected
		public override void FillPinsbyHMI()
		{
			Pin OriginPin=GetPin("A");
			Pin DestPin=GetPin("B");

			// B takes A's type first, so the pins wired to B below are copied straight from A.
			SketchBlock.FillPinByPin(DestPin,OriginPin);
			
			// Pins reached through B also get A's type. When such a pin belongs to another block,
			// that block's FillPinsbyHMI runs and carries the type further along the wiring.
			foreach(Pin source in DestPin)
			{
				SketchBlock.FillPinByPin(source,OriginPin);
				if (source.Parent!=this) source.Parent.FillPinsbyHMI();
			}

			foreach(Pin source in DestPin)
			{
				SketchBlock.FillPinByPin(source,OriginPin);
				if (source.Parent!=this) source.Parent.FillPinsbyHMI();
			}
		}
	}
}
