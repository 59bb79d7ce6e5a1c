/*
 * Packs the display-unit settings of HMI nodes into fixed-size byte blocks and assigns each
 * distinct block a shared code. CreateDisplayEUs walks the HMI tree depth-first. CreateDisplayEU
 * copies each leaf's settings into a DisplayEU, and CalcBuffer packs them into m_buffer. Blocks
 * that match byte for byte collapse to one entry, and the node's eucode is set to that entry's
 * UniqueCode. Numeric units turn Formula into an integer factor, offset and decimal shift. Text
 * units store their zero and one texts instead. Every block ends with an additive checksum byte.
 */
using System;
using System.Collections;
using RalroVio.Controls;
using LorleLor.Math;

namespace PLCSketch
{
    /// <summary>
    /// One display unit. Two instances count as the same unit only when their packed m_buffer
    /// contents are equal, so CalcBuffer must run before any comparison.
    /// </summary>
    public class DisplayEU
    {
        public double Increment;

        /// <summary>
        /// Truncated to int, or to uint for unsigned types, when packed. GetStandardDisplayString
        /// passes it through Formula unchanged.
        /// </summary>
        public double MinValue;

        public double MaxValue;
        public byte DecimalPos;
        /// <summary>
        /// Digits shown after the decimal point. It sets Resolution, the Format pattern and the
        /// high nibble of buffer byte 18.
        /// </summary>
        public byte DecimalDigits;
        public string EU;
        /// <summary>
        /// Expression in the variable Me. A blank or whitespace-only value is treated as plain Me.
        /// </summary>
        public string Formula;
        public string ZeroText;
        public string OneText;
        public bool ModifyByReset;
        public bool RightAlign;

        /// <summary>
        /// Sized from DisplayNode.EU_LEN when constructed. The last byte always holds the checksum
        /// written at the end of CalcBuffer.
        /// </summary>
        internal byte[] m_buffer;

        /// <summary>
        /// VARTAG selects the text layout in CalcBuffer. Otherwise Pin.IsSignedType decides signed
        /// or unsigned range handling.
        /// </summary>
        public Pin.Types Type;

        /// <summary>
        /// Stays 0 until RecursiveCreateDisplayEUs gives the unit a list code of 16 or more.
        /// </summary>
        public int UniqueCode;

        /// <summary>
        /// ZeroText and OneText are left null here, so a VARTAG unit needs both set before
        /// CalcBuffer reads their lengths.
        /// </summary>
        public DisplayEU()
        {
            MinValue = 0;
            MaxValue = 100;
            DecimalPos = 1;
            EU = "";
            Formula = "";
            Increment = 10;
            m_buffer = new byte[(int)DisplayNode.EU_LEN];
            UniqueCode = 0;
        }

