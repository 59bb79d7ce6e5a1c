/*
 * Configures a PWM block through a 38-byte configuration buffer that holds loop cycles, period T,
 * divisor, the input and output addresses and the output bit mask. CreateForLibrary builds the
 * prototype with input X and output Y and derives the divisor from T. AnalyzePinAndFillCfgBuffer
 * later writes the pin addresses and recomputes the divisor, so it matches whatever value T holds
 * at that point. Static helpers convert between times and cycle counts.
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
	public class PWMBlockWce : CodeBlockWce
	{ 
		private const int CONFIG_BUFFER = 38;

		/// <summary>
		/// Stored with the serialized block data rather than in the configuration buffer; the
		/// constructor sets it to 1 and the library prototype sets it to 2.
		/// </summary>
		[BinSerializable(300)]
		public double TimeoutS;

		public override bool VariableWorkBuffer () {return true;}
		public override int  LenVariableWorkBuffer()
		{
			// Requests 12 bytes of work buffer beyond what the base block needs.
			return base.LenVariableWorkBuffer()+12;
		}

		public override bool VariableBackupWorkBuffer () {return true;}
		
		///Property for config socket
		public ushort T
		{
			get
			{
				// The 16-bit fields are PWMLoopCycles at 20, T at 22 and Divisor at 24, each
				// stored as two bytes in platform order. X and Y follow as four-byte addresses at
				// 26 and 30, and Y's mask is at 34.
				int pos = 22;
				return System.BitConverter.ToUInt16(new byte[]{PrimitiveModule.ConfigurationBuffer[pos],PrimitiveModule.ConfigurationBuffer[pos+1]},0);
			}
			set
			{
				int pos = 22;
				byte[]	v = System.BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[pos]=v[0];
				PrimitiveModule.ConfigurationBuffer[pos+1]=v[1];
			}
		}

		public ushort Divisor
		{
			get
			{
				int pos = 24;
				return System.BitConverter.ToUInt16(new byte[]{PrimitiveModule.ConfigurationBuffer[pos],PrimitiveModule.ConfigurationBuffer[pos+1]},0);
			}
			set
			{
				int pos = 24;
				byte[]	v = System.BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[pos]=v[0];
				PrimitiveModule.ConfigurationBuffer[pos+1]=v[1];
			}
		}
		
		public ushort PWMLoopCycles
		{
			get
			{
				int pos = 20;
				return System.BitConverter.ToUInt16(new byte[]{PrimitiveModule.ConfigurationBuffer[pos],PrimitiveModule.ConfigurationBuffer[pos+1]},0);
			}
			set
			{
				int pos = 20;
				byte[]	v = System.BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[pos]=v[0];
				PrimitiveModule.ConfigurationBuffer[pos+1]=v[1];
			}
		}

		public int X
		{
			set
			{
				int pos = 26;
				byte[]	v = System.BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[pos]=v[0];
				PrimitiveModule.ConfigurationBuffer[pos+1]=v[1];
				PrimitiveModule.ConfigurationBuffer[pos+2]=v[2];
				PrimitiveModule.ConfigurationBuffer[pos+3]=v[3];
			}
		}

		public int Y
		{
			set
			{
				int pos = 30;
				byte[]	v = System.BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[pos]=v[0];
				PrimitiveModule.ConfigurationBuffer[pos+1]=v[1];
				PrimitiveModule.ConfigurationBuffer[pos+2]=v[2];
				PrimitiveModule.ConfigurationBuffer[pos+3]=v[3];
			}
		}

		public byte MaskY
		{
			set
			{
				PrimitiveModule.ConfigurationBuffer[34]=(byte)(1<<value);
			}
		}

		public int PWMLoopMilliseconds()
		{
			// Adding one to both counts makes a count of zero still mean one pass. Example: Cycles
			// 0, PWMLoopCycles 9 and a PLC cycle of 1 give 1*10*1 = 10.
			return (Cycles+1)*(PWMLoopCycles+1)*PLCCycle();
		}


		public PWMBlockWce(): base()
		{
			//General Properties
			PrimitiveModule.ISC = 10;
			PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];
			Cycles = 0;
			QuantumTime = 0;
			StackSegment=0;
			TimeoutS=1;

			Help1="intro_pwm.htm";
			Help2="configuration_pwm.htm";
			Help3="";
		}
	
		//To fill globaly configuration for module sintetization
		public static PWMBlockWce CreateForLibrary()
		{
			PWMBlockWce cw = new PWMBlockWce();
			
			cw.Pins=new ArrayList(); //Local list of Pins;
			cw.Pins.Clear();
			cw.Pins.Add(new Pin("X",RalroVio.Controls.Pin.Types.UINT16,false,       1,0,RalroVio.Controls.Pin.PinType.OVAL));
			cw.Pins.Add(new Pin("Y",RalroVio.Controls.Pin.Types.DIGITAL,true,             1,2,RalroVio.Controls.Pin.PinType.OVAL));

			cw.BlockShape=RalroVio.Controls.Drawable.BlockShapes.SQUARE;
			cw.Name="PWM?";
			cw.ImageResource = "IMG_PWM";			
			cw.T = 200;
			cw.TimeoutS=2;
			cw.Cycles=0;
			cw.Divisor=CalcDivisor(cw.T);

			return cw;
		}

		public static double CalcCycle(double Ts, ushort T, int  PLCCycle)
		{
			// Example: Ts 2, T 200 and PLCCycle 1 give 2*1000/(200*1) = 10.
			return Ts*1000/(T*PLCCycle);
		}
		public static ushort CalcDivisor(ushort T)
		{
			// Divides the 16-bit range by the period: T 200 gives floor(327.675) = 327. T must be
			// non-zero.
			return (ushort)Math.Floor(65535/(double)T);
		}

		//Fill the variables with needed information
		public override void AnalyzePinAndFillCfgBuffer()
		{
			Pin pin =GetPin("X");
			X = pin.AbsoluteAddress;
			pin = GetPin("Y");
			Y = pin.AbsoluteAddress;
			MaskY=pin.Bit;

			// Recomputed here so the divisor follows any change made to T after the prototype was
			// built; Cycles is reset to 0 at the same time.
			Divisor=CalcDivisor(T);
			Cycles=0;
		}
	}
}
