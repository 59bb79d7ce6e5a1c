/*
 * Configures a ramp block with input X and output Y through a 48-byte configuration buffer. The
 * buffer holds a type code, the two pin addresses, a ramp time, an increment, a minimum and a
 * maximum. The increment, minimum and maximum each have three overlapping views (signed 16-bit,
 * unsigned 16-bit and float) at the same offsets. The Type setter chooses which view counts,
 * retypes both pins and repairs an invalid range. CreateForLibrary builds the prototype with
 * signed 16-bit defaults, so AnalyzePinAndFillCfgBuffer only has to add the pin addresses.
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
    	public class RampBlockWce : CodeBlockWce
	{
        	/// <summary>
        	/// Each member's numeric value is the code stored at bytes 20-21: RAMP_16s is 0,
        	/// RAMP_16u is 1 and RAMP_F is 2.
        	/// </summary>
        	public enum Types
        	{
            		RAMP_16s,
            		RAMP_16u,
            		RAMP_F,
        	}

		/// <summary>
		/// Type is never set here. The prototype relies on ExtendedType defaulting to RAMP_16s and
		/// on the zeroed bytes 20-21 already holding that code, 0.
		/// </summary>
		public static RampBlockWce CreateForLibrary()
		{
		    RampBlockWce rcw = new RampBlockWce();
		    rcw.Pins = new ArrayList(); //Local list of Pins;
		    rcw.Pins.Clear();

            	    rcw.Pins.Add(new Pin("X", RalroVio.Controls.Pin.Types.INT16, false, 1, 0, RalroVio.Controls.Pin.PinType.OVAL));
            	    rcw.Pins.Add(new Pin("Y", RalroVio.Controls.Pin.Types.INT16, true, 1, 2, RalroVio.Controls.Pin.PinType.OVAL));

			    rcw.BlockShape=RalroVio.Controls.Drawable.BlockShapes.SQUARE;
			    rcw.Name="Ramp?";
			    rcw.ImageResource = "IMG_RAMP";

            	    // These write the signed views at 40, 44 and 36, which matches the default
            	    // RAMP_16s type.
            	    rcw.MinValue16s = -32767;
            	    rcw.MaxValue16s = 32767;
            	    rcw.RampTime = 100;
            	    rcw.IncValue16s = 1000;
            	    rcw.Cycles = 0;
		    return rcw;
		}

    	/// <summary>
    	/// The last field, the float maximum at 44..47, ends on the buffer's final byte.
    	/// </summary>
    	private const int CONFIG_BUFFER = 48;

		/// <summary>
		/// Serialized separately from the buffer. The Type setter keeps the field and bytes 20-21
		/// in step; assigning the field directly leaves the buffer unchanged.
		/// </summary>
		[BinSerializable(300)]
	    	public Types ExtendedType;
	    
		public override bool VariableWorkBuffer () {return true;}
		public override int  LenVariableWorkBuffer()
		{
			// Requests 16 bytes of work buffer beyond what the base block needs.
			return base.LenVariableWorkBuffer()+16;
		}

		public override bool VariableBackupWorkBuffer () {return true;}
	    	
		///Property for config socket
		public Types Type
		{
			get{return ExtendedType;}
			set
			{
				ExtendedType = value;
				// The enum is converted to an int, and only its low two bytes are copied to
				// offsets 20-21.
				byte[] tb = System.BitConverter.GetBytes((ushort)ExtendedType & 0xFFFF);
				PrimitiveModule.ConfigurationBuffer[20] = tb[0];
				PrimitiveModule.ConfigurationBuffer[21] = tb[1];
				// The views overlap, so changing the type reinterprets the stored bytes. On a
				// little-endian machine the signed defaults -32767 and 32767 read as unsigned
				// 32769 and 32767. The 16u case then finds min >= max and resets the range to
				// 0..65535.
				switch(ExtendedType)
				{
					case Types.RAMP_16s:
						GetPin("X").Type = RalroVio.Controls.Pin.Types.INT16;
						GetPin("Y").Type = RalroVio.Controls.Pin.Types.INT16;
						// Clamps the signed range to -32767..32767, so -32768 becomes -32767. An
						// empty or inverted range falls back to that full span, and a negative
						// increment becomes 1000.
						if (MinValue16s <= -32767) MinValue16s = -32767;
						if (MaxValue16s >= 32767) MaxValue16s = 32767;
						if (MinValue16s >= MaxValue16s)
						{
							MinValue16s = -32767;
							MaxValue16s = 32767;
						}
						if (IncValue16s < 0) IncValue16s= 1000;
						break;
					case Types.RAMP_16u:
						GetPin("X").Type = RalroVio.Controls.Pin.Types.UINT16;
						GetPin("Y").Type = RalroVio.Controls.Pin.Types.UINT16;
						if (MinValue16u >= MaxValue16u)
						{
							MinValue16u = 0;
							MaxValue16u = 65535;
						}
						if (IncValue16u < 0) IncValue16u= 1000;
						break;
					case Types.RAMP_F:
						GetPin("X").Type =  RalroVio.Controls.Pin.Types.FLOAT;
						GetPin("Y").Type =  RalroVio.Controls.Pin.Types.FLOAT;
						// The float view also reads bytes 42-43 and 46-47, which the 16-bit
						// setters never write. If the minimum is not below the maximum, the range
						// is reset to -1000..1000, and a negative increment becomes 1000.
						if (MinValueFloat >= MaxValueFloat)
						{
							MinValueFloat = -1000;
							MaxValueFloat = 1000;
						}
						if (IncValueFloat < 0) IncValueFloat= 1000;
						break;
				}
			}
		}
		public int AddressX
		{
			set
			{
				// X's address goes to offset 24 and Y's to 28, four bytes each in platform order.
				int pos = 24;
				byte[]	v = System.BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[pos]=v[0];
				PrimitiveModule.ConfigurationBuffer[pos+1]=v[1];
				PrimitiveModule.ConfigurationBuffer[pos+2]=v[2];
				PrimitiveModule.ConfigurationBuffer[pos+3]=v[3];
			}
		}
		public int AddressY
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
		
		public ushort RampTime
		{
			get
			{
				// Occupies two bytes at 32; bytes 34-35 are not touched by any accessor in this
				// class.
				int pos = 32;
				return System.BitConverter.ToUInt16(new byte[]{PrimitiveModule.ConfigurationBuffer[pos],PrimitiveModule.ConfigurationBuffer[pos+1]},0);
			}
			set
			{
				int pos = 32;
				byte[]	v = System.BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[pos]=v[0];
				PrimitiveModule.ConfigurationBuffer[pos+1]=v[1];
			}
		}
		public ushort IncValue16u
		{
			get
			{
				// Offset 36 is shared by all three increment views. The 16-bit views use two bytes
				// and the float view uses four, so only the view that matches Type holds a
				// meaningful value.
				int pos = 36;
				return System.BitConverter.ToUInt16(new byte[]{PrimitiveModule.ConfigurationBuffer[pos],PrimitiveModule.ConfigurationBuffer[pos+1]},0);
			}
			set
			{
				int pos = 36;
				byte[]	v = System.BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[pos]=v[0];
				PrimitiveModule.ConfigurationBuffer[pos+1]=v[1];
			}
		}		

		public Int16 IncValue16s
		{
			get
			{
				int pos = 36;
				return System.BitConverter.ToInt16(new byte[]{PrimitiveModule.ConfigurationBuffer[pos],PrimitiveModule.ConfigurationBuffer[pos+1]},0);
			}
			set
			{
				int pos = 36;
				byte[]	v = System.BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[pos]=v[0];
				PrimitiveModule.ConfigurationBuffer[pos+1]=v[1];
			}
		}		

		public float IncValueFloat
		{
			get
			{
				int pos = 36;
				return System.BitConverter.ToSingle(new byte[]{
				PrimitiveModule.ConfigurationBuffer[pos],
					PrimitiveModule.ConfigurationBuffer[pos+1],
					PrimitiveModule.ConfigurationBuffer[pos+2],
					PrimitiveModule.ConfigurationBuffer[pos+3]},0);
			}
			set
			{
				int pos = 36;
				byte[]	v = System.BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[pos]=v[0];
				PrimitiveModule.ConfigurationBuffer[pos+1]=v[1];
				PrimitiveModule.ConfigurationBuffer[pos+2]=v[2];
				PrimitiveModule.ConfigurationBuffer[pos+3]=v[3];
			}
		}		

		public ushort MinValue16u
		{
			get
			{
				// Offset 40 is shared by the three minimum views, in the same way as the increment
				// at 36.
				int pos = 40;
				return System.BitConverter.ToUInt16(new byte[]{PrimitiveModule.ConfigurationBuffer[pos],PrimitiveModule.ConfigurationBuffer[pos+1]},0);
			}
			set
			{
				int pos = 40;
				byte[]	v = System.BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[pos]=v[0];
				PrimitiveModule.ConfigurationBuffer[pos+1]=v[1];
			}
		}		

		public Int16 MinValue16s
		{
			get
			{
				int pos = 40;
				return System.BitConverter.ToInt16(new byte[]{PrimitiveModule.ConfigurationBuffer[pos],PrimitiveModule.ConfigurationBuffer[pos+1]},0);
			}
			set
			{
				int pos = 40;
				byte[]	v = System.BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[pos]=v[0];
				PrimitiveModule.ConfigurationBuffer[pos+1]=v[1];
			}
		}		

		public float MinValueFloat
		{
			get
			{
				int pos = 40;
				return System.BitConverter.ToSingle(new byte[]{
				PrimitiveModule.ConfigurationBuffer[pos],
					PrimitiveModule.ConfigurationBuffer[pos+1],
					PrimitiveModule.ConfigurationBuffer[pos+2],
					PrimitiveModule.ConfigurationBuffer[pos+3]},0);
			}
			set
			{
				int pos = 40;
				byte[]	v = System.BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[pos]=v[0];
				PrimitiveModule.ConfigurationBuffer[pos+1]=v[1];
				PrimitiveModule.ConfigurationBuffer[pos+2]=v[2];
				PrimitiveModule.ConfigurationBuffer[pos+3]=v[3];
			}
		}
		public ushort MaxValue16u
		{
			get
			{
				// Offset 44 is shared by the three maximum views; the float view reaches the
				// buffer's last byte, 47.
				int pos = 44;
				return System.BitConverter.ToUInt16(new byte[]{PrimitiveModule.ConfigurationBuffer[pos],PrimitiveModule.ConfigurationBuffer[pos+1]},0);
			}
			set
			{
				int pos = 44;
				byte[]	v = System.BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[pos]=v[0];
				PrimitiveModule.ConfigurationBuffer[pos+1]=v[1];
			}
		}

		public Int16 MaxValue16s
		{
			get
			{
				int pos = 44;
				return System.BitConverter.ToInt16(new byte[]{PrimitiveModule.ConfigurationBuffer[pos],PrimitiveModule.ConfigurationBuffer[pos+1]},0);
			}
			set
			{
				int pos = 44;
				byte[]	v = System.BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[pos]=v[0];
				PrimitiveModule.ConfigurationBuffer[pos+1]=v[1];
			}
		}

		public float MaxValueFloat
		{
			get
			{
				int pos = 44;
				return System.BitConverter.ToSingle(new byte[]{PrimitiveModule.ConfigurationBuffer[pos],
					PrimitiveModule.ConfigurationBuffer[pos+1],
					PrimitiveModule.ConfigurationBuffer[pos+2],
					PrimitiveModule.ConfigurationBuffer[pos+3]},0);
			}
			set
			{
				int pos = 44;
				byte[]	v = System.BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[pos]=v[0];
				PrimitiveModule.ConfigurationBuffer[pos+1]=v[1];
				PrimitiveModule.ConfigurationBuffer[pos+2]=v[2];
				PrimitiveModule.ConfigurationBuffer[pos+3]=v[3];
			}
		}	
		
		public RampBlockWce(): base()
		{
			//General Properties
			PrimitiveModule.ISC = 11;
			// A zeroed buffer means a new block starts with type code 0 (RAMP_16s), and ramp time,
			// increment and limits stay 0 until they are set.
			PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];
			Mask = 0x0000;
			MaskAddress = 0x0000;
			Cycles = 0;
			QuantumTime = 0;
			StackSegment=0;
		}				

		//Fill the variables with needed information
		public override void AnalyzePinAndFillCfgBuffer()
		{	
			// Only the addresses are written here, because type, time, increment and limits are
			// already in the buffer from their setters.
			AddressX=GetPin("X").AbsoluteAddress;
			AddressY=GetPin("Y").AbsoluteAddress;
		}

		//Transfer the type of the pin X to the Y pin, and all other connected
		public override void FillPinsbyHMI()
		{
			Pin OriginPin=GetPin("X");
			Pin DestPin=GetPin("Y");

			// Y takes X's type, then every pin wired to Y gets it as well. Any other block reached
			// this way reruns its own propagation.
			SketchBlock.FillPinByPin(DestPin,OriginPin);
			
			foreach(Pin source in DestPin)
			{
				SketchBlock.FillPinByPin(source,OriginPin);
				if (source.Parent!=this) source.Parent.FillPinsbyHMI();
			}
		}
	}

	
}
