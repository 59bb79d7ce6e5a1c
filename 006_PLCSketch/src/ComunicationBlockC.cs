/*
 * Base class for the serial blocks that maps shared fields of the configuration buffer. These are
 * the mode and read flag in byte 1, and the pin addresses with their bit masks. Address setters
 * take an int but store only its two low bytes. Mask setters store a one-hot byte.
 * AnalyzePinAndFillCfgBuffer resolves the Err, CallOK, data and start pins and writes their
 * addresses and masks. Derived classes call it before adding their own fields.
 */
using System;
using RalroVio.Controls;
using LorleLor;
using LorleLor.Serialization;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class ComunicationBlockC : CodeBlockc
    {
        [BinSerializable(300)] public int Channel;
        [BinSerializable(301)] public int intLoopCycles;

        // Modbus function codes the FC byte takes.
        public const byte FUNC_READ_HOLDING_REGISTERS = 3;
        public const byte FUNC_READ_INPUT_REGISTERS = 4;
        public const byte FUNC_PRESET_MULTIBLE_REGISTERS = 16;

        /// <summary>
        /// Only the two low bits of byte 1 hold the mode.
        /// </summary>
        public enum Modes : byte
        {
            Slave = 0,
            MasterClock = 1,
            MasterContinuos = 2
        }

        #region Accessors and Mutators
        public byte nID
        {
            get { return PrimitiveModule.ConfigurationBuffer[0]; }
            set { PrimitiveModule.ConfigurationBuffer[0] = value; }
        }

        public Modes Mode
        {
            get { return (Modes)(PrimitiveModule.ConfigurationBuffer[1] & 0x03); }
            // The upper six bits of byte 1 are kept, so the read and option flags survive a mode
            // change.
            set
            {
                PrimitiveModule.ConfigurationBuffer[1] &= 0xFC;
                PrimitiveModule.ConfigurationBuffer[1] |= (byte)((byte)value & 0x03);

                // The start pin may be named CLK or E, depending on the last rename. In either
                // master mode one of the two must exist, because the pin is used without a null
                // check.
                Pin pin = GetPin("CLK");
                if (pin == null)
                {
                    pin = GetPin("E");
                }
                if (Mode == Modes.MasterContinuos)
                {
                    pin.Text = "E";
                }
                if (Mode == Modes.MasterClock)
                {
                    pin.Text = "CLK";
                }
            }
        }

        public bool Read1Write0 // Register bit 0x04
        {
            get { return (PrimitiveModule.ConfigurationBuffer[1] & 0x04) == 0x04; }
            set
            {
                if (value) PrimitiveModule.ConfigurationBuffer[1] |= 0x04;
                else PrimitiveModule.ConfigurationBuffer[1] &= 0xFB;
            }
        }

        /// <summary>
        /// Only the two low bytes are stored. For example, 0x12345 is stored as 0x45, 0x23, and the
        /// 0x01 is dropped.
        /// </summary>
        public int Start
        {
            set { int o = 2; byte[] b = System.BitConverter.GetBytes(value); PrimitiveModule.ConfigurationBuffer[o] = b[0]; PrimitiveModule.ConfigurationBuffer[o + 1] = b[1]; }
        }

        public byte MaskStart
        {
            // This stores a mask rather than the index: bit 3 becomes 0x08, and an index of 8 or
            // more gives 0.
            set { PrimitiveModule.ConfigurationBuffer[4] = (byte)(1 << value); }
        }

        public ushort TimeoutCOM
        {
            // The value is put together as little endian from bytes 19 and 20, and CallLoop does
            // the same with bytes 21 and 22.
            get { int o = 19; return (ushort)(PrimitiveModule.ConfigurationBuffer[o] + (PrimitiveModule.ConfigurationBuffer[o + 1] << 8)); }
            set { int o = 19; byte[] b = System.BitConverter.GetBytes(value); PrimitiveModule.ConfigurationBuffer[o] = b[0]; PrimitiveModule.ConfigurationBuffer[o + 1] = b[1]; }
        }

        public ushort CallLoop
        {
            get { int o = 21; return (ushort)(PrimitiveModule.ConfigurationBuffer[o] + (PrimitiveModule.ConfigurationBuffer[o + 1] << 8)); }
            set { int o = 21; byte[] b = System.BitConverter.GetBytes(value); PrimitiveModule.ConfigurationBuffer[o] = b[0]; PrimitiveModule.ConfigurationBuffer[o + 1] = b[1]; }
        }

        public int Err
        {
            set { int o = 5; byte[] b = System.BitConverter.GetBytes(value); PrimitiveModule.ConfigurationBuffer[o] = b[0]; PrimitiveModule.ConfigurationBuffer[o + 1] = b[1]; }
        }

        public byte MaskError
        {
            set { PrimitiveModule.ConfigurationBuffer[7] = (byte)(1 << value); }
        }

        public int CallOK
        {
            set { int o = 8; byte[] b = System.BitConverter.GetBytes(value); PrimitiveModule.ConfigurationBuffer[o] = b[0]; PrimitiveModule.ConfigurationBuffer[o + 1] = b[1]; }
        }

        public byte MaskCallOK
        {
            set { PrimitiveModule.ConfigurationBuffer[10] = (byte)(1 << value); }
        }

        public int DataPointer
        {
            set { int o = 17; byte[] b = System.BitConverter.GetBytes(value); PrimitiveModule.ConfigurationBuffer[o] = b[0]; PrimitiveModule.ConfigurationBuffer[o + 1] = b[1]; }
        }

        public byte MaskDataPointer
        {
            set { PrimitiveModule.ConfigurationBuffer[23] = (byte)(1 << value); }
        }
        #endregion

        #region Constructors and Generation Code
        /// <summary>
        /// The 25-byte buffer covers offsets 0 to 24, up to the bit-number byte at 0x18.
        /// </summary>
        public ComunicationBlockC()
        {
            PrimitiveModule.ISC = 27;
            PrimitiveModule.ConfigurationBuffer = new byte[25];

            Channel = 0;
            intLoopCycles = 0;

            Mask = 0;
            MaskAddress = 0;
            Cycles = 0;
            QuantumTime = 0;
            StackSegment = 0;
            TimeToRun = 250;

            Help1 = "intro_mbmaster.htm";
            Help2 = "configuration_mbmaster.htm";
            Help3 = "";
        }

        /// <summary>
        /// Err and CallOK must exist, since their addresses are read without a null check.
        /// </summary>
        public override void AnalyzePinAndFillCfgBuffer()
        {
            Pin pin = GetPin("Err");
            Err = pin.AbsoluteAddress;
            MaskError = pin.Bit;

            pin = GetPin("CallOK");
            CallOK = pin.AbsoluteAddress;
            MaskCallOK = pin.Bit;

            // A visible Y takes priority. If it is hidden, a visible X supplies the address. If X
            // is hidden too, the pointer and mask are set to 0.
            pin = GetPin("Y");
            if (pin != null && !pin.Hide)
            {
                DataPointer = pin.AbsoluteAddress;
                MaskDataPointer = pin.Bit;
            }
            else
            {
                pin = GetPin("X");
                if (pin != null && !pin.Hide)
                {
                    DataPointer = pin.AbsoluteAddress;
                    MaskDataPointer = pin.Bit;
                }
                if (pin != null && pin.Hide)
                {
                    DataPointer = 0;
                    MaskDataPointer = 0;
                }
            }

            pin = GetPin("CLK");
            if (pin == null)
            {
                pin = GetPin("E");
            }
            // A hidden start pin is pointed at the dummy address and bit before its address is
            // copied. This changes the pin object itself, not only the buffer.
            if (pin.Hide)
            {
                pin.AbsoluteAddress = CodeBlock.DummyTrueAddress;
                pin.Bit = CodeBlock.DummyTrueBit;
            }
            Start = pin.AbsoluteAddress;
            MaskStart = pin.Bit;
        }
        #endregion
    }
}