        /// <summary>
        /// Rebuilds m_buffer from the current fields: the text layout for VARTAG, the scaled
        /// numeric layout for every other type, then the checksum. It throws ApplicationException
        /// when no decimal shift fits the range.
        /// </summary>
        public virtual void CalcBuffer()
        {
            int len = 15; 
            int i;

            if (Type == Pin.Types.VARTAG)
            {
                // Byte 0 gets 8 in its low nibble and the longer text length in its high nibble.
                // Byte 1 holds the flags: bit 0 is ModifyByReset and bit 1 is RightAlign.
                m_buffer[0] = 8;
                // Uses the full lengths, before the 12-character cut below.
                len = Math.Max(ZeroText.Length, OneText.Length);
                m_buffer[0] |= (byte)(len << 4);

                m_buffer[1] = 0;

                if (ModifyByReset)
                {
                    m_buffer[1] |= 1;
                }
                if (RightAlign)
                {
                    m_buffer[1] |= 2;
                }

                string zt;
                // At most 12 characters, stored from byte 2, so they end by byte 13.
                if (ZeroText.Length <= 12)
                {
                    zt = ZeroText;
                }
                else
                {
                    zt = ZeroText.Substring(0, 12);
                }
                byte[] ZR = StringAllocator.ConvertToDisplayBufferChars(zt);
                i = 0;
                for (int w = 0; w < ZR.Length; w++)
                {
                    m_buffer[2 + w] = ZR[w];
                    i = w;
                }
                if (i < 5)
                {
                    m_buffer[2 + i + 1] = 0;
                }

                string ot;
                if (OneText.Length <= 12)
                {
                    ot = OneText;
                }
                else
                {
                    ot = OneText.Substring(0, 12);
                }
                // The one text starts at byte 15, where the same 12-character cut keeps it within
                // bytes 15 to 26.
                byte[] OR = StringAllocator.ConvertToDisplayBufferChars(ot);
                i = 0;
                for (int w = 0; w < OR.Length; w++)
                {
                    m_buffer[15 + w] = OR[w];
                    i = w;
                }
                if (i < 5)
                {
                    m_buffer[15 + i + 1] = 0;
                }
            }
            else
            {
                int Min = 0;
                int Max = 0;
                int Inc = 0;
                int Off = 0;
                int Res = 0;
                int Lsb;
                double Resolution;
                double Factor;
                double Offset;
                int ShiftLeft = 1;
                int MaxLeftShifts = 0;
                int MinLeftShifts = 0;
                int MaxPossibleLeftShifts = 0;
                int MinPossibleLeftShifts = 0;
                int DPos = 0;
                DoubleParser oParser = new DoubleParser();

                // For example, DecimalDigits 2 gives a Resolution of 0.01, and 0 gives a
                // Resolution of 1.
                if (DecimalDigits > 0)
                {
                    Resolution = 1 / System.Math.Pow(10, DecimalDigits);
                }
                else
                {
                    Resolution = 1;
                }
                // Evaluating at Me=0 gives the Offset, and at Me=1 gives the Offset plus the
                // Factor. If the formula yields 5 and then 7, Offset is 5 and Factor is 2.
                oParser.AddVariable("Me", 0);
                string f;
                if (Formula.Trim() == "")
                {
                    f = "Me";
                }
                else
                {
                    f = Formula;
                }
                Offset = oParser.Evaluate(f);
                oParser.SetVariableValue("Me", 1);
                Factor = oParser.Evaluate(f) - Offset;
                // Integer count of raw steps per displayed resolution step, forced up to at least
                // 1. With Resolution 0.1 and Factor 2, the value 0.05 truncates to 0 and becomes
                // 1.
                Lsb = (int)((Resolution * 1) / Factor);
                if (Lsb == 0)
                {
                    Lsb = 1;
                }

                byte[] array;
                string zd;
                byte[] SR;
                if (Pin.IsSignedType(Type))
                {
                    Min = (int)MinValue;
                    Max = (int)MaxValue;

                    // Each loop below counts the powers of ten, capped at 8, by which a scaled
                    // bound stays under the int limit. The count then drops by one. With Factor 2
                    // and Max 100, the product 200·10^k passes up to the cap, giving 8 and then 7.
                    // A bound that already fails at 10^0 yields -1.
                    if (f != "Me")
                    {
                        ShiftLeft = 1;

                        MaxPossibleLeftShifts = 0; MinPossibleLeftShifts = 0; MaxLeftShifts = 0; MinLeftShifts = 0; 

                        while ((System.Math.Abs(Factor * Max * ShiftLeft) < 2147483647) && MaxPossibleLeftShifts < 8)
                        {
                            ShiftLeft = ShiftLeft * 10;
                            MaxPossibleLeftShifts++;
                        }
                        MaxPossibleLeftShifts--;
                        ShiftLeft = 1;

                        while ((System.Math.Abs(Factor * Min * ShiftLeft) < 2147483647) && MinPossibleLeftShifts < 8)
                        {
                            ShiftLeft = ShiftLeft * 10;
                            MinPossibleLeftShifts++;
                        }
                        MinPossibleLeftShifts--;

                        ShiftLeft = 1;

                        // Same count with the Offset added, so the shifted value plus the shifted
                        // offset also fits.
                        while ((System.Math.Abs(Factor * Max * ShiftLeft + Offset * ShiftLeft) < 2147483647) && MaxLeftShifts < 8)
                        {
                            ShiftLeft = ShiftLeft * 10;
                            MaxLeftShifts++;
                        }
                        MaxLeftShifts--;

                        ShiftLeft = 1;

                        while ((System.Math.Abs(Factor * Min * ShiftLeft + Offset * ShiftLeft) < 2147483647) && MinLeftShifts < 8)
                        {
                            ShiftLeft = ShiftLeft * 10;
                            MinLeftShifts++;
                        }
                        MinLeftShifts--;
                    }
                    else
                    {
                        MinPossibleLeftShifts = 0;
                        MaxPossibleLeftShifts = 0;
                        MinLeftShifts = 0;
                        MaxLeftShifts = 0;
                        Factor = 1;
                        Offset = 0;
                    }
                }
                else
                {
                    // Unsigned types use the same counting with the uint limit. The bounds are
                    // stored as int bit patterns below.
                    uint uMin = (uint)MinValue;
                    uint uMax = (uint)MaxValue;
                    uMin = System.Convert.ToUInt32((uint)MinValue);
                    uMax = System.Convert.ToUInt32((uint)MaxValue);
                    Min = (int)uMin;
                    Max = (int)uMax;

                    if (f != "Me")
                    {
                        ShiftLeft = 1;

                        MaxPossibleLeftShifts = 0; MinPossibleLeftShifts = 0; MaxLeftShifts = 0; MinLeftShifts = 0;

                        while ((Factor * uMax * ShiftLeft < 4294967295) && MaxPossibleLeftShifts < 8)
                        {
                            ShiftLeft = ShiftLeft * 10;
                            MaxPossibleLeftShifts++;
                        }
                        MaxPossibleLeftShifts--;
                        ShiftLeft = 1;

                        while ((Factor * uMin * ShiftLeft < 4294967295) && MinPossibleLeftShifts < 8)
                        {
                            ShiftLeft = ShiftLeft * 10;
                            MinPossibleLeftShifts++;
                        }
                        MinPossibleLeftShifts--;

                        ShiftLeft = 1;

                        while ((Factor * uMax * ShiftLeft + Offset * ShiftLeft < 4294967295) && MaxLeftShifts < 8)
                        {
                            ShiftLeft = ShiftLeft * 10;
                            MaxLeftShifts++;
                        }
                        MaxLeftShifts--;

                        ShiftLeft = 1;

                        while ((Factor * uMin * ShiftLeft + Offset * ShiftLeft < 4294967295) && MinLeftShifts < 8)
                        {
                            ShiftLeft = ShiftLeft * 10;
                            MinLeftShifts++;
                        }
                        MinLeftShifts--;
                    }
                    else
                    {
                        MinPossibleLeftShifts = 0;
                        MaxPossibleLeftShifts = 0;
                        MinLeftShifts = 0;
                        MaxLeftShifts = 0;
                        Factor = 1;
                        Offset = 0;
                    }
                }

                // The widest formatted bound plus EU decides the display width written into byte
                // 0.
                len = GetStandardDisplayString().Length;

                // The smallest of the four counts is the one shift all bounds can take.
                Res = Math.Min(Math.Min(MinLeftShifts, MaxLeftShifts), Math.Min(MaxPossibleLeftShifts, MinPossibleLeftShifts));

                if (Res < 0)
                {
                    // CreateDisplayEUs replaces this with its own "EU Error" exception.
                    throw (new System.ApplicationException("Decimal Point Incompatible"));
                }
                // With Factor 2, Offset 5 and Res 7, Inc is 20000000 and Off is 50000000.
                Inc = (int)(Factor * System.Math.Pow(10, Res));
                Off = (int)(Offset * System.Math.Pow(10, Res));

                DPos = Res;

                // Clears the previous contents, so fields shorter than their slots leave zeros.
                System.Array.Clear(m_buffer, 0, m_buffer.Length);


                m_buffer[1] = 0;

                if (ModifyByReset)
                {
                    m_buffer[1] |= 1;
                }
                if (RightAlign)
                {
                    m_buffer[1] |= 2;
                }

                // Min, Max, Inc and Off fill bytes 2 to 17 as four-byte integers, in
                // BitConverter's machine byte order.
                array = System.BitConverter.GetBytes(Min);
                m_buffer[2] = array[0];
                m_buffer[3] = array[1];
                m_buffer[4] = array[2];
                m_buffer[5] = array[3];

                array = System.BitConverter.GetBytes(Max);
                m_buffer[6] = array[0];
                m_buffer[7] = array[1];
                m_buffer[8] = array[2];
                m_buffer[9] = array[3];
                
                array = System.BitConverter.GetBytes(Inc);
                m_buffer[10] = array[0];
                m_buffer[11] = array[1];
                m_buffer[12] = array[2];
                m_buffer[13] = array[3];

                array = System.BitConverter.GetBytes(Off);
                m_buffer[14] = array[0];
                m_buffer[15] = array[1];
                m_buffer[16] = array[2];
                m_buffer[17] = array[3];

                // Only the low three bytes of Lsb are stored, in bytes 25 to 27.
                array = System.BitConverter.GetBytes(Lsb);
                m_buffer[25] = array[0];
                m_buffer[26] = array[1];
                m_buffer[27] = array[2];

                // The high nibble holds DecimalDigits and the low nibble holds the shift, which is
                // at most 7 because the loops are capped.
                m_buffer[18] = (byte)((DecimalDigits << 4) + DPos);

                // The unit text takes at most 6 characters in bytes 19 to 24. An empty text leaves
                // byte 19 at 0.
                if (this.EU.Length <= 6)
                {
                    zd = this.EU;
                }
                else
                {
                    zd = this.EU.Substring(0, 6);
                }
                SR = StringAllocator.ConvertToDisplayBufferChars(zd);
                i = 0;
                if (SR.Length != 0)
                {
                    for (int w = 0; w < SR.Length; w++)
                    {
                        m_buffer[19 + w] = SR[w];
                        i = w;
                    }
                    if (i < 5)
                    {
                        m_buffer[19 + i + 1] = 0;
                    }
                }
                else
                {
                    m_buffer[19] = 0;
                }

                // The type code 0 to 7 goes in the low nibble of byte 0. Types not listed leave
                // that nibble at 0.
                switch (Type)
                {
                    case Pin.Types.UCHAR:
                        m_buffer[0] |= 0;
                        break;
                    case Pin.Types.UINT:
                        m_buffer[0] |= 1;
                        break;
                    case Pin.Types.UDINT:
                        m_buffer[0] |= 2;
                        break;
                    case Pin.Types.ULINT:
                        m_buffer[0] |= 3;
                        break;
                    case Pin.Types.SINT:
                        m_buffer[0] |= 4;
                        break;
                    case Pin.Types.INT:
                        m_buffer[0] |= 5;
                        break;
                    case Pin.Types.DINT:
                        m_buffer[0] |= 6;
                        break;
                    case Pin.Types.LINT:
                        m_buffer[0] |= 7;
                        break;
                }
                // The display width is capped at 15 so it fits the high nibble.
                if (len < 15)
                {
                    m_buffer[0] |= (byte)(len << 4);
                }
                else
                {
                    m_buffer[0] |= 15 << 4;
                }

            }
            // The checksum starts at 170, adds every byte except the last, and stores the low byte
            // of the sum in the last byte.
            int Checksum = 170;
            for (i = 0; i <= m_buffer.Length - 2; i++)
            {
                Checksum += m_buffer[i];
            }
            m_buffer[m_buffer.Length - 1] = System.BitConverter.GetBytes(Checksum)[0];
        }

