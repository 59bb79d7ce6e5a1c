/*
 * Configures a PWM block through an 8-byte configuration buffer. Byte 0 holds a 7-bit cycle value
 * plus a flag for the X pin's type. Bytes 1 and 2 hold a divisor, and bytes 3 to 7 hold the X and
 * Y addresses and Y's bit mask. AnalyzePinAndFillCfgBuffer derives the cycle value and the divisor
 * from TimeoutS, in seconds, each time it runs. It then writes the pin addresses, so any T or
 * Divisor set directly is replaced. GetProperties exposes two read-only work-buffer words, scaled
 * by 1/100.
 */
using System;
using System.Collections;
using System.Xml.Serialization;
using System.Windows.Forms;
using RalroVio.Controls;
using LorleLor;
using LorleLor.Serialization;
using System.ComponentModel;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class PWMBlockC : CodeBlock
    {
        /// <summary>
        /// This is the source for T and Divisor when the configuration buffer is filled.
        /// </summary>
        [BinSerializable(300)] public double TimeoutS = 1.0;
        [BinSerializable(301)] public ushort CustomCycles = 0;

        const int CONFIG_BUFFER = 8;

        #region Accessors and Mutators         
        /// <summary>
        /// The setter keeps bit 7 of byte 0, the sign flag. Values above 127 wrap, so 129 stores 1.
        /// </summary>
        public byte T
        {
            get { int o = 0; return (byte)(PrimitiveModule.ConfigurationBuffer[o] & 0x7F); }
            set { int o = 0; PrimitiveModule.ConfigurationBuffer[o] &= 0x80; PrimitiveModule.ConfigurationBuffer[o] |= (byte)(value & 0x7F); }
        }

        public ushort Divisor
        {
            // The two bytes are copied into a new array so that ToUInt16 reads exactly bytes 1 and
            // 2.
            get { int o = 1; return System.BitConverter.ToUInt16(new byte[] { PrimitiveModule.ConfigurationBuffer[o], PrimitiveModule.ConfigurationBuffer[o + 1] }, 0); }
            set { int o = 1; byte[] b = System.BitConverter.GetBytes(value); PrimitiveModule.ConfigurationBuffer[o] = b[0]; PrimitiveModule.ConfigurationBuffer[o + 1] = b[1]; }
        }
        
        /// <summary>
        /// Only the two low bytes of the address are stored, as with Y.
        /// </summary>
        public int X
        {
            set { int o = 3; byte[] b = System.BitConverter.GetBytes(value); PrimitiveModule.ConfigurationBuffer[o] = b[0]; PrimitiveModule.ConfigurationBuffer[o + 1] = b[1]; }
        }

        public int Y
        {
            set { int o = 5; byte[] b = System.BitConverter.GetBytes(value); PrimitiveModule.ConfigurationBuffer[o] = b[0]; PrimitiveModule.ConfigurationBuffer[o + 1] = b[1]; }
        }

        public byte MaskY
        {
            set { PrimitiveModule.ConfigurationBuffer[7] = (byte)(1 << value); }
        }
        #endregion

        public int PWMLoopMilliseconds() { return 10; }

        public PWMBlockC ()
        {
            PrimitiveModule.ISC = 15;
            PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];

            Cycles = 0;
            QuantumTime = 0;
            StackSegment = 0;
            TimeToRun = 261;

            TimeoutS = 1.0;

            Help1 = "intro_pwm.htm"; //You could specify a specific section->here.htm#section2
            Help2 = "configuration_pwm.htm";
            Help3 = "";
        }

        public override bool VariableWorkBuffer()
        {
            return true;
        }

        public override bool VariableBackupWorkBuffer()
        {
            return true;
        }

        //Return 0 if no variable work buffer is required.
        public override int LenVariableWorkBuffer()
        {
            // The two properties at work-buffer addresses 1 and 3 lie within these five bytes.
            return 5;
        }

        public override int LenVariableBackupWorkBuffer()
        {
            return 0;
        }

        public static PWMBlockC CreateForLibrary()
        {
            PWMBlockC mycodeblock = new PWMBlockC();
            mycodeblock.Pins = new ArrayList();
            mycodeblock.Pins.Clear();

            mycodeblock.Pins.Add(new Pin("X", Pin.Types.UINT, false, 1, 0));
            mycodeblock.Pins.Add(new Pin("Y", Pin.Types.BOOL, true, 1, 2));

            mycodeblock.BlockShape = Drawable.BlockShapes.Left;
            mycodeblock.Name = "PWM?";
            mycodeblock.ImageResource = "IMG_PWM";

            //Initialize parameters (cycle time)
            mycodeblock.T = 100;
            mycodeblock.TimeoutS = 10;
            // Since the frequency should always be constant, Div should be constant, so it will be calculated
            // based on T value
            mycodeblock.Divisor = CalcDivisor(mycodeblock.T);
            return mycodeblock;
        }


        /// <summary>
        /// The result is 65535 divided by T times 100, rounded down. For example, 1.0 gives 655 and
        /// 10 gives 65.
        /// </summary>
        public static ushort CalcDivisor(double T)
        {
            return (ushort)Math.Floor(65535.0 / (T * 100.0));
        }

        #region Generation Code
        public override bool HasProperties()
        {
            return true;
        }

        /// <summary>
        /// The Me/100 formula with two digits shows a raw word of 250 as 2.50 sec.
        /// </summary>
        public override ArrayList GetProperties()
        {
            ArrayList myexits = new ArrayList();

            Property myexit = new Property();
            myexit.MemoryArea = Property.MemoryAreas.WORKBUFFER_AREA;
            myexit.Name = "Tpwm";
            myexit.Address = 1;
            myexit.Type = Pin.Types.UINT;
            myexit.ReadOnly = true;
            myexit.Formula = "Me/100";
            myexit.EU = "sec";
            myexit.Digits = 2;
            myexit.Remark = "PWM Timeout";
            myexits.Add(myexit);

            myexit = new Property();
            myexit.MemoryArea = Property.MemoryAreas.WORKBUFFER_AREA;
            myexit.Name = "Ton";
            myexit.Address = 3;
            myexit.Type = Pin.Types.UINT;
            myexit.ReadOnly = true;
            myexit.Formula = "Me/100";
            myexit.EU = "sec";
            myexit.Digits = 2;
            myexit.Remark = "PWM ON Timeout";
            myexits.Add(myexit);

            return myexits;
        }

        public override void AnalyzePinAndFillCfgBuffer()
        {
            Pin pin;
            pin = this.GetPin("X");

            this.X = pin.AbsoluteAddress;

            // Bit 7 of byte 0 is cleared only for an SBYTE input and set for any other type.
            if (pin.Type == Pin.Types.SBYTE)
            {
                PrimitiveModule.ConfigurationBuffer[0] &= 0x7F;
            }
            else {
                PrimitiveModule.ConfigurationBuffer[0] |= 0x80;
            }
            // TimeoutS 1.0 gives T 9, and 10 gives 99. Values up to 12.8 keep T within the 7 bits
            // the T setter keeps.
            this.T = ((byte)(TimeoutS * 10 - 1));
            this.Divisor = CalcDivisor(TimeoutS);

            pin = this.GetPin("Y");

            this.Y = pin.AbsoluteAddress;
            this.MaskY = pin.Bit;
        }

        #endregion
    }
}
