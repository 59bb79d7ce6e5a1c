/*
 * Builds the configuration byte buffer for an inserter-type code block. Its properties map block
 * settings and pin wiring onto fixed offsets of PrimitiveModule.ConfigurationBuffer, and several
 * of the setters also show or hide pins on the block. Offset 8 holds option flags, and offsets 9
 * and 10 hold the input and output counts. Offsets 11–13 hold a 24-bit TOSP value. From offset 14
 * on come four-byte slots (three address bytes plus a one-hot mask byte) for pins E, X, F, Y and
 * ALL, then three-byte C slots that end at offset 112. Inputs, Outputs, SPexternal and
 * ExternalCounter change pin visibility or direction, and AnalyzePinAndFillCfgBuffer reads that
 * pin state, so those settings must be applied before it runs. Several branches depend on whether
 * the instance is a Pumps1Block, Pumps2Block, Inserter1Block or Inserter2Block.
 */
using System;
using LorleLor.Serialization;
using RalroVio.Controls;

namespace PLCSketch
{
    /// <summary>
    /// Block whose persistent state is mostly the shared configuration buffer. Only the four tagged
    /// fields below are serialized directly, and the class carries the CFG_V01 version tag.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class InserterBlock : CodeBlock
    {
        /// <summary>
        /// Fallback for TOSP: AnalyzePinAndFillCfgBuffer copies it there when SPexternal is off. A
        /// 0 here is stored as 1, because the TOSP setter replaces 0.
        /// </summary>
        [BinSerializable(301)]
        public int InternalSP = 0;
        [BinSerializable(302)]
        public int Reserved10 = 0;
        [BinSerializable(303)]
        public int Reserved11 = 0;
        [BinSerializable(304)]
        public bool Reserved12 = false;

        /// <summary>
        /// 113 matches the extent of the layout written by this class, since the last slot,
        /// AddressC5, covers offsets 110 to 112.
        /// </summary>
        protected int CONFIG_BUFFER = 113;
        /// <summary>
        /// Zeroes the inherited mask, address, cycle, quantum and stack values, sets TimeToRun to
        /// 300 and ISC to 18, and names the help pages. The constructor writes nothing into the
        /// configuration buffer itself; that is left to the property setters and
        /// AnalyzePinAndFillCfgBuffer.
        /// </summary>
        public InserterBlock()
            : base()
        {
            PrimitiveModule.ISC = 18;
            Mask = 0;
            MaskAddress = 0;
            Cycles = 0;
            QuantumTime = 0;
            StackSegment = 0;
            TimeToRun = 300;

            Help1 = "intro_inserter.htm";
            Help2 = "configuration_inserter.htm";
            Help3 = "";
        }

        /// <summary>
        /// Reflects only the visibility of pin E, not any buffer byte: true means the pin is shown.
        /// When the pin is hidden, AnalyzePinAndFillCfgBuffer fills the E slot with
        /// DummyTrueAddress and DummyTrueBit instead of a wired address.
        /// </summary>
        public bool Enable
        {
            get
            {
                if (GetPin("E").Hide==true)
                    return false;
                else
                    return true;
            }
            set
            {
                // Showing or hiding the pin is the whole effect of this setter. The E slot in the
                // buffer is only updated on the next AnalyzePinAndFillCfgBuffer call.
                GetPin("E").Hide = !value;
            }
        }

        /// <summary>
        /// Three-byte value at offsets 11 to 13, directly before the E slot.
        /// AnalyzePinAndFillCfgBuffer sets it to either the TO pin's address or InternalSP.
        /// </summary>
        public int TOSP
        {
            get
            {
                byte[] v = new byte[4];
                int i = 11;
                v[0] = PrimitiveModule.ConfigurationBuffer[i + 0];
                v[1] = PrimitiveModule.ConfigurationBuffer[i + 1];
                v[2] = PrimitiveModule.ConfigurationBuffer[i + 2];
                // The fourth byte is zeroed so the three stored bytes read back as an unsigned
                // 24-bit number. For example, stored bytes FF FF FF read back as 16777215 on a
                // little-endian host, not as -1.
                v[3] = 0;
                return BitConverter.ToInt32(v, 0);

            }
            set
            {
                // A 0 is stored as 1, so TOSP never reads back 0 after a set. For example,
                // InternalSP = 0 leads to TOSP reading 1.
                if (value == 0)
                    value = 1;

                byte[] v = new byte[4];
                int i = 11;
                // Only the first three bytes of GetBytes are kept. On a little-endian host these
                // are the low 24 bits, so 0x01234567 is stored as 67 45 23 and reads back as
                // 0x234567.
                v = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i + 0] = v[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = v[1];
                PrimitiveModule.ConfigurationBuffer[i + 2] = v[2];
            }
        }
        #region X1-X5
        /// <summary>
        /// Write-only; every AddressX, Y, F, ALL and E setter works the same way. It copies three
        /// bytes from the slot start in BitConverter order and leaves the slot's fourth byte for
        /// the matching mask setter. The X1 address goes to offsets 18–20.
        /// </summary>
        public int AddressX1
        {
            set
            {
                byte[] v = new byte[4];
                int i = 18;
                v = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i + 0] = v[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = v[1];
                PrimitiveModule.ConfigurationBuffer[i + 2] = v[2];
            }
        }
        /// <summary>
        /// Takes a bit number and stores it as a one-hot byte at offset 21. For example, bit 3
        /// becomes 0x08, and both bit 0 and an argument of 0 give 0x01. Bit numbers 8 through 31
        /// shift past the byte, so the cast truncates them to 0x00.
        /// </summary>
        public byte MaskX1
        {
            set
            {
                PrimitiveModule.ConfigurationBuffer[21] = (byte)(1 << value);
            }
        }
        /// <summary>
        /// X slots advance by four bytes each: X2 uses 22–24 with its mask at 25, up to X5 at 34–36
        /// with its mask at 37.
        /// </summary>
        public int AddressX2
        {
            set
            {
                byte[] v = new byte[4];
                int i = 22;
                v = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i + 0] = v[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = v[1];
                PrimitiveModule.ConfigurationBuffer[i + 2] = v[2];
            }
        }
        public byte MaskX2
        {
            set
            {
                PrimitiveModule.ConfigurationBuffer[25] = (byte)(1 << value);
            }
        }
        public int AddressX3
        {
            set
            {
                byte[] v = new byte[4];
                int i = 26;
                v = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i + 0] = v[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = v[1];
                PrimitiveModule.ConfigurationBuffer[i + 2] = v[2];
            }
        }
        public byte MaskX3
        {
            set
            {
                PrimitiveModule.ConfigurationBuffer[29] = (byte)(1 << value);
            }
        }
        public int AddressX4
        {
            set
            {
                byte[] v = new byte[4];
                int i = 30;
                v = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i + 0] = v[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = v[1];
                PrimitiveModule.ConfigurationBuffer[i + 2] = v[2];
            }
        }
        public byte MaskX4
        {
            set
            {
                PrimitiveModule.ConfigurationBuffer[33] = (byte)(1 << value);
            }
        }
        public int AddressX5
        {
            set
            {
                byte[] v = new byte[4];
                int i = 34;
                v = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i + 0] = v[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = v[1];
                PrimitiveModule.ConfigurationBuffer[i + 2] = v[2];
            }
        }
        public byte MaskX5
        {
            set
            {
                PrimitiveModule.ConfigurationBuffer[37] = (byte)(1 << value);
            }
        }
        #endregion

        #region Y1-Y5
        /// <summary>
        /// Y slots start at 58, after the F slots at 38–57. The buffer order is therefore E, X, F,
        /// Y, ALL, C, which differs from the order of these regions in the source.
        /// </summary>
        public int AddressY1
        {
            set
            {
                byte[] v = new byte[4];
                int i = 58;
                v = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i + 0] = v[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = v[1];
                PrimitiveModule.ConfigurationBuffer[i + 2] = v[2];
            }
        }
        public byte MaskY1
        {
            set
            {
                PrimitiveModule.ConfigurationBuffer[61] = (byte)(1 << value);
            }
        }
        public int AddressY2
        {
            set
            {
                byte[] v = new byte[4];
                int i = 62;
                v = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i + 0] = v[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = v[1];
                PrimitiveModule.ConfigurationBuffer[i + 2] = v[2];
            }
        }
        public byte MaskY2
        {
            set
            {
                PrimitiveModule.ConfigurationBuffer[65] = (byte)(1 << value);
            }
        }
        public int AddressY3
        {
            set
            {
                byte[] v = new byte[4];
                int i = 66;
                v = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i + 0] = v[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = v[1];
                PrimitiveModule.ConfigurationBuffer[i + 2] = v[2];
            }
        }
        public byte MaskY3
        {
            set
            {
                PrimitiveModule.ConfigurationBuffer[69] = (byte)(1 << value);
            }
        }
        public int AddressY4
        {
            set
            {
                byte[] v = new byte[4];
                int i = 70;
                v = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i + 0] = v[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = v[1];
                PrimitiveModule.ConfigurationBuffer[i + 2] = v[2];
            }
        }
        public byte MaskY4
        {
            set
            {
                PrimitiveModule.ConfigurationBuffer[73] = (byte)(1 << value);
            }
        }
        /// <summary>
        /// Last Y slot: address at 74–76, mask at 77. The ALL slots follow directly from 78.
        /// </summary>
        public int AddressY5
        {
            set
            {
                byte[] v = new byte[4];
                int i = 74;
                v = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i + 0] = v[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = v[1];
                PrimitiveModule.ConfigurationBuffer[i + 2] = v[2];
            }
        }
        public byte MaskY5
        {
            set
            {
                PrimitiveModule.ConfigurationBuffer[77] = (byte)(1 << value);
            }
        }
        #endregion
        #region E
        /// <summary>
        /// The E slot at 14–17 sits between TOSP and X1. AnalyzePinAndFillCfgBuffer always writes
        /// it, using dummy values when pin E is hidden.
        /// </summary>
        public int AddressE
        {
            set
            {
                byte[] v = new byte[4];
                int i = 14;
                v = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i + 0] = v[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = v[1];
                PrimitiveModule.ConfigurationBuffer[i + 2] = v[2];
            }
        }
        public byte MaskE
        {
            set
            {
                PrimitiveModule.ConfigurationBuffer[17] = (byte)(1 << value);
            }
        }
        #endregion

        #region ALL1-ALL5
        /// <summary>
        /// ALL slots occupy 78–97, four bytes each like the X and Y slots. Their visibility follows
        /// the Outputs count.
        /// </summary>
        public int AddressALL1
        {
            set
            {
                byte[] v = new byte[4];
                int i = 78;
                v = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i + 0] = v[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = v[1];
                PrimitiveModule.ConfigurationBuffer[i + 2] = v[2];
            }
        }
        public byte MaskALL1
        {
            set
            {
                PrimitiveModule.ConfigurationBuffer[81] = (byte)(1 << value);
            }
        }
        public int AddressALL2
        {
            set
            {
                byte[] v = new byte[4];
                int i = 82;
                v = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i + 0] = v[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = v[1];
                PrimitiveModule.ConfigurationBuffer[i + 2] = v[2];
            }
        }
        public byte MaskALL2
        {
            set
            {
                PrimitiveModule.ConfigurationBuffer[85] = (byte)(1 << value);
            }
        }
        public int AddressALL3
        {
            set
            {
                byte[] v = new byte[4];
                int i = 86;
                v = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i + 0] = v[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = v[1];
                PrimitiveModule.ConfigurationBuffer[i + 2] = v[2];
            }
        }
        public byte MaskALL3
        {
            set
            {
                PrimitiveModule.ConfigurationBuffer[89] = (byte)(1 << value);
            }
        }
        public int AddressALL4
        {
            set
            {
                byte[] v = new byte[4];
                int i = 90;
                v = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i + 0] = v[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = v[1];
                PrimitiveModule.ConfigurationBuffer[i + 2] = v[2];
            }
        }
        public byte MaskALL4
        {
            set
            {
                PrimitiveModule.ConfigurationBuffer[93] = (byte)(1 << value);
            }
        }
        public int AddressALL5
        {
            set
            {
                byte[] v = new byte[4];
                int i = 94;
                v = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i + 0] = v[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = v[1];
                PrimitiveModule.ConfigurationBuffer[i + 2] = v[2];
            }
        }
        public byte MaskALL5
        {
            set
            {
                PrimitiveModule.ConfigurationBuffer[97] = (byte)(1 << value);
            }
        }
        #endregion

        #region C1-C5
        /// <summary>
        /// C slots are three bytes with no mask byte, so they are packed at 98, 101, 104, 107 and
        /// 110. AnalyzePinAndFillCfgBuffer stores only their addresses.
        /// </summary>
        public int AddressC1
        {
            set
            {
                byte[] v = new byte[4];
                int i = 98;
                v = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i + 0] = v[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = v[1];
                PrimitiveModule.ConfigurationBuffer[i + 2] = v[2];
            }
        }
        public int AddressC2
        {
            set
            {
                byte[] v = new byte[4];
                int i = 101;
                v = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i + 0] = v[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = v[1];
                PrimitiveModule.ConfigurationBuffer[i + 2] = v[2];
            }
        }
        public int AddressC3
        {
            set
            {
                byte[] v = new byte[4];
                int i = 104;
                v = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i + 0] = v[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = v[1];
                PrimitiveModule.ConfigurationBuffer[i + 2] = v[2];
            }
        }
        public int AddressC4
        {
            set
            {
                byte[] v = new byte[4];
                int i = 107;
                v = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i + 0] = v[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = v[1];
                PrimitiveModule.ConfigurationBuffer[i + 2] = v[2];
            }
        }
        public int AddressC5
        {
            set
            {
                byte[] v = new byte[4];
                int i = 110;
                v = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i + 0] = v[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = v[1];
                PrimitiveModule.ConfigurationBuffer[i + 2] = v[2];
            }
        }
        #endregion

        #region F1-F5
        /// <summary>
        /// F slots at 38–57 take the T pins of an Inserter1Block or the F pins of an
        /// Inserter2Block. For any other instance, AnalyzePinAndFillCfgBuffer does not write these
        /// slots.
        /// </summary>
        public int AddressF1
        {
            set
            {
                byte[] v = new byte[4];
                int i = 38;
                v = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i + 0] = v[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = v[1];
                PrimitiveModule.ConfigurationBuffer[i + 2] = v[2];
            }
        }
        public byte MaskF1
        {
            set
            {
                PrimitiveModule.ConfigurationBuffer[41] = (byte)(1 << value);
            }
        }
        public int AddressF2
        {
            set
            {
                byte[] v = new byte[4];
                int i = 42;
                v = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i + 0] = v[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = v[1];
                PrimitiveModule.ConfigurationBuffer[i + 2] = v[2];
            }
        }
        public byte MaskF2
        {
            set
            {
                PrimitiveModule.ConfigurationBuffer[45] = (byte)(1 << value);
            }
        }
        public int AddressF3
        {
            set
            {
                byte[] v = new byte[4];
                int i = 46;
                v = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i + 0] = v[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = v[1];
                PrimitiveModule.ConfigurationBuffer[i + 2] = v[2];
            }
        }
        public byte MaskF3
        {
            set
            {
                PrimitiveModule.ConfigurationBuffer[49] = (byte)(1 << value);
            }
        }
        public int AddressF4
        {
            set
            {
                byte[] v = new byte[4];
                int i = 50;
                v = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i + 0] = v[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = v[1];
                PrimitiveModule.ConfigurationBuffer[i + 2] = v[2];
            }
        }
        public byte MaskF4
        {
            set
            {
                PrimitiveModule.ConfigurationBuffer[53] = (byte)(1 << value);
            }
        }
        public int AddressF5
        {
            set
            {
                byte[] v = new byte[4];
                int i = 54;
                v = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i + 0] = v[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = v[1];
                PrimitiveModule.ConfigurationBuffer[i + 2] = v[2];
            }
        }
        public byte MaskF5
        {
            set
            {
                PrimitiveModule.ConfigurationBuffer[57] = (byte)(1 << value);
            }
        }
        #endregion

        #region Inputs-Outputs
        /// <summary>
        /// Count held in the single byte at offset 9. The getter returns it unsigned, so setting
        /// 300 reads back 44 (300 mod 256), and setting -1 reads back 255.
        /// </summary>
        public int Inputs
        {
            get
            {
                return PrimitiveModule.ConfigurationBuffer[9];
            }
            set
            {
                PrimitiveModule.ConfigurationBuffer[9] = (byte)value;

                // Pump blocks skip the pin toggling here entirely, so their X pins keep whatever
                // visibility they already had; only the stored count changes.
                if (!(this is Pumps1Block) && !(this is Pumps2Block))
                {

                    // Pin Xn is shown when n is at most the count. For example, Inputs = 3 shows
                    // X1–X3 and hides X4 and X5, while 0 or any negative value hides all five. The
                    // comparison uses the int argument, not the truncated byte, so 300 shows all
                    // five.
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

                    if (value >= 5)
                        GetPin("X5").Hide = false;
                    else
                        GetPin("X5").Hide = true;
                }

            }
        }
        /// <summary>
        /// Stored at offset 10 like Inputs. The same count then drives several pin groups with the
        /// same rule: Y, ALL and C, plus either T or F depending on the block type.
        /// </summary>
        public int Outputs
        {
            get
            {
                return PrimitiveModule.ConfigurationBuffer[10];
            }
            set
            {
                PrimitiveModule.ConfigurationBuffer[10] = (byte)value;

                // For every block, index 1 and 2 pins follow the count. Indexes 3–5 are toggled
                // only outside Pumps1Block and Pumps2Block, so for pump blocks those pins keep
                // their existing visibility.
                if (value >= 1)
                    GetPin("Y1").Hide = false;
                else
                    GetPin("Y1").Hide = true;

                if (value >= 2)
                    GetPin("Y2").Hide = false;
                else
                    GetPin("Y2").Hide = true;

                if (!(this is Pumps1Block) && !(this is Pumps2Block))
                {
                    if (value >= 3)
                        GetPin("Y3").Hide = false;
                    else
                        GetPin("Y3").Hide = true;

                    if (value >= 4)
                        GetPin("Y4").Hide = false;
                    else
                        GetPin("Y4").Hide = true;

                    if (value >= 5)
                        GetPin("Y5").Hide = false;
                    else
                        GetPin("Y5").Hide = true;
                }


                // ALL pins follow the identical pattern: 1 and 2 for all blocks, 3–5 only for
                // non-pump blocks.
                if (value >= 1)
                    GetPin("ALL1").Hide = false;
                else
                    GetPin("ALL1").Hide = true;

                if (value >= 2)
                    GetPin("ALL2").Hide = false;
                else
                    GetPin("ALL2").Hide = true;
                if (!(this is Pumps1Block) && !(this is Pumps2Block))
                {
                    if (value >= 3)
                        GetPin("ALL3").Hide = false;
                    else
                        GetPin("ALL3").Hide = true;

                    if (value >= 4)
                        GetPin("ALL4").Hide = false;
                    else
                        GetPin("ALL4").Hide = true;

                    if (value >= 5)
                        GetPin("ALL5").Hide = false;
                    else
                        GetPin("ALL5").Hide = true;
                }

                // The C pins are shown or hidden here, and their Output direction is set
                // separately by ExternalCounter.
                if (value >= 1)
                    GetPin("C1").Hide = false;
                else
                    GetPin("C1").Hide = true;

                if (value >= 2)
                    GetPin("C2").Hide = false;
                else
                    GetPin("C2").Hide = true;
                if (!(this is Pumps1Block) && !(this is Pumps2Block))
                {
                    if (value >= 3)
                        GetPin("C3").Hide = false;
                    else
                        GetPin("C3").Hide = true;

                    if (value >= 4)
                        GetPin("C4").Hide = false;
                    else
                        GetPin("C4").Hide = true;

                    if (value >= 5)
                        GetPin("C5").Hide = false;
                    else
                        GetPin("C5").Hide = true;
                }

                // An Inserter1Block uses pins named T and an Inserter2Block uses pins named F.
                // Both groups are later written into the same F slots. Any other instance changes
                // neither group.
                if (this is Inserter1Block)
                {
                    if (value >= 1)
                        GetPin("T1").Hide = false;
                    else
                        GetPin("T1").Hide = true;

                    if (value >= 2)
                        GetPin("T2").Hide = false;
                    else
                        GetPin("T2").Hide = true;
                    if (!(this is Pumps1Block) && !(this is Pumps2Block))
                    {
                        if (value >= 3)
                            GetPin("T3").Hide = false;
                        else
                            GetPin("T3").Hide = true;

                        if (value >= 4)
                            GetPin("T4").Hide = false;
                        else
                            GetPin("T4").Hide = true;

                        if (value >= 5)
                            GetPin("T5").Hide = false;
                        else
                            GetPin("T5").Hide = true;
                    }
                }
                else if (this is Inserter2Block)
                {
                    if (value >= 1)
                        GetPin("F1").Hide = false;
                    else
                        GetPin("F1").Hide = true;

                    if (value >= 2)
                        GetPin("F2").Hide = false;
                    else
                        GetPin("F2").Hide = true;
                    if (!(this is Pumps1Block) && !(this is Pumps2Block))
                    {
                        if (value >= 3)
                            GetPin("F3").Hide = false;
                        else
                            GetPin("F3").Hide = true;

                        if (value >= 4)
                            GetPin("F4").Hide = false;
                        else
                            GetPin("F4").Hide = true;

                        if (value >= 5)
                            GetPin("F5").Hide = false;
                        else
                            GetPin("F5").Hide = true;
                    }
                }



            }
        }
        #endregion


        #region Config
        /// <summary>
        /// Option flags share byte 8: 0x01 here, then 0x02, 0x04, 0x08, 0x10 and 0x20 for the
        /// properties that follow. Each getter tests its single bit.
        /// </summary>
        public bool OnlySetAlarms
        {
            get
            {
                if ((PrimitiveModule.ConfigurationBuffer[8] & 0x01) != 0)
                    return true;
                else
                    return false;
            }
            set
            {
                // Setting ORs the bit in, and clearing ANDs with its complement (0xfe for 0x01).
                // The other five flags in byte 8 therefore survive either call.
                if (value == true)
                    PrimitiveModule.ConfigurationBuffer[8] |= 0x01;
                else
                    PrimitiveModule.ConfigurationBuffer[8] &= 0xfe;

            }
        }
        /// <summary>
        /// Flag bit 0x02, cleared with 0xfd. It only sets a bit in the buffer and touches no pins.
        /// </summary>
        public bool DelayBetweenActivations
        {
            get
            {
                if ((PrimitiveModule.ConfigurationBuffer[8] & 0x02) != 0)
                    return true;
                else
                    return false;
            }
            set
            {
                if (value == true)
                    PrimitiveModule.ConfigurationBuffer[8] |= 0x02;
                else
                    PrimitiveModule.ConfigurationBuffer[8] &= 0xfd;
            }
        }
        /// <summary>
        /// Flag bit 0x04, which also decides where TOSP comes from when AnalyzePinAndFillCfgBuffer
        /// runs: the TO pin's address when set, InternalSP when clear.
        /// </summary>
        public bool SPexternal
        {
            get
            {
                if ((PrimitiveModule.ConfigurationBuffer[8] & 0x04) != 0)
                    return true;
                else
                    return false;
            }
            set
            {
                if (value == true)
                    PrimitiveModule.ConfigurationBuffer[8] |= 0x04;
                else
                    PrimitiveModule.ConfigurationBuffer[8] &= 0xfb;

                // Pin TO is shown exactly when the flag is on. AnalyzePinAndFillCfgBuffer only
                // reads TO in that case, so a hidden TO pin is never used for TOSP.
                if (value == true)
                    GetPin("TO").Hide = false;
                else
                    GetPin("TO").Hide = true;
            }
        }
        /// <summary>
        /// Flag bit 0x08, which also changes the Output property of the C pins. Setting the flag
        /// makes them Output = false, and clearing it makes them Output = true. Pump blocks change
        /// only C1 and C2.
        /// </summary>
        public bool ExternalCounter
        {
            get
            {
                if ((PrimitiveModule.ConfigurationBuffer[8] & 0x08) != 0)
                    return true;
                else
                    return false;
            }
            set
            {
                if (value == true)
                {
                    PrimitiveModule.ConfigurationBuffer[8] |= 0x08;
                    GetPin("C1").Output = false;
                    GetPin("C2").Output = false;
                    // C3–C5 are left alone on pump blocks, matching how Outputs leaves their
                    // visibility alone.
                    if (!(this is Pumps1Block) && !(this is Pumps2Block))
                    {
                        GetPin("C3").Output = false;
                        GetPin("C4").Output = false;
                        GetPin("C5").Output = false;
                    }

                }
                else
                {
                    PrimitiveModule.ConfigurationBuffer[8] &= 0xf7;
                    GetPin("C1").Output = true;
                    GetPin("C2").Output = true;
                    if (!(this is Pumps1Block) && !(this is Pumps2Block))
                    {
                        GetPin("C3").Output = true;
                        GetPin("C4").Output = true;
                        GetPin("C5").Output = true;
                    }
                }
            }
        }
        /// <summary>
        /// Flag bit 0x10, cleared with 0xef. It only sets a bit in the buffer and touches no pins.
        /// </summary>
        public bool CountEvents
        {
            get
            {
                if ((PrimitiveModule.ConfigurationBuffer[8] & 0x10) != 0)
                    return true;
                else
                    return false;
            }
            set
            {
                if (value == true)
                    PrimitiveModule.ConfigurationBuffer[8] |= 0x10;
                else
                    PrimitiveModule.ConfigurationBuffer[8] &= 0xef;

            }
        }
        /// <summary>
        /// Flag bit 0x20, cleared with 0xdf. This is the highest flag handled here, so bits 0x40
        /// and 0x80 of byte 8 are never changed by this class.
        /// </summary>
        public bool NoDelayAfterAlarm
        {
            get
            {
                if ((PrimitiveModule.ConfigurationBuffer[8] & 0x20) != 0)
                    return true;
                else
                    return false;
            }
            set
            {
                if (value == true)
                    PrimitiveModule.ConfigurationBuffer[8] |= 0x20;
                else
                    PrimitiveModule.ConfigurationBuffer[8] &= 0xdf;
            }
        }


        #endregion



        #region GenerateCode
        /// <summary>
        /// Copies the wiring of each pin into its buffer slot. A shown pin gets its AbsoluteAddress
        /// and a one-hot mask built from its Bit. A missing or hidden pin gets address 0 and mask
        /// 1&lt;&lt;0 = 0x01. Visibility comes from the Inputs, Outputs and SPexternal setters, so
        /// those must have been applied first. The final steps handle E, X1 and TOSP as special
        /// cases and overwrite what the loop wrote for them.
        /// </summary>
        public override void AnalyzePinAndFillCfgBuffer()
        {
            int ninputs = Inputs;
            int noutputs = Outputs;
            Pin p;
            // X1–X5 fill offsets 18–37 in order. Each pin is looked up fresh, and a null result is
            // treated like a hidden pin.
            p = GetPin("X1");
            if (p != null && p.Hide == false)
            {
                AddressX1 = p.AbsoluteAddress;
                MaskX1 = p.Bit;
            }
            else
            {
                // MaskX1 = 0 stores 0x01, not 0x00, because the mask setter treats its argument as
                // a bit number. The same holds for every zeroed mask below.
                AddressX1 = 0;
                MaskX1 = 0;
            }
            p = GetPin("X2");
            if (p != null && p.Hide == false)
            {
                AddressX2 = p.AbsoluteAddress;
                MaskX2 = p.Bit;
            }
            else
            {
                AddressX2 = 0;
                MaskX2 = 0;
            }
            p = GetPin("X3");
            if (p != null && p.Hide == false)
            {
                AddressX3 = p.AbsoluteAddress;
                MaskX3 = p.Bit;
            }
            else
            {
                AddressX3 = 0;
                MaskX3 = 0;
            }
            p = GetPin("X4");
            if (p != null && p.Hide == false)
            {
                AddressX4 = p.AbsoluteAddress;
                MaskX4 = p.Bit;
            }
            else
            {
                AddressX4 = 0;
                MaskX4 = 0;
            }
            p = GetPin("X5");
            if (p != null && p.Hide == false)
            {
                AddressX5 = p.AbsoluteAddress;
                MaskX5 = p.Bit;
            }
            else
            {
                AddressX5 = 0;
                MaskX5 = 0;
            }
            // Y pins go to offsets 58–77. Their visibility was set by Outputs.
            p = GetPin("Y1");
            if (p != null && p.Hide == false)
            {
                AddressY1 = p.AbsoluteAddress;
                MaskY1 = p.Bit;
            }
            else
            {
                AddressY1 = 0;
                MaskY1 = 0;
            }
            p = GetPin("Y2");
            if (p != null && p.Hide == false)
            {
                AddressY2 = p.AbsoluteAddress;
                MaskY2 = p.Bit;
            }
            else
            {
                AddressY2 = 0;
                MaskY2 = 0;
            }
            p = GetPin("Y3");
            if (p != null && p.Hide == false)
            {
                AddressY3 = p.AbsoluteAddress;
                MaskY3 = p.Bit;
            }
            else
            {
                AddressY3 = 0;
                MaskY3 = 0;
            }
            p = GetPin("Y4");
            if (p != null && p.Hide == false)
            {
                AddressY4 = p.AbsoluteAddress;
                MaskY4 = p.Bit;
            }
            else
            {
                AddressY4 = 0;
                MaskY4 = 0;
            }
            p = GetPin("Y5");
            if (p != null && p.Hide == false)
            {
                AddressY5 = p.AbsoluteAddress;
                MaskY5 = p.Bit;
            }
            else
            {
                AddressY5 = 0;
                MaskY5 = 0;
            }
            // ALL pins go to offsets 78–97 with the same shown or hidden rule.
            p = GetPin("ALL1");
            if (p != null && p.Hide == false)
            {
                AddressALL1 = p.AbsoluteAddress;
                MaskALL1 = p.Bit;
            }
            else
            {
                AddressALL1 = 0;
                MaskALL1 = 0;
            }
            p = GetPin("ALL2");
            if (p != null && p.Hide == false)
            {
                AddressALL2 = p.AbsoluteAddress;
                MaskALL2 = p.Bit;
            }
            else
            {
                AddressALL2 = 0;
                MaskALL2 = 0;
            }
            p = GetPin("ALL3");
            if (p != null && p.Hide == false)
            {
                AddressALL3 = p.AbsoluteAddress;
                MaskALL3 = p.Bit;
            }
            else
            {
                AddressALL3 = 0;
                MaskALL3 = 0;
            }
            p = GetPin("ALL4");
            if (p != null && p.Hide == false)
            {
                AddressALL4 = p.AbsoluteAddress;
                MaskALL4 = p.Bit;
            }
            else
            {
                AddressALL4 = 0;
                MaskALL4 = 0;
            }
            p = GetPin("ALL5");
            if (p != null && p.Hide == false)
            {
                AddressALL5 = p.AbsoluteAddress;
                MaskALL5 = p.Bit;
            }
            else
            {
                AddressALL5 = 0;
                MaskALL5 = 0;
            }

            // The same F slots take T pins on an Inserter1Block and F pins on an Inserter2Block.
            // Other instances keep whatever bytes the F slots already hold.
            if (this is Inserter1Block)
            {
                p = GetPin("T1");
                if (p != null && p.Hide == false)
                {
                    AddressF1 = p.AbsoluteAddress;
                    MaskF1 = p.Bit;
                }
                else
                {
                    AddressF1 = 0;
                    MaskF1 = 0;
                }
                p = GetPin("T2");
                if (p != null && p.Hide == false)
                {
                    AddressF2 = p.AbsoluteAddress;
                    MaskF2 = p.Bit;
                }
                else
                {
                    AddressF2 = 0;
                    MaskF2 = 0;
                }
                p = GetPin("T3");
                if (p != null && p.Hide == false)
                {
                    AddressF3 = p.AbsoluteAddress;
                    MaskF3 = p.Bit;
                }
                else
                {
                    AddressF3 = 0;
                    MaskF3 = 0;
                }
                p = GetPin("T4");
                if (p != null && p.Hide == false)
                {
                    AddressF4 = p.AbsoluteAddress;
                    MaskF4 = p.Bit;
                }
                else
                {
                    AddressF4 = 0;
                    MaskF4 = 0;
                }
                p = GetPin("T5");
                if (p != null && p.Hide == false)
                {
                    AddressF5 = p.AbsoluteAddress;
                    MaskF5 = p.Bit;
                }
                else
                {
                    AddressF5 = 0;
                    MaskF5 = 0;
                }
            }

            else if (this is Inserter2Block)
            {
                // For an Inserter2Block, the pin name and the slot name match one to one: F1 goes
                // to AddressF1 and MaskF1, and so on.
                p = GetPin("F1");
                if (p != null && p.Hide == false)
                {
                    AddressF1 = p.AbsoluteAddress;
                    MaskF1 = p.Bit;
                }
                else
                {
                    AddressF1 = 0;
                    MaskF1 = 0;
                }
                p = GetPin("F2");
                if (p != null && p.Hide == false)
                {
                    AddressF2 = p.AbsoluteAddress;
                    MaskF2 = p.Bit;
                }
                else
                {
                    AddressF2 = 0;
                    MaskF2 = 0;
                }
                p = GetPin("F3");
                if (p != null && p.Hide == false)
                {
                    AddressF3 = p.AbsoluteAddress;
                    MaskF3 = p.Bit;
                }
                else
                {
                    AddressF3 = 0;
                    MaskF3 = 0;
                }
                p = GetPin("F4");
                if (p != null && p.Hide == false)
                {
                    AddressF4 = p.AbsoluteAddress;
                    MaskF4 = p.Bit;
                }
                else
                {
                    AddressF4 = 0;
                    MaskF4 = 0;
                }
                p = GetPin("F5");
                if (p != null && p.Hide == false)
                {
                    AddressF5 = p.AbsoluteAddress;
                    MaskF5 = p.Bit;
                }
                else
                {
                    AddressF5 = 0;
                    MaskF5 = 0;
                }



            }
            // C pins get addresses only, because there is no C mask byte. A hidden C pin leaves
            // three zero bytes in its slot.
            p = GetPin("C1");
            if (p != null && p.Hide == false)
            {
                AddressC1 = p.AbsoluteAddress;
            }
            else
            {
                AddressC1 = 0;
            }
            p = GetPin("C2");
            if (p != null && p.Hide == false)
            {
                AddressC2 = p.AbsoluteAddress;
            }
            else
            {
                AddressC2 = 0;
            }
            p = GetPin("C3");
            if (p != null && p.Hide == false)
            {
                AddressC3 = p.AbsoluteAddress;
            }
            else
            {
                AddressC3 = 0;
            }
            p = GetPin("C4");
            if (p != null && p.Hide == false)
            {
                AddressC4 = p.AbsoluteAddress;
            }
            else
            {
                AddressC4 = 0;
            }
            p = GetPin("C5");
            if (p != null && p.Hide == false)
            {
                AddressC5 = p.AbsoluteAddress;
            }
            else
            {
                AddressC5 = 0;
            }


            // Pin E is dereferenced without a null check, so the block must have a pin named E.
            // When E is hidden, the pin object itself is given DummyTrueAddress and DummyTrueBit
            // before copying, so the change persists on the pin and not only in the buffer.
            p = GetPin("E");
            if (p.Hide)
            {
                p.AbsoluteAddress = DummyTrueAddress;
                p.Bit = DummyTrueBit;
            }
            // Runs for E whether it is hidden or shown, so the E slot always reflects the pin's
            // current address and bit after the possible dummy substitution.
            AddressE = p.AbsoluteAddress;
            MaskE = p.Bit;

            // Second pass for X1: when X1 is missing or hidden, the zero address written earlier
            // is replaced by the dummy address and bit. Unlike hidden X2–X5, a hidden X1 never
            // ends with address 0.
            p = GetPin("X1");
            if (p == null || p.Hide == true)
            {
                AddressX1 = DummyTrueAddress;
                MaskX1 = DummyTrueBit;
            }

            // Pin TO is read only when SPexternal is set; otherwise InternalSP is used. In both
            // cases the TOSP setter turns a 0 into 1 and keeps only 24 bits.
            p = GetPin("TO");
            if (SPexternal)
                TOSP = p.AbsoluteAddress;
            else
                TOSP = InternalSP;


        }
        #endregion
    }
}
