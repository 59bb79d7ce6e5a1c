/*
 * Describes a PLC block whose settings live in a 44-byte configuration buffer on PrimitiveModule,
 * with each property reading or writing fixed offsets in that buffer. The constructor allocates
 * the buffers and sets defaults. CreateForLibrary then adds four pins and typical scaling.
 * AnalyzePinAndFillCfgBuffer later copies pin addresses and bit masks into the buffer and picks an
 * internal constant or an external Tc pin, depending on whether that pin is hidden. GetProperties
 * exposes two read-only work-buffer values.
 */
using RalroVio.Controls;
using LorleLor.Serialization;
using System;
using System.Collections;
using System.Text;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class Conv3PBlockWce : CodeBlockWce
    {
        /// <summary>
        /// Used only when the Tc pin is hidden, when AnalyzePinAndFillCfgBuffer copies it to
        /// offsets 42–43. The library default is 12000.
        /// </summary>
        [BinSerializable(300)]
        public UInt16 ConstantCoarse;

        /// <summary>
        /// Layout: byte 20 flags, 21 FilterT, 22–23 repeat limits, four-byte addresses at 24, 28,
        /// 32 and 36, masks at 40–41, and TcInternal at 42–43, the last bytes.
        /// </summary>
        private const int CONFIG_BUFFER = 44;
        /// <summary>
        /// Zero-length setpoint buffers: this block keeps no setpoints.
        /// </summary>
        private const int SP_BUFFER = 0;

        #region BUFFER PARAMETERS

		public byte RepeatMin
		{
			get
			{
				int ofs=22;
				return PrimitiveModule.ConfigurationBuffer[ofs];
			}
			set
			{
				int ofs=22;
				PrimitiveModule.ConfigurationBuffer[ofs]=value;
			}
		}

		public byte RepeatMax
		{
			get
			{
				int ofs=23;
				return PrimitiveModule.ConfigurationBuffer[ofs];
			}
			set
			{
				int ofs=23;
				PrimitiveModule.ConfigurationBuffer[ofs]=value;
			}
		}

		/// <summary>
		/// Bit 0 of byte 20. Clearing ANDs with 0xFF-1 = 0xFE, so bit 1 (AlignWhenStart) is kept.
		/// AnalyzePinAndFillCfgBuffer rewrites this bit from the Tc pin's Hide flag, so a value set
		/// here lasts only until that call.
		/// </summary>
		public bool UseInternalT
		{
			get
			{
				if ((this.PrimitiveModule.ConfigurationBuffer[20] & (1 << 0))!=0)
					return true;
				return false;
			}
			set
			{
				if (value)
					this.PrimitiveModule.ConfigurationBuffer[20] |= (1 << 0);
				else
					this.PrimitiveModule.ConfigurationBuffer[20] &= 0xFF -(1 << 0);
			}
		}

		/// <summary>
		/// Bit 1 of byte 20. The clear mask is 0xFF-2 = 0xFD, leaving bit 0 untouched.
		/// </summary>
		public bool AlignWhenStart
		{
			get
			{
				if ((this.PrimitiveModule.ConfigurationBuffer[20] & (1 << 1))!=0)
					return true;
				return false;
			}
			set
			{
				if (value)
					this.PrimitiveModule.ConfigurationBuffer[20] |= (1 << 1);
				else
					this.PrimitiveModule.ConfigurationBuffer[20] &= 0xFF -(1 << 1);
			}
		}

		public byte FilterT
		{
			get
			{
				int ofs=21;
                return PrimitiveModule.ConfigurationBuffer[ofs];
			}
			set
			{
				int ofs=21;
                PrimitiveModule.ConfigurationBuffer[ofs]=value;
			}
		}

		/// <summary>
		/// BitConverter gives bytes in the host's order, so on a little-endian machine 12000
		/// (0x2EE0) stores 0xE0 at 42 and 0x2E at 43.
		/// </summary>
		public UInt16 TcInternal
		{
			set
			{
				// Word Low Besser An Adresse 42 kopieren
				byte[] ba;
				int ofs=42;
				ba = BitConverter.GetBytes(value);
				this.PrimitiveModule.ConfigurationBuffer[ofs]=ba[0];
				this.PrimitiveModule.ConfigurationBuffer[ofs+1]=ba[1];
			}
		}

		/// <summary>
		/// Write-only: the four bytes of the X pin's absolute address go to 24–27 in host byte
		/// order.
		/// </summary>
		public int X
		{
			set
			{
				// Int Besser An Adresse 24 kopieren
				byte[] ba;
				int ofs=24;

				ba = BitConverter.GetBytes(value);

				this.PrimitiveModule.ConfigurationBuffer[ofs]=ba[0];
				this.PrimitiveModule.ConfigurationBuffer[ofs+1]=ba[1];
				this.PrimitiveModule.ConfigurationBuffer[ofs+2]=ba[2];
				this.PrimitiveModule.ConfigurationBuffer[ofs+3]=ba[3];
			}
		}
        /// <summary>
        /// Holds the external Tc pin address, separate from the constant written by TcInternal.
        /// </summary>
        public int Tc
        {
			set
			{
				// Int Besser An Adresse 28 kopieren
				byte[] ba;
				int ofs=28;

				ba = BitConverter.GetBytes(value);

				this.PrimitiveModule.ConfigurationBuffer[ofs]=ba[0];
				this.PrimitiveModule.ConfigurationBuffer[ofs+1]=ba[1];
				this.PrimitiveModule.ConfigurationBuffer[ofs+2]=ba[2];
				this.PrimitiveModule.ConfigurationBuffer[ofs+3]=ba[3];
            }
        }

        public int Up
        {
            set
            {
                // Int Besser An Adresse 32 kopieren
                byte[] ba;
                int ofs = 32;

                ba = BitConverter.GetBytes(value);

                this.PrimitiveModule.ConfigurationBuffer[ofs] = ba[0];
                this.PrimitiveModule.ConfigurationBuffer[ofs + 1] = ba[1];
                this.PrimitiveModule.ConfigurationBuffer[ofs + 2] = ba[2];
                this.PrimitiveModule.ConfigurationBuffer[ofs + 3] = ba[3];
            }
        }
        /// <summary>
        /// Stores a one-bit mask, not the bit number: bit 3 gives 0x08. The byte cast keeps only
        /// bits 0–7.
        /// </summary>
        public byte MaskUp
        {
            set
            {
                // Bitmaske An Adresse 40 kopieren
                this.PrimitiveModule.ConfigurationBuffer[40] = (byte)(1 << value);
            }
        }
        public int Down
        {
            set
            {
                // Int Besser An Adresse 36 kopieren
                byte[] ba;
                int ofs = 36;

                ba = BitConverter.GetBytes(value);

                this.PrimitiveModule.ConfigurationBuffer[ofs] = ba[0];
                this.PrimitiveModule.ConfigurationBuffer[ofs + 1] = ba[1];
                this.PrimitiveModule.ConfigurationBuffer[ofs + 2] = ba[2];
                this.PrimitiveModule.ConfigurationBuffer[ofs + 3] = ba[3];
            }
        }
        public byte MaskDown
        {
            set
            {
                // Bitmaske An Adresse 41 kopieren
                this.PrimitiveModule.ConfigurationBuffer[41] = (byte)(1 << value);
            }
        }

        #endregion

        public override bool HasProperties()
        {
            return true;
        }

        /// <summary>
        /// Keeps the base entries and appends two read-only values read from the work buffer rather
        /// than the configuration buffer.
        /// </summary>
        public override ArrayList GetProperties()
        {
            ArrayList L = new ArrayList();

            L.AddRange(base.GetProperties());

            Property P = new Property();
            P.MemoryArea = Property.MemoryAreas.WORKBUFFER_AREA;
            P.Name = "Tc";
            P.Address = 38;
            P.Type = Pin.Types.T_UINT;
            P.Remark = App.Resources.GetString("STRING_BLOCK_CONV3P_ACTUALCOARSE");
            P.EU = "%";
            P.Digits = 1;
            P.MinValue = 0;
            P.MaxValue = 65535;
            P.ReadOnly = true;
            // Raw 0–65535 shown as percent: 32768 / 655.35 gives 50.0.
            P.Formula = "Me/655.35";
            P.InvFormula = "Me/655.35";

            L.Add(P);

            P = new Property();
            P.MemoryArea = Property.MemoryAreas.WORKBUFFER_AREA;
            P.Name = "State";
            // One byte at work-buffer offset 28. This is unrelated to configuration offset 28.
            P.Address = 28;
            P.Type = Pin.Types.T_BYTE;
            P.Remark = App.Resources.GetString("STRING_BLOCK_CONV3P_STATE");
            P.EU = "";
            P.Digits = 0;
            P.MinValue = 0;
            P.MaxValue = 255;
            P.ReadOnly = true;
            P.Formula = "";
            P.InvFormula = "";

            L.Add(P);

            return L;
        }


		/// <summary>
		/// The configuration buffer must be allocated before FilterT and RepeatMin/RepeatMax are
		/// set, because their setters index into it.
		/// </summary>
		public Conv3PBlockWce()
		{
			PrimitiveModule.ISC = 17;
			PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];
			PrimitiveModule.DefaultSetpointBuffer = new byte[SP_BUFFER];
			PrimitiveModule.FieldSetpointBuffer = new byte[SP_BUFFER];

			Mask=0;
			FilterT=2;
			MaskAddress=0;
			
			Cycles=0;
			QuantumTime=0;
			StackSegment=0;
			TimeToRun=500;

			RepeatMin=2;
			RepeatMax=2;

			Help1="intro_3P.htm";
			Help2="configuration_3P.htm";
			Help3="";
		}

		public override bool VariableWorkBuffer()
		{
			return true;
		}

		public override int LenVariableWorkBuffer()
		{
            return base.LenVariableWorkBuffer()+ 12;
		}

        public override bool VariableBackupWorkBuffer()
        {
            return true;
        }

        public override int LenVariableBackupWorkBuffer()
        {
            return 4;
        }

		
	
		public static Conv3PBlockWce CreateForLibrary()
		{
			Conv3PBlockWce block = new Conv3PBlockWce();

			// Pin order is X and Tc as inputs, then UP and DW as outputs. Later code finds them by
			// name with GetPin.
			block.Pins = new ArrayList();
			block.Pins.Clear();
			//								name,type, output, posx, posy
			block.Pins.Add(new Pin("X", Pin.Types.T_UINT, false, 2, 0));
			block.Pins.Add(new Pin("Tc", Pin.Types.T_UINT, false, 3, 0));
			block.Pins.Add(new Pin("UP", Pin.Types.T_BIT, true, 0, 3));
			block.Pins.Add(new Pin("DW", Pin.Types.T_BIT, true, 3, 3));

            block.UseInternalT = true;

            block.ConstantCoarse = 12000;

			block.AlignWhenStart = true;
			
            block.ImageResource = "IMG_CONV3P";

			block.RepeatMax = 2;
			block.RepeatMin = 2;

			// TYPICAL VALUES
			Pin X;
			X=block.GetPin("X");
			X.EU="%";
			X.Formula="Me/655.35";
			// Example: a raw 32768 displays as 50.0 %, and InvFormula maps 50.0 back to 32767.5.
			X.InvFormula="Me*655.35";
			X.MinValue=0.0;
			X.MaxValue=65535.0;
			X.Digits=1;

			Pin Tc;
			Tc=block.GetPin("Tc");
			Tc.EU="s";
			// Raw milliseconds displayed as seconds: the maximum of 10000 shows as 10.0 s.
			Tc.Formula="Me/1000";
			Tc.InvFormula="Me*1000";
			Tc.MinValue=0.0;
			Tc.MaxValue=10000.0;
			Tc.Digits=1;

			// With Tc hidden, AnalyzePinAndFillCfgBuffer writes ConstantCoarse and sets bit 0,
			// whatever UseInternalT held.
			block.GetPin("Tc").Hide=true;

			block.BlockShape=RalroVio.Controls.Drawable.BlockShapes.SQUARE_BLOCK;
			block.Name="Conv3P?";
		
			return block;
		}
		
		/// <summary>
		/// Copies each pin's AbsoluteAddress and Bit, so those must be assigned before this runs.
		/// Each call overwrites the address and mask bytes and flag bit 0, keeping bit 1.
		/// </summary>
		public override void AnalyzePinAndFillCfgBuffer()
		{
            Pin P = GetPin("Tc");
            if (P.Hide)
            {
                this.TcInternal = ConstantCoarse;

                // SET TO INTERNAL T
                this.PrimitiveModule.ConfigurationBuffer[20] |= (1 << 0);
            
                // A hidden Tc has no real source, so it is pointed at the shared dummy address.
                P.AbsoluteAddress = CodeBlock.DummyShortZeroAddress;
            }
            else
            {
                // SET TO EXTERNAL T
                this.PrimitiveModule.ConfigurationBuffer[20] &= 0xFF - (1 << 0);

                this.Tc = P.AbsoluteAddress;
            }

            P = GetPin("X");
            this.X = P.AbsoluteAddress;

            P = GetPin("UP");
            this.Up = P.AbsoluteAddress;
            // The UP pin's bit number becomes a one-bit mask at offset 40. DW does the same at 41.
            this.MaskUp = P.Bit;

            P = GetPin("DW");
            this.Down = P.AbsoluteAddress;
            this.MaskDown = P.Bit;
		}

		public override void FillPinsbyHMI()
		{

		}
	}
}
