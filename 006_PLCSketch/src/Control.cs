using System;
using System.Collections;
using System.Windows.Forms;
using LorleLor.Serialization;
using RalroVio.Controls;
using RalroVio.Forms;
using System.Windows.Forms.Design;

namespace PLCSketch
{
	//-------------------------------------------------------------
	// PWMBlock class
	//-------------------------------------------------------------
	[FileVersion("CFG_V01")]
	public class PWMBlock : CodeBlock
	{
        [BinSerializable(300)]
        public EU.Ranges EURange;      //Range object for storing EC ranges
        
		//-------------------------------------------------------------
        #region Fields & properties
        const int CONFIG_BUFFER = 20;        

        /// <summary>
        /// PWM resolution
        /// </summary>
        public byte Steps
		{
			// Only the low three bits of byte 8 hold the resolution, so the getter always returns
			// 0 to 7.
			get{return (byte)(PrimitiveModule.ConfigurationBuffer[8] & 0x07);}
			set
            {
                // A byte is never negative, so only values above 7 are refused. They are dropped
                // silently and leave both TimeToRun and byte 8 unchanged.
                if(value>=0 && value <=7)
                {
                    // Each resolution step takes 17 off the run time. Steps 0 gives 261 (the
                    // constructor default) and Steps 7 gives 261 - 119 = 142.
                    TimeToRun = 261 - 17 * value;
                    // The whole of byte 8 is overwritten, so any other bits in it are cleared.
                    // That only works because the resolution is the only setting stored in this
                    // byte.
                    PrimitiveModule.ConfigurationBuffer[8] = value;
                }
            }
		}
        /// <summary>
        /// Enable pin address
        /// </summary>
        public int E
		{
			set
			{
                byte[] cfgAddress;
                int i = 9;
                // Only the low three bytes of the address are stored, in BitConverter byte order,
                // at offsets 9 to 11. Addresses must fit in 24 bits or their top byte is lost.
                cfgAddress = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i] = cfgAddress[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = cfgAddress[1];
                PrimitiveModule.ConfigurationBuffer[i + 2] = cfgAddress[2];
            }
		}
        /// <summary>
        /// Enable pin bit mask
        /// </summary>
        public byte MaskE
		{
			set
            {
                // The pin's bit number becomes a one-hot mask, so bit 3 gives 0x08.
                PrimitiveModule.ConfigurationBuffer[12] = (byte)(1 << value);
                                                    
            }
		}
        /// <summary>
        /// Input pin address
        /// </summary>
        public int X
        {
            set
            {
                byte[] cfgAddress;
                int i = 13;
                // This is the same three-byte packing as E, at offsets 13 to 15. Y follows at 16,
                // so the two fields must not be widened.
                cfgAddress = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i] = cfgAddress[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = cfgAddress[1];
                PrimitiveModule.ConfigurationBuffer[i + 2] = cfgAddress[2];
            }
        }
        /// <summary>
        /// Output pin address
        /// </summary>
        public int Y
        {
            set
            {
                byte[] cfgAddress;
                int i = 16;
                cfgAddress = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i] = cfgAddress[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = cfgAddress[1];
                PrimitiveModule.ConfigurationBuffer[i + 2] = cfgAddress[2];
            }
        }
        /// <summary>
        /// Output pin bit mask
        /// </summary>
        public byte MaskY
        {
            // Byte 19 is the last byte of the 20-byte buffer.
            set { PrimitiveModule.ConfigurationBuffer[19] = (byte)(1 << value); }
        }
        #endregion
        //---------------------------------------------
        #region Methods
        /// <summary>
        /// Calculate the PWM loop time
        /// </summary>
        /// <returns></returns>
        public int PWMLoopMilliseconds()
		{
			// The PLC cycle is never counted as less than 2. With a cycle of 1 and Cycles = 3, the
			// loop time is 2 * (3 + 1) = 8.
			return (Math.Max((int)PLCCycle(),2)*(Cycles+1));
		}

		public PWMBlock() : base()
		{
			PrimitiveModule.ISC = 15;
			// The buffer must be allocated before any property setter runs, because every setter
			// writes into it.
			PrimitiveModule.ConfigurationBuffer = new Byte[CONFIG_BUFFER];
            Cycles = 0;  
			QuantumTime=0;
			StackSegment=0;
			TimeToRun = 261;
			Help1 = "intro_pwm.htm";
			Help2 = "configuration_pwm.htm";
			Help3 = "";
		}


		public static PWMBlock CreateForLibrary()
		{
			PWMBlock b = new PWMBlock();

			// Replacing the pin list discards whatever the base constructor created. The pins
			// below are the only pins this block has.
			b.Pins = new System.Collections.ArrayList();
			b.Pins.Clear();
			b.Pins.Add(new Pin("X",Pin.Types.EU,false,1,0,Pin.PinType.DigitalPin));
			b.Pins.Add(new Pin("E",Pin.Types.Digital,false,2,1,Pin.PinType.DigitalPin));
			b.Pins.Add(new Pin("Y",Pin.Types.Digital,true,1,2,Pin.PinType.DigitalPin));

			b.BlockShape = Drawable.BlockShapes.Square;

			// Block name
			b.Name = "PWM?";

			b.ImageResource = "IMG_PWM";

			// Set block specific parameters
			b.Steps=0;

			// Hide some pins
			Pin p;
			// A hidden Enable pin is wired to the dummy true address at download time, so the
			// block runs as if it were always enabled.
			p=b.GetPin("E"); 
			p.Hide = true;

			return b;
		}
		#endregion

