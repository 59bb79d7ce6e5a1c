/*
 * Builds the fixed-size byte records for HMI menu nodes and pools their display strings.
 * DisplayNode keeps one record in m_buffer. Its properties read and write bit fields and
 * little-endian addresses at fixed offsets, and SetVariable fills one 7-byte slot per variable.
 * CalcCheckSum must run last, after every field has been set. CompareTo sorts nodes by MyAddress.
 * StringAllocator joins strings into one null-separated pool, hands out their offsets, and
 * converts the pool to display bytes.
 */
using System;

namespace PLCSketch
{
	public class DisplayNode: IComparable
    {
        /// <summary>
        /// These are static fields, not constants. DisplayEU sizes its buffer from EU_LEN when it
        /// is constructed.
        /// </summary>
        public static uint NODES_ADDRESS = 0x0100;
        public static uint NODES_MAXLEN = 0xFFFF;
        public static uint NODES_LEN = 48;
        public static uint CFG_ADDRESS = 0;
        public static uint STRING_ADDRESS = 256 * 10;
        public static uint STRING_MAXLEN = 256 * 10;
        public static uint EU_ADDRESS = 0x0800;
        public static uint EU_MAXLEN = 22;
        public static uint EU_LEN = 34;

		public static uint CONTROLWORD1 = 0xA002;
        public static uint CONTROLWORD2 = 0xA002;
        /// <summary>
        /// Holds NODES_LEN minus 7 bytes, which is 41 with the defaults. The last byte is the
        /// checksum.
        /// </summary>
        internal byte[] m_buffer;
        public ushort MyAddress;
        public string String;


        public DisplayNode()
        {
            m_buffer = new byte[(int)DisplayNode.NODES_LEN - 7];
        }

        public enum Models
        {
            EXHMIPANEL01 = 0x01,
            EXHMIPANEL02 = 0x02,
            EXHMIPANEL10 = 0x10,
            EXHMIGRAPHICPANEL = 0x20,
        }

        public enum Sources
        {
            INTERNAL = 0,
            EZ80 = 1,
            MODULO = 2,
            MODBUS = 3,
        }


     
        /// <summary>
        /// Byte 0 is a flag byte. Bit 0 is the view type, where set means PAGELIST. Bits 1 to 4 are
        /// Parent, SXBrother, DXBrother and Children. Each setter clears its bit before setting it.
        /// </summary>
        public virtual HMINode.DisplayViewTypes DisplayViewType
        {
            get
            {
                int Bit = 0;
                int Byte = 0;
                if ((m_buffer[Byte] & (1 << Bit)) != 0)
                {
                    return (HMINode.DisplayViewTypes.PAGELIST);
                }
                return (HMINode.DisplayViewTypes.ITEMLIST);
            }
            set
            {
                int Bit = 0;
                int Byte = 0;
                m_buffer[Byte] &= (byte)~(1 << Bit);
                if (value == HMINode.DisplayViewTypes.PAGELIST)
                {
                    m_buffer[Byte] |= (byte)(1 << Bit);
                }
            }
        }
        public bool Parent
        {
            get
            {
                int Bit = 1;
                int Byte = 0;
                return ((m_buffer[Byte] & (1 << Bit)) != 0);
            }
            set
            {
                int Bit = 1;
                int Byte = 0;
                m_buffer[Byte] &= (byte)~(1 << Bit);
                if (value == true)
                {
                    m_buffer[Byte] |= (byte)(1 << Bit);
                }
            }
        }
        public bool SXBrother
        {
            get
            {
                int Bit = 2;
                int Byte = 0;
                return ((m_buffer[Byte] & (1 << Bit)) != 0);
            }
            set
            {
                int Bit = 2;
                int Byte = 0;
                m_buffer[Byte] &= (byte)~(1 << Bit);
                if (value == true)
                {
                    m_buffer[Byte] |= (byte)(1 << Bit);
                }
            }
        }
        public bool DXBrother
        {
            get
            {
                int Bit = 3;
                int Byte = 0;
                return ((m_buffer[Byte] & (1 << Bit)) != 0);
            }
            set
            {
                int Bit = 3;
                int Byte = 0;
                m_buffer[Byte] &= (byte)~(1 << Bit);
                if (value == true)
                {
                    m_buffer[Byte] |= (byte)(1 << Bit);
                }
            }
        }
        public bool Children
        {
            get
            {
                int Bit = 4;
                int Byte = 0;
                return ((m_buffer[Byte] & (1 << Bit)) != 0);
            }
            set
            {
                int Bit = 4;
                int Byte = 0;
                m_buffer[Byte] &= (byte)~(1 << Bit);
                if (value == true)
                {
                    m_buffer[Byte] |= (byte)(1 << Bit);
                }
            }
        }
        /// <summary>
        /// Bit 7 of byte 15 is the same bit that SetVariable writes for variable 0 from address bit
        /// 20.
        /// </summary>
        public bool IO
        {
            get
            {
                int Bit = 7;
                int Byte = 15;
                return ((m_buffer[Byte] & (1 << Bit)) != 0);
            }
            set
            {
                int Bit = 7;
                int Byte = 15;
                m_buffer[Byte] &= (byte)~(1 << Bit);
                if (value == true)
                {
                    m_buffer[Byte] |= (byte)(1 << Bit);
                }
            }
        }
        /// <summary>
        /// InternalVariable and DisplayVariables read and write the same bit, bit 3 of byte 11.
        /// </summary>
        public bool InternalVariable
        {
            get
            {
                int Bit = 3;
                int Byte = 11;
                return ((m_buffer[Byte] & (1 << Bit)) != 0);
            }
            set
            {
                int Bit = 3;
                int Byte = 11;
                m_buffer[Byte] &= (byte)~(1 << Bit);
                if (value == true)
                {
                    m_buffer[Byte] |= (byte)(1 << Bit);
                }
            }
        }

