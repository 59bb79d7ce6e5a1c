/*
 * Represents one OPC item and converts between the raw device bytes and the value type a client
 * requests. BindAddress fills the addressing, scaling, range and type settings from
 * ProxyOPCServer.m_opcItemElements by ItemID. Assigning Buffer decodes raw bytes into Value
 * according to NativeType and RequestDataType, and GetBuffer encodes a client value back into raw
 * bytes. Quality assignments remember the previous quality, and StoreOldValue snapshots Value.
 * IsChanged compares against both to decide whether the item changed since the last snapshot.
 * IsTimeToUpdate gates polling with SamplingRate and m_lastUpdate.
 */
using System;
using System.Linq;
using SelriVo.Serialization;

namespace SelriVo.Runtime.ScadaServices
{
    /// <summary>
    /// This contains all the OPCItem and runtime's values for the Serial table.
    /// </summary>
    /// <remarks>
    /// Access to OPCItems exposed by the ProxyOPCServer must be done from
    /// this class.
    /// This class encapsulate some added properties not available for
    /// OPCItem, as buffer, runtime data type, etc..
    /// </remarks>    
    public class ProxyOPCItem
    {
        /// <summary>
        /// Return the end addres of the Buffer array.
        /// </summary>
        public int EndAddress
        {
            // The end address is inclusive. Example: Address 0x10 with Len 4 gives 0x13.
            get
            {
                return Address + Len - 1;
            }
            // Len is derived from the current Address, so set Address first. Example: Address 0x10
            // and EndAddress 0x13 give Len 4.
            set
            {
                Len = value - Address + 1;
            }
        }

        /// <summary>
        /// Get the OPCItem's ItemID field.
        /// </summary>
        public string ItemID;

        /// <summary>
        /// Get the OPCItem's RequestDataType (System.Type) field.
        /// </summary>
        public Type RequestDataType;

        /// <summary>
        /// Get the OPCItem's CanonicalDataType (System.Type) field.
        /// </summary>
        public Type CanonicalDataType; /* all generic requested values types are stored here */

        /// <summary>
        /// Get the OPCItem's NativeDataType (System.Type) field.
        /// </summary>
        public Type NativeDataType;    /* type of value */

        /// <summary>
        /// Get the OPCItem's Timestamp (DateTime) field.
        /// </summary>
        public DateTime Timestamp;

        /// <summary>
        /// Get or set the OPCItem's Value (System.object).
        /// </summary>
        public object Value            /* the value of OPCItem */
        {
            get
            {
                return m_value;
            }
            // Does not touch m_oldvalue. The previous value is captured only by StoreOldValue.
            set
            {
                m_value = value;
            }
        }

        /// <summary>
        /// Used to store the old value, you must call StoreOldValue()
        /// to store the OPCITem value.
        /// </summary>
        public void StoreOldValue()
        {
            // Copies the reference. Decoding a Buffer builds a new array each time, so a stored
            // byte[] old value is not overwritten by the next decode.
            m_oldvalue = m_value;
        }

        /// <summary>
        /// Get the OPCItem's Quality (OPCQuality) field.
        /// </summary>
        public Quality Quality
        {
            get
            {
                return m_quality;
            }
            // Every assignment, even of the same quality, moves the current quality into
            // m_oldquality. IsChanged therefore sees only the difference made by the latest
            // assignment.
            set
            {
                m_oldquality = m_quality;
                m_quality = value;
            }
        }

        /// <summary>
        /// Get the OPCItem's Active (Booean) field.
        /// </summary>
        public bool Active;            /* is item active ? */

        /// <summary>
        /// Get the OPCItem's ClientHandle (integer) field.
        /// </summary>
        public int ClientHandle;       /* client handle for OPCItem */

        /// <summary>
        /// Get the OPCItem's ServerHandle (integer) field.
        /// </summary>
        public int ServerHandle;       /* server handle for OPCITem */

