/*
 * Keeps the per-transaction state of asynchronous OPC reads and writes, and describes the tags of
 * a namespace and stores them as XML. Each async action sizes its parallel arrays to its element
 * count, and IsCompleted reports when every slot has been marked done. The element classes hold a
 * tag's protocol, node, address and length, and the analog class works out its length from its
 * native data type. OPCNetNamespace is loaded from and saved to XML, and Load rebuilds an index
 * keyed by ItemID.
 */
using System;
using System.Xml.Serialization;
using System.Collections.Generic;
using System.IO;
using SelriVo.IO.Drivers;
using SelriVo.IO.Drivers.Protocols;
using System.Runtime.Serialization.Formatters.Binary;
using System.Runtime.Serialization.Formatters;

namespace SelriVo.IO.OPCNet
{
    /// <summary>
    /// Base of one async transaction; IDs, ServerHandles and Performed are created with
    /// Elements.Length slots, so index i in each array refers to the same element.
    /// </summary>
    internal abstract class OPCNetAsyncAction
    {
        internal int[] IDs;
        internal int[] ServerHandles;
        internal OPCNetGroup Group { get; private set; }
        internal SelriVo.IO.OPCNet.Namespace.OPCNetElement[] Elements { get; set; }
        internal int TransactionID { get; private set; }
        internal bool[] Performed { get; set; }

        internal OPCNetAsyncAction(OPCNetGroup group, int transactionID,Namespace.OPCNetElement[] elements)
        {
            this.TransactionID = transactionID;
            this.Elements = elements;
            Performed = new bool[Elements.Length];
            ServerHandles = new int[Elements.Length];
            Group = group;
            IDs = new int[Elements.Length];
        }

        /// <summary>
        /// Linear scan that returns the index of the first slot whose ID equals id, or -1 if none
        /// does; for example, IDs {7,9,9} and id 9 give 1.
        /// </summary>
        internal int Contains(int id)
        {
            int i=-1;
            for (int cnt = 0; cnt < IDs.Length; cnt++)
            {
                if (IDs[cnt] == id)
                {
                    i = cnt;
                    break;
                }
            }
            return i;
        }

        /// <summary>
        /// Walks IDs.Length slots, which matches Performed's length from the constructor, and
        /// returns false at the first unperformed slot; an action with zero elements counts as
        /// completed at once.
        /// </summary>
        internal bool IsCompleted()
        {
            for (int i = 0; i < IDs.Length; i++)
            {
                if (!Performed[i])
                    return false;
            }
            return true;
        }

    }


    /// <summary>
    /// Adds one write result slot per element, allocated after the base constructor has set
    /// Elements.
    /// </summary>
    internal  class OPCNetWriteAsyncAction : OPCNetAsyncAction
    {
        internal OPCNetWriteResult[] Results { get; set; }
        internal OPCNetWriteAsyncAction(OPCNetGroup group, int transactionID, Namespace.OPCNetElement[] elements) : base(group,transactionID,elements)
        {
            Results = new OPCNetWriteResult[Elements.Length];
        }
    }

    internal class OPCNetReadAsyncAction : OPCNetAsyncAction
    {
        /// <summary>
        /// Stored as passed in, without a copy.
        /// </summary>
        internal OPCNetTypeCode[] RequestedDataTypes;
        internal OPCNetReadResult[] Results { get; set; }
        internal object[] Values { get; set; }
        internal Quality[] Qualities { get; set; }
        internal DateTime[] Timestamps { get; set; }

        /// <summary>
        /// Results, Values, Qualities and Timestamps are parallel arrays, one slot per element,
        /// indexed like the base arrays.
        /// </summary>
        internal OPCNetReadAsyncAction(OPCNetGroup group, int transactionID, Namespace.OPCNetElement[] elements, OPCNetTypeCode[] requesteddatatypes)
            : base(group,transactionID, elements)
        {
            Results = new OPCNetReadResult[Elements.Length];
            Values = new object[Elements.Length];
            Qualities = new Quality[Elements.Length];
            Timestamps = new DateTime[Elements.Length];

            RequestedDataTypes = requesteddatatypes;

            // Array.Clone makes a new array that holds the same element objects, so the length
            // seen by the base constructor still holds.
            this.Elements = (Namespace.OPCNetElement[])elements.Clone();
        }
    }


}