        /// <summary>
        /// Bytes 1 to 10 hold five ushort addresses in BitConverter byte order: parent, left
        /// brother, right brother, child and string.
        /// </summary>
        public virtual ushort ParentAddress
        {
            get
            {
                int Byte = 1;
                return (System.BitConverter.ToUInt16(m_buffer, Byte));
            }
            set
            {

                byte[] array;
                int Byte = 1;

                array = System.BitConverter.GetBytes(value);
                m_buffer[Byte] = array[0];
                m_buffer[Byte + 1] = array[1];
            }
        }
        public virtual ushort SXBrotherAddress
        {
            get
            {
                int Byte = 3;
                return (System.BitConverter.ToUInt16(m_buffer, Byte));
            }
            set
            {

                byte[] array;
                int Byte = 3;

                array = System.BitConverter.GetBytes(value);
                m_buffer[Byte] = array[0];
                m_buffer[Byte + 1] = array[1];
            }
        }
        public virtual ushort DXBrotherAddress
        {
            get
            {
                int Byte = 5;
                return (System.BitConverter.ToUInt16(m_buffer, Byte));
            }
            set
            {

                byte[] array;
                int Byte = 5;

                array = System.BitConverter.GetBytes(value);
                m_buffer[Byte] = array[0];
                m_buffer[Byte + 1] = array[1];
            }
        }
        public virtual ushort ChildAddress
        {
            get
            {
                int Byte = 7;
                return (System.BitConverter.ToUInt16(m_buffer, Byte));
            }
            set
            {

                byte[] array;
                int Byte = 7;

                array = System.BitConverter.GetBytes(value);
                m_buffer[Byte] = array[0];
                m_buffer[Byte + 1] = array[1];
            }
        }
        public virtual ushort StringAddress
        {
            get
            {
                int Byte = 9;
                return (System.BitConverter.ToUInt16(m_buffer, Byte));
            }
            set
            {

                byte[] array;
                int Byte = 9;


                array = System.BitConverter.GetBytes(value);
                m_buffer[Byte] = array[0];
                m_buffer[Byte + 1] = array[1];
            }
        }
        /// <summary>
        /// Low three bits of byte 11. Values above 4 clear the field to 0 instead of being stored.
        /// </summary>
        public virtual byte Variables
        {
            get
            {
                int Byte = 11;
                return ((byte)(m_buffer[Byte] & (0x07)));
            }
            set
            {
                int Byte = 11;
                m_buffer[Byte] &= 0xF8;
                if (value >= 0 && value <= 4)
                {
                    m_buffer[Byte] |= value;
                }
            }
        }
        public bool DisplayVariables
        {
            get
            {
                int Bit = 3;
                int Byte = 11;
                return ((m_buffer[Byte] & (1 << Bit)) != 0);
            }
            set
            {
                int Bit = 3;
                int Byte = 11;
                m_buffer[Byte] &= (byte)~(1 << Bit);
                if (value == true)
                {
                    m_buffer[Byte] |= (byte)(1 << Bit);
                }
            }
        }