		//----------------------------------------------
		#region Custom Methods
		/// <summary>
		/// Analyze the pin and complete the CFG buffer.
		/// </summary>
		public override void AnalyzePinAndFillCfgBuffer()
		{
			Pin p;

			// Pin X
			X=GetPin("X").AbsoluteAddress;

			// Pin Y
			p=GetPin("Y");
			Y=p.AbsoluteAddress;
			MaskY=p.Bit;

			// Pin Enable
			p=GetPin("E");
			// A hidden pin's own address and bit are overwritten, so the pin object keeps the
			// dummy values after this call.
			if (p.Hide)
			{
				p.AbsoluteAddress = DummyTrueAddress;
				p.Bit = DummyTrueBit;
			}
			// E and MaskE are written after the hidden-pin substitution so that the buffer
			// receives the dummy address when the pin is hidden.
			E=p.AbsoluteAddress;
			MaskE=p.Bit;
		}
		#endregion
	}

	//-------------------------------------------------------------
	// PWMBlockSA class
	//-------------------------------------------------------------
	[FileVersion("CFG_V01")]
	public class PWMBlockSA : CodeBlock
	{
		/// <summary>
		/// TimeoutS and CustomCycles are serialized with the block. The buffer only receives
		/// CustomCycles, in AnalyzePinAndFillCfgBuffer.
		/// </summary>
		[BinSerializable(300)]
		public double TimeoutS;
		[BinSerializable(301)]  
		public UInt16 CustomCycles;       
		
		//-------------------------------------------------------------
		#region Fields & properties
		const int CONFIG_BUFFER = 18;

		/// <summary>
		/// Time period
		/// </summary>
		public UInt16 T
		{
			get
			{
				// T is read back from offsets 9 and 10 in BitConverter byte order, the same order
				// the setter writes.
				byte[] a = new byte[2];
				int i = 9;
				a[0] = PrimitiveModule.ConfigurationBuffer[i];
				a[1] = PrimitiveModule.ConfigurationBuffer[i+1];
				return BitConverter.ToUInt16(a,0);
			}            
			set
			{
                byte[] newValue;
                int i = 9;
                newValue = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i] = newValue[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = newValue[1];                
            }
		}
        
		/// <summary>
		/// Divisor configuration
		/// </summary>
		public UInt16 Divisor
		{
			// The Divisor sits at offsets 11 and 12, right after T. CalcDivisor keeps it derived
			// from T.
			get
			{
				byte[] a = new byte[2];
				int i=11;
                a[0] = PrimitiveModule.ConfigurationBuffer[i];
                a[1] = PrimitiveModule.ConfigurationBuffer[i + 1];
                return BitConverter.ToUInt16(a, 0);
            }
            set
            {
                byte[] newValue;
                int i = 11;
                newValue = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i] = newValue[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = newValue[1];
            }
        }

		/// <summary>
		/// Custom cyclgs configuration
		/// </summary>
		public UInt16 CfgCustomCycles
		{
			get
			{
                byte[] a = new byte[2];
                // Offsets 6 and 7 sit before the flag byte at 8. They are written only from
                // CustomCycles during buffer filling.
                int i = 6;
                a[0] = PrimitiveModule.ConfigurationBuffer[i];
                a[1] = PrimitiveModule.ConfigurationBuffer[i + 1];
                return BitConverter.ToUInt16(a, 0);
            }
            set
            {
                byte[] newValue;
                int i = 6;
                newValue = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i] = newValue[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = newValue[1];
            }
		}

		/// <summary>
		/// Input pin address
		/// </summary>
		public int X
		{
			set
			{
                byte[] cfgAddress;
                int i = 13;
                // In this block addresses take two bytes, not three, so any address above 0xFFFF
                // loses its upper bytes. X uses offsets 13 and 14.
                cfgAddress = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i] = cfgAddress[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = cfgAddress[1];               
            }
		}
		/// <summary>
		/// Output pin address
		/// </summary>
		public int Y
		{
			set
			{
                byte[] cfgAddress;
                int i = 15;
                // Y uses offsets 15 and 16, followed by its mask at 17, the last byte of the
                // 18-byte buffer.
                cfgAddress = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i] = cfgAddress[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = cfgAddress[1];                
            }
		}
        /// <summary>
        /// Output pin bit mask
        /// </summary>
        public byte MaskY
        {
            set { PrimitiveModule.ConfigurationBuffer[17] = (byte)(1 << value); }
        }
		#endregion
		//---------------------------------------------
		#region Methods
        /// <summary>
        /// Calculate the PWM loop time
        /// </summary>
        /// <returns></returns>
        public int PWMLoopMilliseconds() => (Math.Max((int)PLCCycle(), 2) * (Cycles + 1));

        public PWMBlockSA() : base()
		{
			PrimitiveModule.ISC = 15;
			PrimitiveModule.ConfigurationBuffer = new Byte[CONFIG_BUFFER];
			Cycles = 0;			
			QuantumTime=0;
			StackSegment=0;
			TimeToRun = 261;
			TimeoutS = 1;
			Help1 = "intro_pwm.htm";
			Help2 = "configuration_pwm.htm";
			Help3 = "";
		}
        