        /// <summary>
        /// Returns whichever of the formatted minimum or maximum, each evaluated through Formula
        /// and followed by EU, is longer. On a tie it returns the minimum. With DecimalDigits 1, EU
        /// "V" and values 5 and 205, it returns "205.0V".
        /// </summary>
        public virtual string GetStandardDisplayString()
        {
            DoubleParser oParser = new DoubleParser();
            string first;
            string second;

            string expr = Formula.Trim() == "" ? "Me" : Formula;
            oParser.AddVariable("Me", MinValue);
            double valMin = oParser.Evaluate(expr);
            oParser.SetVariableValue("Me", MaxValue);
            double valMax = oParser.Evaluate(expr);

            first = System.String.Format(Format + this.EU, valMin);
            second = System.String.Format(Format + this.EU, valMax);

            return second.Length > first.Length ? second : first;
        }

        /// <summary>
        /// Builds a composite format for argument 0 with DecimalDigits zeros after a point. A value
        /// of 2 gives "{0:#0.00}", and a value of 0 gives "{0:#0}".
        /// </summary>
        public string Format
        {
            get
            {
                string f = "{0:#0";
                if (DecimalDigits > 0)
                {
                    f += ".";
                }
                f = f.PadRight(DecimalDigits + f.Length, '0');
                f += "}";
                return f;
            }
        }
        