        /// <summary>
        /// Fills the 7-byte slot of variable n, starting at byte 12 plus 7·n. Slot 3 ends at byte
        /// 39, just before the checksum.
        /// </summary>
        public virtual void SetVariable(int n, RalroVio.Controls.Pin.Types type, Sources source, int code, int address, int len, int mask, int eucode, HMI.AccessRights access, int displayposition, int extradata)
        {
            int Byte = 12 + n * 7;
            int Bit = (4 + n);
            int Bit2 = 7;

            // The writeable flag for variable n is bit 4+n of byte 11.
            m_buffer[11] &= (byte)~(1 << Bit);
            if ((access & HMI.AccessRights.WRITEABLE) == HMI.AccessRights.WRITEABLE)
            {
                m_buffer[11] |= (byte)(1 << Bit);
            }


            // A code of 0 forces the variable to the internal source and sets the node-wide bit 3
            // of byte 11.
            if (code == 0)
            {
                m_buffer[11] |= 1 << 3;
                source = DisplayNode.Sources.INTERNAL;
            }


            m_buffer[Byte] = (byte)code;

            // Only 21 address bits are stored. For 0x123456, bytes +1 and +2 hold 0x56 and 0x34.
            // The low nibble of +3 holds 0x2, and bit 7 of +3 is set because address bit 20 is 1.
            // Bits 4 to 6 of +3 take the low three bits of extradata.
            byte[] array = System.BitConverter.GetBytes(address & 0x000FFFFF);
            m_buffer[Byte + 1] = array[0];
            m_buffer[Byte + 2] = array[1];
            m_buffer[Byte + 3] = (byte)(array[2] & 0x0F);
            m_buffer[Byte + 3] |= (byte)((extradata & 0x07) << 4);
            // The EU code and the display position keep only 6 bits, so values up to 63 survive.
            m_buffer[Byte + 5] = (byte)(eucode & 0x3F);
            m_buffer[Byte + 6] = (byte)(displayposition & 0x3F);




            if ((address & 0x00100000) == 0x00100000)
            {
                m_buffer[Byte + 3] |= (byte)(1 << Bit2);
            }
            // Byte +4 holds the mask for VARTAG, with bit 6 of +6 marking it. For integer types
            // and VARASCII it holds the length. Other types leave +4 untouched.
            switch (type)
            {
                case RalroVio.Controls.Pin.Types.VARTAG:
                    m_buffer[Byte + 6] |= 64;
                    m_buffer[Byte + 4] = (byte)mask;
            
                   break;

                case RalroVio.Controls.Pin.Types.UCHAR:
                case RalroVio.Controls.Pin.Types.UINT:
                case RalroVio.Controls.Pin.Types.UDINT:
                case RalroVio.Controls.Pin.Types.ULINT:
                case RalroVio.Controls.Pin.Types.SINT:
                case RalroVio.Controls.Pin.Types.INT:
                case RalroVio.Controls.Pin.Types.DINT:
                case RalroVio.Controls.Pin.Types.LINT:
                    m_buffer[Byte + 4] = (byte)(len);
                    break;

                case RalroVio.Controls.Pin.Types.VARASCII:
                    m_buffer[Byte + 4] = (byte)(len);
                    break;
            }

            // The internal bit is per node. An INTERNAL source sets it and EZ80 clears it, so the
            // last such call decides it. MODULO and MODBUS leave it as it is.
            if (source != Sources.INTERNAL)
            {
                if (source == Sources.EZ80)
                {
                    InternalVariable = false;
                    m_buffer[Byte + 5] |= 0x0;
                }
            }
            else
            {
                InternalVariable = true;
            }



        }
        /// <summary>
        /// Uses the same scheme as DisplayEU: start at 170, add all bytes but the last, and store
        /// the low byte of the sum in the last byte.
        /// </summary>
        public virtual void CalcCheckSum()
        {
            int Sum = 170;

            for (int i = 0; i < m_buffer.Length - 1; i++)
            {
                Sum += m_buffer[i];
            }
            m_buffer[m_buffer.Length - 1] = (byte)(Sum);
        }