        /// <summary>
        /// Copied from the configuration element by BindAddress.
        /// </summary>
        public Drivers Driver;         /* target device driver name */
        public byte    DDCCode;        /* DDCCode */
        /// <summary>
        /// Parsed from hexadecimal text in BindAddress.
        /// </summary>
        public int     Address;        /* Address */
        /// <summary>
        /// Byte length of the raw value. GetBuffer uses it to choose between 3-byte and 4-byte
        /// encodings for int and uint.
        /// </summary>
        public int     Len;            /* length (bytes or bit) of OPCItem */
        /// <summary>
        /// Bit index tested in the first buffer byte for Digital items, so only 0 to 7 address a
        /// real bit.
        /// </summary>
        public int     Bit;            /* bit of register used */
        /// <summary>
        /// Milliseconds between reads, compared in IsTimeToUpdate.
        /// </summary>
        public int     SamplingRate;   /* frequency to read the item */
        /// <summary>
        /// Returned as Value for a set bit when a Digital item is requested as string.
        /// </summary>
        public string  OneText;        /* digital status '1' messagge */
        public string  ZeroText;       /* digital status '0' message */
        /// <summary>
        /// Expression evaluated with variable Me bound to the raw value. It is also applied to Min
        /// and Max to get the scaled range limits.
        /// </summary>
        public string  Formula;        /* formula to evaluate value */
        /// <summary>
        /// Maps an engineering value back to raw units in GetBuffer, evaluated with Me bound to
        /// that value.
        /// </summary>
        public string  InvFormula;     /* inverse formula 'Value = Function(RawValue)' to evaluate value */
        /// <summary>
        /// Composite format string passed to String.Format with the scaled value as argument 0.
        /// </summary>
        public string  Format;         /* displaying format */
        public string  UM;             /* measure unit */
        /// <summary>
        /// Min and Max are in raw units. Analog decoding scales them through Formula before
        /// comparing.
        /// </summary>
        public double  Min;            /* range min */
        public double  Max;            /* range max */
        /// <summary>
        /// Fraction of the scaled range an analog value must move to count as changed. For example,
        /// 0.01 means 1%.
        /// </summary>
        public double  Deadband;       /* deadband */
        public string  Description;    /* item description */

        /// <summary>
        /// Get the OPCItem's Updating (boolean) field.
        /// </summary>
        public bool Updating;        /* if updating : true */

        /// <summary>
        /// Starts at DateTime.MinValue, so the first IsTimeToUpdate call returns true.
        /// </summary>
        internal DateTime m_lastUpdate;

        /// <summary>
        /// The Quality property setter runs here, so m_oldquality takes the default 0 (Bad) and
        /// m_quality becomes WaitingForInitialData. m_firstupdate makes the first IsChanged call
        /// report a change.
        /// </summary>
        public ProxyOPCItem()
        {
            m_lastUpdate = DateTime.MinValue;
            SamplingRate = 1000;                    // default value
            RequestDataType = typeof(string);       // default value
            CanonicalDataType = typeof(string);
            NativeType = SelriVo.Serialization.NativeItemType.Binary;
            Quality = SelriVo.Runtime.Quality.WaitingForInitialData;
            DDCCode = 1;
            m_firstupdate = true;
            Len = 1;
            Active = true;
        }

        /// <summary>
        /// Check if ProxyOPCItem is at sampling time.
        /// </summary>
        /// <returns>A boolean, true if ready to sample</returns>        
        public bool IsTimeToUpdate()
        {
            // Example: SamplingRate 1000 and a last update 1200 ms ago give 1200 >= 1000, so it is
            // time to sample.
            return DateTime.Now.Subtract(m_lastUpdate).TotalMilliseconds >= SamplingRate;
        }

        /// <summary>
        /// Init the ProxyOPCItem's properties from OPCItemElement and bind it.
        /// </summary>
        /// <returns>A boolean, true if OPCItem is bound</returns>        
        public bool BindAddress()
        {
            Serialization.OPCItemElement e = null;
            // Any exception from the lookup is swallowed. An unknown ItemID leaves e null and the
            // method returns false without changing any field.
            try
            {
                e = ProxyOPCServer.m_opcItemElements[ItemID];
            }
            catch { }
            if (e != null)
            {
                Driver = e.Driver;
                // Example: "1A" becomes 26. Text that is not valid hex throws, and that exception
                // is not caught here.
                Address = Convert.ToInt32(e.Address, 16);
                Len = e.Len;
                DDCCode = e.DDCCode;
                Format = e.Format;
                Formula = e.Formula;
                // Type names from the configuration are resolved to System.Type through
                // OPCItem.GetTypeByName.
                NativeDataType = OPCItem.GetTypeByName(e.NativeDataType);
                CanonicalDataType = OPCItem.GetTypeByName(e.CanonicalDataType);
                InvFormula = e.InvFormula;
                Bit = e.Bit;
                UM = e.UM;
                NativeType = e.ItemType;
                Min = e.Min;
                Max = e.Max;
                OneText = e.OneText;
                ZeroText = e.ZeroText;
                SamplingRate = e.SamplingRate;
                Deadband = e.Deadband;
                return true;
            }
            return false;
        }

