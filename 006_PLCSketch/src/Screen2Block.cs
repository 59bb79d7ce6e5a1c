/*
 * Screen block whose 18-byte configuration buffer is read and written through properties, each
 * tied to a fixed byte or bit range. During compilation, AnalyzePinAndFillCfgBuffer claims the
 * next execution slot from the shared ScreenX.ExecOrders counter.
 * AnalyzePinAndFillCfgBufferPostCompile then looks up the POnOffBlockSA whose name matches
 * ProgramName and stores its configuration address and daily flag. GetConfigurationBuffer hands
 * the same array back to the caller.
 */
using System;
using System.Drawing;
using System.Text;

using RalroVio;
using RalroVio.Controls;


namespace PLCSketch
{
    [LorleLor.Serialization.FileVersion("CFG_V01")]
    public class Screen2Block : ScreenX
    {
        private const int CONFIG_BUFFER = 18;
        private const int SP_BUFFER = 0;
        /// <summary>
        /// Sets ISC to 49, allocates the 18-byte configuration buffer and gives this block empty
        /// setpoint buffers.
        /// </summary>
        public Screen2Block()
        {
            PrimitiveModule.ISC = 49;
            PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];
            PrimitiveModule.DefaultSetpointBuffer = new byte[SP_BUFFER];
            PrimitiveModule.FieldSetpointBuffer = new byte[SP_BUFFER];
            Cycles = 0;
            QuantumTime = 0;
            StackSegment = 0;
            TimeToRun = 500;
            Help1 = "";
            Help2 = "";
            Help3 = "";
            StartColor = Color.LightGreen;
            EndColor = Color.White;
        }

        /// <summary>
        /// Matched against block names in AnalyzePinAndFillCfgBufferPostCompile to find the
        /// referenced program.
        /// </summary>
        [LorleLor.Serialization.BinSerializable(300)]
        public string ProgramName;

        public override int SetpointAddress
        {
            get
            {
                // The address is 16 bits in bytes 9–10, low byte first on a little-endian machine.
                // The two upper bytes are forced to zero, so the result is 0–65535; for example,
                // bytes 0x34, 0x12 give 0x1234.
                int addressoffset = 9;
                byte[] sp = new byte[4];
                sp[0] = PrimitiveModule.ConfigurationBuffer[addressoffset];
                sp[1] = PrimitiveModule.ConfigurationBuffer[addressoffset + 1];
                sp[2] = 0; sp[3] = 0;
                return BitConverter.ToInt32(sp, 0);
            }
            set
            {
                int addressoffset = 9;
                // Only the two lowest bytes are kept, so values above 0xFFFF lose their upper
                // bits.
                byte[] sp = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[addressoffset] = sp[0];
                PrimitiveModule.ConfigurationBuffer[addressoffset + 1] = sp[1];
            }
        }
        public int ExecOrder
        {
            get
            {
                // Uses the low three bits of byte 11, so the value is 0–7.
                return PrimitiveModule.ConfigurationBuffer[11] & 7;
            }
            set
            {
                // Clears bits 0–2 before OR-ing and keeps the other five bits; a value of 8 is
                // stored as 0.
                PrimitiveModule.ConfigurationBuffer[11] &= 0xF8;
                PrimitiveModule.ConfigurationBuffer[11] |= (byte)(value & 7);
            }
        }

        public bool CenterAlign
        {
            // Bit 0x10 of byte 8 is the same bit AlignCenter uses, so setting one changes the
            // other.
            get { return ((PrimitiveModule.ConfigurationBuffer[8] & 0x10) == 0x10); }
            set
            {
                if (value)
                    PrimitiveModule.ConfigurationBuffer[8] |= 0x10;
                else
                    PrimitiveModule.ConfigurationBuffer[8] &= 0xEF;
            }
        }

        public bool Modify
        {
            get { return ((PrimitiveModule.ConfigurationBuffer[8] & 0x20) == 0x20); }
            set
            {
                if (value)
                    PrimitiveModule.ConfigurationBuffer[8] |= 0x20;
                else
                    PrimitiveModule.ConfigurationBuffer[8] &= 0xDF;
            }
        }

        public bool ModifyPassword
        {
            get { return ((PrimitiveModule.ConfigurationBuffer[8] & 0x40) == 0x40); }
            set
            {
                if (value)
                    PrimitiveModule.ConfigurationBuffer[8] |= 0x40;
                else
                    PrimitiveModule.ConfigurationBuffer[8] &= 0xBF;
            }
        }

        public int Xoutput
        {
            get
            {
                return (PrimitiveModule.ConfigurationBuffer[12] & 0xFF);
            }
            set
            {
                // Clearing with 0x00 and then OR-ing replaces the whole byte, so values are taken
                // modulo 256.
                PrimitiveModule.ConfigurationBuffer[12] &= 0x00;
                PrimitiveModule.ConfigurationBuffer[12] |= (byte)(value & 0xFF);
            }
        }
        public int Youtput
        {
            get
            {
                // Stored as 9 minus the value: setting 3 writes 6 into the low seven bits, and
                // reading subtracts byte 11 from 9.
                return (9 - (PrimitiveModule.ConfigurationBuffer[11] & 0xFF));
            }
            set
            {
                PrimitiveModule.ConfigurationBuffer[11] &= 0x80;
                PrimitiveModule.ConfigurationBuffer[11] |= (byte)((9 - value) & 0x7F);
            }
        }

