/*
 * Configures a PLC code block whose settings live in PrimitiveModule.ConfigurationBuffer: a flag
 * byte at offset 8, header fields for E, Ty, Tal and Tfi at offsets 9 to 17, then four 14-byte
 * channels at 18, 32, 46 and 60. Inputs and Outputs pack the channel counts into byte 8 and show
 * or hide the matching pins, with subclass checks deciding which pins are touched.
 * AnalyzePinAndFillCfgBuffer then copies each pin's address and bit into the buffer through
 * write-only setters. GetConfigurationBuffer returns a prefix of the buffer sized by the two
 * counts, so the counts must be set before the fill and the copy.
 */
using System;
using System.Windows.Forms;
using RalroVio.Controls;
using LorleLor.Serialization;
using PLCSketch.UI;

namespace PLCSketch
{
    /// <summary>
    /// Channel n (1 to 4) spans 14 bytes from 18 + 14*(n-1): Y address and mask at +0 to +2, F at
    /// +3 to +5, ALL at +6 to +8, the C address at +9 and +10, and the X address and mask at +11 to
    /// +13.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class InserterBlockSA : CodeBlock
    {
        /// <summary>
        /// 74 is the highest offset any setter writes (73, MaskX4) plus one, which is also the size
        /// GetConfigurationBuffer copies when Inputs and Outputs are both 4.
        /// </summary>
        protected int CONFIG_BUFFER = 74;

        [BinSerializable(301)]
        public Int32 Reserved10;

        [BinSerializable(302)]
        public Int32 Reserved11;

        [BinSerializable(303)]
        public bool Reserved12;

        /// <summary>
        /// The enabled state is kept only as the visibility of pin E, so GetPin("E") must return a
        /// pin; when E is hidden, AnalyzePinAndFillCfgBuffer writes the dummy-true address and bit
        /// into bytes 9 to 11 instead.
        /// </summary>
        public bool Enable
        {
            get { return !(GetPin("E").Hide); }
            set { GetPin("E").Hide = !(value); }
        }

        public override bool VariableWorkBuffer()
        {
            return true;
        }

        /// <summary>
        /// Two bytes per output plus a fixed 7, e.g. Outputs = 3 gives 13. The result follows byte
        /// 8 of the configuration buffer, so it changes whenever Outputs is set.
        /// </summary>
        public override int LenVariableWorkBuffer()
        {
            return 7 + Outputs * 2;
        }

        public override bool VariableBackupWorkBuffer()
        {
            return true;
        }

        /// <summary>
        /// Returns zero while the CountEvents flag (bit 6 of byte 8) is set; otherwise two bytes
        /// per output, e.g. 8 for Outputs = 4.
        /// </summary>
        public override int LenVariableBackupWorkBuffer()
        {
            if (CountEvents)
                return 0;
            return Outputs * 2;
        }

        /// <summary>
        /// Address setters are write-only and store the first two bytes of BitConverter.GetBytes,
        /// which on a little-endian machine are the low 16 bits, low byte first. Higher bits are
        /// dropped, e.g. 0x12345 stores 0x45 then 0x23. Ty occupies offsets 12 and 13.
        /// </summary>
        public int AddressTy
        {
            set
            {
                int O = 12;
                byte[] B = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[O + 0] = B[0];
                PrimitiveModule.ConfigurationBuffer[O + 1] = B[1];
            }
        }

        /// <summary>
        /// Header field at offsets 14 and 15, filled from pin Tal.
        /// </summary>
        public int AddressTal
        {
            set
            {
                int O = 14;
                byte[] B = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[O + 0] = B[0];
                PrimitiveModule.ConfigurationBuffer[O + 1] = B[1];
            }
        }

        /// <summary>
        /// Offsets 16 and 17; only Inserter2BlockSA fills this from pin Tf, and every other block
        /// writes 0 here.
        /// </summary>
        public int AddressTfi
        {
            set
            {
                int O = 16;
                byte[] B = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[O + 0] = B[0];
                PrimitiveModule.ConfigurationBuffer[O + 1] = B[1];
            }
        }

        /// <summary>
        /// Channel 1's X address is at 29 and 30 (18 + 11), just before MaskX1 at 31.
        /// </summary>
        public int AddressX1
        {
            set
            {
                int O = 29;
                byte[] B = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[O + 0] = B[0];
                PrimitiveModule.ConfigurationBuffer[O + 1] = B[1];
            }
        }

        /// <summary>
        /// Mask setters take a bit number, not a mask, and store the single bit 1 &lt;&lt; value: 0
        /// stores 0x01 and 7 stores 0x80, while 8 to 31 shift past the byte and the cast leaves
        /// 0x00.
        /// </summary>
        public byte MaskX1
        {
            set { PrimitiveModule.ConfigurationBuffer[31] = (byte) (1 << value); }
        }

        /// <summary>
        /// X2 at 43 is X1's offset plus one 14-byte channel stride; X3 and X4 continue at 57 and
        /// 71.
        /// </summary>
        public int AddressX2
        {
            set
            {
                int O = 43;
                byte[] B = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[O + 0] = B[0];
                PrimitiveModule.ConfigurationBuffer[O + 1] = B[1];
            }
        }

        public byte MaskX2
        {
            set { PrimitiveModule.ConfigurationBuffer[45] = (byte) (1 << value); }
        }

        public int AddressX3
        {
            set
            {
                int O = 57;
                byte[] B = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[O + 0] = B[0];
                PrimitiveModule.ConfigurationBuffer[O + 1] = B[1];
            }
        }

        public byte MaskX3
        {
            set { PrimitiveModule.ConfigurationBuffer[59] = (byte) (1 << value); }
        }

        public int AddressX4
        {
            set
            {
                int O = 71;
                byte[] B = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[O + 0] = B[0];
                PrimitiveModule.ConfigurationBuffer[O + 1] = B[1];
            }
        }

        public byte MaskX4
        {
            set { PrimitiveModule.ConfigurationBuffer[73] = (byte) (1 << value); }
        }

        /// <summary>
        /// Y1 opens channel 1 at offset 18 with its mask at 20; Y2, Y3 and Y4 follow at 32, 46 and
        /// 60.
        /// </summary>
        public int AddressY1
        {
            set
            {
                int O = 18;
                byte[] B = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[O + 0] = B[0];
                PrimitiveModule.ConfigurationBuffer[O + 1] = B[1];
            }
        }

        public byte MaskY1
        {
            set { PrimitiveModule.ConfigurationBuffer[20] = (byte) (1 << value); }
        }

        public int AddressY2
        {
            set
            {
                int O = 32;
                byte[] B = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[O + 0] = B[0];
                PrimitiveModule.ConfigurationBuffer[O + 1] = B[1];
            }
        }

        public byte MaskY2
        {
            set { PrimitiveModule.ConfigurationBuffer[34] = (byte) (1 << value); }
        }

        public int AddressY3
        {
            set
            {
                int O = 46;
                byte[] B = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[O + 0] = B[0];
                PrimitiveModule.ConfigurationBuffer[O + 1] = B[1];
            }
        }

        public byte MaskY3
        {
            set { PrimitiveModule.ConfigurationBuffer[48] = (byte) (1 << value); }
        }

        public int AddressY4
        {
            set
            {
                int O = 60;
                byte[] B = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[O + 0] = B[0];
                PrimitiveModule.ConfigurationBuffer[O + 1] = B[1];
            }
        }

        public byte MaskY4
        {
            set { PrimitiveModule.ConfigurationBuffer[62] = (byte) (1 << value); }
        }

        /// <summary>
        /// E is the first header field after flag byte 8: its address is at 9 and 10, and its mask
        /// is at 11.
        /// </summary>
        public int AddressE
        {
            set
            {
                int O = 9;
                byte[] B = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[O + 0] = B[0];
                PrimitiveModule.ConfigurationBuffer[O + 1] = B[1];
            }
        }

        public byte MaskE
        {
            set { PrimitiveModule.ConfigurationBuffer[11] = (byte) (1 << value); }
        }

        /// <summary>
        /// The ALL fields sit 6 bytes into each channel (24, 38, 52, 66), each with its mask byte
        /// two bytes later.
        /// </summary>
        public int AddressALL1
        {
            set
            {
                int O = 24;
                byte[] B = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[O + 0] = B[0];
                PrimitiveModule.ConfigurationBuffer[O + 1] = B[1];
            }
        }

        public byte MaskALL1
        {
            set { PrimitiveModule.ConfigurationBuffer[26] = (byte) (1 << value); }
        }

        public int AddressALL2
        {
            set
            {
                int O = 38;
                byte[] B = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[O + 0] = B[0];
                PrimitiveModule.ConfigurationBuffer[O + 1] = B[1];
            }
        }

        public byte MaskALL2
        {
            set { PrimitiveModule.ConfigurationBuffer[40] = (byte) (1 << value); }
        }

        public int AddressALL3
        {
            set
            {
                int O = 52;
                byte[] B = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[O + 0] = B[0];
                PrimitiveModule.ConfigurationBuffer[O + 1] = B[1];
            }
        }

        public byte MaskALL3
        {
            set { PrimitiveModule.ConfigurationBuffer[54] = (byte) (1 << value); }
        }

        public int AddressALL4
        {
            set
            {
                int O = 66;
                byte[] B = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[O + 0] = B[0];
                PrimitiveModule.ConfigurationBuffer[O + 1] = B[1];
            }
        }

        public byte MaskALL4
        {
            set { PrimitiveModule.ConfigurationBuffer[68] = (byte) (1 << value); }
        }

        /// <summary>
        /// C fields hold only an address, 9 bytes into each channel (27, 41, 55, 69), so they have
        /// no mask setter.
        /// </summary>
        public int AddressC1
        {
            set
            {
                int O = 27;
                byte[] B = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[O + 0] = B[0];
                PrimitiveModule.ConfigurationBuffer[O + 1] = B[1];
            }
        }

        public int AddressC2
        {
            set
            {
                int O = 41;
                byte[] B = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[O + 0] = B[0];
                PrimitiveModule.ConfigurationBuffer[O + 1] = B[1];
            }
        }

        public int AddressC3
        {
            set
            {
                int O = 55;
                byte[] B = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[O + 0] = B[0];
                PrimitiveModule.ConfigurationBuffer[O + 1] = B[1];
            }
        }

        public int AddressC4
        {
            set
            {
                int O = 69;
                byte[] B = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[O + 0] = B[0];
                PrimitiveModule.ConfigurationBuffer[O + 1] = B[1];
            }
        }

        /// <summary>
        /// F slots, 3 bytes into each channel, receive the F pins of Inserter2BlockSA or the T pins
        /// of Inserter1BlockSA; for any other subclass AnalyzePinAndFillCfgBuffer does not write
        /// them.
        /// </summary>
        public int AddressF1
        {
            set
            {
                int O = 21;
                byte[] B = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[O + 0] = B[0];
                PrimitiveModule.ConfigurationBuffer[O + 1] = B[1];
            }
        }

        public byte MaskF1
        {
            set { PrimitiveModule.ConfigurationBuffer[23] = (byte) (1 << value); }
        }

        public int AddressF2
        {
            set
            {
                int O = 35;
                byte[] B = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[O + 0] = B[0];
                PrimitiveModule.ConfigurationBuffer[O + 1] = B[1];
            }
        }

        public byte MaskF2
        {
            set { PrimitiveModule.ConfigurationBuffer[37] = (byte) (1 << value); }
        }

        public int AddressF3
        {
            set
            {
                int O = 49;
                byte[] B = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[O + 0] = B[0];
                PrimitiveModule.ConfigurationBuffer[O + 1] = B[1];
            }
        }

        public byte MaskF3
        {
            set { PrimitiveModule.ConfigurationBuffer[51] = (byte) (1 << value); }
        }

        public int AddressF4
        {
            set
            {
                int O = 63;
                byte[] B = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[O + 0] = B[0];
                PrimitiveModule.ConfigurationBuffer[O + 1] = B[1];
            }
        }

        public byte MaskF4
        {
            set { PrimitiveModule.ConfigurationBuffer[65] = (byte) (1 << value); }
        }

        /// <summary>
        /// The input count is kept in bits 2 and 3 of byte 8 as count minus one, so the getter
        /// returns 1 to 4. For example, byte 8 = 0x0B gives ((0x0B &amp; 0x0C) &gt;&gt; 2) + 1 = 3.
        /// </summary>
        public int Inputs
        {
            get { return ((PrimitiveModule.ConfigurationBuffer[8] & 0x0c) >> 2) + 1; }
            set
            {
                // 243 (0xF3) clears bits 2 and 3 first so an earlier count cannot mix into the OR.
                // Only 1 to 4 fit in the two bits; for example, 3 stores 2 << 2 = 0x08.
                PrimitiveModule.ConfigurationBuffer[8] &= 243;
                PrimitiveModule.ConfigurationBuffer[8] |= (byte) ((value - 1) << 2); /* Cargar bits de 2 y 3 */
                // For Pumps1BlockSA and Pumps2BlockSA the byte is updated but the X pins keep
                // their visibility. Other blocks show X1 up to the count and hide the rest, e.g. 2
                // shows X1 and X2 and hides X3 and X4, so all four X pins must exist.
                if (!(this is Pumps1BlockSA || this is Pumps2BlockSA))
                {
                    if (value >= 1)
                        GetPin("X1").Hide = false;
                    else
                        GetPin("X1").Hide = true;
                    if (value >= 2)
                        GetPin("X2").Hide = false;
                    else
                        GetPin("X2").Hide = true;
                    if (value >= 3)
                        GetPin("X3").Hide = false;
                    else
                        GetPin("X3").Hide = true;
                    if (value >= 4)
                        GetPin("X4").Hide = false;
                    else
                        GetPin("X4").Hide = true;
                }
            }
        }

        /// <summary>
        /// The output count is kept in bits 0 and 1 of byte 8 as count minus one; for example, 0x0B
        /// &amp; 3 = 3, plus one gives 4.
        /// </summary>
        public int Outputs
        {
            get { return (PrimitiveModule.ConfigurationBuffer[8] & 3) + 1; }
            set
            {
                // 252 (0xFC) clears bits 0 and 1 before the new count minus one is ORed in. This
                // count also sizes LenVariableWorkBuffer, LenVariableBackupWorkBuffer and
                // GetConfigurationBuffer.
                PrimitiveModule.ConfigurationBuffer[8] &= 252;
                PrimitiveModule.ConfigurationBuffer[8] |= (byte) ((value - 1)); /* Cargar bits de 0 y 1 */

                // Each output channel has a Y, an ALL and a C pin, plus T or F for the two
                // inserter subclasses. Channels 1 and 2 are toggled for every block, channels 3
                // and 4 only outside the pump subclasses. For example, 3 on a plain block shows Y1
                // to Y3, ALL1 to ALL3 and C1 to C3 and hides the fourth of each.
                if (value >= 1)
                    GetPin("Y1").Hide = false;
                else
                    GetPin("Y1").Hide = true;
                if (value >= 2)
                    GetPin("Y2").Hide = false;
                else
                    GetPin("Y2").Hide = true;
                if (!(this is Pumps1BlockSA || this is Pumps2BlockSA))
                {
                    if (value >= 3)
                        GetPin("Y3").Hide = false;
                    else
                        GetPin("Y3").Hide = true;
                    if (value >= 4)
                        GetPin("Y4").Hide = false;
                    else
                        GetPin("Y4").Hide = true;
                }

                if (value >= 1)
                    GetPin("ALL1").Hide = false;
                else
                    GetPin("ALL1").Hide = true;
                if (value >= 2)
                    GetPin("ALL2").Hide = false;
                else
                    GetPin("ALL2").Hide = true;
                if (!(this is Pumps1BlockSA || this is Pumps2BlockSA))
                {
                    if (value >= 3)
                        GetPin("ALL3").Hide = false;
                    else
                        GetPin("ALL3").Hide = true;
                    if (value >= 4)
                        GetPin("ALL4").Hide = false;
                    else
                        GetPin("ALL4").Hide = true;
                }

                if (value >= 1)
                    GetPin("C1").Hide = false;
                else
                    GetPin("C1").Hide = true;
                if (value >= 2)
                    GetPin("C2").Hide = false;
                else
                    GetPin("C2").Hide = true;
                if (!(this is Pumps1BlockSA || this is Pumps2BlockSA))
                {
                    if (value >= 3)
                        GetPin("C3").Hide = false;
                    else
                        GetPin("C3").Hide = true;
                    if (value >= 4)
                        GetPin("C4").Hide = false;
                    else
                        GetPin("C4").Hide = true;
                }

                // Inserter1BlockSA has per-channel T pins and Inserter2BlockSA has F pins;
                // AnalyzePinAndFillCfgBuffer writes both kinds into the same F slots of the
                // buffer.
                if (this is Inserter1BlockSA)
                {
                    if (value >= 1)
                        GetPin("T1").Hide = false;
                    else
                        GetPin("T1").Hide = true;
                    if (value >= 2)
                        GetPin("T2").Hide = false;
                    else
                        GetPin("T2").Hide = true;
                    if (!(this is Pumps1BlockSA || this is Pumps2BlockSA))
                    {
                        if (value >= 3)
                            GetPin("T3").Hide = false;
                        else
                            GetPin("T3").Hide = true;
                        if (value >= 4)
                            GetPin("T4").Hide = false;
                        else
                            GetPin("T4").Hide = true;
                    }
                }
                else if (this is Inserter2BlockSA)
                {
                    if (value >= 1)
                        GetPin("F1").Hide = false;
                    else
                        GetPin("F1").Hide = true;
                    if (value >= 2)
                        GetPin("F2").Hide = false;
                    else
                        GetPin("F2").Hide = true;
                    if (!(this is Pumps1BlockSA || this is Pumps2BlockSA))
                    {
                        if (value >= 3)
                            GetPin("F3").Hide = false;
                        else
                            GetPin("F3").Hide = true;
                        if (value >= 4)
                            GetPin("F4").Hide = false;
                        else
                            GetPin("F4").Hide = true;
                    }
                }
            }
        }

        /// <summary>
        /// The four flags share the upper half of byte 8: OnlySetAlarms is bit 4, AlarmFeedback bit
        /// 5, CountEvents bit 6 and Auto3AM bit 7. Each setter ORs or ANDs a single bit, so the
        /// counts in bits 0 to 3 stay intact.
        /// </summary>
        public bool OnlySetAlarms
        {
            get { return ((PrimitiveModule.ConfigurationBuffer[8] & 0x10) == 0x10) ? true : false; }
            set
            {
                if (value)
                    PrimitiveModule.ConfigurationBuffer[8] |= 0x10;
                else
                    PrimitiveModule.ConfigurationBuffer[8] &= 0xef;
            }
        }

        public bool Auto3AM
        {
            get { return ((PrimitiveModule.ConfigurationBuffer[8] & 0x80) == 0x80) ? true : false; }
            set
            {
                if (value)
                    PrimitiveModule.ConfigurationBuffer[8] |= 0x80;
                else
                    PrimitiveModule.ConfigurationBuffer[8] &= 0x7f;
            }
        }

        /// <summary>
        /// Setting this flag makes LenVariableBackupWorkBuffer return 0.
        /// </summary>
        public bool CountEvents
        {
            get { return ((PrimitiveModule.ConfigurationBuffer[8] & 0x40) == 0x40) ? true : false; }
            set
            {
                if (value)
                    PrimitiveModule.ConfigurationBuffer[8] |= 0x40;
                else
                    PrimitiveModule.ConfigurationBuffer[8] &= 0xBF;
            }
        }

        public bool AlarmFeedback
        {
            get { return ((PrimitiveModule.ConfigurationBuffer[8] & 0x20) == 0x20) ? true : false; }
            set
            {
                if (value)
                    PrimitiveModule.ConfigurationBuffer[8] |= 0x20;
                else
                    PrimitiveModule.ConfigurationBuffer[8] &= 0xdf;
            }
        }

        /// <summary>
        /// Copies 18 header bytes plus 14 per output channel, minus 3 when there are fewer inputs
        /// than outputs; this drops the last channel's X address and mask. For example, Outputs 2
        /// and Inputs 1 gives 18 + 28 - 3 = 43, ending just before X2 at offset 43.
        /// </summary>
        public override byte[] GetConfigurationBuffer()
        {
            int C = 18 + 14 * Outputs - ((Inputs < Outputs) ? 3 : 0);
            byte[] B = new byte[C];
            Array.Copy(PrimitiveModule.ConfigurationBuffer, B, C);
            return B;
        }

        /// <summary>
        /// The setters write up to offset 73, so PrimitiveModule.ConfigurationBuffer must hold at
        /// least 74 bytes before they run. Cycles starts at 0 and is recomputed by
        /// AnalyzePinAndFillCfgBuffer.
        /// </summary>
        public InserterBlockSA()
        {
            PrimitiveModule.ISC = 18;
            Mask = 0x00;
            MaskAddress = 0x00;
            Cycles = 0;
            QuantumTime = 0;
            StackSegment = 0;
            TimeToRun = 300;
            Help1 = "intro_inserterSA.htm";
            Help2 = "configuration_inserterSA.htm";
            Help3 = "";
        }

        /// <summary>
        /// For each pin this writes its AbsoluteAddress and Bit into the matching slot, or address
        /// 0 and bit number 0 when the pin is missing or hidden, so visibility must already be set
        /// by Inputs and Outputs. Ty, Tal and E are read without a null check, so those pins must
        /// exist.
        /// </summary>
        public override void AnalyzePinAndFillCfgBuffer()
        {
            int In = Inputs;
            int Out = Outputs;

            Pin P;
            // Ty and Tal supply only addresses; the header has no mask byte for them.
            P = GetPin("Ty");
            AddressTy = P.AbsoluteAddress;
            P = GetPin("Tal");
            AddressTal = P.AbsoluteAddress;
            // Only Inserter2BlockSA reads a Tf pin; every other block gets a zero Tfi address.
            if (this is Inserter2BlockSA)
            {
                P = GetPin("Tf");
                AddressTfi = P.AbsoluteAddress;
            }
            else
                AddressTfi = 0x00;
            // Missing or hidden X pins get address 0 and bit number 0; X1 is set again after E
            // below.
            P = GetPin("X1");
            if (P != null && !P.Hide)
            {
                AddressX1 = P.AbsoluteAddress;
                MaskX1 = P.Bit;
            }
            else
            {
                AddressX1 = 0x00;
                MaskX1 = 0x00;
            }
            P = GetPin("X2");
            if (P != null && !P.Hide)
            {
                AddressX2 = P.AbsoluteAddress;
                MaskX2 = P.Bit;
            }
            else
            {
                AddressX2 = 0x00;
                MaskX2 = 0x00;
            }
            P = GetPin("X3");
            if (P != null && !P.Hide)
            {
                AddressX3 = P.AbsoluteAddress;
                MaskX3 = P.Bit;
            }
            else
            {
                AddressX3 = 0x00;
                MaskX3 = 0x00;
            }
            P = GetPin("X4");
            if (P != null && !P.Hide)
            {
                AddressX4 = P.AbsoluteAddress;
                MaskX4 = P.Bit;
            }
            else
            {
                AddressX4 = 0x00;
                MaskX4 = 0x00;
            }
            P = GetPin("Y1");
            if (P != null && !P.Hide)
            {
                AddressY1 = P.AbsoluteAddress;
                MaskY1 = P.Bit;
            }
            else
            {
                AddressY1 = 0x00;
                MaskY1 = 0x00;
            }
            P = GetPin("Y2");
            if (P != null && !P.Hide)
            {
                AddressY2 = P.AbsoluteAddress;
                MaskY2 = P.Bit;
            }
            else
            {
                AddressY2 = 0x00;
                MaskY2 = 0x00;
            }
            P = GetPin("Y3");
            if (P != null && !P.Hide)
            {
                AddressY3 = P.AbsoluteAddress;
                MaskY3 = P.Bit;
            }
            else
            {
                AddressY3 = 0x00;
                MaskY3 = 0x00;
            }
            P = GetPin("Y4");
            if (P != null && !P.Hide)
            {
                AddressY4 = P.AbsoluteAddress;
                MaskY4 = P.Bit;
            }
            else
            {
                AddressY4 = 0x00;
                MaskY4 = 0x00;
            }
            P = GetPin("ALL1");
            if (P != null && !P.Hide)
            {
                AddressALL1 = P.AbsoluteAddress;
                MaskALL1 = P.Bit;
            }
            else
            {
                AddressALL1 = 0x00;
                MaskALL1 = 0x00;
            }
            P = GetPin("ALL2");
            if (P != null && !P.Hide)
            {
                AddressALL2 = P.AbsoluteAddress;
                MaskALL2 = P.Bit;
            }
            else
            {
                AddressALL2 = 0x00;
                MaskALL2 = 0x00;
            }
            P = GetPin("ALL3");
            if (P != null && !P.Hide)
            {
                AddressALL3 = P.AbsoluteAddress;
                MaskALL3 = P.Bit;
            }
            else
            {
                AddressALL3 = 0x00;
                MaskALL3 = 0x00;
            }
            P = GetPin("ALL4");
            if (P != null && !P.Hide)
            {
                AddressALL4 = P.AbsoluteAddress;
                MaskALL4 = P.Bit;
            }
            else
            {
                AddressALL4 = 0x00;
                MaskALL4 = 0x00;
            }

            // T pins of Inserter1BlockSA and F pins of Inserter2BlockSA fill the same F slots; for
            // any other subclass those bytes keep whatever they already held.
            if (this is Inserter1BlockSA)
            {
                P = GetPin("T1");
                if (P != null && !P.Hide)
                {
                    AddressF1 = P.AbsoluteAddress;
                    MaskF1 = P.Bit;
                }
                else
                {
                    AddressF1 = 0x00;
                    MaskF1 = 0x00;
                }
                P = GetPin("T2");
                if (P != null && !P.Hide)
                {
                    AddressF2 = P.AbsoluteAddress;
                    MaskF2 = P.Bit;
                }
                else
                {
                    AddressF2 = 0x00;
                    MaskF2 = 0x00;
                }
                P = GetPin("T3");
                if (P != null && !P.Hide)
                {
                    AddressF3 = P.AbsoluteAddress;
                    MaskF3 = P.Bit;
                }
                else
                {
                    AddressF3 = 0x00;
                    MaskF3 = 0x00;
                }
                P = GetPin("T4");
                if (P != null && !P.Hide)
                {
                    AddressF4 = P.AbsoluteAddress;
                    MaskF4 = P.Bit;
                }
                else
                {
                    AddressF4 = 0x00;
                    MaskF4 = 0x00;
                }
            }
            else if (this is Inserter2BlockSA)
            {
                P = GetPin("F1");
                if (P != null && !P.Hide)
                {
                    AddressF1 = P.AbsoluteAddress;
                    MaskF1 = P.Bit;
                }
                else
                {
                    AddressF1 = 0x00;
                    MaskF1 = 0x00;
                }
                P = GetPin("F2");
                if (P != null && !P.Hide)
                {
                    AddressF2 = P.AbsoluteAddress;
                    MaskF2 = P.Bit;
                }
                else
                {
                    AddressF2 = 0x00;
                    MaskF2 = 0x00;
                }
                P = GetPin("F3");
                if (P != null && !P.Hide)
                {
                    AddressF3 = P.AbsoluteAddress;
                    MaskF3 = P.Bit;
                }
                else
                {
                    AddressF3 = 0x00;
                    MaskF3 = 0x00;
                }
                P = GetPin("F4");
                if (P != null && !P.Hide)
                {
                    AddressF4 = P.AbsoluteAddress;
                    MaskF4 = P.Bit;
                }
                else
                {
                    AddressF4 = 0x00;
                    MaskF4 = 0x00;
                }
            }

            // C pins supply only an address, and missing or hidden ones get 0.
            P = GetPin("C1");
            if (P != null && !P.Hide)
                AddressC1 = P.AbsoluteAddress;
            else
                AddressC1 = 0x00;
            P = GetPin("C2");
            if (P != null && !P.Hide)
                AddressC2 = P.AbsoluteAddress;
            else
                AddressC2 = 0x00;
            P = GetPin("C3");
            if (P != null && !P.Hide)
                AddressC3 = P.AbsoluteAddress;
            else
                AddressC3 = 0x00;
            P = GetPin("C4");
            if (P != null && !P.Hide)
                AddressC4 = P.AbsoluteAddress;
            else
                AddressC4 = 0x00;
            // When E is hidden, the pin object itself is rewritten to the dummy-true address and
            // bit, so it keeps these values after the call. They are then copied to bytes 9 to 11.
            P = GetPin("E");
            if (P.Hide)
            {
                P.AbsoluteAddress = CodeBlock.DummyTrueAddress;
                P.Bit = CodeBlock.DummyTrueBit;
            }
            AddressE = P.AbsoluteAddress;
            MaskE = P.Bit;
            // Because this comes after the X1 block above, a missing or hidden X1 ends with the
            // dummy-true address and bit instead of the zero written there.
            P = GetPin("X1");
            if (P == null || P.Hide)
            {
                AddressX1 = CodeBlock.DummyTrueAddress;
                MaskX1 = CodeBlock.DummyTrueBit;
            }

            // Cycles is 100 divided by the scheduling period, less one, using integer division: 10
            // ms gives 9, 20 ms gives 4 and 30 ms gives 3 - 1 = 2. A period of 100 ms or more
            // gives 0.
            if (Compiler.CurrentCompilingPLC.SchedulingMilliseconds() < 100)
                Cycles = (byte) ((100/Compiler.CurrentCompilingPLC.SchedulingMilliseconds()) - 1); /* Para que sea cada 100ms netos */
            else
                Cycles = 0;
        }
    }
}