        /// <summary>
        /// Encodes a client value into raw bytes for NativeDataType. It returns null when the
        /// inverse-formula result is outside the range or when no type branch matches.
        /// </summary>
        internal byte[] GetBuffer(object value)
        {
            byte[] ret = null;

            Type tpy = NativeDataType;
            Type vtp = value.GetType();

            object set_value = value;

            // For Analog items with an inverse formula, the limits are InvFormula applied to Min
            // and Max, and the value is accepted only if InvFormula(value) lies between them.
            // Example: "Me*10" with Min 0 and Max 100 gives limits 0 and 1000, so 12.5 becomes 125
            // and is accepted.
            if (NativeType == Serialization.NativeItemType.Analog &&
                InvFormula != null && InvFormula != "")
            {
                // One parser is reused: AddVariable declares Me once, and SetVariableValue rebinds
                // it for each later evaluation.
                DoubleParser parser = new DoubleParser();
                parser.AddVariable("Me", Min);
                double lmin = parser.Evaluate(InvFormula);
                parser.SetVariableValue("Me", Max);
                double lmax = parser.Evaluate(InvFormula);

                // convert value
                double v = Convert.ToDouble(set_value);
                parser.SetVariableValue("Me", v);
                double ris = parser.Evaluate(InvFormula);
                if (ris < lmin || ris > lmax)
                    return null;
                set_value = ris;
            }

            // value : arriva il valore.
            // process : biz = valore grezzo 
            object biz = Convert.ChangeType(set_value, NativeDataType);

            switch (NativeType)
            {
                case Serialization.NativeItemType.Analog:
                case Serialization.NativeItemType.Binary:

                    // BitConverter emits bytes in the host byte order.
                    if (tpy == typeof(byte))
                    {
                        ret = new byte[] { (byte)biz };
                    }
                    else
                        if (tpy == typeof(sbyte))
                        {
                            ret = new byte[] { unchecked((byte)((sbyte)biz)) };
                        }
                        else
                            if (tpy == typeof(short))
                            {
                                ret = BitConverter.GetBytes((short)biz);
                            }
                            else
                                if (tpy == typeof(ushort))
                                {
                                    ret = BitConverter.GetBytes((ushort)biz);
                                }
                                else
                                    if (tpy == typeof(int) && Len == 3)
                                    {
                                        ret = BitConverter.GetBytes((int)biz).Take(3).ToArray();
                                    }
                                    else
                                        if (tpy == typeof(uint) && Len == 3)
                                        {
                                            ret = BitConverter.GetBytes((uint)biz).Take(3).ToArray();
                                        }
                                        else
                                            if (tpy == typeof(int) && Len == 4)
                                            {
                                                ret = BitConverter.GetBytes((int)biz);
                                            }
                                            else
                                                if (tpy == typeof(uint) && Len == 4)
                                                {
                                                    ret = BitConverter.GetBytes((uint)biz);
                                                }
                                                else
                                                    if (tpy == typeof(long))
                                                    {
                                                        ret = BitConverter.GetBytes((long)biz);
                                                    }
                                                    else
                                                        if (tpy == typeof(ulong))
                                                        {
                                                            ret = BitConverter.GetBytes((ulong)biz);
                                                        }
                                                        else
                                                            if (tpy == typeof(float))
                                                            {
                                                                ret = BitConverter.GetBytes((float)biz);
                                                            }
                                                            else
                                                                if (tpy == typeof(double))
                                                                {
                                                                    ret = BitConverter.GetBytes((double)biz);
                                                                }
                    break;

                case Serialization.NativeItemType.Digital:

                    // Digital values become a single byte, 1 or 0. A nonzero byte input is
                    // normalised to 1.
                    if (tpy == typeof(bool))
                    {
                        ret = new byte[1];
                        ret[0] = ((bool)biz == true) ? (byte)1 : (byte)0;
                    }
                    else
                        if (tpy == typeof(byte))
                        {
                            ret = new byte[1];
                            ret[0] = (((byte)biz) == 0) ? (byte)0 : (byte)1;
                        }
                    break;

                case Serialization.NativeItemType.Time:

                    // Eight-byte layout: second, minute, hour, weekday (Monday 1 through Sunday
                    // 7), day, month, year mod 100, and century (year / 100).
                    if (tpy == typeof(DateTime))
                    {
                        byte cDow, cCYear;
                        DateTime d = (DateTime)biz;
                        cCYear = (byte)(d.Year / 100);
                        // DayOfWeek numbers Sunday as 0, so it is remapped to 7 to keep weekdays 1
                        // to 7.
                        if (d.DayOfWeek == DayOfWeek.Sunday)
                            cDow = (byte)7;
                        else
                            cDow = (byte)d.DayOfWeek;
                        ret = new byte[8];
                        ret[0] = (byte)d.Second;
                        ret[1] = (byte)d.Minute;
                        ret[2] = (byte)d.Hour;
                        ret[3] = (byte)cDow;
                        ret[4] = (byte)d.Day;
                        ret[5] = (byte)d.Month;
                        ret[6] = (byte)(d.Year % 100);
                        ret[7] = (byte)cCYear;
                    }
                    break;

                case Serialization.NativeItemType.Buffer:

                    // The byte[] is copied, so the returned buffer does not share storage with the
                    // caller's array.
                    if (biz is byte[])
                    {
                        ret = new byte[((byte[])biz).Length];
                        Array.Copy((byte[])biz, ret, ((byte[])biz).Length);
                    }

                    break;
            }
            return ret;
        }