        public int XWeekDay
        {
            get
            {
                return (PrimitiveModule.ConfigurationBuffer[13] & 0xFF);
            }
            set
            {
                PrimitiveModule.ConfigurationBuffer[13] &= 0x00;
                PrimitiveModule.ConfigurationBuffer[13] |= (byte)(value & 0xFF);
            }
        }

        public bool AlignCenter
        {
            //CentraggioLista
            get { return ((PrimitiveModule.ConfigurationBuffer[8] & 0x10) == 0x10); }
            set
            {
                if (value)
                    PrimitiveModule.ConfigurationBuffer[8] |= 0x10;
                else
                    PrimitiveModule.ConfigurationBuffer[8] &= 0xEF;
            }
        }

        public int XFlagWeekDay
        {
            get
            {
                return (PrimitiveModule.ConfigurationBuffer[14] & 0xFF);
            }
            set
            {
                PrimitiveModule.ConfigurationBuffer[14] &= 0x00;
                PrimitiveModule.ConfigurationBuffer[14] |= (byte)(value & 0xFF);
            }
        }
        public int YBands
        {
            get
            {
                // Uses the same 9-minus encoding as Youtput, in byte 15, with bit 7 kept on write.
                return (9 - (PrimitiveModule.ConfigurationBuffer[15] & 0xFF));
            }
            set
            {
                PrimitiveModule.ConfigurationBuffer[15] &= 0x80;
                PrimitiveModule.ConfigurationBuffer[15] |= (byte)((9 - value) & 0x7F);
            }
        }
        public int ProgramAddress
        {
            //indica indirizzo del programma che voglio inserire come riferimento nella screen2
            get
            {
                // Bytes 16–17, the last two of the buffer, use the same 16-bit encoding as
                // SetpointAddress.
                int addressoffset = 16;
                byte[] sp = new byte[4];
                sp[0] = PrimitiveModule.ConfigurationBuffer[addressoffset];
                sp[1] = PrimitiveModule.ConfigurationBuffer[addressoffset + 1];
                sp[2] = 0; sp[3] = 0;
                return BitConverter.ToInt32(sp, 0);
            }
            set
            {
                int addressoffset = 16;
                byte[] sp = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[addressoffset] = sp[0];
                PrimitiveModule.ConfigurationBuffer[addressoffset + 1] = sp[1];
            }
        }

        public override void AnalyzePinAndFillCfgBuffer()
        {
            // ScreenX.ExecOrders is a static counter shared by the screen blocks. Each call takes
            // the current slot and advances it, so blocks compiled in turn get 0, 1, 2 and so on.
            byte myorder = ScreenX.ExecOrders;
            ScreenX.ExecOrders++;
            ExecOrder = myorder;
            // Slots above 7 do not fit the three ExecOrder bits (slot 8 is stored as 0). The error
            // is added and the method still returns normally.
            if (myorder > 7)
            {
                App.AddError(new Error(App.Resources.GetString("REBUILD_ERROR_TOOMANYSCREENS"), String.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), Compiler.CurrentCompilingPLC.Name, Compiler.CurrentCompilingPLC.Code)));
            }
        }

        public override void AnalyzePinAndFillCfgBufferPostCompile()
        {
            // Walks every block of every diagram in every program of the PLC being compiled. If
            // several POnOffBlockSA blocks share the name, the last one visited wins; if none
            // match, ProgramAddress and AlignCenter keep their values.
            foreach (FBDProgram P in Compiler.CurrentCompilingPLC.GetAllPrograms())
            {
                foreach (Diagram D in P.Diagrams)
                {
                    foreach (Block B in D.Blocks)
                    {
                        if (B is POnOffBlockSA && B.Name == ProgramName)
                        {
                            POnOffBlockSA pOnOff = B as POnOffBlockSA;
                            // Copies the matched block's configuration address as it stands when
                            // this runs, cut to 16 bits by ProgramAddress.
                            ProgramAddress = pOnOff.PrimitiveModule.ConfigurationBufferAddress;
                            // AlignCenter mirrors the program's Daily flag into bit 0x10 of byte
                            // 8.
                            if (pOnOff.Daily == true)
                            {
                                AlignCenter = true;
                            }
                            else
                            {
                                AlignCenter = false;
                            }
                        }
                    }
                }
            }
        }
        public override byte[] GetConfigurationBuffer()
        {
            // Returns the block's own array, so changes made by the caller alter this block's
            // configuration.
            return PrimitiveModule.ConfigurationBuffer;
        }

        public static Screen2Block CreateForLibrary()
        {
            // Builds the library prototype with an empty pin list, the Screen shape, the name
            // "Menu?" and Identifier 125, the same identifier ScreenClockBlock uses.
            Screen2Block block = new Screen2Block();
            block.Pins = new System.Collections.ArrayList();
            block.Pins.Clear();
            block.Name = "Menu?";
            block.BlockShape = RalroVio.Controls.Drawable.BlockShapes.Screen;
            block.ImageResource = "IMG_SCREEN2";
            block.Identifier = 125;
            return block;
        }
    }

}
