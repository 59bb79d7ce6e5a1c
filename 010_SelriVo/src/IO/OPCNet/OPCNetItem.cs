/*
 * Binds one item to a namespace element and converts between that element's raw device bytes and
 * typed values. On the read path StoreData takes the item's slice out of a shared cache block and
 * reorders its bytes with GetFromPrimitiveBuffer. It scales analog readings through an optional
 * formula, checks them against Min and Max, and stages value, quality and timestamp; IsChanged
 * compares that staged set with the committed one and UpdateToNewValue commits it.
 * GetDataFromBuffer decodes a standalone buffer the same way, ConvertValueTo recasts a committed
 * value to a requested type, and GetItemBuffer and GetDigitalItemValue turn a client value into
 * bytes or a true/false for writing. Activation and removal adjust reference counts on the shared
 * cache item and pause its reads once no active item uses it.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Globalization;
using SelriVo.IO.OPCNet.Namespace;
using SelriVo.IO.OPCNet;
using SelriVo.IO;
using SelriVo.IO.Drivers.Protocols;


namespace SelriVo.IO.OPCNet
{
    /// <summary>
    /// Keeps a committed value, quality and timestamp beside a staged copy of each; most
    /// descriptive properties read through NamespaceElement on every access and fall back to fixed
    /// defaults when it is null.
    /// </summary>
    public class OPCNetItem
    {
        /// <summary>
        /// The status tests mask with Quality.Good: every bit of it set means good, none of them
        /// set means bad, and a masked result equal to Quality.Uncertain means uncertain.
        /// </summary>
        public static bool QualityIsGood(Quality quality) { return (((quality & Quality.Good) == Quality.Good)); }
        public static bool QualityIsBad(Quality quality) { return (((quality & Quality.Good) == 0)); }
        public static bool QualityIsUncertain(Quality quality) { return (((quality & Quality.Good) == Quality.Uncertain)); }
        /// <summary>
        /// These two match exactly the combination that StoreData and GetDataFromBuffer assign when
        /// a scaled reading is above Max or below Min: Uncertain plus ConfigError, SensorFailure
        /// and the high or low limit flag. The sub-status is masked with SubStatusLimMask before
        /// the comparison.
        /// </summary>
        public static bool QualityIsOutOffLimitsHi(Quality quality) { return (QualityIsUncertain(quality) && ((quality & Quality.SubStatusLimMask) == (Quality.ConfigError | Quality.SensorFailure | Quality.OPCLimitHigh))); }
        public static bool QualityIsOutOffLimitsLow(Quality quality) { return (QualityIsUncertain(quality) && ((quality & Quality.SubStatusLimMask) == (Quality.ConfigError | Quality.SensorFailure | Quality.OPCLimitLow))); }
        /// <summary>
        /// 0x3C &amp; 0x20 is 0x20, so besides being bad the quality only needs bit 0x20 set for
        /// this test to pass.
        /// </summary>
        public static bool QualityIsWaitingForInitialData(Quality quality) { return (QualityIsBad(quality) && ((((short)quality) & 0x3C & 0x20) == 0x20)); }
        /// <summary>
        /// Assigned by the constructor and not changed anywhere else in this class.
        /// </summary>
        public string ItemID { get; private set; }
        /// <summary>
        /// Reads through NamespaceElement on every access, like the other element-backed properties
        /// below, so replacing that field changes all of them together; with no element it gives
        /// null.
        /// </summary>
        internal string ChannelID
        {
            get
            {
                if (NamespaceElement != null)
                    return NamespaceElement.ChannelID;
                return null;
            }
        }

        /// <summary>
        /// StoreData converts decoded readings into this type before staging them, and
        /// RequestedDataValue compares RequestedDataType against it; an item with no element
        /// reports Empty.
        /// </summary>
        public OPCNetTypeCode CanonicalDataType
        {
            get
            {
                if (NamespaceElement != null)
                    return NamespaceElement.CanonicalDataType;
                return OPCNetTypeCode.Empty;
            }
        }


        /// <summary>
        /// With no element the item reports true.
        /// </summary>
        public bool ReadOnly
        {
            get
            {
                if (NamespaceElement != null)
                    return NamespaceElement.Readonly;
                return true;
            }
        }
        /// <summary>
        /// Target type for RequestedDataValue; when it equals CanonicalDataType the committed value
        /// is handed back unchanged.
        /// </summary>
        public OPCNetTypeCode RequestedDataType { get; set; }
        /// <summary>
        /// Configured rate from the element, 1000 with no element. CurrentUpdateRate is a separate
        /// value set by callers, and only that one can change the shared cache's rate.
        /// </summary>
        public int UpdateRate
        {
            get
            {
                if (NamespaceElement != null)
                    return NamespaceElement.UpdateRate;
                return 1000;
            }
        }
        private int m_currentupdaterate;
        public int CurrentUpdateRate
        {
            // The item keeps the value it was given even when the cache is not touched.
            set
            {
                m_currentupdaterate = value;
                // Cache is tested again inside the lock because RemoveNotLocked sets it to null;
                // the outer test only avoids taking the lock when there is nothing to update.
                if (Server != null && Cache != null)
                {
                    lock (Server.groupslocker)
                    {
                        if (Cache != null)
                        {
                            // The shared cache rate only moves down here and never below
                            // OPCNetServer.MAX_ITEMUPDATERATE. With the cache at 1000 and a value
                            // of 250, it becomes 250, or the constant if that is larger; a value
                            // of 1000 or more leaves it as it is. Raising one item's rate
                            // therefore never slows the cache for the other items on it.
                            if (Cache.UpdateRate > value)
                                Cache.UpdateRate = Math.Max(value, OPCNetServer.MAX_ITEMUPDATERATE);
                        }
                    }
                }
            }
            get { return m_currentupdaterate; }
        }
        /// <summary>
        /// 0 with no element.
        /// </summary>
        public int Node
        {
            get
            {
                if (NamespaceElement != null)
                    return NamespaceElement.Node;
                return 0;
            }
        }
        public int Address
        {
            get
            {
                // The element keeps the address as hexadecimal text, so "1A" gives 26. Text that
                // is not hex makes Convert.ToInt32 throw FormatException, which this getter lets
                // through.
                if (NamespaceElement != null)
                    return Convert.ToInt32(NamespaceElement.Address, 16);
                return 0;
            }
        }
        /// <summary>
        /// Size of the item in address units: GetItemBuffer pads analog writes to Len times the
        /// protocol's bytes per unit, while buffer and date decoding copy Len bytes.
        /// </summary>
        public int Len
        {
            get
            {
                if (NamespaceElement != null)
                    return NamespaceElement.Len;
                return 0;
            }
        }
        /// <summary>
        /// With no element the item reports IPIC_DRIVER.
        /// </summary>
        public SelriVo.IO.Drivers.Protocols.Protocols Protocol
        {
            get
            {
                if (NamespaceElement != null)
                    return NamespaceElement.Protocol;
                return SelriVo.IO.Drivers.Protocols.Protocols.IPIC_DRIVER;
            }
        }

        /// <summary>
        /// Byte-order switches read by the instance GetFromPrimitiveBuffer, and through it by
        /// StoreData. GetDataFromBuffer and GetItemBuffer take the same switches from bits 1 and 2
        /// of the element's ProtocolFlags instead.
        /// </summary>
        public bool ReverseBytes { get; set; }
        public bool ReverseWords { get; set; }
        

        /// <summary>
        /// Committed value, written only by UpdateToNewValue. Its runtime type is whatever
        /// StoreData produced for CanonicalDataType, and it stays null until a decoded value is
        /// committed.
        /// </summary>
        public object Value { get; private set; }


        /// <summary>
        /// Recasts a value to a requested type, with the element's kind choosing the rules. Equal
        /// types return the value untouched, before even the null test. Any exception from a
        /// conversion is caught and gives null, as do buffer elements and every combination not
        /// handled below. Casting OPCNetTypeCode to System.TypeCode carries its numeric value over
        /// unchanged.
        /// </summary>
        public static object ConvertValueTo(object Value, OPCNetElement NamespaceElement, OPCNetTypeCode CanonicalDataType, OPCNetTypeCode RequestedDataType)
        {
            if (RequestedDataType == CanonicalDataType)
                return Value;
            try
            {
                if (Value == null)
                    return null;
                if (NamespaceElement is OPCNetAnalogElement)
                {
                    if (RequestedDataType == OPCNetTypeCode.String)
                    {
                        OPCNetAnalogElement el = NamespaceElement as OPCNetAnalogElement;
                        // Single and Double are formatted with the element's Format plus a space
                        // and UM, in the current culture: a Format of "{0:F1}" and UM "bar" turn
                        // 2.345 into "2.3 bar". Other value types go through ChangeType instead.
                        if (Value is Single)
                        {
                            Single v = (Single)Value;
                            return string.Format(el.Format + " " + el.UM, v);
                        }
                        if (Value is Double)
                        {
                            Double v = (Double)Value;
                            return string.Format(el.Format + " " + el.UM, v);
                        }
                        return Convert.ChangeType(Value, (TypeCode)RequestedDataType);
                    }
                    else if ((RequestedDataType == OPCNetTypeCode.UInt24) || (RequestedDataType == OPCNetTypeCode.Int24))
                    {
                        // The CLR has no 24-bit type, so 24-bit requests are widened to UInt32 or
                        // Int32.
                        if (RequestedDataType == OPCNetTypeCode.UInt24)
                            return Convert.ChangeType(Value, TypeCode.UInt32);
                        if (RequestedDataType == OPCNetTypeCode.Int24)
                            return Convert.ChangeType(Value, TypeCode.Int32);
                        return null;
                    }
                    else
                        return Convert.ChangeType(Value, (TypeCode)RequestedDataType);
                }
                else if (NamespaceElement is OPCNetDigitalElement)
                {
                    // A text canonical value is true only when it equals OneText exactly, case
                    // included; a numeric one is true when Convert.ToUInt64 of it is non-zero.
                    if (RequestedDataType == OPCNetTypeCode.Boolean)
                    {
                        if (CanonicalDataType == OPCNetTypeCode.String)
                        {
                            if ((string)Value == (NamespaceElement as OPCNetDigitalElement).OneText)
                                return true;
                            else
                                return false;
                        }
                        else if ((CanonicalDataType == OPCNetTypeCode.Byte) ||
                            (CanonicalDataType == OPCNetTypeCode.SByte) ||
                            (CanonicalDataType == OPCNetTypeCode.Int16) ||
                            (CanonicalDataType == OPCNetTypeCode.UInt16) ||
                            ((CanonicalDataType == OPCNetTypeCode.Int24) || (CanonicalDataType == OPCNetTypeCode.UInt24)) ||
                            (CanonicalDataType == OPCNetTypeCode.Int32) ||
                            (CanonicalDataType == OPCNetTypeCode.UInt32) ||
                            (CanonicalDataType == OPCNetTypeCode.Int64) ||
                            (CanonicalDataType == OPCNetTypeCode.UInt64) ||
                            (CanonicalDataType == OPCNetTypeCode.Single) ||
                            (CanonicalDataType == OPCNetTypeCode.Double))
                        {
                            return Convert.ToUInt64(Value) != 0;
                        }
                        return null;

                    }
                    else if ((RequestedDataType == OPCNetTypeCode.Byte) ||
                            (RequestedDataType == OPCNetTypeCode.SByte) ||
                            (RequestedDataType == OPCNetTypeCode.Int16) ||
                            (RequestedDataType == OPCNetTypeCode.UInt16) ||
                            (RequestedDataType == OPCNetTypeCode.Int32) ||
                            (RequestedDataType == OPCNetTypeCode.UInt32) ||
                            (RequestedDataType == OPCNetTypeCode.Int64) ||
                            (RequestedDataType == OPCNetTypeCode.UInt64) ||
                            (RequestedDataType == OPCNetTypeCode.Single) ||
                            (RequestedDataType == OPCNetTypeCode.Double))
                    {
                        // Text maps to 1 when it equals OneText and to 0 for anything else, and
                        // that number is then converted to the requested type; numeric canonical
                        // values are converted directly.
                        if (CanonicalDataType == OPCNetTypeCode.String)
                        {
                            int v = 0;
                            if ((string)Value == (NamespaceElement as OPCNetDigitalElement).OneText)
                                v = 1;
                            return Convert.ChangeType(v, (TypeCode)RequestedDataType);
                        }
                        else if ((CanonicalDataType == OPCNetTypeCode.Byte) ||
                        (CanonicalDataType == OPCNetTypeCode.SByte) ||
                        (CanonicalDataType == OPCNetTypeCode.Int16) ||
                        (CanonicalDataType == OPCNetTypeCode.UInt16) ||
                        (CanonicalDataType == OPCNetTypeCode.Int32) ||
                        (CanonicalDataType == OPCNetTypeCode.UInt32) ||
                        (CanonicalDataType == OPCNetTypeCode.Int64) ||
                        (CanonicalDataType == OPCNetTypeCode.UInt64) ||
                        (CanonicalDataType == OPCNetTypeCode.Single) ||
                        (CanonicalDataType == OPCNetTypeCode.Double))
                        {
                            return Convert.ChangeType(Value, (TypeCode)RequestedDataType);
                        }
                        else if (CanonicalDataType == OPCNetTypeCode.UInt24)
                            return Convert.ChangeType(Value, (TypeCode)RequestedDataType);
                        else if (CanonicalDataType == OPCNetTypeCode.Int24)
                            return Convert.ChangeType(Value, (TypeCode)RequestedDataType);
                        else
                            return Convert.ChangeType(Value, (TypeCode)RequestedDataType);

                    }

                    // Any other requested type for a digital element, String included, gives null.
                    return null;
                }
                else if (NamespaceElement is OPCNetBufferElement)
                {
                    // Buffer elements are never converted; only equal types, handled at the top,
                    // return their bytes.
                    return null;
                }
                else if (NamespaceElement is OPCNetDateTimeElement)
                {
                    // A failed parse still returns a value: TryParse leaves DateTime.MinValue in
                    // v, so unreadable text becomes MinValue, not null. Parsing follows the
                    // current culture.
                    if (RequestedDataType == OPCNetTypeCode.DateTime)
                    {
                        if (CanonicalDataType == OPCNetTypeCode.String)
                        {
                            DateTime v;
                            DateTime.TryParse((string)Value, out v);
                            return v;
                        }
                        else
                            return null;

                    }
                    else if (RequestedDataType == OPCNetTypeCode.String)
                    {
                        if (CanonicalDataType == OPCNetTypeCode.DateTime)
                        {
                            DateTime v = (DateTime)Value;
                            // Short date plus long time in the current culture, the same text
                            // StoreData builds for date items whose canonical type is String.
                            return v.ToShortDateString() + " " + v.ToLongTimeString();
                        }
                        else
                            return null;

                    }
                    return null;
                }
                return null;
            }
            catch
            {
                // Overflow, invalid casts and format errors from any branch all end here as null.
                return null;
            }
        }
        /// <summary>
        /// Computed on every read from the committed Value, so it always reflects the latest
        /// UpdateToNewValue in the requested type.
        /// </summary>
        public object RequestedDataValue { get { return ConvertValueTo(Value, NamespaceElement, CanonicalDataType, RequestedDataType); } }
        /// <summary>
        /// Committed quality; the constructor starts it at WaitingForInitialData and
        /// UpdateToNewValue replaces it.
        /// </summary>
        public Quality Quality { get; internal set; }
        public DateTime Timestamp { get; private set; }

       
        /// <summary>
        /// Staging slots filled by StoreData. IsChanged compares the staged value and quality with
        /// the committed ones, and UpdateToNewValue copies all three over them.
        /// </summary>
        internal object NewValue { get; private set; }
        internal Quality NewQuality { get; private set; }
        internal DateTime NewTimestamp { get; private set; }
        /// <summary>
        /// Set by StoreData whenever it does not return early. No member of this class clears it or
        /// reads FirstUpdate, which the constructor sets to true.
        /// </summary>
        internal bool Updated { get; set; }
        internal bool FirstUpdate { get; set; }
        internal int EndAddress
        {
            // Inclusive last address: Address 0x10 with Len 4 ends at 0x13.
            get { return Address + Len - 1; }
        }
        public int ClientHandle { get; internal set; }
        public int ServerHandle { get; internal set; }
        public OPCNetServer Server { get; internal set; }
        public OPCNetGroup Group { get; internal set; }
        /// <summary>
        /// A public field rather than a property, so it can be replaced without any lock; every
        /// element-backed property reads it afresh.
        /// </summary>
        public OPCNetElement NamespaceElement;
        /// <summary>
        /// Cache block shared with other items and counted in its References and ActiveReferences;
        /// null until attached and again after RemoveNotLocked.
        /// </summary>
        internal OPCNetCacheItem Cache;
        private bool m_active;
        /// <summary>
        /// The setter takes Server.groupslocker, the same lock CurrentUpdateRate uses, before
        /// ActiveNotLocked adjusts the cache counts. With no Server only the flag changes and no
        /// count moves.
        /// </summary>
        public bool Active
        {
            get { return m_active; }
            set {
                if (Server != null)
                {
                    lock (Server.groupslocker)
                    {
                        ActiveNotLocked = value;
                    }
                }
                else
                    m_active = value; 
            }
        }
        /// <summary>
        /// Takes no lock itself; Active calls it while holding Server.groupslocker.
        /// </summary>
        internal bool ActiveNotLocked
        {
            get { return m_active; }
            set
            {
                // An unchanged value does nothing, so the same item is never counted twice.
                // Activating resumes the cache's reads when it had no active users, then
                // increments; deactivating decrements, then pauses reads once the count is zero or
                // below. Two active items on one cache give 2: deactivating one leaves 1 and reads
                // go on, and deactivating the second reaches 0 and PauseRead(Cache, true) runs.
                // With no Cache only the flag changes.
                if (m_active != value)
                {
                    m_active = value;
                    if (Cache != null)
                    {
                        m_active = value;
                        if (value)
                        {
                            if (Cache.ActiveReferences <= 0)
                                Server.PauseRead(Cache, false);
                            Cache.ActiveReferences++;
                        }
                        else
                        {
                            Cache.ActiveReferences--;
                            if (Cache.ActiveReferences <= 0)
                                Server.PauseRead(Cache, true);
                        }
                    }
                }

            }
        }
        public OPCNetCreateResults Created { get; internal set; }

        /// <summary>
        /// Starts active, with no value and WaitingForInitialData as both committed and staged
        /// quality. The first decoded reading therefore differs in quality, and IsChanged reports
        /// it even though Value is still null.
        /// </summary>
        public OPCNetItem(string itemID, int clienthandle)
        {
            ItemID = itemID;
            m_currentupdaterate = 0;
            ClientHandle = clienthandle;
            m_active = true;
            Quality = Quality.WaitingForInitialData;
            NewQuality = Quality.WaitingForInitialData;
            FirstUpdate = true;
            Timestamp = DateTime.Now;
            Value = null;
        }
        public override string ToString()
        {
            // Address prints as six hex digits, so 26 shows as 00001A; Len, the channel, the
            // current rate and the quality follow it.
            return string.Format("{0} {1:X6} {2} Ch:{3} {4} {5}", ItemID, Address, Len, ChannelID, CurrentUpdateRate, Quality);
        }

        /// <summary>
        /// Detaches the item from its cache block without taking a lock, undoing what activation
        /// added. The active count drops only if this item was active and the count is above zero,
        /// so it cannot go negative here. Reads pause whenever the count is zero afterwards,
        /// including when this item was already inactive. Cache is nulled last, which is the case
        /// the re-check inside CurrentUpdateRate's lock handles.
        /// </summary>
        internal void RemoveNotLocked()
        {
            if (Cache != null)
            {
                Cache.References--;
                if (m_active && Cache.ActiveReferences > 0)
                    Cache.ActiveReferences--;
                if (Cache.OptimizedItems.Contains(this))
                    Cache.OptimizedItems.Remove(this);
                if (Cache.ActiveReferences == 0)
                    Server.PauseRead(Cache, true);
                Cache = null;
            }
        }

        /// <summary>
        /// Copies len bytes starting at offset into a new array, reordered by ReverseBytes and
        /// ReverseWords, ready for a BitConverter call in the host's byte order. It handles lengths
        /// 1, 2, 3, 4 and 8, and ReverseWords only affects 4 and 8.
        /// </summary>
        internal byte[] GetFromPrimitiveBuffer(byte[] srcbuffer, int offset, int len)
        {
            if (len == 1)
                return new byte[] { srcbuffer[offset]};
            if ((len == 2)&&(!ReverseBytes))
                    return new byte[] { srcbuffer[offset], srcbuffer[1+offset]};
            if ((len == 2) && (ReverseBytes))
                return new byte[] { srcbuffer[1+offset], srcbuffer[offset] };
            // Three bytes come back as four with a zero appended, and the reversal covers only the
            // three data bytes: A B C with ReverseBytes gives C B A 0.
            if ((len == 3) && (!ReverseBytes))
                return new byte[] { srcbuffer[offset], srcbuffer[1 + offset], srcbuffer[2 + offset], 0 };
            if ((len == 3) && (ReverseBytes))
                return new byte[] { srcbuffer[2 + offset], srcbuffer[1 + offset], srcbuffer[offset], 0 };
            // For bytes A B C D at offset: no flags give A B C D, ReverseBytes gives B A D C, both
            // flags give D C B A, and ReverseWords alone gives C D A B.
            if ((len == 4) && (!ReverseBytes) && (!ReverseWords))
                return new byte[] { srcbuffer[offset], srcbuffer[1 + offset], srcbuffer[2 + offset], srcbuffer[3 + offset] };
            if ((len == 4) && (ReverseBytes) && (!ReverseWords))
                return new byte[] { srcbuffer[1 + offset], srcbuffer[offset], srcbuffer[3 + offset], srcbuffer[2+offset] };
            if ((len == 4) && (ReverseBytes) && (ReverseWords))
                return new byte[] { srcbuffer[3 + offset], srcbuffer[2+offset], srcbuffer[1 + offset], srcbuffer[offset] };
            if ((len == 4) && (!ReverseBytes) && (ReverseWords))
                return new byte[] { srcbuffer[2 + offset], srcbuffer[3 + offset], srcbuffer[offset], srcbuffer[1 + offset] };
            // For eight bytes, ReverseBytes swaps inside each 16-bit word and ReverseWords alone
            // reverses the order of the four words while keeping each word's bytes. Both together
            // reverse all eight bytes.
            if ((len == 8) && (!ReverseBytes) && (!ReverseWords))
                return new byte[] { srcbuffer[0 + offset], srcbuffer[1 + offset], srcbuffer[2 + offset], srcbuffer[3 + offset], srcbuffer[4 + offset], srcbuffer[5 + offset], srcbuffer[6 + offset], srcbuffer[7 + offset] };
            if ((len == 8) && (ReverseBytes) && (!ReverseWords))
                return new byte[] { srcbuffer[1 + offset], srcbuffer[0 + offset], srcbuffer[3 + offset], srcbuffer[2 + offset], srcbuffer[5 + offset], srcbuffer[4+offset], srcbuffer[7+offset], srcbuffer[6+offset] };
            if ((len == 8) && (ReverseBytes) && (ReverseWords))
                return new byte[] { srcbuffer[7 + offset], srcbuffer[6 + offset],  srcbuffer[5 + offset], srcbuffer[4 + offset],srcbuffer[3 + offset], srcbuffer[2 + offset],  srcbuffer[1 + offset], srcbuffer[0 + offset] };
            if ((len == 8) && (!ReverseBytes) && (ReverseWords))
                return new byte[] { srcbuffer[6 + offset], srcbuffer[7 + offset], srcbuffer[4 + offset], srcbuffer[5 + offset], srcbuffer[2 + offset], srcbuffer[3 + offset], srcbuffer[0 + offset], srcbuffer[1 + offset] };
            // Any other length returns the source array itself, whole, ignoring offset and without
            // a copy.
            return srcbuffer;
        }

        /// <summary>
        /// Same table as the instance method, with the switches passed in so decoding needs no
        /// item; GetDataFromBuffer supplies them from bits 1 and 2 of ProtocolFlags.
        /// </summary>
        internal static byte[] GetFromPrimitiveBuffer(byte[] srcbuffer, int offset, int len, bool ReverseBytes, bool ReverseWords)
        {
            if (len == 1)
                return new byte[] { srcbuffer[offset] };
            if ((len == 2) && (!ReverseBytes))
                return new byte[] { srcbuffer[offset], srcbuffer[1 + offset] };
            if ((len == 2) && ReverseBytes)
                return new byte[] { srcbuffer[1 + offset], srcbuffer[offset] };
            if ((len == 3) && (!ReverseBytes))
                return new byte[] { srcbuffer[offset], srcbuffer[1 + offset], srcbuffer[2 + offset], 0 };
            if ((len == 3) && ReverseBytes)
                return new byte[] { srcbuffer[2 + offset], srcbuffer[1 + offset], srcbuffer[offset], 0 };
            if ((len == 4) && (!ReverseBytes) && (!ReverseWords))
                return new byte[] { srcbuffer[offset], srcbuffer[1 + offset], srcbuffer[2 + offset], srcbuffer[3 + offset] };
            if ((len == 4) && ReverseBytes && (!ReverseWords))
                return new byte[] { srcbuffer[1 + offset], srcbuffer[offset], srcbuffer[3 + offset], srcbuffer[2 + offset] };
            if ((len == 4) && ReverseBytes && ReverseWords)
                return new byte[] { srcbuffer[3 + offset], srcbuffer[2 + offset], srcbuffer[1 + offset], srcbuffer[offset] };
            if ((len == 4) && (!ReverseBytes) && ReverseWords)
                return new byte[] { srcbuffer[2 + offset], srcbuffer[3 + offset], srcbuffer[offset], srcbuffer[1 + offset] };
            if ((len == 8) && (!ReverseBytes) && (!ReverseWords))
                return new byte[] { srcbuffer[0 + offset], srcbuffer[1 + offset], srcbuffer[2 + offset], srcbuffer[3 + offset], srcbuffer[4 + offset], srcbuffer[5 + offset], srcbuffer[6 + offset], srcbuffer[7 + offset] };
            if ((len == 8) && ReverseBytes && (!ReverseWords))
                return new byte[] { srcbuffer[1 + offset], srcbuffer[0 + offset], srcbuffer[3 + offset], srcbuffer[2 + offset], srcbuffer[5 + offset], srcbuffer[4 + offset], srcbuffer[7 + offset], srcbuffer[6 + offset] };
            if ((len == 8) && ReverseBytes && ReverseWords)
                return new byte[] { srcbuffer[7 + offset], srcbuffer[6 + offset], srcbuffer[5 + offset], srcbuffer[4 + offset], srcbuffer[3 + offset], srcbuffer[2 + offset], srcbuffer[1 + offset], srcbuffer[0 + offset] };
            if ((len == 8) && (!ReverseBytes) && ReverseWords)
                return new byte[] { srcbuffer[6 + offset], srcbuffer[7 + offset], srcbuffer[4 + offset], srcbuffer[5 + offset], srcbuffer[2 + offset], srcbuffer[3 + offset], srcbuffer[0 + offset], srcbuffer[1 + offset] };
            return srcbuffer;
        }


        /// <summary>
        /// Decodes this item's slice of a cache block into NewValue, NewQuality and NewTimestamp
        /// without touching the committed ones. Analog items are scaled and limit-checked, digital
        /// items test one bit, buffer items copy bytes and date items read fixed layouts; each
        /// result is then shaped to CanonicalDataType. Only the date branches catch exceptions, so
        /// a failing conversion or copy elsewhere propagates to the caller.
        /// </summary>
        internal void StoreData(OPCNetCacheItem itmcache)
        {
            // While the block waits for new initial data nothing is staged and Updated is left as
            // it was, so the previously staged reading stays in place.
            if (itmcache.InvalidDataWaitingForNewInitialData)
                return;
            Updated = true;
            // bpd is the byte width of one address unit for the block's protocol, so the offset is
            // the address distance in bytes. An item at 0x105 in a block starting at 0x100 with
            // bpd 2 starts at byte 10. An item below the block start gives a negative offset and
            // takes the else branch at the end.
            int bpd = SelriVo.IO.Drivers.Protocols.Protocol.ProtocolDataLen(itmcache.Protocol, itmcache.Address);
            int offset = ((Address - itmcache.Address) * bpd);
            // Quality starts Good, and the decoding branches below replace it only on a failure or
            // a limit breach; the timestamp comes from the block in every case.
            NewQuality = Quality.Good;
            NewTimestamp = itmcache.TimeStamp;
            if ((offset >= 0) && (NamespaceElement != null) && (itmcache.Quality == Quality.Good))
            {
                if (NamespaceElement is OPCNetAnalogElement)
                {
                    object icval = null;
                    OPCNetAnalogElement el = NamespaceElement as OPCNetAnalogElement;
                    // The native type decides how many bytes to take at offset, for example 2 for
                    // Int16 or 8 for Double, and which BitConverter call reads them after
                    // reordering.
                    if (el.NativeDataType == OPCNetTypeCode.Byte)
                        icval = GetFromPrimitiveBuffer(itmcache.Primitivebuffer, offset, 1)[0];
                    else if (el.NativeDataType == OPCNetTypeCode.SByte)
                        icval = (sbyte)GetFromPrimitiveBuffer(itmcache.Primitivebuffer, offset, 1)[0];
                    else if (el.NativeDataType == OPCNetTypeCode.Int16)
                        icval = BitConverter.ToInt16(GetFromPrimitiveBuffer(itmcache.Primitivebuffer, offset, 2),0);
                    else if (el.NativeDataType == OPCNetTypeCode.UInt16)
                        icval = BitConverter.ToUInt16(GetFromPrimitiveBuffer(itmcache.Primitivebuffer, offset, 2), 0);
                    else if (el.NativeDataType == OPCNetTypeCode.Int24)
                        icval = BitConverterExtension.ToInt24(GetFromPrimitiveBuffer(itmcache.Primitivebuffer, offset, 3), 0);
                    else if (el.NativeDataType == OPCNetTypeCode.UInt24)
                        icval = BitConverterExtension.ToUInt24(GetFromPrimitiveBuffer(itmcache.Primitivebuffer, offset, 3), 0);
                    else if (el.NativeDataType == OPCNetTypeCode.Int32)
                        icval = BitConverter.ToInt32(GetFromPrimitiveBuffer(itmcache.Primitivebuffer, offset, 4), 0);
                    else if (el.NativeDataType == OPCNetTypeCode.UInt32)
                        icval = BitConverter.ToUInt32(GetFromPrimitiveBuffer(itmcache.Primitivebuffer, offset, 4), 0);
                    else if (el.NativeDataType == OPCNetTypeCode.Int64)
                        icval = BitConverter.ToInt64(GetFromPrimitiveBuffer(itmcache.Primitivebuffer, offset, 8), 0);
                    else if (el.NativeDataType == OPCNetTypeCode.UInt64)
                        icval = BitConverter.ToUInt64(GetFromPrimitiveBuffer(itmcache.Primitivebuffer, offset, 8), 0);
                    else if (el.NativeDataType == OPCNetTypeCode.Single)
                        icval = BitConverter.ToSingle(GetFromPrimitiveBuffer(itmcache.Primitivebuffer, offset, 4), 0);
                    else if (el.NativeDataType == OPCNetTypeCode.Double)
                        icval = BitConverter.ToDouble(GetFromPrimitiveBuffer(itmcache.Primitivebuffer, offset, 8), 0);
                    else
                    {
                        // An unlisted native type stages no value with ConfigError and stops
                        // before scaling.
                        NewValue = null; NewQuality = Quality.ConfigError;
                        return;
                    }
                    double esu_min = el.Min;
                    double esu_max = el.Max;
                    double val = Convert.ToDouble(icval);
                    // With a formula, Me is the raw reading, and the same formula is applied to
                    // Min and Max so that value and limits end up in the same units. If the
                    // formula divides by 10, a raw 235 with Min 0 and Max 1000 becomes 23.5
                    // against limits 0 and 100. icval then holds the formula result rather than
                    // the native-typed reading.
                    if ((el.Formula != null) && (el.Formula != ""))
                    {
                        OPCNetParser parser = new OPCNetParser();
                        parser.AddVariable("Me", val);
                        icval = parser.Evaluate(el.Formula);
                        parser.SetVariableValue("Me", esu_min);
                        esu_min = parser.Evaluate(el.Formula);
                        parser.SetVariableValue("Me", esu_max);
                        esu_max = parser.Evaluate(el.Formula);
                        val = Convert.ToDouble(icval);
                    }
                    // String items show the scaled value with Format and UM in the invariant
                    // culture, or just the number and UM when Format is empty. Out-of-range values
                    // are replaced by FS- or FS+ and marked Uncertain with the matching limit
                    // flag.
                    if (CanonicalDataType == OPCNetTypeCode.String)
                    {
                        string v = "";
                        // A NaN reading fails both comparisons and so lands in the FS+ branch.
                        if ((val >= esu_min) && (val <= esu_max))
                        {
                            if (el.Format == "")
                                v = val.ToString(NumberFormatInfo.InvariantInfo) + " " + el.UM;
                            else
                                v = string.Format(NumberFormatInfo.InvariantInfo, el.Format + " " + el.UM, val);
                        }
                        else if (val < esu_min)
                        {
                            v = "FS-";
                            NewQuality = Quality.Uncertain | Quality.ConfigError | Quality.SensorFailure | Quality.OPCLimitLow;
                        }
                        else
                        {
                            v = "FS+";
                            NewQuality = Quality.Uncertain | Quality.ConfigError | Quality.SensorFailure | Quality.OPCLimitHigh;
                        }
                        NewValue = v;
                    }
                        else if (
                            (CanonicalDataType == OPCNetTypeCode.Byte) ||
                            (CanonicalDataType == OPCNetTypeCode.SByte) ||
                            (CanonicalDataType == OPCNetTypeCode.Int16) ||
                            (CanonicalDataType == OPCNetTypeCode.UInt16) ||
                            (CanonicalDataType == OPCNetTypeCode.Int32)||
                            (CanonicalDataType == OPCNetTypeCode.UInt32) ||
                            (CanonicalDataType == OPCNetTypeCode.Int64) ||
                            (CanonicalDataType == OPCNetTypeCode.UInt64) ||
                            (CanonicalDataType == OPCNetTypeCode.Single) ||
                            (CanonicalDataType == OPCNetTypeCode.Double))
                    {
                        // Numeric items keep the value even when it is out of range, and only the
                        // quality records the breach. ChangeType rounds a fractional scaled value
                        // to the nearest integer, ties to even, and throws OverflowException when
                        // the result does not fit the target type; that exception leaves StoreData
                        // uncaught.
                        if (val > esu_max)
                            NewQuality = Quality.Uncertain | Quality.ConfigError | Quality.SensorFailure | Quality.OPCLimitHigh;
                        else if (val < esu_min)
                            NewQuality = Quality.Uncertain | Quality.ConfigError | Quality.SensorFailure | Quality.OPCLimitLow;
                        NewValue = Convert.ChangeType(icval, (TypeCode)CanonicalDataType);
                    }
                    else if (CanonicalDataType == OPCNetTypeCode.Int24)
                    {
                        if (val > esu_max)
                            NewQuality = Quality.Uncertain | Quality.ConfigError | Quality.SensorFailure | Quality.OPCLimitHigh;
                        else if (val < esu_min)
                            NewQuality = Quality.Uncertain | Quality.ConfigError | Quality.SensorFailure | Quality.OPCLimitLow;
                        // The two 24-bit canonical types have no CLR type of their own, so they
                        // are staged as Int32 or UInt32.
                        NewValue = Convert.ToInt32(icval);
                    }
                    else if (CanonicalDataType == OPCNetTypeCode.UInt24)
                    {
                        if (val > esu_max)
                            NewQuality = Quality.Uncertain | Quality.ConfigError | Quality.SensorFailure | Quality.OPCLimitHigh;
                        else if (val < esu_min)
                            NewQuality = Quality.Uncertain | Quality.ConfigError | Quality.SensorFailure | Quality.OPCLimitLow;
                        NewValue = Convert.ToUInt32(icval);
                    }
                    else
                    {
                        // Canonical types with no branch here, Boolean among them, stage no value
                        // and ConfigError.
                        NewValue = null; NewQuality = Quality.ConfigError;
                    }
                }
                else if (NamespaceElement is OPCNetDigitalElement)
                {
                    OPCNetDigitalElement el = NamespaceElement as OPCNetDigitalElement;
                    bool icval = false;
                    // The protocol's byte width picks how the bit is read. A 1-unit element on a
                    // 1-byte protocol tests el.Bit in the raw byte. A 1-unit element on a 2-byte
                    // protocol, or a 2-unit element, reads a 16-bit word reordered by ReverseBytes
                    // and tests the bit there. A raw byte 0x05 with Bit 2 gives 0x05 & 0x04, which
                    // is true. Any other Len leaves the bit false.
                    int protocoldatalen = SelriVo.IO.Drivers.Protocols.Protocol.ProtocolDataLen(itmcache.Protocol, itmcache.Address);
                    if ((el.Len == 1) && (protocoldatalen == 1))
                        icval = (itmcache.Primitivebuffer[offset] & (1 << el.Bit)) != 0;
                    else if ((el.Len == 1) && (protocoldatalen == 2))
                        icval = (BitConverter.ToUInt16(GetFromPrimitiveBuffer(itmcache.Primitivebuffer, offset, 2), 0) & (1 << el.Bit)) != 0;
                    else if (el.Len == 2)
                        icval = (BitConverter.ToUInt16(GetFromPrimitiveBuffer(itmcache.Primitivebuffer, offset, 2), 0) & (1 << el.Bit)) != 0;

                        // The bit becomes OneText or ZeroText for String, the bool itself for
                        // Boolean, or 1 or 0 for the listed integer types. SByte, Single, Double
                        // and other unlisted types get ConfigError.
                        if (CanonicalDataType == OPCNetTypeCode.String)
                        {
                            NewValue = icval ? el.OneText : el.ZeroText;
                        }
                        else if (CanonicalDataType == OPCNetTypeCode.Boolean)
                        {
                            NewValue = icval;
                        }
                        else
                            if (
                            (CanonicalDataType == OPCNetTypeCode.Byte) ||
                            (CanonicalDataType == OPCNetTypeCode.UInt16) ||
                            (CanonicalDataType == OPCNetTypeCode.UInt32) ||
                            (CanonicalDataType == OPCNetTypeCode.Int16) ||
                            (CanonicalDataType == OPCNetTypeCode.Int32) ||
                            (CanonicalDataType == OPCNetTypeCode.Int64) ||
                            (CanonicalDataType == OPCNetTypeCode.UInt64))
                        {
                            byte v = icval ? (byte)1 : (byte)0;
                            NewValue = Convert.ChangeType(v, (TypeCode)CanonicalDataType);
                        }
                        else if ((CanonicalDataType == OPCNetTypeCode.UInt24))
                        {
                            // The 24-bit canonical types again stage as UInt32 or Int32.
                            byte v = icval ? (byte)1 : (byte)0;
                            NewValue = Convert.ToUInt32(v);
                        }
                        else if ((CanonicalDataType == OPCNetTypeCode.Int24))
                        {
                            byte v = icval ? (byte)1 : (byte)0;
                            NewValue = Convert.ToInt32(v);
                        }
                        else
                        {
                            NewValue = null; NewQuality = Quality.ConfigError;
                        }

                
                }
                else if (NamespaceElement is OPCNetBufferElement)
                {
                    OPCNetBufferElement el = NamespaceElement as OPCNetBufferElement;
                    // Only a ByteArray canonical type is accepted. Len bytes are copied from
                    // offset, with Len counting bytes here rather than address units.
                    if (CanonicalDataType == OPCNetTypeCode.ByteArray)
                    {
                        byte[] v = new byte[Len];
                        Array.Copy(itmcache.Primitivebuffer, offset, v, 0, v.Length);
                        NewValue = v;
                    }
                    else
                    {
                        NewValue = null; NewQuality = Quality.ConfigError;
                    }
                }
                else if (NamespaceElement is OPCNetDateTimeElement)
                {
                    OPCNetDateTimeElement el = NamespaceElement as OPCNetDateTimeElement;
                    // Len decides the layout. For a Len other than 8 or 16 neither branch runs, so
                    // NewValue keeps whatever it held and NewQuality stays Good.
                    byte[] v = new byte[Len];
                    Array.Copy(itmcache.Primitivebuffer, offset, v, 0, v.Length);
                    if (Len == 8)
                    {
                        try
                        {
                            // The 8-byte form holds seconds, minutes and hours in bytes 0 to 2,
                            // the day in byte 4, the month in byte 5, and the year as byte 6 plus
                            // 100 times byte 7. Byte 3 is skipped; GetItemBuffer writes the day of
                            // the week there.
                            int iseconds = v[0];
                            int iminutes = v[1];
                            int ihours = v[2];
                            int iday = v[4];
                            int imonth = v[5];
                            int iyear = v[6] + (v[7] * 100);
                            DateTime dt = new DateTime(iyear, imonth, iday, ihours, iminutes, iseconds);
                            if (CanonicalDataType == OPCNetTypeCode.String)
                            {
                                NewValue = dt.ToShortDateString() + " " + dt.ToLongTimeString();
                            }
                            else if (CanonicalDataType == OPCNetTypeCode.DateTime)
                                NewValue = dt;
                            else
                            {
                                NewValue = null; NewQuality = Quality.ConfigError;
                            }
                        }
                        catch
                        {
                            // Out-of-range fields, such as month 0 or day 31 in a 30-day month,
                            // make the DateTime constructor throw, and the item then stages
                            // MinValue with Uncertain quality.
                            NewValue = DateTime.MinValue;
                            NewQuality = Quality.Uncertain;
                        }
                    }
                    else if (Len == 16)
                    {
                        try
                        {
                            // The 16-byte form keeps the year as a little-endian 16-bit number in
                            // bytes 0 and 1, the month in byte 2, the day in byte 6, hours in byte
                            // 8, minutes in byte 10 and seconds in byte 12. Byte 4, which
                            // GetItemBuffer fills with the day of the week, and the remaining
                            // bytes are ignored.
                            int iseconds = v[12];
                            int iminutes = v[10];
                            int ihours = v[8];
                            int iday = v[6];
                            int imonth = v[2];
                            int iyear = v[0] + (v[1] * 256);
                            DateTime dt = new DateTime(iyear, imonth, iday, ihours, iminutes, iseconds); 
                            if (CanonicalDataType == OPCNetTypeCode.String)
                            {
                                NewValue = dt.ToShortDateString() + " " + dt.ToLongTimeString();
                            }
                            else if (CanonicalDataType == OPCNetTypeCode.DateTime)
                                NewValue = dt;
                            else
                            {
                                NewValue = null; NewQuality = Quality.ConfigError;
                            }
                        }
                        catch
                        {
                            NewValue = DateTime.MinValue;
                            NewQuality = Quality.Uncertain;
                        }
                    }
                }
            }
            else
            {
                // A negative offset, a missing element or a block whose quality is not Good:
                // nothing is decoded, the staged value is null and the block's quality is passed
                // on.
                NewValue = null;
                NewQuality = itmcache.Quality;
            }
        }

        /// <summary>
        /// Decides whether the staged reading differs enough from the committed one to report. A
        /// quality change counts first. After that, a null on either side counts as no change, and
        /// different runtime types always count as a change. Otherwise the element kind picks an
        /// exact or deadband comparison, and any combination not handled returns false.
        /// </summary>
        internal bool IsChanged()
        {
            if (Quality != NewQuality)
                return true;
            if ((Value == null) || (NewValue == null))
                return false;
            if (Value.GetType() == NewValue.GetType())
            {
                if (NamespaceElement is OPCNetAnalogElement)
                {
                    // Floating values change only beyond a deadband: the threshold is Deadband /
                    // 100 times Max − Min, with a negative span counting as zero. The test is
                    // strictly greater, so with Deadband 0 any difference counts. Integers and
                    // strings compare exactly.
                    OPCNetAnalogElement el = NamespaceElement as OPCNetAnalogElement;
                    if (Value is string)
                        return ((string)Value != (string)NewValue);
                    else if (Value is Double)
                        return Math.Abs((Double)Value - (Double)NewValue) > ((el.Deadband) / 100) * Math.Max(0, (el.Max - el.Min));
                    else if (Value is Single)
                        return Math.Abs((Single)Value - (Single)NewValue) > ((el.Deadband) / 100) * Math.Max(0, (el.Max - el.Min));
                    else if ((Value is Byte) || (Value is UInt16) || (Value is UInt32) || (Value is UInt64))
                        return (Convert.ToUInt64(Value) != Convert.ToUInt64(NewValue));
                    else if ((Value is SByte) || (Value is Int16) || (Value is Int32) || (Value is Int64))
                        return (Convert.ToInt64(Value) != Convert.ToInt64(NewValue));
                }
                else if (NamespaceElement is OPCNetDigitalElement)
                {
                    // Digital values compare exactly, in whichever type StoreData produced.
                    if (Value is string)
                        return ((string)Value != (string)NewValue);
                    else if (Value is Boolean)
                        return ((Boolean)Value != (Boolean)NewValue);
                    else if ((Value is Byte) || (Value is UInt16) || (Value is UInt32) || (Value is UInt64))
                        return (Convert.ToUInt64(Value) != Convert.ToUInt64(NewValue));
                    else if ((Value is SByte) || (Value is Int16) || (Value is Int32) || (Value is Int64))
                        return (Convert.ToInt64(Value) != Convert.ToInt64(NewValue));
                }
                else if (NamespaceElement is OPCNetBufferElement)
                {
                    // Bytes are compared over the element's Len only.
                    OPCNetBufferElement el = NamespaceElement as OPCNetBufferElement;
                    byte[] v = (byte[])Value; byte[] nv = (byte[])NewValue;
                    for (int i = 0; i < el.Len; i++)
                        if (v[i] != nv[i])
                            return true;
                    return false;
                }
                else if (NamespaceElement is OPCNetDateTimeElement)
                {
                    // Date items compare their text or DateTime exactly.
                    OPCNetDateTimeElement el = NamespaceElement as OPCNetDateTimeElement;
                    if (Value is string)
                        return ((string)Value != (string)NewValue);
                    else if (Value is DateTime)
                        return ((DateTime)Value != (DateTime)NewValue);
                }
                return false;
            }
            else
                return true;
        }

        /// <summary>
        /// Commits the staged triple. Because IsChanged compares against what this copies, after it
        /// runs IsChanged reports no change until StoreData stages something new.
        /// </summary>
        internal void UpdateToNewValue()
        {
            Value = NewValue;
            Quality = NewQuality;
            Timestamp = NewTimestamp;
        }

        /// <summary>
        /// Forwards the write to the server only when creation finished with AllDone; otherwise the
        /// server is not called and UnknownItemID comes back. The server sets the result through
        /// the ref parameter.
        /// </summary>
        public OPCNetWriteResult WriteSync(object value)
        {
            OPCNetWriteResult result = OPCNetWriteResult.UnknownItemID;
            if (Created == OPCNetCreateResults.AllDone)
                Server.WriteSync(NamespaceElement, value, ref result);
            return result;
        }

        /// <summary>
        /// Turns a client value into a bit state for a digital element, or null when it cannot.
        /// Text is lowered in the current culture and matched against ZeroText first and then
        /// OneText, so if the two texts differ only in case the result is false. Integer types are
        /// true when non-zero; floating types, other objects and non-digital elements give null.
        /// </summary>
        internal static bool? GetDigitalItemValue(OPCNetElement element, object value)
        {
            if (value == null)
                return null;
            if (element is OPCNetDigitalElement)
            {
                if (value is bool)
                    return (bool)value;
                else if (value is string)
                {
                    if (((string)value).ToLower() == (element as OPCNetDigitalElement).ZeroText.ToLower())
                        return false;
                    else if (((string)value).ToLower() == (element as OPCNetDigitalElement).OneText.ToLower())
                        return true;
                    return null;
                }
                else if (value is byte)
                    return (byte)value != 0;
                else if (value is sbyte)
                    return (sbyte)value != 0;
                else if (value is Int16)
                    return (Int16)value != 0;
                else if (value is UInt16)
                    return (UInt16)value != 0;
                else if (value is Int32)
                    return (Int32)value != 0;
                else if (value is UInt32)
                    return (UInt32)value != 0;
                else if (value is Int64)
                    return (Int64)value != 0;
                else if (value is UInt64)
                    return (UInt64)value != 0;
                return null;
            }
            return null;
        }
        /// <summary>
        /// Encodes a client value into the byte image of an element for writing and reports the
        /// outcome through result. Result starts as BadData and changes only to Success just before
        /// a non-null return, or to DataOutOfLimits on a range failure, so a null return always
        /// carries BadData or DataOutOfLimits. Exceptions anywhere, including those thrown for
        /// 24-bit range errors, are caught and give null with BadData.
        /// </summary>
        internal static byte[] GetItemBuffer(OPCNetElement element, object value, ref OPCNetWriteResult result)
        {
            result = OPCNetWriteResult.BadData;
            // Byte width of one address unit for the element's protocol, used to bound and pad
            // analog images.
            int bpd = SelriVo.IO.Drivers.Protocols.Protocol.ProtocolDataLen(element.Protocol, element.Address);

            if (value == null)
                return null;
            try
            {
                if (element is OPCNetAnalogElement)
                {
                    object v = null;
                    object min= null;
                    object max = null;
                    byte[] retvalue = null;
                    OPCNetAnalogElement el = element as OPCNetAnalogElement;
                    // With both formulas empty the value is written as it is; with both set,
                    // InvFormula is evaluated with Me set to the value. One formula without the
                    // other gives null.
                    if ((el.InvFormula == "") && (el.Formula == ""))
                    {
                        if ((el.NativeDataType == OPCNetTypeCode.UInt24) || (el.NativeDataType == OPCNetTypeCode.Int24))
                        {
                            // 24-bit targets are converted through Int64 and range-checked here: 0
                            // to 0xFFFFFF (16,777,215) for UInt24, and −0x800000 to 0x7FFFFF
                            // (−8,388,608 to 8,388,607) for Int24. A value outside the range
                            // throws, which ends as BadData rather than DataOutOfLimits.
                            // Converting a fractional double to an integer type rounds to the
                            // nearest integer, ties to even, so 2.5 becomes 2 and 3.5 becomes 4.
                            Int64 vi = (Int64)Convert.ChangeType(value, TypeCode.Int64);
                            if ((el.NativeDataType == OPCNetTypeCode.UInt24)&&(vi>=0)&&(vi<=0xffffff))
                                v = (UInt32)(vi);
                            else if ((el.NativeDataType == OPCNetTypeCode.Int24) && (vi >= -0x800000) && (vi <= 0x7fffff))
                                v = (Int32)(vi);
                            else
                                throw new Exception();
                        }
                        else
                            v = Convert.ChangeType(value, (TypeCode)el.NativeDataType);
                    }
                    else if ((el.InvFormula != "") && (el.Formula != ""))
                    {
                        double valueAsDouble = Convert.ToDouble(value);
                        OPCNetParser parser = new OPCNetParser();
                        parser.AddVariable("Me", valueAsDouble);
                        double val = parser.Evaluate(el.InvFormula);
                        if ((el.NativeDataType == OPCNetTypeCode.UInt24) || (el.NativeDataType == OPCNetTypeCode.Int24))
                        {
                            Int64 vi = (Int64)Convert.ChangeType(val, TypeCode.Int64);
                            if ((el.NativeDataType == OPCNetTypeCode.UInt24) && (vi >= 0) && (vi <= 0xffffff))
                                v = (UInt32)(vi);
                            else if ((el.NativeDataType == OPCNetTypeCode.Int24) && (vi >= -0x800000) && (vi <= 0x7fffff))
                                v = (Int32)(vi);
                            else
                                throw new Exception();
                        }
                        else
                            v = Convert.ChangeType(val, (TypeCode)el.NativeDataType);
                    }
                    else
                        return null;
                    // Min and Max are converted to the native type with the same 24-bit checks.
                    // The limit test therefore compares raw values: unlike StoreData, no formula
                    // is applied to the limits, and the value is compared after InvFormula.
                    if ((el.NativeDataType == OPCNetTypeCode.UInt24) || (el.NativeDataType == OPCNetTypeCode.Int24))
                    {
                        Int64 vi = (Int64)Convert.ChangeType(el.Min, TypeCode.Int64);
                        if ((el.NativeDataType == OPCNetTypeCode.UInt24) && (vi >= 0) && (vi <= 0xffffff))
                            min = (UInt32)(vi);
                        else if ((el.NativeDataType == OPCNetTypeCode.Int24) && (vi >= -0x800000) && (vi <= 0x7fffff))
                            min = (Int32)(vi);
                        else
                            throw new Exception();
                        vi = (Int64)Convert.ChangeType(el.Max, TypeCode.Int64);
                        if ((el.NativeDataType == OPCNetTypeCode.UInt24) && (vi >= 0) && (vi <= 0xffffff))
                            max = (UInt32)(vi);
                        else if ((el.NativeDataType == OPCNetTypeCode.Int24) && (vi >= -0x800000) && (vi <= 0x7fffff))
                            max = (Int32)(vi);
                        else
                            throw new Exception();
                    }
                    else
                    {
                        min = Convert.ChangeType(el.Min, (TypeCode)el.NativeDataType);
                        max = Convert.ChangeType(el.Max, (TypeCode)el.NativeDataType);
                    }
                    // For items whose ItemID contains both "[Ti]" and "Regulators." and whose
                    // native value is UInt16, a value of exactly zero passes the limit test even
                    // when zero lies outside Min and Max.
                    bool isIgnore = false;
                    double vIgnore = 0;
                    if (element.ItemID.Contains("[Ti]") && (v is UInt16) && element.ItemID.Contains("Regulators."))
                    {
                        isIgnore = true;
                        vIgnore = 0;
                    }

                    // The range test is inclusive at both ends and done in double: Min 0 and Max
                    // 100 accept 0 and 100, and reject 101 with DataOutOfLimits.
                    if (((Convert.ToDouble(v) >= Convert.ToDouble(min)) && (Convert.ToDouble(v) <= Convert.ToDouble(max)))||((isIgnore)&&(Convert.ToDouble(v) ==vIgnore)))
                    {
                        // BitConverter gives the host's byte order. SByte is widened to Int16 and
                        // so takes two bytes, while Byte takes one.
                        if (v is Byte)
                            retvalue = new byte[] { ((byte)v) };
                        else if (v is SByte)
                            retvalue = BitConverter.GetBytes((Int16)((SByte)v));
                        else if (v is Int16)
                            retvalue = BitConverter.GetBytes((Int16)v);
                        else if (v is UInt16)
                            retvalue = BitConverter.GetBytes((UInt16)v);
                        else if (v is Int32)
                            retvalue = BitConverter.GetBytes((Int32)v);
                        else if (v is UInt32)
                            retvalue = BitConverter.GetBytes((UInt32)v);
                        else if (v is Int64)
                            retvalue = BitConverter.GetBytes((Int64)v);
                        else if (v is UInt64)
                            retvalue = BitConverter.GetBytes((UInt64)v);
                        else if (v is Single)
                            retvalue = BitConverter.GetBytes((Single)v);
                        else if (v is Double)
                            retvalue = BitConverter.GetBytes((Double)v);
                        else
                            return null;
                        // A 24-bit value was held in a 4-byte integer, and only its first three
                        // bytes are kept; it also skips the length check that follows. Other
                        // images longer than Len times bpd are refused with BadData, for example
                        // an Int32 of 4 bytes for an element with Len 1 on a 2-byte protocol.
                        if ((el.NativeDataType == OPCNetTypeCode.UInt24) || (el.NativeDataType == OPCNetTypeCode.Int24))
                        {
                            byte[] oldretvalue = new byte[3];
                            Array.Copy(retvalue, oldretvalue, 3);
                            retvalue = new byte[3];
                            Array.Copy(oldretvalue, retvalue, 3);
                        }
                        else
                        if ((retvalue.Length > el.Len * bpd))
                            return null;

                        // Flag bit 1 swaps bytes inside each 16-bit word, mirroring ReverseBytes
                        // on read; a 3-byte value is reversed whole, as the read reverses it.
                        if (((element.ProtocolFlags & 1) == 1) && (retvalue.Length >= 2))
                        {
                            if (retvalue.Length == 3)
                                Array.Reverse(retvalue);
                            else
                            for (int i = 0; i < retvalue.Length; i += 2)
                            {
                                byte oldbyte = retvalue[i];
                                retvalue[i] = retvalue[i + 1];
                                retvalue[i + 1] = oldbyte;
                            }
                        }

                        // Flag bit 2 swaps the two 16-bit words inside each 4-byte group, so A B C
                        // D becomes C D A B. Together with bit 1 the result is D C B A, matching
                        // the full reversal the read side applies to 4 bytes with both switches
                        // on. An 8-byte image is swapped group by group, so A B C D E F G H
                        // becomes C D A B G H E F.
                        if (((element.ProtocolFlags & 2) == 2) && (retvalue.Length >= 4))
                        {
                            for (int i = 0; i < retvalue.Length; i += 4)
                            {
                                byte oldbyte = retvalue[i];
                                byte oldbyte2 = retvalue[i+1];
                                retvalue[i] = retvalue[i + 2];
                                retvalue[i+1] = retvalue[i + 3];
                                retvalue[i + 2] = oldbyte;
                                retvalue[i + 3] = oldbyte2;
                            }
                        }
                        // A value shorter than the element, such as a byte in a 2-byte register,
                        // is padded with zeros to the element's length.
                        if (retvalue.Length < el.Len * bpd)
                            Array.Resize(ref retvalue, el.Len * bpd);
                        // Success is set only here, after every check has passed.
                        result = OPCNetWriteResult.Success;
                        return retvalue;
                    }
                    // Reached only when the value fell outside Min and Max.
                    result = OPCNetWriteResult.DataOutOfLimits;

                    return null;

                }
                else if (element is OPCNetBufferElement)
                {
                    OPCNetBufferElement el = element as OPCNetBufferElement;

                    // A byte array no longer than Len is returned as it is and not padded to Len;
                    // Len counts bytes here, not address units.
                    if (value is byte[])
                    {
                        byte[] v = (byte[])value;
                        if (v.Length > el.Len)
                        {
                           
                            return null;
                        }
                        else
                        {
                            Array.Copy(v, v, v.Length);
                            result = OPCNetWriteResult.Success;
                            return v;
                        }
                    }

                    else
                        if ((value is object[]) && (((object[])value)[0] is int))
                        {
                            // An object array whose first entry is an int is accepted when every
                            // entry is an int from 0 to 255 and there are no more than Len of
                            // them. Another entry type makes the cast throw, and an empty array
                            // makes the first-entry test throw; both end as null with BadData.
                            object[] v = (object[])value;
                            byte[] vv = new byte[v.Length];
                            for (int i = 0; i < vv.Length; i++)
                            {
                                int vvv = (int)v[i];
                                if ((vvv >= 0) && (vvv <= 0xff))
                                    vv[i] = (byte)(vvv);
                                else
                                    return null;
                            }

                            if (vv.Length > el.Len)
                            {

                                return null;
                            }
                            else
                            {
                                Array.Copy(vv, vv, vv.Length);
                                result = OPCNetWriteResult.Success;
                                return vv;
                            }

                        }
                    return null;
                }
                else if (element is OPCNetDateTimeElement)
                {
                    // A DateTime, or text the current culture can parse, is encoded; anything else
                    // gives null with BadData. A 16-byte element uses the 16-byte layout, and
                    // every other length uses the 8-byte one.
                    if ((element as OPCNetDateTimeElement).Len == 16)
                    {

                        byte[] retvalue = new byte[16];
                        DateTime dt = DateTime.MinValue;
                        bool result2 = false;
                        if (value is DateTime)
                        { dt = (DateTime)value; result2 = true; }
                        else if (value is String)
                            result2 = DateTime.TryParse((string)value, out dt);
                        if (result2)
                        {
                            // Mirrors the 16-byte read layout and adds the day of the week in byte
                            // 4, from Sunday 0 to Saturday 6. The year goes in with its low byte
                            // first, and the remaining bytes stay zero.
                            retvalue[12] = (byte)dt.Second;
                            retvalue[10] = (byte)dt.Minute;
                            retvalue[8] = (byte)dt.Hour;
                            retvalue[6] = (byte)dt.Day;
                            retvalue[4] = (byte)dt.DayOfWeek;
                            retvalue[2] = (byte)dt.Month;
                            retvalue[1] = (byte)((dt.Year & 0xff00) >> 8);
                            retvalue[0] = (byte)(dt.Year & 0x00ff);
                            result = OPCNetWriteResult.Success;
                            return retvalue;
                        }
                        else
                        {
                            return null;
                        }
                    }
                    else
                    {

                        byte[] retvalue = new byte[8];
                        DateTime dt = DateTime.MinValue;
                        bool result2 = false;
                        if (value is DateTime)
                        { dt = (DateTime)value; result2 = true; }
                        else if (value is String)
                            result2 = DateTime.TryParse((string)value, out dt);
                        if (result2)
                        {
                            // Mirrors the 8-byte read layout, with the day of the week in byte 3
                            // and the year split into its last two digits in byte 6 and its
                            // century in byte 7.
                            retvalue[0] = (byte)dt.Second;
                            retvalue[1] = (byte)dt.Minute;
                            retvalue[2] = (byte)dt.Hour;
                            retvalue[3] = (byte)dt.DayOfWeek;
                            retvalue[4] = (byte)dt.Day;
                            retvalue[5] = (byte)dt.Month;
                            retvalue[6] = (byte)(dt.Year % 100);
                            retvalue[7] = (byte)(dt.Year / 100);
                            result = OPCNetWriteResult.Success;
                            return retvalue;
                        }
                        else
                        {
                            return null;
                        }
                    }

                }

                return null;
            }
            catch
            {
                // Conversion failures and the explicit throws above all leave result at BadData.
                return null;
            }
        }
        /// <summary>
        /// Decodes a standalone buffer for an element into the requested type with the same steps
        /// as StoreData. It reads from index 0, takes the byte-order switches from ProtocolFlags
        /// and returns the quality through an out parameter. Unlike StoreData it stages nothing on
        /// an item.
        /// </summary>
        public static object GetDataFromBuffer(OPCNetElement item, byte[] buffer, OPCNetTypeCode requestdatatype, out Quality quality)
        {
            object icval = null;
            quality = Quality.Good;
            // A null buffer or element returns null with quality still Good.
            if ((buffer!=null)&&(item!=null))
            {
                // Bit 2 of ProtocolFlags selects word reversal and bit 1 byte reversal, the same
                // bits GetItemBuffer applies on writes.
                bool ReverseWords = (item.ProtocolFlags & 2) == 2;
                bool ReverseBytes = (item.ProtocolFlags & 1) == 1;
                int Len = item.Len;
                int bpd = SelriVo.IO.Drivers.Protocols.Protocol.ProtocolDataLen(item.Protocol, item.Address);


                if (item is OPCNetAnalogElement)
                {
                    OPCNetAnalogElement el = item as OPCNetAnalogElement;
                    if (el.NativeDataType == OPCNetTypeCode.Byte)
                        icval = GetFromPrimitiveBuffer(buffer, 0, 1, ReverseBytes, ReverseWords)[0];
                    else if (el.NativeDataType == OPCNetTypeCode.SByte)
                        icval = (sbyte)GetFromPrimitiveBuffer(buffer, 0, 1, ReverseBytes, ReverseWords)[0];
                    else if (el.NativeDataType == OPCNetTypeCode.Int16)
                        icval = BitConverter.ToInt16(GetFromPrimitiveBuffer(buffer, 0, 2, ReverseBytes, ReverseWords), 0);
                    else if (el.NativeDataType == OPCNetTypeCode.UInt16)
                        icval = BitConverter.ToUInt16(GetFromPrimitiveBuffer(buffer, 0, 2, ReverseBytes, ReverseWords), 0);
                    else if (el.NativeDataType == OPCNetTypeCode.Int24)
                        icval = BitConverterExtension.ToInt24(GetFromPrimitiveBuffer(buffer, (0), 3, ReverseBytes, ReverseWords), 0);
                    else if (el.NativeDataType == OPCNetTypeCode.UInt24)
                        icval = BitConverterExtension.ToUInt24(GetFromPrimitiveBuffer(buffer, (0), 3, ReverseBytes, ReverseWords), 0);
                    else if (el.NativeDataType == OPCNetTypeCode.Int32)
                        icval = BitConverter.ToInt32(GetFromPrimitiveBuffer(buffer, 0, 4, ReverseBytes, ReverseWords), 0);
                    else if (el.NativeDataType == OPCNetTypeCode.UInt32)
                        icval = BitConverter.ToUInt32(GetFromPrimitiveBuffer(buffer, 0, 4, ReverseBytes, ReverseWords), 0);
                    else if (el.NativeDataType == OPCNetTypeCode.Int64)
                        icval = BitConverter.ToInt64(GetFromPrimitiveBuffer(buffer, 0, 8, ReverseBytes, ReverseWords), 0);
                    else if (el.NativeDataType == OPCNetTypeCode.UInt64)
                        icval = BitConverter.ToUInt64(GetFromPrimitiveBuffer(buffer, 0, 8, ReverseBytes, ReverseWords), 0);
                    else if (el.NativeDataType == OPCNetTypeCode.Single)
                        icval = BitConverter.ToSingle(GetFromPrimitiveBuffer(buffer, 0, 4, ReverseBytes, ReverseWords), 0);
                    else if (el.NativeDataType == OPCNetTypeCode.Double)
                        icval = BitConverter.ToDouble(GetFromPrimitiveBuffer(buffer, 0, 8, ReverseBytes, ReverseWords), 0);
                    else
                    {
                        // An unlisted native type returns null at once, with quality left Good.
                        icval = null;
                        return icval;
                    }
                    double esu_min = el.Min;
                    double esu_max = el.Max;
                    double val = Convert.ToDouble(icval);
                    // Formula scaling as in StoreData: Min and Max go through the same formula as
                    // the reading, so the limit checks compare like units.
                    if ((el.Formula != null) && (el.Formula != ""))
                    {
                        OPCNetParser parser = new OPCNetParser();
                        parser.AddVariable("Me", val);
                        icval = parser.Evaluate(el.Formula);
                        parser.SetVariableValue("Me", esu_min);
                        esu_min = parser.Evaluate(el.Formula);
                        parser.SetVariableValue("Me", esu_max);
                        esu_max = parser.Evaluate(el.Formula);
                        val = Convert.ToDouble(icval);
                    }
                    if (requestdatatype == OPCNetTypeCode.String)
                    {
                        string v = "";
                        if ((val >= esu_min) && (val <= esu_max))
                        {
                            // An empty Format uses the invariant culture, but a set Format is
                            // applied in the current culture here, where StoreData passes the
                            // invariant one.
                            if (el.Format == "")
                                v = val.ToString(NumberFormatInfo.InvariantInfo) + " " + el.UM;
                            else
                                v = string.Format(el.Format + " " + el.UM, val);
                        }
                        else if (val < esu_min)
                        {
                            v = "FS-";
                            quality = Quality.Uncertain | Quality.ConfigError | Quality.SensorFailure | Quality.OPCLimitLow;
                        }
                        else
                        {
                            v = "FS+";
                            quality = Quality.Uncertain | Quality.ConfigError | Quality.SensorFailure | Quality.OPCLimitHigh;
                        }
                        icval = v;
                    }
                    else if (
                            (requestdatatype == OPCNetTypeCode.Byte) ||
                            (requestdatatype == OPCNetTypeCode.SByte) ||
                            (requestdatatype == OPCNetTypeCode.Int16) ||
                            (requestdatatype == OPCNetTypeCode.UInt16) ||
                            (requestdatatype == OPCNetTypeCode.Int32) ||
                            (requestdatatype == OPCNetTypeCode.UInt32) ||
                            (requestdatatype == OPCNetTypeCode.Int64) ||
                            (requestdatatype == OPCNetTypeCode.UInt64) ||
                            (requestdatatype == OPCNetTypeCode.Single) ||
                            (requestdatatype == OPCNetTypeCode.Double))
                    {
                        // Out-of-range numeric values are still returned and flagged through
                        // quality only. ChangeType rounds ties to even and throws
                        // OverflowException, uncaught here, when the value does not fit.
                        if (val > esu_max)
                            quality = Quality.Uncertain | Quality.ConfigError | Quality.SensorFailure | Quality.OPCLimitHigh;
                        else if (val < esu_min)
                            quality = Quality.Uncertain | Quality.ConfigError | Quality.SensorFailure | Quality.OPCLimitLow;
                        icval = Convert.ChangeType(icval, (TypeCode)requestdatatype);
                    }
                        else if (requestdatatype == OPCNetTypeCode.Int24)
                    {
                        if (val > esu_max)
                            quality = Quality.Uncertain | Quality.ConfigError | Quality.SensorFailure | Quality.OPCLimitHigh;
                        else if (val < esu_min)
                            quality = Quality.Uncertain | Quality.ConfigError | Quality.SensorFailure | Quality.OPCLimitLow;
                        icval = Convert.ToInt32(icval);
                    }
                        else if (requestdatatype == OPCNetTypeCode.UInt24)
                    {
                        if (val > esu_max)
                            quality = Quality.Uncertain | Quality.ConfigError | Quality.SensorFailure | Quality.OPCLimitHigh;
                        else if (val < esu_min)
                            quality = Quality.Uncertain | Quality.ConfigError | Quality.SensorFailure | Quality.OPCLimitLow;
                        icval = Convert.ToUInt32(icval);
                    }
                    else
                    {
                        icval = null; quality = Quality.ConfigError;
                    }
                }
                else if (item is OPCNetDigitalElement)
                {
                    // Bit extraction matches StoreData's digital branch, using the buffer's first
                    // byte or word; a Len other than 1 or 2 yields false.
                    OPCNetDigitalElement el = item as OPCNetDigitalElement;
                    bool icval2 = false;
                    int protocoldatalen = SelriVo.IO.Drivers.Protocols.Protocol.ProtocolDataLen(item.Protocol, item.Address);
                    if ((el.Len == 1) && (protocoldatalen == 1))
                        icval2 = (buffer[0] & (1 << el.Bit)) != 0;
                    else if ((el.Len == 1) && (protocoldatalen == 2))
                        icval2 = (BitConverter.ToUInt16(GetFromPrimitiveBuffer(buffer, 0, 2, ReverseBytes, ReverseWords), 0) & (1 << el.Bit)) != 0;
                    else if (el.Len == 2)
                        icval2 = (BitConverter.ToUInt16(GetFromPrimitiveBuffer(buffer, 0, 2, ReverseBytes, ReverseWords), 0) & (1 << el.Bit)) != 0;


                    // As in StoreData, integer requests get 1 or 0, while SByte, Single and Double
                    // are not listed and get ConfigError.
                    if (requestdatatype == OPCNetTypeCode.String)
                    {
                        icval = icval2 ? el.OneText : el.ZeroText;
                    }
                    else if (requestdatatype == OPCNetTypeCode.Boolean)
                    {
                        icval = icval2;
                    }
                    else if (
                            (requestdatatype == OPCNetTypeCode.Byte) ||
                            (requestdatatype == OPCNetTypeCode.UInt16) ||
                            (requestdatatype == OPCNetTypeCode.UInt32) ||
                            (requestdatatype == OPCNetTypeCode.Int16) ||
                            (requestdatatype == OPCNetTypeCode.Int32) ||
                            (requestdatatype == OPCNetTypeCode.Int64) ||
                            (requestdatatype == OPCNetTypeCode.UInt64))
                    {
                        byte v = icval2 ? (byte)1 : (byte)0;
                        icval = Convert.ChangeType(v, (TypeCode)requestdatatype);
                    }
                        else if ((requestdatatype == OPCNetTypeCode.UInt24))
                    {
                        byte v = icval2 ? (byte)1 : (byte)0;
                        icval = Convert.ToUInt32(v);
                    }
                        else if ((requestdatatype == OPCNetTypeCode.Int24))
                    {
                        byte v = icval2 ? (byte)1 : (byte)0;
                        icval = Convert.ToInt32(v);
                    }
                    else
                    {
                        icval = null; quality = Quality.ConfigError;
                    }
                }
                else if (item is OPCNetBufferElement)
                {
                    // Copies the first Len bytes; a buffer shorter than Len makes Array.Copy
                    // throw, and this method does not catch it.
                    if (requestdatatype == OPCNetTypeCode.ByteArray)
                    {
                        byte[] v = new byte[Len];
                        Array.Copy(buffer, 0, v, 0, v.Length);
                        icval = v;
                    }
                    else
                    {
                        icval = null; quality = Quality.ConfigError;
                    }
                }
                else if (item is OPCNetDateTimeElement)
                {
                    // Only the 8-byte layout is decoded, whatever Len is. A Len below 8 makes the
                    // field reads throw inside the try, which gives MinValue with Uncertain, the
                    // same result as an invalid date.
                    byte[] v = new byte[Len];
                    Array.Copy(buffer, 0, v, 0, v.Length);
                    try
                    {
                        int iseconds = v[0];
                        int iminutes = v[1];
                        int ihours = v[2];
                        int iday = v[4];
                        int imonth = v[5];
                        int iyear = v[6] + (v[7] * 100);
                        DateTime dt = new DateTime(iyear, imonth, iday, ihours, iminutes, iseconds);
                        if (requestdatatype == OPCNetTypeCode.String)
                        {
                            icval = dt.ToShortDateString() + " " + dt.ToLongTimeString();
                        }
                        else if (requestdatatype == OPCNetTypeCode.DateTime)
                            icval = dt;
                        else
                        {
                            icval = null; quality = Quality.ConfigError;
                        }
                    }
                    catch
                    {
                        icval = DateTime.MinValue;
                        quality= Quality.Uncertain;
                    }
                }
            }

            // icval is null for element kinds not handled above, again with quality Good.
            return icval;
        }
    }
}