		public static PWMBlockSA CreateForLibrary()
		{
			PWMBlockSA b = new PWMBlockSA();

			b.Pins = new System.Collections.ArrayList();
			b.Pins.Clear();
			b.Pins.Add(new Pin("X",Pin.Types.Analog,false,1,0,Pin.PinType.DigitalPin));
			b.Pins.Add(new Pin("Y",Pin.Types.Digital,true,1,2,Pin.PinType.DigitalPin));

			b.BlockShape = Drawable.BlockShapes.Square;

			// Block name
			b.Name = "PWM?";

			b.ImageResource = "IMG_PWM";

			// Set block specific parameters
			b.T=200;
			b.TimeoutS=2;
			b.Cycles=0;
			// The Divisor is computed from the default T, so the two agree from creation on. For T
			// = 200 it is 327.
			b.Divisor=CalcDivisor(b.T);
			return b;
		}

		public static double CalcCycle(double Ts, UInt16 T, int PLCCycle)
		{
			// T * PLCCycle is an integer product and Ts is in seconds. With Ts = 2, T = 200 and
			// PLCCycle = 10, the result is 2000 / 2000 = 1.
			return (Ts*1000/(T*PLCCycle));
		}

		public static UInt16 CalcDivisor(UInt16 T)
		{
			// The full 16-bit range is divided by the period and rounded down. For example, 65535
			// / 200 = 327.675, which becomes 327.
			return (UInt16)Math.Floor(65535/(double)T);
		}
		#endregion

		//----------------------------------------------
		#region Custom Methods
		/// <summary>
		/// Analyze the pin and complete the CFG buffer.
		/// </summary>
		public override void AnalyzePinAndFillCfgBuffer()
		{
			Pin p;

			// Pin X
			p=GetPin("X");
			X=p.AbsoluteAddress;
			// Byte 8 is rebuilt from zero on every fill. Bit 0x01 is set only for an analog X pin,
			// so a stale flag cannot survive a pin type change.
			PrimitiveModule.ConfigurationBuffer[8]=0;
            if(p.Type == Pin.Types.Analog)
				PrimitiveModule.ConfigurationBuffer[8]|=1;

			// Aggiorna il Divisor sulla base del valore comunicato
			//
			Divisor = CalcDivisor(T);

			// Pin Y
			p=GetPin("Y");
			Y=p.AbsoluteAddress;
			MaskY=p.Bit;

			// Cycles is forced to 0 at download time, and the user's cycle count travels in the
			// buffer at offsets 6 and 7 instead.
			Cycles = 0;
			CfgCustomCycles = CustomCycles;
		}
		#endregion
	}


	//
	// Conv3PBlockSA block
	//
	[FileVersion("CFG_V01")]
	public class Conv3PBlockSA : CodeBlock
	{
        [BinSerializable(300)]
        public UInt16 ConstantCoarse;

        //-------------------------------------------------------------
        #region Fields & properties
        const int CONFIG_BUFFER = 20;
        const int SP_BUFFER = 0; //SP: Setpoint

        /// <summary>
        /// Repeat MIN command value
        /// </summary>
        public bool RepeatMin
		{
			// Byte 8 bit map for this block: 0x01 means TR is a constant, 0x02 and 0x04 repeat MIN
			// and MAX, 0x08 and 0x10 repeat MIN 10% and MAX 10%, and 0x20 and 0x40 repeat MIN 2%
			// and MAX 2%.
			get{return (PrimitiveModule.ConfigurationBuffer[8] & 0x02) == 0x02;}
            set
            {
                // Setting a flag true clears the other two flags of the same MIN or MAX group.
                // Setting it false changes nothing else, so the clearing never cascades back.
                if (!value)
                    PrimitiveModule.ConfigurationBuffer[8] &= 0xFD;
                else
                    PrimitiveModule.ConfigurationBuffer[8] |= 0x02;

                // Aggiornamento automatico degli altri valori
                // in modo che esista sempre una (ed una sola) combinazione valida
                // ----------------------------------------------------------------
                if (value)
                    RepeatMin10 = RepeatMin2 = false;
            }
		}

        /// <summary>
        /// Repeat MAX command value
        /// </summary>
        public bool RepeatMax
		{
			get{return (PrimitiveModule.ConfigurationBuffer[8] & 0x04) == 0x04;}
            set
            {
                if (!value)
                    PrimitiveModule.ConfigurationBuffer[8] &= 0xFB;
                else
                    PrimitiveModule.ConfigurationBuffer[8] |= 0x04;

                // Aggiornamento automatico degli altri valori
                // in modo che esista sempre una (ed una sola) combinazione valida
                // ----------------------------------------------------------------
                if (value)
                    RepeatMax10 = RepeatMax2 = false;
            }
		}

        /// <summary>
        /// Repeat 10% MIN command value
        /// </summary>
        public bool RepeatMin10
		{
			get{return (PrimitiveModule.ConfigurationBuffer[8] & 0x08) == 0x08;}
            set
            {
                if (!value)
                    PrimitiveModule.ConfigurationBuffer[8] &= 0xF7;
                else
                    PrimitiveModule.ConfigurationBuffer[8] |= 0x08;

                // Aggiornamento automatico degli altri valori
                // in modo che esista sempre una (ed una sola) combinazione valida
                // ----------------------------------------------------------------
                if (value)
                    RepeatMin = RepeatMin2 = false;
            }
		}