        #region CreateDisplayEUs
        /// <summary>
        /// Starts from hmi.Root. Any exception from the walk, including the decimal-point error,
        /// surfaces as ApplicationException "EU Error".
        /// </summary>
        public static System.Collections.ArrayList CreateDisplayEUs(HMI hmi)
        {
            try
            {
                System.Collections.ArrayList list = new System.Collections.ArrayList();
                RecursiveCreateDisplayEUs(hmi.Root, ref list);
                return list;
            }
            catch
            {
                throw (new System.ApplicationException("EU Error"));
            }
        }

        /// <summary>
        /// Depth-first over exportable nodes only. Group nodes recurse, and the other nodes get a
        /// packed unit whose code is stored in node.eucode.
        /// </summary>
        public static void RecursiveCreateDisplayEUs(HMINodeGroup hmigroup, ref System.Collections.ArrayList array)
        {
            foreach (HMINode node in hmigroup.Nodes)
            {
                if (node.IsExportable())
                {
                    if (!(node is HMINodeGroup))
                    {
                        DisplayEU eu = CreateDisplayEU(node);
                        if (eu != null)
                        {
                            eu.CalcBuffer();
                            bool found = false;
                            // A linear scan compares each new buffer against every unit kept so
                            // far.
                            foreach (DisplayEU mydisplayeu in array)
                            {
                                if (CompareDisplayEUs(mydisplayeu, eu))
                                {
                                    node.eucode = mydisplayeu.UniqueCode;
                                    found = true;
                                    break;
                                }
                            }
                            if (!found)
                            {
                                // Codes are assigned in order of first appearance, starting at 16.
                                // The first distinct unit gets 16 and the second gets 17.
                                eu.UniqueCode = array.Count + 16;
                                array.Add(eu);
                                node.eucode = eu.UniqueCode;
                            }
                        }
                    }
                    else
                    {
                        RecursiveCreateDisplayEUs((HMINodeGroup)node, ref array);
                    }
                }
            }
        }

