/*
 * Shared configuration logic for the D, JK and T flip-flop blocks, which differ only in their pins
 * and a block-type byte. The 37-byte buffer holds the block type at byte 8. It is followed by
 * seven slots, each a 3-byte address plus a one-byte mask, for PR, CL, CK, J, K, Q and /Q at
 * offsets 9 to 36. Subclass constructors allocate the buffer from CONFIG_BUFFER.
 * AnalyzePinAndFillCfgBuffer checks the runtime type to decide which pins fill the J and K slots.
 */
using System;
using LorleLor.Serialization;
using RalroVio.Controls;
using SelriVo.IO;

namespace PLCSketch
{
    /// <summary>
    /// This is the base class for other flip-flops
    /// </summary>
    [FileVersion("CFG_V01")]
    public class FlipFlopBlock : CodeBlock
    {
        #region Properties

        public bool Enable
        {
            get { return !GetPin("E").Hide; }
            set { GetPin("E").Hide = !value; }
        }

        #endregion

        [BinSerializable(301)] public int InternalSP;


        #region Address and Masks

        /// <summary>
        /// Like the other address setters here, stores the three low bytes at start to start+2 and
        /// drops the top byte. On a little-endian machine 0x0A0B0C gives 0C 0B 0A.
        /// </summary>
        public int AddressPR
        {
            set
            {
                byte[] tmp;
                var start = 9;
                tmp = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[start] = tmp[0];
                PrimitiveModule.ConfigurationBuffer[start + 1] = tmp[1];
                PrimitiveModule.ConfigurationBuffer[start + 2] = tmp[2];
            }
        }

        public byte MaskPR
        {
            // Bit number to mask: bit 2 stores 0x04, and bit numbers of 8 or more store 0.
            set { PrimitiveModule.ConfigurationBuffer[12] = (byte) (1 << value); }
        }

        public int AddressCL
        {
            set
            {
                byte[] tmp;
                var start = 13;
                tmp = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[start] = tmp[0];
                PrimitiveModule.ConfigurationBuffer[start + 1] = tmp[1];
                PrimitiveModule.ConfigurationBuffer[start + 2] = tmp[2];
            }
        }

        public byte MaskCL
        {
            set { PrimitiveModule.ConfigurationBuffer[16] = (byte) (1 << value); }
        }

        public int AddressCK
        {
            set
            {
                byte[] tmp;
                var start = 17;
                tmp = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[start] = tmp[0];
                PrimitiveModule.ConfigurationBuffer[start + 1] = tmp[1];
                PrimitiveModule.ConfigurationBuffer[start + 2] = tmp[2];
            }
        }

        public byte MaskCK
        {
            set { PrimitiveModule.ConfigurationBuffer[20] = (byte) (1 << value); }
        }

        /// <summary>
        /// The J slot at 21 to 24 also carries D or T for the other flip-flops.
        /// </summary>
        public int AddressJ
        {
            set
            {
                byte[] tmp;
                var start = 21;
                tmp = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[start] = tmp[0];
                PrimitiveModule.ConfigurationBuffer[start + 1] = tmp[1];
                PrimitiveModule.ConfigurationBuffer[start + 2] = tmp[2];
            }
        }

        public byte MaskJ
        {
            set { PrimitiveModule.ConfigurationBuffer[24] = (byte) (1 << value); }
        }

        /// <summary>
        /// The K slot at 25 to 28 also carries T, or zero for the D flip-flop.
        /// </summary>
        public int AddressK
        {
            set
            {
                byte[] tmp;
                var start = 25;
                tmp = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[start] = tmp[0];
                PrimitiveModule.ConfigurationBuffer[start + 1] = tmp[1];
                PrimitiveModule.ConfigurationBuffer[start + 2] = tmp[2];
            }
        }

        public byte MaskK
        {
            set { PrimitiveModule.ConfigurationBuffer[28] = (byte) (1 << value); }
        }

        public int AddressQ1
        {
            set
            {
                byte[] tmp;
                var start = 29;
                tmp = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[start] = tmp[0];
                PrimitiveModule.ConfigurationBuffer[start + 1] = tmp[1];
                PrimitiveModule.ConfigurationBuffer[start + 2] = tmp[2];
            }
        }