        /// <summary>
        /// Repeat 10% MAX command value
        /// </summary>
        public bool RepeatMax10
		{
			get{return (PrimitiveModule.ConfigurationBuffer[8] & 0x10) == 0x10;}
            set
            {
                // Unlike the other setters, the clearing of RepeatMax and RepeatMax2 sits inside
                // the true branch. The effect is the same, because the others clear only when
                // their value is true.
                if (!value)
                    PrimitiveModule.ConfigurationBuffer[8] &= 0xEF;
                else
                {
                    PrimitiveModule.ConfigurationBuffer[8] |= 0x10;

                    // Aggiornamento automatico degli altri valori
                    // in modo che esista sempre una (ed una sola) combinazione valida
                    // ----------------------------------------------------------------
                    RepeatMax = RepeatMax2 = false;
                }                    
            }
		}

        /// <summary>
        /// Repeat 2% MIN command value
        /// </summary>
        public bool RepeatMin2
		{
			get{return (PrimitiveModule.ConfigurationBuffer[8] & 0x20) == 0x20;}
            set
            {
                if (!value)
                    PrimitiveModule.ConfigurationBuffer[8] &= 0xDF;
                else 
                    PrimitiveModule.ConfigurationBuffer[8] |= 0x20;

                // Aggiornamento automatico degli altri valori
                // in modo che esista sempre una (ed una sola) combinazione valida
                // ----------------------------------------------------------------
                if (value)
                    RepeatMin = RepeatMin10 = false;
            }
		}
        
		/// <summary>
		/// Repeat 2% MAX command value
		/// </summary>
		public bool RepeatMax2
		{
			get { return (PrimitiveModule.ConfigurationBuffer[8] & 0x40) == 0x40; }
			set
			{
				if (!value)
					PrimitiveModule.ConfigurationBuffer[8] &= 0xBF;
				else
					PrimitiveModule.ConfigurationBuffer[8] |= 0x40;

				// Aggiornamento automatico degli altri valori
				// in modo che esista sempre una (ed una sola) combinazione valida
				// ----------------------------------------------------------------
				if (value)
					RepeatMax = RepeatMax10 = false;
			}
		}

		/// <summary>
		/// Filter integration time in T units
		/// </summary>
		public byte FilterT
		{
			get
			{
				// The filter time is a single byte at offset 19, the last byte of the 20-byte
				// buffer, so it is limited to 0 to 255.
				int i = 19;
				return PrimitiveModule.ConfigurationBuffer[i];
			}
			set
			{
				int i = 19;
				PrimitiveModule.ConfigurationBuffer[i] = value; 
			}
		}
        /// <summary>
        /// Input pin address
        /// </summary>
        public int X
        {
            set
            {
                byte[] cfgAddress;
                // Two-byte addresses at 9, 11, 13 and 16, with masks at 15 and 18, fill the layout
                // between the flag byte and FilterT.
                int i = 9;
                cfgAddress = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i] = cfgAddress[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = cfgAddress[1];                
            }
        }
        /// <summary>
        /// T/R input pin address
        /// </summary>
        public int TR
        {
            set
            {
                byte[] cfgAddress;
                int i = 11;
                cfgAddress = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i] = cfgAddress[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = cfgAddress[1];                
            }
        }
        /// <summary>
        /// Up command output pin address
        /// </summary>
        public int Up
        {
            set
            {
                byte[] cfgAddress;
                int i = 13;
                cfgAddress = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i] = cfgAddress[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = cfgAddress[1];                
            }
        }
        /// <summary>
        /// Up command pin bit mask
        /// </summary>
        public byte MaskUp
        {
            set { PrimitiveModule.ConfigurationBuffer[15] = (byte)(1 << value); }
        }
        /// <summary>
        /// Down command pin address
        /// </summary>
        public int Down
        {
            set
            {
                byte[] cfgAddress;
                int i = 16;
                cfgAddress = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i] = cfgAddress[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = cfgAddress[1];
                
            }
        }
        /// <summary>
        /// Down command pin bit mask
        /// </summary>
        public byte MaskDown
        {
            set { PrimitiveModule.ConfigurationBuffer[18] = (byte)(1 << value); }
        }
		#endregion

		//---------------------------------------------
		#region Methods

		public override bool HasProperties()
		{
			return false;
		}

        /// <summary>
        /// Calculate the Compensator loop time
        /// </summary>
        /// <returns></returns>
        public int CompensatorLoopMilliseconds() => (Math.Max((int)PLCCycle(), 2) * (Cycles + 1));
        
        public Conv3PBlockSA() : base()
		{
			PrimitiveModule.ISC = CONFIG_BUFFER;
			PrimitiveModule.ConfigurationBuffer = new Byte[CONFIG_BUFFER];
			// SP_BUFFER is 0, so this block has empty setpoint buffers.
			PrimitiveModule.DefaultSetpointBuffer = new Byte[SP_BUFFER];
			PrimitiveModule.FieldSetpointBuffer = new Byte[SP_BUFFER];

			Mask = 0x00;
			FilterT = 200;
			MaskAddress = 0x00;
			Cycles = 0;
			QuantumTime=0;
			StackSegment=0;
			TimeToRun = 500;
			// The last true assignment in each group wins. These defaults leave only the 10%
			// repeat set for both MIN and MAX.
			RepeatMin10 = true;
			RepeatMax10 = true;
			Help1 = "intro_3P.htm";
			Help2 = "configuration_3P.htm";
			Help3 = "";
		}

