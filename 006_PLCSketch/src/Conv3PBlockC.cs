/*
 * Configures a block with a 16-bit input X, an optional TR input and two bit outputs, UP and DW,
 * by packing its settings into a 12-byte configuration buffer. The constructor sizes the buffer
 * and writes defaults, and CreateForLibrary adds the four pins. AnalyzePinAndFillCfgBuffer then
 * writes pin addresses and output bit masks at the fixed offsets the setters use. In byte 0, flag
 * 0x01 marks TR as a constant, and six Repeat bits form two groups where these properties keep at
 * most one bit set.
 */
using System;
using System.Collections;
using RalroVio.Controls;
using static RalroVio.Controls.Drawable;
using LorleLor;
using LorleLor.Serialization;
using PLCSketch.Properties;
using SelriVo.Runtime;
using SelriVo.Designer;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class Conv3PBlockC : CodeBlockc
    {
        /// <summary>
        /// Written into the TR slot instead of a pin address when the TR pin is hidden;
        /// CreateForLibrary sets 1200.
        /// </summary>
        [BinSerializable(300)]
        public UInt16 ConstantCoarse;
        const int CONFIG_BUFFER = 12;
        const int SP_BUFFER = 0;


        public   override bool VariableBackupWorkBuffer() { return true; }
        public   override int LenVariableWorkBuffer() { return 7; }

        /// <summary>
        /// RepeatMin, RepeatMin10 and RepeatMin2 form one group: setting one to true clears the
        /// other two, while setting one to false clears only its own bit, so the chained
        /// assignments stop after one level.
        /// </summary>
        public bool RepeatMin
        {
            get { return (PrimitiveModule.ConfigurationBuffer[0] & 0x02) == 0x02; }
            set
            {
                if (!value)
                    PrimitiveModule.ConfigurationBuffer[0] &= 0xfd;
                else
                    PrimitiveModule.ConfigurationBuffer[0] |= 0x02;
                // Example: with byte 0 at 0x28, RepeatMin = true sets 0x02 and clears 0x08 and
                // 0x20, leaving 0x02.
                if (value)
                    RepeatMin10 = RepeatMin2 = false;
            }
        }
        /// <summary>
        /// Same group rule for the maximum bits 0x04, 0x10 and 0x40.
        /// </summary>
        public bool RepeatMax
        {
            get { return (PrimitiveModule.ConfigurationBuffer[0] & 0x04) == 0x04; }
            set
            {
                if (!value)
                    PrimitiveModule.ConfigurationBuffer[0] &= 0xfb;
                else
                    PrimitiveModule.ConfigurationBuffer[0] |= 0x04;
                if (value)
                    RepeatMax10 = RepeatMax2 = false;
            }
        }


        public bool RepeatMin10
        {
            get { return (PrimitiveModule.ConfigurationBuffer[0] & 0x08) == 0x08; }
            set
            {
                if (!value)
                    PrimitiveModule.ConfigurationBuffer[0] &= 0xf7;
                else
                    PrimitiveModule.ConfigurationBuffer[0] |= 0x08;
                if (value)
                    RepeatMin = RepeatMin2 = false;
            }
        }
        public bool RepeatMax10
        {
            get { return (PrimitiveModule.ConfigurationBuffer[0] & 0x10) == 0x10; }
            set
            {
                if (!value)
                    PrimitiveModule.ConfigurationBuffer[0] &= 0xef;
                else
                {
                    PrimitiveModule.ConfigurationBuffer[0] |= 0x10;
                    if (value)
                        RepeatMax = RepeatMax2 = false;
                }
            }
        }

        public bool RepeatMin2
        {
            get { return (PrimitiveModule.ConfigurationBuffer[0] & 0x20) == 0x20; }
            set
            {
                if (!value)
                    PrimitiveModule.ConfigurationBuffer[0] &= 0xdf;
                else
                    PrimitiveModule.ConfigurationBuffer[0] |= 0x20;
                if (value)
                    RepeatMin = RepeatMin10 = false;
            }
        }
        public bool RepeatMax2
        {
            get { return (PrimitiveModule.ConfigurationBuffer[0] & 0x40) == 0x40; }
            set
            {
                if (!value)
                    PrimitiveModule.ConfigurationBuffer[0] &= 0xbf;
                else
                    PrimitiveModule.ConfigurationBuffer[0] |= 0x40;
                if (value)
                    RepeatMax = RepeatMax10 = false;
            }
        }

        public byte FilterT
        {
            get { int indice = 11; return PrimitiveModule.ConfigurationBuffer[indice]; }
            set { int indice = 11; PrimitiveModule.ConfigurationBuffer[indice] = value; }
        }
        /// <summary>
        /// X, TR, Up and Down store only the low two bytes of BitConverter's four, so an address
        /// above 65535 loses its high bits; on a little-endian host TR = 18000 (0x4650) puts 0x50
        /// in byte 3 and 0x46 in byte 4.
        /// </summary>
        public int X
        {
            set
            {
                int I = 1; byte[] b;
                b = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[I] = b[0]; PrimitiveModule.ConfigurationBuffer[I + 1] = b[1];
            }
        }
        public int TR
        {
            set
            {
                int I = 3; byte[] b;
                b = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[I] = b[0]; PrimitiveModule.ConfigurationBuffer[I + 1] = b[1];
            }
        }


        public int Up
        {
            set
            {
                int I = 5; byte[] b;
                b = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[I] = b[0]; PrimitiveModule.ConfigurationBuffer[I + 1] = b[1];
            }
        }

        /// <summary>
        /// Turns a bit number into a one-bit mask, e.g. bit 3 gives 0x08; numbers 8 and above give
        /// 0 after the byte cast. MaskDown does the same for byte 10.
        /// </summary>
        public byte MaskUp
        {
            set { PrimitiveModule.ConfigurationBuffer[7] = (byte)(1 << value); }
        }

        public int Down
        {
            set
            {
                int I = 8; byte[] b;
                b = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[I] = b[0]; PrimitiveModule.ConfigurationBuffer[I + 1] = b[1];
            }
        }

        public byte MaskDown
        {
            set { PrimitiveModule.ConfigurationBuffer[10] = (byte)(1 << value); }
        }



        public override bool HasProperties()
        {
            return false;
        }


        /// <summary>
        /// Multiplies the PLC cycle, raised to at least 2, by Cycles plus one: PLCCycle 1 with
        /// Cycles 0 gives 2, PLCCycle 10 with Cycles 3 gives 40.
        /// </summary>
        public int CompensatorLoopMilliseconds()
        {
            return ((Math.Max((int)PLCCycle(), 2)) * (Cycles + 1));
        }


        public Conv3PBlockC()                              // new
        {
            PrimitiveModule.ISC = 20;
            // The buffer has to exist before the setters below run, since each writes straight
            // into it.
            PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];
            PrimitiveModule.DefaultSetpointBuffer = new byte[SP_BUFFER];                             // No hay consigna
            PrimitiveModule.FieldSetpointBuffer = new byte[SP_BUFFER];

            Mask = 0;                                               // Por ahora no hay variable de máscara
            TR = 18000;               // El resto de offsets se inicializan al copiar los pines
            FilterT = 200;
            MaskAddress = 0;
            Cycles = 0;
            QuantumTime = 0;
            StackSegment = 0;
            TimeToRun = 500;
            // Assignment runs right to left: RepeatMax10 clears RepeatMax and RepeatMax2, then
            // RepeatMin10 clears RepeatMin and RepeatMin2, leaving byte 0 at 0x18.
            RepeatMin10 = RepeatMax10 = true;

            Help1 = "intro_3P.htm";
            Help2 = "configuration_3P.htm";
            Help3 = @"";
        }

        /// <summary>
        /// Pins are added before GetPin is used, and TR starts hidden, so
        /// AnalyzePinAndFillCfgBuffer stores ConstantCoarse until the pin is shown.
        /// </summary>
        public static Conv3PBlockC CreateForLibrary()                                                             // static
        {
            Conv3PBlockC block = new Conv3PBlockC();
            block.Pins = new ArrayList();
            block.Pins.Clear();
            block.Pins.Add(new Pin("X", Pin.Types.INTU, false, 2, 0));
            block.Pins.Add(new Pin("TR", Pin.Types.INTU, false, 0, 0));
            block.Pins.Add(new Pin("UP", Pin.Types.BIT, true, 0, 3));
            block.Pins.Add(new Pin("DW", Pin.Types.BIT, true, 3, 3));
            block.ImageResource = "IMG_CONV3P";
            Pin X_ = block.GetPin("X");
            X_.EU = "%";
            // Scales the raw 0 to 65535 range to percent: 65535 / 655.35 = 100, and InvFormula
            // reverses it.
            X_.Formula = "Me/655.35";
            X_.InvFormula = "Me*655.35"; ; // Con el clipboard este dato se pierde, hay que reasignar el otro en AddCode, etc.
            X_.MinValue = 0;
            X_.MaxValue = 65535;
            X_.Digits = 1;
            block.GetPin("TR").Hide = true;   // Por defecto está eliminado de la vista
            block.ConstantCoarse = 1200;
            block.BlockShape = BlockShapes.DeltaLines2;
            block.Name = "Conv3P?";
            return block;
        }


        /// <summary>
        /// Must run after pins have addresses; it rewrites bytes 1 to 10 and bit 0x01 of byte 0,
        /// leaving the Repeat bits and FilterT as they were.
        /// </summary>
        public override void AnalyzePinAndFillCfgBuffer()
        {
            Pin PinTR = GetPin("TR");
            // Hidden TR: ConstantCoarse goes into bytes 3-4 with flag 0x01 set and the pin points
            // at the dummy zero address, e.g. 1200 is stored as 0xB0, 0x04 on a little-endian
            // host; visible TR clears the flag and stores its address.
            if (PinTR.Hide)
            {
                TR = ConstantCoarse; PrimitiveModule.ConfigurationBuffer[0] |= 0x01;
                PinTR.AbsoluteAddress = CodeBlock.DummyShortZeroAddress;
            }
            else
            {
                PrimitiveModule.ConfigurationBuffer[0] &= 0xfe;
                TR = PinTR.AbsoluteAddress;
            }


            Pin PinX = GetPin("X");
            X = PinX.AbsoluteAddress;

            Pin PinUp = GetPin("UP");
            Up = PinUp.AbsoluteAddress;
            // UP fills bytes 5 to 7 and DW bytes 8 to 10, each as an address plus a bit mask.
            MaskUp = PinUp.Bit;

            Pin PinDW = GetPin("DW");
            Down = PinDW.AbsoluteAddress;
            MaskDown = PinDW.Bit;
        }

        /// <summary>
        /// Does nothing here, so this block passes no pin settings on.
        /// </summary>
        public override void FillPinsbyHMI()
        {
        }
    }
}