        /// <summary>
        /// Get or set the OPCItem's Buffer (byte array) field.
        /// </summary>
        /// <remarks>The array is padded to NativeDataType dimension.</remarks>        
        public byte[] Buffer
        {
            // Returns the last raw array exactly as assigned.
            get
            {
                return m_buffer;
            }

            // Stores the array reference and decodes it into Value using NativeType and
            // RequestDataType. An unsupported RequestDataType leaves Value null.
            set
            {
                m_buffer = value;
                byte[] padBuffer;
                switch (NativeType)
                {

                    case Serialization.NativeItemType.Time:
                        padBuffer = new byte[8];
                        // Pads to 8 bytes. A buffer longer than 8 makes Array.Copy throw.
                        Array.Copy(m_buffer, padBuffer, m_buffer.Length);
                        if (RequestDataType == typeof(String))
                        {
                            // Produces year/month/day, then a newline, then hour:minute, from
                            // bytes 6, 5, 4, 2 and 1. Seconds and weekday are not shown.
                            Value = String.Format("{4:00}/{3:00}/{2:00}\n{1:00}:{0:00}", new object[] { padBuffer[1], padBuffer[2], padBuffer[4], padBuffer[5], padBuffer[6] });
                            return;
                        }
                        else
                            if (RequestDataType == typeof(System.DateTime))
                            {
                                try
                                {
                                    // The year is byte 6 plus 2000; the century byte is not read.
                                    // Field values that form no valid date fall to
                                    // DateTime.MinValue.
                                    Value = new System.DateTime(padBuffer[6] + 2000, padBuffer[5], padBuffer[4], padBuffer[2], padBuffer[1], padBuffer[0]);
                                    return;
                                }
                                catch
                                {
                                    Value = DateTime.MinValue;
                                }
                                return;
                            }
                        Value = null;
                        break;

                    case Serialization.NativeItemType.Binary:
                        padBuffer = new byte[8];
                        // Copying into 8 zeroed bytes lets every width be read as up to 64 bits.
                        Array.Copy(m_buffer, padBuffer, m_buffer.Length); /* now is 64 bit */
                        // evaluate signedness for - signal..
                        if (IsSigned(NativeDataType) && ((padBuffer[m_buffer.Length - 1] & 0x80) == 0x80))
                        {
                            for (int i = m_buffer.Length; i <= 7; i++)
                                padBuffer[i] = 0xFF;
                        }

                        if (RequestDataType == typeof(byte))
                        {
                            Value = padBuffer[0]; return;
                        }
                        else
                            if (RequestDataType == typeof(sbyte))
                            {
                                Value = (sbyte)padBuffer[0]; return;
                            }
                            else
                                if (RequestDataType == typeof(ushort))
                                {
                                    Value = BitConverter.ToUInt16(padBuffer, 0); return;
                                }
                                else
                                    if (RequestDataType == typeof(short))
                                    {
                                        Value = BitConverter.ToInt16(padBuffer, 0); return;
                                    }
                                    else
                                        if (RequestDataType == typeof(uint))
                                        {
                                            Value = BitConverter.ToUInt32(padBuffer, 0); return;
                                        }
                                        else
                                            if (RequestDataType == typeof(int))
                                            {
                                                Value = BitConverter.ToInt32(padBuffer, 0); return;
                                            }
                                            else
                                                if (RequestDataType == typeof(ulong))
                                                {
                                                    Value = BitConverter.ToUInt64(padBuffer, 0); return;
                                                }
                                                else
                                                    if (RequestDataType == typeof(long))
                                                    {
                                                        Value = BitConverter.ToInt64(padBuffer, 0); return;
                                                    }
                                                    else
                                                        if (RequestDataType == typeof(float))
                                                        {
                                                            Value = BitConverter.ToSingle(padBuffer, 0); return;
                                                        }
                                                        else
                                                            if (RequestDataType == typeof(double))
                                                            {
                                                                Value = BitConverter.ToDouble(padBuffer, 0); return;
                                                            }
                                                            else
                                                                if (RequestDataType == typeof(string))
                                                                {
                                                                    // The string form is the decimal text of the
                                                                    // sign-extended 64-bit value, whatever the width.
                                                                    Value = BitConverter.ToInt64(padBuffer, 0).ToString();
                                                                    return;

                                                                }
                        Value = null;
                        break;

                    case Serialization.NativeItemType.Analog:
                        padBuffer = new byte[8];
                        Array.Copy(m_buffer, padBuffer, m_buffer.Length); /* is 64 bit */
                        // evaluate signedness for - signal..
                        if (IsSigned(NativeDataType) && ((padBuffer[m_buffer.Length - 1] & 0x80) == 0x80))
                        {
                            for (int i = m_buffer.Length; i <= 7; i++)
                                padBuffer[i] = 0xFF;
                        }


                        // get 64bit signed value
                        double x = (double)BitConverter.ToInt64(padBuffer, 0);
                        
                        // make the conversion if any inside formula property
                        if (Formula != "")
                        {
                            DoubleParser parser = new DoubleParser();
                            parser.AddVariable("Me", x);
                            double res = parser.Evaluate(Formula);
                            x = res;
                        }

                        // Shifts the previous scaled value on every analog decode, independent of
                        // StoreOldValue. IsChanged uses the pair for the deadband test.
                        m_olddblvalue = m_dblvalue;
                        m_dblvalue = x;

                        // Limits are Formula applied to Min and Max, so they are in scaled units.
                        // Example: "Me/10" with Min 0 and Max 1000 gives 0 to 100.
                        DoubleParser p = new DoubleParser();
                        p.AddVariable("Me", Min);
                        double lim_min = p.Evaluate(Formula);
                        p.SetVariableValue("Me", Max);
                        double lim_max = p.Evaluate(Formula);

                        // check the range, flag the quality if the value is less..
                        if (x < lim_min)
                        {
                            // Out-of-range values flag the quality. An in-range decode does not
                            // reset it here, so the flag stays until Quality is assigned again.
                            Quality = Quality.Uncertain | Quality.ConfigError | Quality.SensorFailure | Quality.OPCLimitLow;
                        }

                        // .. higher..
                        if (x > lim_max)
                        {
                            Quality = Quality.Uncertain | Quality.ConfigError | Quality.SensorFailure | Quality.OPCLimitHigh;
                        }

                        if (RequestDataType == typeof(string))
                        {
                            // Example: Format "{0:0.0}", x 12.34 and UM "bar" give "12.3 bar".
                            // Values outside the limits give "FS".
                            if ((x >= lim_min) && (x <= lim_max))
                                Value = String.Format(Format, x) + " " + UM;
                            else
                                Value = "FS";
                        }
                        else
                            if (RequestDataType == typeof(double))
                            {
                                Value = x;
                            }
                            else
                                if (RequestDataType == typeof(float))
                                {
                                    Value = Convert.ToSingle(x);
                                }
                                else
                                    if (RequestDataType == typeof(short))
                                    {
                                        // These Convert calls round to nearest with ties to even,
                                        // and throw OverflowException when x does not fit the
                                        // target type.
                                        Value = Convert.ToInt16(x);
                                    }
                                    else
                                        if (RequestDataType == typeof(int))
                                        {
                                            Value = Convert.ToInt32(x);
                                        }
                                        else
                                            if (RequestDataType == typeof(ushort))
                                            {
                                                Value = Convert.ToUInt16(x);
                                            }
                                            else
                                                if (RequestDataType == typeof(uint))
                                                {
                                                    Value = Convert.ToUInt32(x);
                                                }
                                                else
                                                    if (RequestDataType == typeof(byte))
                                                    {
                                                        Value = Convert.ToByte(x);
                                                    }
                                                    else
                                                        if (RequestDataType == typeof(sbyte))
                                                        {
                                                            Value = Convert.ToSByte(x);
                                                        }
                                                        else
                                                        {
                                                            Value = null;
                                                        }
                        break;

                    case Serialization.NativeItemType.Digital:

                        if (RequestDataType == typeof(byte))
                        {
                            // Only the first byte is tested. Example: Bit 3 with byte 0x08 gives
                            // 1, and with 0x07 gives 0.
                            Value = (byte)((m_buffer[0] & (1 << Bit)) == (1 << Bit) ? 1 : 0);
                        }
                        else
                            if (RequestDataType == typeof(sbyte))
                            {
                                Value = (sbyte)((m_buffer[0] & (1 << Bit)) == (1 << Bit) ? 1 : 0);
                            }
                            else
                                if (RequestDataType == typeof(short))
                                {
                                    Value = (short)((m_buffer[0] & (1 << Bit)) == (1 << Bit) ? 1 : 0);
                                }
                                else
                                    if (RequestDataType == typeof(ushort))
                                    {
                                        Value = (ushort)((m_buffer[0] & (1 << Bit)) == (1 << Bit) ? 1 : 0);
                                    }
                                    else
                                        if (RequestDataType == typeof(int))
                                        {
                                            Value = (int)((m_buffer[0] & (1 << Bit)) == (1 << Bit) ? 1 : 0);
                                        }
                                        else
                                            if (RequestDataType == typeof(uint))
                                            {
                                                Value = (uint)((m_buffer[0] & (1 << Bit)) == (1 << Bit) ? 1 : 0);
                                            }
                                            else
                                                if (RequestDataType == typeof(bool))
                                                {
                                                    Value = ((m_buffer[0] & (1 << Bit)) == (1 << Bit) ? 1 : 0) != 0;
                                                }
                                                else
                                                    if (RequestDataType == typeof(string))
                                                    {
                                                        Value = ((m_buffer[0] & (1 << Bit)) == (1 << Bit)) ? OneText : ZeroText;
                                                    }
                                                    else
                                                    {
                                                        Value = null;
                                                    }
                        break;


                    case Serialization.NativeItemType.Buffer:

                        // A fresh copy, so Value never shares storage with m_buffer or with an
                        // earlier Value.
                        padBuffer = new byte[m_buffer.Length];
                        Array.Copy(m_buffer, padBuffer, m_buffer.Length);

                        if (RequestDataType == typeof(byte[]))
                        {
                            Value = padBuffer;
                        }
                        else
                            if (RequestDataType == typeof(string))
                            {
                                // BitConverter.ToString gives dash-separated hex pairs, such as
                                // "01-A2".
                                Value = BitConverter.ToString(padBuffer);
                            }
                            else
                            {
                                Value = null;
                            }
                        break;
                }
            }
        }