namespace SelriVo.IO.OPCNet.Namespace
{
    /// <summary>
    /// Describes one tag: where it lives (Protocol, Node, Address), how many protocol symbols it
    /// spans (Len), and how it is polled.
    /// </summary>
    public abstract class OPCNetElement :ICloneable
    {
        public string ItemID { get; set; }
        public string Description { get; set; }
        public OPCNetTypeCode CanonicalDataType { get; set; }
        public Protocols Protocol { get; set; }
        public byte Node { get; set; }
        public string Address { get; set; }
        public int UpdateRate { get; set; }
        public int Len { get; set; }
        public bool Readonly { get; set; }
        public bool TrendEnabled { get; set; }

        public int ProtocolFlags { get; set; }

        /// <summary>
        /// Text of ItemID before its first colon; for example, "Line1:Temp" gives "Line1". Without
        /// a colon, IndexOf returns -1 and Substring throws ArgumentOutOfRangeException.
        /// </summary>
        internal string ChannelID
        {
            get
            {
                int i = ItemID.IndexOf(":");
                return ItemID.Substring(0, i);
            }
        }

        /// <summary>
        /// Defaults for a new tag; the Address is a six-digit hex string, which the analog length
        /// calculation parses with base 16.
        /// </summary>
        public OPCNetElement()
        {
            ItemID = "";
            Description = "";
            TrendEnabled = true;
            Node = 1;
            Address = "000000";
            UpdateRate = 1000;
            Protocol = Protocols.EZ80_MODBUS;
        }

        /// <summary>
        /// Address is a string, so the X6 format has no effect and the address is written as
        /// stored.
        /// </summary>
        public override string ToString()
        {
            return string.Format("{0} {1:X6} {2}", ItemID, Address, Len);
        }

        /// <summary>
        /// Makes a deep copy by XML round trip of the runtime type, so subclass properties are
        /// kept. The type needs a public parameterless constructor, and only public read/write
        /// properties survive the copy. The stream is closed even when serialization throws.
        /// </summary>
        public object Clone()
        {
            MemoryStream stream = null ;
            try
            {
                stream = new MemoryStream();
                XmlSerializer ser = new XmlSerializer(this.GetType());
                ser.Serialize(stream, this);
                stream.Flush();
                stream.Position = 0;
                return ser.Deserialize(stream);
            }
            finally
            {
                if (stream != null)
                    stream.Close();
            }
        }

    }


    public class OPCNetAnalogElement : OPCNetElement
    {
        private OPCNetTypeCode m_nativeDataType;
        /// <summary>
        /// Formula and InvFormula default to empty strings; Format is a composite format string
        /// such as "{0}".
        /// </summary>
        public string Formula { get; set; }
        public string InvFormula { get; set; }
        public string Format { get; set; }
        public string UM { get; set; }
        public double Min { get; set; }
        public double Max { get; set; }
        public double Deadband { get; set; }