		public static Conv3PBlockSA CreateForLibrary()
		{
			Conv3PBlockSA b = new Conv3PBlockSA();

			b.Pins = new System.Collections.ArrayList();
			b.Pins.Clear();
			b.Pins.Add(new Pin("X",Pin.Types.Analog,false,2,0,Pin.PinType.DigitalPin));
			b.Pins.Add(new Pin("TR",Pin.Types.Analog,false,0,0,Pin.PinType.DigitalPin));
			b.Pins.Add(new Pin("UP",Pin.Types.Digital,true,0,3,Pin.PinType.DigitalPin));
			b.Pins.Add(new Pin("DW",Pin.Types.Digital,true,3,3,Pin.PinType.DigitalPin));
			b.ImageResource = "IMG_CONV3P";

			// Limit the X and TR analog pin only in EU unit
			Pin p;
			p=b.GetPin("X");
			p.EU = "%";
			// The raw 0 to 65535 range maps to 0 to 100 percent, so 65535 / 655.35 gives 100.0 and
			// 32768 gives about 50.0.
			p.Formula = "Me/655.35";
			p.InvFormula = "Me*655.35";
			p.MinValue = 0;
			p.MaxValue = 65535;
			p.Digits = 1;

			p=b.GetPin("TR");
			// TR starts hidden, so by default the constant ConstantCoarse (1200) is sent instead
			// of a wired input.
			p.Hide = true;

			// Set block specific parameters
			b.ConstantCoarse=1200;

			// Shape
			b.BlockShape = Drawable.BlockShapes.SquareWith3Pins;

			// Block name
			b.Name = "Conv3P?";
			return b;
		}
		#endregion

		//----------------------------------------------
		#region Custom Methods
		/// <summary>
		/// Analyze the pin and complete the CFG buffer.
		/// </summary>
		public override void AnalyzePinAndFillCfgBuffer()
		{
			Pin p;
			
			// Pin TR
			p=GetPin("TR");
			// When TR is hidden, its address slot carries the ConstantCoarse value itself. Flag
			// 0x01 marks the slot as a constant rather than an address.
			if (p.Hide)
			{
				TR = ConstantCoarse;
				PrimitiveModule.ConfigurationBuffer[8] |= 0x01;
				// The hidden TR pin is repointed to the dummy zero address, so the pin object
				// keeps that address after the fill.
				p.AbsoluteAddress = DummyShortZeroAddress;
			}
			else
			{
				// Clearing 0x01 makes the controller treat offsets 11 and 12 as a real pin
				// address.
				PrimitiveModule.ConfigurationBuffer[8] &= 0xFE;
				TR = p.AbsoluteAddress;				
			}

			// Pin X
			p=GetPin("X");
			X=p.AbsoluteAddress;

			// Pin UP
			p=GetPin("UP");
			Up=p.AbsoluteAddress;
			MaskUp=p.Bit;

			// Pin Down
			p=GetPin("DW");
			Down=p.AbsoluteAddress;
			MaskDown=p.Bit;
		}

		/// <summary>
		/// Transfer input pins' update flag into configuration
		/// buffer flags.
		/// This function overloads the one in CodeBlock that
		/// is only suitable for general block modules.
		/// </summary>
		public override void FillPinsbyHMI()
		{            
		}       
		#endregion
	}

    //
    // Conv3PBlock block
    //
    [FileVersion("CFG_V01")]
    public class Conv3PBlock : CodeBlock
    {
        ////-------------------------------------------------------------
        #region Fields & properties
        const int CONFIG_BUFFER = 51;
        const int SP_BUFFER = 0; //SP:Setpoint

        /// <summary>
        /// Show/Hide Enable Pin
        /// </summary>
        public bool ShowEnable
        {
            // These show and hide properties look pins up by name, so they are valid only after
            // CreateForLibrary has added the pins.
            get { return !GetPin("E").Hide; }
            set { GetPin("E").Hide = !value; }
        }
        /// <summary>
        /// Show/Hide Auto Pin
        /// </summary>
        public bool ShowAuto
        {
            get { return !GetPin("Auto").Hide; }
            // The Auto setting also hides or shows the LE learning pin, so the two always share
            // one visibility state.
            set { GetPin("Auto").Hide = !value; GetPin("LE").Hide = !value; }
        }
        /// <summary>
        /// Show/Hide Upper End Of Career reached Pin
        /// </summary>
        public bool ShowFCUp
        {
            get { return !GetPin("FUP").Hide; }
            set { GetPin("FUP").Hide = !value; }
        }
        /// <summary>
        /// Show/Hide Lower End Of Career reached Pin
        /// </summary>
        public bool ShowFCDown
        {
            get { return !GetPin("FDW").Hide; }
            set { GetPin("FDW").Hide = !value; }
        }
        /// <summary>
        /// Show/Hide the ALL mode
        /// </summary>
        public bool ShowALL
        {
            // ShowALL and LearningShow both control the same AL pin.
            get { return !GetPin("AL").Hide; }
            set { GetPin("AL").Hide = !value; }
        }
        /// <summary>
        /// Disable the output
        /// </summary>
        public bool DisableOutput
        {
            // In this block, bit 0x08 of byte 8 disables the output. Bits 0x02 and 0x04 are driven
            // by AnalyzePinAndFillCfgBuffer.
            get { return (PrimitiveModule.ConfigurationBuffer[8] & 0x08) == 0x08; }
            set
            {
                if (!value)
                    PrimitiveModule.ConfigurationBuffer[8] &= 0xF7;
                else
                    PrimitiveModule.ConfigurationBuffer[8] |= 0x08;
            }
        }
        /// <summary>
        /// Show/Hide the learning signal
        /// </summary>
        public bool LearningShow
        {
            get { return !GetPin("AL").Hide; }
            set { GetPin("AL").Hide = !value; }
        }
       