        /// <summary>
        /// Only sbyte, short and int need sign extension. long and ulong fill all 8 bytes already.
        /// </summary>
        private bool IsSigned(System.Type type)
        {
            return type == typeof(sbyte)
                   || type == typeof(short)
                   || type == typeof(int);
        }


        /// <summary>
        /// Order matters. A value appearing where the snapshot was null returns true first, and in
        /// that case m_firstupdate stays set for the next call. Otherwise the first call returns
        /// true and clears the flag. Later calls compare by NativeType and also report any change
        /// made by the latest Quality assignment.
        /// </summary>
        internal bool IsChanged()
        {
            bool changed = false;

            changed = changed || !(m_quality == m_oldquality);

            if (Value != null && m_oldvalue == null)
                return true;

            if (m_firstupdate)
            {
                m_firstupdate = false;
                return true;
            }

            switch (NativeType)
            {
                case Serialization.NativeItemType.Binary:

                    // Binary values are compared by their text, so equal numbers of different
                    // boxed types still match.
                    if (Value != null && m_oldvalue != null)
                        changed = Value.ToString() != m_oldvalue.ToString();
                    break;

                case Serialization.NativeItemType.Analog:

                    // Without a deadband or formula, any change in the scaled value counts.
                    if (Deadband == 0 || Formula == "")
                    {
                        changed = m_dblvalue != m_olddblvalue;
                        break;
                    }

                    // Example: Deadband 0.01, range 0 to 100 and a move of 0.5 give 0.005, which
                    // is below the deadband, so the item is not changed unless quality changed. A
                    // zero or negative raw range always reports a change.
                    if (Max - Min > 0)
                    {
                        double VL, VH;

                        var parser = new DoubleParser();
                        parser.AddVariable("Me", Min);
                        // VL and VH are Formula results for the range ends, so the deadband is
                        // relative to the scaled span.
                        VL = parser.Evaluate(Formula);
                        parser.AddVariable("Me", Max);
                        VH = parser.Evaluate(Formula);
                        changed = Math.Abs(m_dblvalue - m_olddblvalue) / (VH - VL) >= Deadband;
                    }
                    else
                        // if EGU range is 0 then all changing is notify
                        return true;

                    break;

                case Serialization.NativeItemType.Digital:

                    if (Value != null && m_oldvalue != null)
                        changed = Value.ToString() != m_oldvalue.ToString();
                    break;


                case Serialization.NativeItemType.Time:

                    if (Value is String)
                    {
                        // A string time value with a null side returns false, even if quality
                        // changed.
                        if (Value != null && m_oldvalue != null)
                            changed = Value.ToString() != m_oldvalue.ToString();
                        else
                            return false;
                    }

                    if (Value is DateTime)
                    {
                        // The cast assumes the snapshot also holds a DateTime.
                        return changed || (DateTime)Value != (DateTime)m_oldvalue;
                    }

                    break;

                case Serialization.NativeItemType.Buffer:

                    // Buffer values are compared only when both exist. Arrays are compared byte by
                    // byte, and string forms are compared as text.
                    if (Value != null && m_oldvalue != null)
                    {

                        // Arrays of different length count as changed; otherwise the bytes are
                        // compared one by one.
                        if (RequestDataType == typeof(byte[]))
                        {
                            byte[] v = (byte[])Value;
                            byte[] ov = (byte[])m_oldvalue;
                            if (v.Length != ov.Length)
                                changed = true;
                            for (int i = 0; !changed && i < v.Length; i++)
                            {
                                if (v[i] != ov[i])
                                {
                                    changed = true;
                                    break;
                                }
                            }
                        }
                        else
                            if (RequestDataType == typeof(string))
                            {
                                changed = Value.ToString() != m_oldvalue.ToString();
                            }
                    }
                    break;
            }


            // Quality is checked again so that a type branch reporting no change still notifies on
            // a quality change.
            return changed || !(m_quality == m_oldquality);
        }

        /// <summary>
        /// Returns the value captured by the last StoreOldValue call.
        /// </summary>
        internal object GetOldvalue()
        {
            return m_oldvalue;
        }

        private Quality m_quality;
        private Quality m_oldquality;
        private object m_value;
        private object m_oldvalue;
        private object m_writeoldvalue;
        private bool m_firstupdate;
        /// <summary>
        /// The scaled analog value from the latest decode, and the one before it.
        /// </summary>
        private double m_dblvalue;
        private double m_olddblvalue;
        private byte[] m_buffer;
        /// <summary>
        /// Selects the encode and decode branch. BindAddress sets it from the element's ItemType.
        /// </summary>
        public Serialization.NativeItemType NativeType;
    }
}