        /// <summary>
        /// Setting the type also sets Len in protocol symbols: the byte size divided by the symbol
        /// length that ProtocolDataLen gives for this protocol and address. For example, Int32 with
        /// 2-byte symbols gives Len 2, and with 1-byte symbols gives 4. Byte and SByte always give
        /// 1, and the 24-bit types always give 3. Any other type leaves Len unchanged.
        /// </summary>
        public OPCNetTypeCode NativeDataType
        {
            get { return m_nativeDataType; }
            set
            {
                m_nativeDataType = value;
                // Computed before any type check, so Address must parse as hex for every type, or
                // Convert.ToInt32 throws FormatException.
                int sym_len = SelriVo.IO.Drivers.Protocols.Protocol.ProtocolDataLen(Protocol,Convert.ToInt32(Address,16));
                if  (m_nativeDataType==OPCNetTypeCode.Byte)
                {
                    m_nativeDataType = value;
                    Len = 1;
                    return;
                }
                if (m_nativeDataType == OPCNetTypeCode.SByte)
                {
                    m_nativeDataType = value;
                    Len = 1;
                    return;
                }
                if (m_nativeDataType == OPCNetTypeCode.Int16)
                {
                    m_nativeDataType = value;
                    Len = 2 / sym_len;
                    return;
                }
                if (m_nativeDataType == OPCNetTypeCode.UInt16)
                {
                    m_nativeDataType = value;
                    Len = 2 / sym_len;
                    return;
                }
                if (m_nativeDataType == OPCNetTypeCode.Int24)
                {
                    m_nativeDataType = value;
                    Len = 3;
                    return;
                }
                if (m_nativeDataType == OPCNetTypeCode.UInt24)
                {
                    m_nativeDataType = value;
                    Len = 3;
                    return;
                }
                if (m_nativeDataType == OPCNetTypeCode.Int32)
                {
                    m_nativeDataType = value;
                    Len = 4 / sym_len;
                    return;
                }
                if (m_nativeDataType == OPCNetTypeCode.UInt32)
                {
                    m_nativeDataType = value;
                    Len = 4 / sym_len;
                    return;
                }
                if (m_nativeDataType == OPCNetTypeCode.Int64)
                {
                    m_nativeDataType = value;
                    Len = 8 / sym_len;
                    return;
                }
                if (m_nativeDataType == OPCNetTypeCode.UInt64)
                {
                    m_nativeDataType = value;
                    Len = 8 / sym_len;
                    return;
                }
                if (m_nativeDataType == OPCNetTypeCode.Single)
                {
                    m_nativeDataType = value;
                    Len = 4 / sym_len;
                    return;
                }
                if (m_nativeDataType == OPCNetTypeCode.Double)
                {
                    m_nativeDataType = value;
                    Len = 8 / sym_len;
                    return;
                }
            }
        }

        /// <summary>
        /// The base constructor has already run, so the Int16 setter uses the default protocol and
        /// address "000000" to compute the first Len.
        /// </summary>
        public OPCNetAnalogElement()
        {
            NativeDataType = OPCNetTypeCode.Int16;
            CanonicalDataType = OPCNetTypeCode.Double;
            Formula = "";
            InvFormula = "";
            Format = "{0}";
            UM = "";
            Min = -100000.0;
            Max = 100000.0;
            Deadband = 0;
        }

        /// <summary>
        /// Checks the longest pattern first because "0.0000" also contains "0.000" and "0.00". For
        /// example, Format "{0:0.00}" gives "0.00", and a format with none of the patterns gives
        /// "0".
        /// </summary>
        public string GetTrendFormat()
        {
            if (Format.Contains("0.0000"))
                return "0.0000";
            if (Format.Contains("0.000"))
                return "0.000";
            if (Format.Contains("0.00"))
                return "0.00";
            if (Format.Contains("0.0"))
                return "0.0";
            return "0";
        }
    }

    /// <summary>
    /// Boolean tag whose Len is fixed at one symbol; Bit defaults to 0.
    /// </summary>
    public class OPCNetDigitalElement : OPCNetElement
    {
        public int Bit { get; set; }
        public string OneText { get; set; }
        public string ZeroText { get; set; }

        public OPCNetDigitalElement()
        {
            CanonicalDataType = OPCNetTypeCode.Boolean;
            Bit = 0;
            OneText = "1";
            ZeroText = "0";
            Len = 1;
        }
    }