        /// <summary>
        /// Orders nodes by MyAddress. obj must be a DisplayNode, or the cast throws.
        /// </summary>
        public int CompareTo(object obj)
        {
            if (MyAddress > ((DisplayNode)obj).MyAddress)
            {
                return (1);
            }
            if (MyAddress == ((DisplayNode)obj).MyAddress)
            {
                return (0);
            }
            return (-1);
        }
	}

    /// <summary>
    /// Keeps every string in one pool, each followed by '\0'. AddString returns offsets into that
    /// pool, and GetBuffer converts the whole pool at once.
    /// </summary>
    public class StringAllocator
    {
        private string m_string;

        public StringAllocator()
        {
            m_string = "";
        }
        public void Clear()
        {
            m_string = "";
        }

        /// <summary>
        /// newpanel selects the conversion, which differs only in how character 176 is mapped.
        /// </summary>
        public byte[] GetBuffer(bool newpanel)
        {
            if(!newpanel)
            {
                return ConvertToDisplayBufferChars(m_string);
            }
            else
            {
                return ConvertToDisplayBufferChars2(m_string);
            }
            
        }
        /// <summary>
        /// Produces one byte per character. Codes 32 to 125 are copied, 176 becomes 223, NUL stays
        /// 0, and anything else becomes a space.
        /// </summary>
        public static byte[] ConvertToDisplayBufferChars(string s)
        {
            byte[] buffer = new byte[s.Length];
            for (int i = 0; i < s.Length; i++)
            {
                if (s[i] >= (char)32 && s[i] <= (char)125)
                {
                    buffer[i] = (byte)(s[i]);
                }
                else if (s[i] == (char)176)
                {
                    buffer[i] = 223;
                }
                else if (s[i] == 0)
                {
                    buffer[i] = 0;
                }
                else
                {
                    buffer[i] = 32;
                }
            }
            return buffer;
        }

        //for new panels
        public static byte[] ConvertToDisplayBufferChars2(string s)
        {
            // Same mapping as ConvertToDisplayBufferChars, except that character 176 becomes 0.
            byte[] buffer = new byte[s.Length];
            for (int i = 0; i < s.Length; i++)
            {
                if (s[i] >= (char)32 && s[i] <= (char)125)
                {
                    buffer[i] = (byte)(s[i]);
                }
                else if (s[i] == (char)176)
                {
                    buffer[i] = 0;
                }
                else if (s[i] == 0)
                {
                    buffer[i] = 0;
                }
                else
                {
                    buffer[i] = 32;
                }
            }
            return buffer;
        }

        /// <summary>
        /// Returns offset of string
        /// </summary>
        /// <param name="str"></param>
        /// <returns>Returns offset of string</returns>
        public ushort AddString(string str)
        {
            
            // The ordinal search for str plus '\0' also matches the tail of a longer entry. After
            // "abc" is added, "bc" returns offset 1 without growing the pool. Offsets past 65535
            // wrap in the ushort cast.
            int pos = m_string.IndexOf(str + '\0', StringComparison.Ordinal);
            if (pos == -1)
            {
                pos = m_string.Length;
                m_string = m_string + str + '\0';
            }
            return ((ushort)(pos));
        }
    }
}