        public byte MaskQ1
        {
            set { PrimitiveModule.ConfigurationBuffer[32] = (byte) (1 << value); }
        }

        public int AddressQ2
        {
            set
            {
                byte[] tmp;
                var start = 33;
                tmp = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[start] = tmp[0];
                PrimitiveModule.ConfigurationBuffer[start + 1] = tmp[1];
                PrimitiveModule.ConfigurationBuffer[start + 2] = tmp[2];
            }
        }

        public byte MaskQ2
        {
            set { PrimitiveModule.ConfigurationBuffer[36] = (byte) (1 << value); }
        }

        #endregion

        /// <summary>
        /// Instance field rather than const. Its initializer runs before any constructor body, so
        /// subclass constructors can already size the buffer with it. 37 bytes span offsets 0 to
        /// 36, the last being MaskQ2.
        /// </summary>
        protected int CONFIG_BUFFER = 37; // Number of byte of the configuration buffer;

        /// <summary>
        /// Sets module defaults common to the flip-flops; the buffer is allocated by each subclass
        /// constructor, not here.
        /// </summary>
        public FlipFlopBlock()
        {
            PrimitiveModule.ISC = 24;
            Mask = 0x00;
            MaskAddress = 0x00;
            Cycles = 0;
            QuantumTime = 0;
            StackSegment = 0;
            TimeToRun = 100;
            Help1 = "intro_flipflop.htm";
            Help2 = "configuration_flipflop.htm";
            Help3 = "";
        }

        #region Fill configuration buffer

        public override void AnalyzePinAndFillCfgBuffer()
        {
            // Block type 0 is kept by JK and T; the D branch below overwrites it with 1.
            byte blockType = 0x00;
            PrimitiveModule.ConfigurationBuffer[8] = blockType;
            Pin pin;

            //PR
            pin = GetPin("PR");
            // A hidden PR or CL is rewired to the dummy false address and bit, so it reads as
            // inactive. The Pin keeps these values after the call.
            if (pin.Hide)
            {
                pin.AbsoluteAddress = DummyFalseAddress;
                pin.Bit = DummyFalseBit;
            }
            AddressPR = pin.AbsoluteAddress;
            MaskPR = pin.Bit;

            //CL
            pin = GetPin("CL");
            if (pin.Hide)
            {
                pin.AbsoluteAddress = DummyFalseAddress;
                pin.Bit = DummyFalseBit;
            }
            AddressCL = pin.AbsoluteAddress;
            MaskCL = pin.Bit;
            //CK
            pin = GetPin("CK");
            // CK, Q and /Q are written from their current address with no visibility check.
            AddressCK = pin.AbsoluteAddress;
            MaskCK = pin.Bit;
            // Q
            pin = GetPin("Q");
            AddressQ1 = pin.AbsoluteAddress;
            MaskQ1 = pin.Bit;
            //Q'
            pin = GetPin("/Q");
            AddressQ2 = pin.AbsoluteAddress;
            MaskQ2 = pin.Bit;
            // Each type check fills the J and K slots from that subclass's own input pins.
            if (this is FlipFlopJKBlock)
            {
                //J
                pin = GetPin("J");
                AddressJ = pin.AbsoluteAddress;
                MaskJ = pin.Bit;
                //K
                pin = GetPin("K");
                AddressK = pin.AbsoluteAddress;
                MaskK = pin.Bit;
            }
            if (this is FlipFlopDBlock)
            {
                //D
                pin = GetPin("D");
                AddressJ = pin.AbsoluteAddress;
                MaskJ = pin.Bit;
                // Block type 1 and a zero K address for D; MaskK = 0 still stores 1 << 0 = 0x01 in
                // byte 28.
                PrimitiveModule.ConfigurationBuffer[8] = 0x01;
                AddressK = 0;
                MaskK = 0;
            }
            if (this is FlipFlopTBlock)
            {
                //T
                pin = GetPin("T");
                AddressJ = pin.AbsoluteAddress;
                MaskJ = pin.Bit;
                // The same address and bit go into both the J and K slots.
                AddressK = pin.AbsoluteAddress;
                MaskK = pin.Bit;
            }
        }

        #endregion
    }
}