    /// <summary>
    /// Raw byte-array tag starting at one symbol, excluded from trending by default.
    /// </summary>
    public class OPCNetBufferElement : OPCNetElement
    {
        public OPCNetBufferElement()
        {
            CanonicalDataType = OPCNetTypeCode.ByteArray;
            Len = 1;
            TrendEnabled = false;
        }
    }
    /// <summary>
    /// DateTime tag that spans eight symbols and is excluded from trending by default.
    /// </summary>
    public class OPCNetDateTimeElement : OPCNetElement
    {
        public OPCNetDateTimeElement()
        {
            CanonicalDataType = OPCNetTypeCode.DateTime;
            Len = 8;
            TrendEnabled = false;
        }
    }
    
    public class OPCNetNamespace
    {
        public string ChannelName { get; set; }
        /// <summary>
        /// One XmlArrayItem per subclass lets the serializer write and read each item under its own
        /// element name, so a loaded item keeps its concrete type.
        /// </summary>
        [XmlArray("Items"),
        XmlArrayItem("OPCNetElement",typeof(OPCNetElement)),
        XmlArrayItem("OPCNetAnalogElement", typeof(OPCNetAnalogElement)),
        XmlArrayItem("OPCNetDigitalElement", typeof(OPCNetDigitalElement)),
        XmlArrayItem("OPCNetBufferElement", typeof(OPCNetBufferElement)),
        XmlArrayItem("OPCNetDateTimeElement", typeof(OPCNetDateTimeElement))]
        public List<OPCNetElement> Items { get; set; }

        /// <summary>
        /// Not serialized; only Load fills it, so a namespace built in code has an empty index
        /// until it is loaded.
        /// </summary>
        [XmlIgnore]
        internal Dictionary<string, OPCNetElement> DictionaryItems { get; set; }
        
        public OPCNetNamespace()
        {
            Items = new List<OPCNetElement>();
            DictionaryItems = new Dictionary<string, OPCNetElement>();
        }

        /// <summary>
        /// Deserializes the file, then rebuilds DictionaryItems from Items. Dictionary.Add throws
        /// ArgumentException on a repeated ItemID, which is caught, so the first item with that ID
        /// is the one indexed while Items keeps all of them. The file stream is closed on every
        /// path.
        /// </summary>
        public static OPCNetNamespace Load(string filename)
        {
            OPCNetNamespace nspace = null;
            FileStream stream = null;
            try
            {
                stream = new FileStream(filename, FileMode.Open, FileAccess.Read);
                XmlSerializer ser = new XmlSerializer(typeof(OPCNetNamespace));
                nspace = ser.Deserialize(stream) as OPCNetNamespace;
                // The deserializer runs the constructor, so the index starts empty; clearing it
                // keeps the rebuild from depending on that.
                nspace.DictionaryItems.Clear();
                foreach (OPCNetElement itm in nspace.Items)
                {
                    try
                    {
                        nspace.DictionaryItems.Add(itm.ItemID, itm);
                    }
                    catch (ArgumentException)
                    {
                    }
                }
                return nspace;
            }
            catch(Exception ex)
            {
                throw ex;
            }
            finally
            {
                if (stream != null)
                    stream.Close();
            }
        }

        /// <summary>
        /// FileMode.Create replaces any existing file, and the serializer uses the runtime type of
        /// the namespace passed in.
        /// </summary>
        public static void Save(string filename, OPCNetNamespace namespacetosave)
        {
            FileStream stream=null;
            try
            {
                stream = new FileStream(filename, FileMode.Create, FileAccess.Write);
                XmlSerializer ser = new XmlSerializer(namespacetosave.GetType());
                ser.Serialize(stream, namespacetosave);
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                if (stream != null)
                    stream.Close();
            }
        }

        /// <summary>
        /// Writes at the stream's current position and leaves the stream open and unrewound, so the
        /// caller keeps ownership of it.
        /// </summary>
        public static void Save(Stream stream, OPCNetNamespace namespacetosave)
        {
            try
            {
                XmlSerializer ser = new XmlSerializer(namespacetosave.GetType());
                ser.Serialize(stream, namespacetosave);
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }
    }
}