        /// <summary>
        /// Enable pin address
        /// </summary>
        public int E
        {
            set
            {
                byte[] cfgAddress;
                int i = 9;
                cfgAddress = BitConverter.GetBytes(value);
                // This block goes back to three-byte addresses, each followed by a one-byte mask:
                // E at 9 to 12, X at 13 to 15, FUP at 16 to 19, FDW at 20 to 23, UP at 24 to 27,
                // DW at 28 to 31, AL at 32 to 35, and AUTO at 36 to 39.
                PrimitiveModule.ConfigurationBuffer[i] = cfgAddress[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = cfgAddress[1];
                PrimitiveModule.ConfigurationBuffer[i + 2] = cfgAddress[2];
            }
        }
        /// <summary>
        /// Enable pin bit mask
        /// </summary>
        public byte MaskE
        {
            set { PrimitiveModule.ConfigurationBuffer[12] = (byte)(1 << value); }
        }
        /// <summary>
        /// Input pin address
        /// </summary>
        public int X
        {
            set
            {
                byte[] cfgAddress;
                int i = 13;
                cfgAddress = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i] = cfgAddress[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = cfgAddress[1];
                PrimitiveModule.ConfigurationBuffer[i + 2] = cfgAddress[2];
            }
        }
        /// <summary>
        /// Alarm signal output pin address
        /// </summary>
        public int AL
        {
            set
            {
                byte[] cfgAddress;
                int i = 32;
                cfgAddress = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i] = cfgAddress[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = cfgAddress[1];
                PrimitiveModule.ConfigurationBuffer[i + 2] = cfgAddress[2];
            }
        }
        /// <summary>
        /// Alarm signal pin bit mask
        /// </summary>
        public byte MaskAL
        {
            set { PrimitiveModule.ConfigurationBuffer[35] = (byte)(1 << value); }
        }
        /// <summary>
        /// High career pin address
        /// </summary>
        public int FCUp
        {
            set
            {
                byte[] cfgAddress;
                int i = 16;
                cfgAddress = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i] = cfgAddress[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = cfgAddress[1];
                PrimitiveModule.ConfigurationBuffer[i + 2] = cfgAddress[2];
            }
        }
        /// <summary>
        /// High career pin bit mask
        /// </summary>
        public byte MaskFCUp
        {
            set { PrimitiveModule.ConfigurationBuffer[19] = (byte)(1 << value); }
        }
        /// <summary>
        /// Low career pin address
        /// </summary>
        public int FCDown
        {
            set
            {
                byte[] cfgAddress;
                int i = 20;
                cfgAddress = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i] = cfgAddress[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = cfgAddress[1];
                PrimitiveModule.ConfigurationBuffer[i + 2] = cfgAddress[2];
            }
        }
        /// <summary>
        /// Low career pin bit mask
        /// </summary>
        public byte MaskFCDown
        {
            set { PrimitiveModule.ConfigurationBuffer[23] = (byte)(1 << value); }
        }
        /// <summary>
        /// UP commnad output pin address
        /// </summary>
        public int Up
        {
            set
            {
                byte[] cfgAddress;
                int i = 24;
                cfgAddress = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i] = cfgAddress[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = cfgAddress[1];
                PrimitiveModule.ConfigurationBuffer[i + 2] = cfgAddress[2];
            }
        }
        /// <summary>
        /// UP command output pin bit mask
        /// </summary>
        public byte MaskUp
        {
            set { PrimitiveModule.ConfigurationBuffer[27] = (byte)(1 << value); }
        }
        /// <summary>
        /// DOWD command output pin address
        /// </summary>
        public int Down
        {
            set
            {
                byte[] cfgAddress;
                int i = 28;
                cfgAddress = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i] = cfgAddress[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = cfgAddress[1];
                PrimitiveModule.ConfigurationBuffer[i + 2] = cfgAddress[2];
            }
        }
        /// <summary>
        /// DOWN command output pin bit mask
        /// </summary>
        public byte MaskDown
        {
            set { PrimitiveModule.ConfigurationBuffer[31] = (byte)(1 << value); }
        }
        /// <summary>
        /// Automatic function enable pin address
        /// </summary>
        public int Auto
        {
            set
            {
                byte[] cfgAddress;
                int i = 36;
                cfgAddress = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i] = cfgAddress[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = cfgAddress[1];
                PrimitiveModule.ConfigurationBuffer[i + 2] = cfgAddress[2];
            }
        }
        /// <summary>
        /// Automatic function enable bit mask
        /// </summary>
        public byte MaskAuto
        {
            set { PrimitiveModule.ConfigurationBuffer[39] = (byte)(1 << value); }
        }
        /// <summary>
        /// Learning enable pin address
        /// </summary>
        public int Learning
        {
            set
            {
                byte[] cfgAddress;
                int i = 47;
                cfgAddress = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i] = cfgAddress[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = cfgAddress[1];
                PrimitiveModule.ConfigurationBuffer[i + 2] = cfgAddress[2];
            }
        }
        /// <summary>
        /// Automatic enable pin bit mask
        /// </summary>
        public byte MaskLearning
        {
            set { PrimitiveModule.ConfigurationBuffer[50] = (byte)(1 << value); }
        }

        /// <summary>
        /// End of career tolerance
        /// </summary>
        public UInt16 FCTollValue
        {
            get
            {
                byte[] a = new byte[2];
                // The tolerance is at offsets 45 and 46. It sits between FilterX (43 to 44) and
                // the Learning address (47 to 49), so the three fields must stay adjacent.
                int i = 45;
                a[0] = PrimitiveModule.ConfigurationBuffer[i];
                a[1] = PrimitiveModule.ConfigurationBuffer[i + 1];
                return BitConverter.ToUInt16(a, 0);
            }
            set
            {
                byte[] newValue;
                int i = 45;
                newValue = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i] = newValue[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = newValue[1];
            }
        }
        /// <summary>
        /// Coarse value
        /// </summary>
        public UInt16 Coarse
        {
            get
            {
                byte[] b = new byte[2];
                // Coarse occupies offsets 40 and 41, right after the AUTO mask at 39.
                int i = 40;
                b[0] = PrimitiveModule.ConfigurationBuffer[i];
                b[1] = PrimitiveModule.ConfigurationBuffer[i + 1];
                return BitConverter.ToUInt16(b, 0);
            }
            set
            {
                byte[] newValue;
                int i = 40;
                newValue = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i] = newValue[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = newValue[1];
            }
        }

        /// <summary>
        /// Float integration time
        /// </summary>
        public byte FilterT
        {
            get
            {
                int i = 42;
                return PrimitiveModule.ConfigurationBuffer[i];
            }
            set
            {
                int i = 42;
                PrimitiveModule.ConfigurationBuffer[i] = value;
            }
        }
        /// <summary>
        /// Filter value factor
        /// </summary>
        public UInt16 FilterX
        {
            get
            {
                byte[] a = new byte[2];
                int i = 43;
                a[0] = PrimitiveModule.ConfigurationBuffer[i];
                a[1] = PrimitiveModule.ConfigurationBuffer[i + 1];
                return BitConverter.ToUInt16(a, 0);
            }
            set
            {
                byte[] newValue;
                int i = 43;
                newValue = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i] = newValue[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = newValue[1];
            }
        }
        #endregion

        //---------------------------------------------
        #region Methods
        public override bool HasProperties()
        {
            return false;
        }

        /// <summary>
        /// Calculate the Compensator loop time
        /// </summary>
        /// <returns></returns>
        public int CompensatorLoopMilliseconds() => (Math.Max((int)PLCCycle(), 2) * (Cycles + 1));

        public Conv3PBlock() : base()
        {
            PrimitiveModule.ISC = 20;
            PrimitiveModule.ConfigurationBuffer = new Byte[CONFIG_BUFFER];
            PrimitiveModule.DefaultSetpointBuffer = new Byte[SP_BUFFER];
            PrimitiveModule.FieldSetpointBuffer = new Byte[SP_BUFFER];

            Mask = 0x00;
            MaskAddress = 0x00;
            Cycles = 0;
            QuantumTime = 0;
            StackSegment = 0;
            TimeToRun = 500;
            Help1 = "intro_3P.htm";
            Help2 = "configuration_3P.htm";
            Help3 = "";
        }

        public static Conv3PBlock CreateForLibrary()
        {
            Conv3PBlock b = new Conv3PBlock();

            b.Pins = new System.Collections.ArrayList();
            b.Pins.Clear();
            b.Pins.Add(new Pin("X", Pin.Types.Analog, false, 2, 0, Pin.PinType.DigitalPin));
            b.Pins.Add(new Pin("E", Pin.Types.Digital, false, 4, 0, Pin.PinType.DigitalPin));
            b.Pins.Add(new Pin("AL", Pin.Types.Digital, true, 4, 4, Pin.PinType.DigitalPin));
            b.Pins.Add(new Pin("LE", Pin.Types.Digital, true, 0, 4, Pin.PinType.DigitalPin));
            b.Pins.Add(new Pin("UP", Pin.Types.Digital, true, 1, 4, Pin.PinType.DigitalPin));
            b.Pins.Add(new Pin("DW", Pin.Types.Digital, true, 3, 4, Pin.PinType.DigitalPin));
            b.Pins.Add(new Pin("FUP", Pin.Types.Digital, false, 0, 2, Pin.PinType.DigitalPin));
            b.Pins.Add(new Pin("FDW", Pin.Types.Digital, false, 4, 2, Pin.PinType.DigitalPin));
            b.Pins.Add(new Pin("AUTO", Pin.Types.Digital, false, 0, 0, Pin.PinType.DigitalPin));
            b.ImageResource = "IMG_CONV3P";
            // Byte 8 is zeroed before the defaults below set their flag bits, so DisableOutput
            // ends up as the only bit set.
            b.PrimitiveModule.ConfigurationBuffer[8] = 0x00;

            // Hide some pins
            b.ShowAuto = false;
            // These calls need the pins added above. ShowAuto = false hides both the Auto and LE
            // pins.
            b.ShowEnable = false;
            b.FCTollValue = 0;
            b.Coarse = 1000;
            b.FilterT = 100;
            b.FilterX = 65;
            b.DisableOutput = true;

            // Limit the X analog pin only in EU unit
            Pin p;
            p = b.GetPin("X");
            p.EU = "%";
            p.Formula = "Me/655.35";
            p.InvFormula = "Me*655.35";
            p.MinValue = 0;
            p.MaxValue = 65535;
            p.Digits = 1;

            Pin p2 = b.GetPin("AL");
            p2.EU = "";
            p2.ZeroText = "";
            p2.OneText = "ALARM";

            // Shape
            b.BlockShape = Drawable.BlockShapes.SquareWith4Pins;

            // Block name
            b.Name = "Conv3P?";

            return b;
        }
        #endregion

        //----------------------------------------------
        #region Custom Methods
        /// <summary>
        /// Analyze the pin and complete the CFG buffer.
        /// </summary>
        public override void AnalyzePinAndFillCfgBuffer()
        {
            Pin p;
            // Pin X
            p = GetPin("X");
            X = p.AbsoluteAddress;

            // Pin UP
            p = GetPin("UP");
            Up = p.AbsoluteAddress;
            MaskUp = p.Bit;

            // Pin Down
            p = GetPin("DW");
            Down = p.AbsoluteAddress;
            MaskDown = p.Bit;

            // Pin Enable
            p = GetPin("E");
            // A hidden Enable pin is tied to the dummy true address, so the block runs
            // unconditionally.
            if (p.Hide)
            {
                p.AbsoluteAddress = DummyTrueAddress;
                p.Bit = DummyTrueBit;
            }

            E = p.AbsoluteAddress;
            MaskE = p.Bit;

            // Pin avanzati (4) - AL
            p = GetPin("FUP");
            if (p.Hide)
            {
                // In this branch p ends as the AL pin, so FCUp and MaskFCUp are taken from that
                // pin's address and bit. In the other branch p ends as the FUP pin.
                p = GetPin("AL");
                AL = DummyTrueAddress;
                MaskAL = DummyTrueBit;
                // I bit: 0x01 mode, 0x02 second 4 pins
                PrimitiveModule.ConfigurationBuffer[8] &= 0xFD;
                // In the hidden case, the AL pin object itself is repointed to the dummy false
                // address, and that address is what FCUp receives.
                p.AbsoluteAddress = DummyFalseAddress;
                p.Bit = DummyFalseBit;
            }
            else
            {
                p = GetPin("AL");
                AL = p.AbsoluteAddress;
                MaskAL = p.Bit;
                // I bit: 0x01 mode, 0x02 second 4 pins
                PrimitiveModule.ConfigurationBuffer[8] |= 0x02;
                p = GetPin("FUP");
            }
            FCUp = p.AbsoluteAddress;
            MaskFCUp = p.Bit;

            // Pin avanzati (3)
            p = GetPin("FDW");
            if (p.Hide)
            {
                // This step runs after the FUP step and sets or clears the same 0x02 bit, so the
                // FDW pin's visibility decides the final value.
                PrimitiveModule.ConfigurationBuffer[8] &= 0xFD; //0x01 modo 3 pin, 0x02 second 3 pins
                p.AbsoluteAddress = DummyFalseAddress;
                p.Bit = DummyFalseBit;
            }
            else
                PrimitiveModule.ConfigurationBuffer[8] |= 0x02;

            FCDown = p.AbsoluteAddress;
            MaskFCDown = p.Bit;

            // Modalità automatica
            p = GetPin("AUTO");
            if (p.Hide)
            {
                // Bit 0x04 of byte 8 is set only when the AUTO pin is shown. A hidden AUTO pin
                // reads the dummy false address.
                PrimitiveModule.ConfigurationBuffer[8] &= 0xFB;//0x04 auto
                p.AbsoluteAddress = DummyFalseAddress;
                p.Bit = DummyFalseBit;
            }
            else
                PrimitiveModule.ConfigurationBuffer[8] |= 0x04;
            Auto = p.AbsoluteAddress;
            MaskAuto = p.Bit;

            // Ingresso di LEARNING
            p = GetPin("LE");
            if (p.Hide)
            {
                // A hidden LE pin reads the dummy true address, so learning is always enabled when
                // the pin is not wired.
                p.AbsoluteAddress = DummyTrueAddress;
                p.Bit = DummyTrueBit;
            }

            Learning = p.AbsoluteAddress;
            MaskLearning = p.Bit;
        }
        /// <summary>
        /// Transfer input pins' update flag into configuration
        /// buffer flags.
        /// This function overloads the one in CodeBlock that
        /// is only suitable for general block modules.
        /// </summary>
        public override void FillPinsbyHMI()
        {
        }       
        #endregion
    }
}