        /// <summary>
        /// Compares byte for byte over eu1's buffer length, which includes the checksum byte. Both
        /// buffers come from EU_LEN.
        /// </summary>
        public static bool CompareDisplayEUs(DisplayEU eu1, DisplayEU eu2)
        {
            for (int i = 0; i < eu1.m_buffer.Length; i++)
            {
                if (eu1.m_buffer[i] != eu2.m_buffer[i])
                {
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// Analog nodes supply the numeric settings, and digital nodes supply the two texts and the
        /// flags. Any other node yields null, which the caller skips.
        /// </summary>
        public static DisplayEU CreateDisplayEU(HMINode node)
        {
            DisplayEU eu = new DisplayEU();
            if (node is HMIAnalogNode)
            {
                HMIAnalogNode analognode = (HMIAnalogNode)node;
                eu.EU = analognode.EU;
                eu.MinValue = analognode.MinValue;
                eu.MaxValue = analognode.MaxValue;
                eu.Formula = analognode.Formula;
                eu.DecimalDigits = (byte)analognode.Digits;
                eu.Type = analognode.Type;
                eu.ModifyByReset = analognode.ModifyByReset;
                eu.RightAlign = analognode.RightAlign;
                return eu;
            }
            else if (node is HMIDigitalNode)
            {
                HMIDigitalNode digitalnode = (HMIDigitalNode)node;
                eu.ZeroText = digitalnode.ZeroText;
                eu.OneText = digitalnode.OneText;
                eu.ModifyByReset = digitalnode.ModifyByReset;
                eu.RightAlign = digitalnode.RightAlign;
                return eu;
            }
            return null;
        }
        #endregion

        #region GetBuffer
        /// <summary>
        /// Returns the block computed by the last CalcBuffer call.
        /// </summary>
        public byte[] GetBuffer()
        {
            return m_buffer;
        }
        #endregion

    }
}
