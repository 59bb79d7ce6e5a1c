using System;
using System.Collections;
using RalroVio.Controls;

namespace PLCSketch
{
    /// <summary>
    /// Operator-panel EU (used by OperatorPanel.CreatePanelEUs, PanelCompiler, VariablesNode).
    /// The numeric EU is DisplayEU's 34-byte block; the binary, enum and date-time blocks follow the
    /// same frame (byte 0 type in the low nibble and width in the high one, byte 1 flags, checksum last),
    /// with type codes 9..11 and field offsets of their own.
    /// </summary>
    public class PanelEU : DisplayEU
    {
        public bool Cyclic;

        public PanelEU()
        {
            m_buffer = new byte[(int)OperatorPanel.EU_LEN];
        }

        protected void Frame(int type, int width)
        {
            Array.Clear(m_buffer, 0, m_buffer.Length);
            m_buffer[0] = (byte)(type | (Math.Min(width, 15) << 4));
            m_buffer[1] = (byte)((ModifyByReset ? 1 : 0) | (RightAlign ? 2 : 0) | (Cyclic ? 4 : 0));
        }

        protected void Put(int offset, int value)
        {
            Array.Copy(BitConverter.GetBytes(value), 0, m_buffer, offset, 4);
        }

        protected void Seal()
        {
            int checksum = 170;
            for (int i = 0; i <= m_buffer.Length - 2; i++)
                checksum += m_buffer[i];
            m_buffer[m_buffer.Length - 1] = (byte)checksum;
        }

        public override void CalcBuffer()
        {
            base.CalcBuffer();
            if (Cyclic)
            {
                m_buffer[1] |= 4;
                Seal();
            }
        }

        /// <summary>
        /// Gives each variable of the menu that has no standard EU (code over 7) the code of an EU
        /// made from its format; equal EUs are listed once, after the standard ones.
        /// </summary>
        public static void RecursiveCreatePanelEUs(BaseNode node, ref ArrayList list)
        {
            if (node == null) return;
            if (node is VariablesNode)
            {
                foreach (PanelVariable v in ((VariablesNode)node).Variables)
                {
                    if (v.EUCode <= 7) continue;
                    PanelEU eu = CreatePanelEU(v);
                    eu.CalcBuffer();
                    PanelEU same = null;
                    foreach (PanelEU e in list)
                        if (e.UniqueCode > 7 && CompareDisplayEUs(e, eu)) { same = e; break; }
                    if (same == null)
                    {
                        eu.UniqueCode = list.Count;
                        eu.CalcBuffer();
                        list.Add(eu);
                        same = eu;
                    }
                    v.EUCode = (byte)same.UniqueCode;
                }
            }
            foreach (BaseNode child in node.Nodes)
                RecursiveCreatePanelEUs(child, ref list);
        }

        static PanelEU CreatePanelEU(PanelVariable v)
        {
            PanelEU eu;
            if (v.EnumMode)
            {
                PanelEUEnum en = new PanelEUEnum();
                en.EnumStrings.AddRange(v.EnumStrings.Split(new char[] { ';', ',', '\n' }, StringSplitOptions.RemoveEmptyEntries));
                eu = en;
            }
            else if (v.BinaryFormat)
            {
                PanelEUBinary bin = new PanelEUBinary();
                bin.Base = v.Base;
                eu = bin;
            }
            else
            {
                eu = new PanelEU();
                eu.EU = v.EU;
                eu.Formula = v.Formula;
                eu.DecimalDigits = (byte)v.Digits;
                eu.ZeroText = v.ZeroText;
                eu.OneText = v.OneText;
            }
            eu.Type = v.Type;
            eu.MinValue = v.MinValue;
            eu.MaxValue = v.MaxValue;
            eu.Increment = v.IncDecValue;
            eu.Cyclic = v.CyclicMode;
            eu.ModifyByReset = v.ModifyByReset;
            eu.RightAlign = v.RightAlign;
            return eu;
        }
    }

    /// <summary>Integer shown in a base (10, 16, 2), optionally padded with zeros.</summary>
    public class PanelEUBinary : PanelEU
    {
        public byte Base = 10;
        public bool Padding;

        public override void CalcBuffer()
        {
            Frame(9, GetStandardDisplayString().Length);
            Put(2, (int)MinValue);
            Put(6, (int)MaxValue);
            Put(10, (int)Increment);
            m_buffer[14] = Base;
            m_buffer[15] = (byte)(Padding ? 1 : 0);
            Seal();
        }

        public override string GetStandardDisplayString()
        {
            // Base 255 is text (a password), one character a byte of the type, as PanelVariable shows it.
            if (Base == byte.MaxValue) return "".PadLeft(Pin.TypeLen[(int)Type], 'A');
            string s = Convert.ToString((long)MaxValue, Base);
            return Padding ? s : Convert.ToString((long)MinValue, Base).Length > s.Length ? Convert.ToString((long)MinValue, Base) : s;
        }
    }

    /// <summary>Values MinValue..MaxValue shown as the texts of EnumStrings.</summary>
    public class PanelEUEnum : PanelEU
    {
        public ArrayList EnumStrings = new ArrayList();

        public override void CalcBuffer()
        {
            int width = GetStandardDisplayString().Length;
            Frame(10, width);
            m_buffer[2] = (byte)MinValue;
            m_buffer[3] = (byte)MaxValue;
            m_buffer[4] = (byte)EnumStrings.Count;
            int o = 5;
            foreach (string s in EnumStrings)
            {
                byte[] chars = StringAllocator.ConvertToDisplayBufferChars(s.PadRight(width).Substring(0, width));
                if (o + chars.Length > m_buffer.Length - 1) break;
                Array.Copy(chars, 0, m_buffer, o, chars.Length);
                o += chars.Length;
            }
            Seal();
        }

        public override string GetStandardDisplayString()
        {
            string longest = "";
            foreach (string s in EnumStrings)
                if (s.Length > longest.Length) longest = s;
            return longest;
        }
    }

    /// <summary>Date and time read from the clock bytes (FormatType) and shown as StringType.</summary>
    public class PanelEUDateTime : PanelEU
    {
        public enum FormatTypes { ssmmhhGGMMYY }
        public enum StringTypes { GGMMYYhhmmss, GGMMYYhhmm }

        public FormatTypes FormatType;
        public StringTypes StringType;

        public override void CalcBuffer()
        {
            Frame(11, GetStandardDisplayString().Length);
            m_buffer[2] = (byte)FormatType;
            m_buffer[3] = (byte)StringType;
            Seal();
        }

        public override string GetStandardDisplayString()
        {
            return StringType == StringTypes.GGMMYYhhmm ? "00/00/00 00:00" : "00/00/00 00:00:00";
        }
    }
}
