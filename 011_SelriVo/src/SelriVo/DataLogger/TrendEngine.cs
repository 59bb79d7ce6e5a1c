/*
 * Samples process values into trends and runs them from a single polling thread. TrendEngine holds
 * the trend list and one database connection, and its thread visits one trend every half second
 * under DBSyncro, calling BeginSample when that trend reports it is due. Each Trend subclass gets
 * its values its own way: DDCTrend pulls a circular buffer item through OPCNetServer and parses
 * packed records, ServerTrend issues an asynchronous group read whose callback stores the sample,
 * and SimulationTrend computes sine values. Column classes carry per-item settings, and
 * TrendsNamespace loads, saves and clones the whole set as XML. A trend must get its Engine and be
 * initialized before the polling thread samples it.
 */
using System;
using System.Collections.Generic;
using SelriVo.IO.OPCNet;
using SelriVo.IO.OPCNet.Namespace;
// The trends' database is an SQLite file here (see Trend.cs).
using OleDbConnection = Mono.Data.Sqlite.SqliteConnection;
using System.Data.SqlClient;
using System.Threading.Tasks;

namespace SelriVo.DataLogger
{
    /// <summary>
    /// Reads a circular buffer of fixed-size records and stores each new record as a sample. A
    /// six-byte working buffer holds the current write address, which ReadProcedure turns into an
    /// offset before stepping a small state machine. Init decides where to start, LoadingAll reads
    /// the whole buffer once in slices, and LoadLast then reads only what was written since the
    /// previous call.
    /// </summary>
    public class DDCTrend : Trend
    {
        /// <summary>
        /// Item ID of the buffer holding the records; its hex Address and its Len define the region
        /// read in slices.
        /// </summary>
        public string DataItemID { get; set; }
        /// <summary>
        /// Item ID of the six-byte buffer whose bytes 2 to 5 carry the current write address.
        /// </summary>
        public string BKWorkBufferItemID { get; set; }
        /// <summary>
        /// Item ID of the digital item pulsed by Clear.
        /// </summary>
        public string ClearItemID { get; set; }
        /// <summary>
        /// Bytes per record; ParseAndSaveData steps through read data in strides of this size.
        /// </summary>
        public int SampleLen { get; set; }

        private OPCNetDigitalElement m_Clear;
        private OPCNetBufferElement m_WorkingBuffer;

        private OPCNetBufferElement m_Data;
        /// <summary>
        /// Clone of m_Data whose Address and Len are rewritten before each read, so slices are
        /// fetched without changing the configured item.
        /// </summary>
        private OPCNetBufferElement m_tmpData;

        private bool m_enablesampling;
        /// <summary>
        /// First position of the next slice, relative to the start of m_Data.
        /// </summary>
        private int m_fromindex;
        private int m_toindex;
        /// <summary>
        /// Write offset seen at the end of the previous ReadProcedure; LoadingAll stops once it
        /// wraps past this value, and LoadLast compares it with the new offset.
        /// </summary>
        private int m_originalindex;
        private int m_lastindex;

        /// <summary>
        /// Maximum number of positions per read, set in Init.
        /// </summary>
        private int m_slicelenght;
        /// <summary>
        /// Start address of m_Data as an integer, so offsets can be turned back into hex addresses.
        /// </summary>
        private int m_dataaddress;

        /// <summary>
        /// Init locates the starting point, LoadingAll reads the whole buffer, LoadLast follows new
        /// writes.
        /// </summary>
        private enum States { Init, LoadingAll, LoadLast };
        private States m_reasdingstate;

        /// <summary>
        /// Evaluates each column's Formula with the raw value bound to the variable Me.
        /// </summary>
        private OPCNetParser m_parser;

        /// <summary>
        /// Set when a pass has wrapped from the end of the buffer back to position 0.
        /// </summary>
        private bool m_recyclefrom0;

        /// <summary>
        /// Me is registered once here, so ParseAndSaveData only has to set its value before each
        /// Evaluate.
        /// </summary>
        public DDCTrend()
        {
            Columns = new List<TrendColumnBase>();
            TrendLineColumns = new List<TrendColumnRefLine>();
            SampleTime = 2000;
            m_parser = new OPCNetParser();
            m_parser.AddVariable("Me", 0d);
            m_recyclefrom0 = false;
        }

        public override bool Init(string ParentID)
        {
            bool retvalue = base.Init(ParentID);

            // Items are looked up by ID; a missing or wrong-typed item leaves its field null,
            // which disables sampling below.
            m_Data = Engine.OPCNetServer.FindItem(DataItemID) as OPCNetBufferElement;
            m_WorkingBuffer = Engine.OPCNetServer.FindItem(BKWorkBufferItemID) as OPCNetBufferElement;
            m_Clear = Engine.OPCNetServer.FindItem(ClearItemID) as OPCNetDigitalElement;

            // m_tmpData exists only when the data item does, and sampling stays disabled
            // otherwise, so ReadProcedure never runs with it null.
            if (m_Data != null)
                m_tmpData = (OPCNetBufferElement)m_Data.Clone();

            m_enablesampling = (m_Data != null) && (m_WorkingBuffer != null) ;

            m_reasdingstate = States.Init;

            if (m_Data != null)
            {
                // Slice size is the smaller of 30 records and m_Data.Len * SampleLen / 10; e.g.
                // SampleLen 16 and Len 100 give min(480, 160) = 160.
                m_slicelenght = Math.Min(SampleLen * 30, (m_Data.Len * SampleLen) / 10);
                // Address is hex text, e.g. "1A0" becomes 416.
                m_dataaddress = Convert.ToInt32(m_Data.Address, 16);
            }

            m_LastSampleTimeStamp = DateTime.MinValue;
            return retvalue;
        }

        internal override void BeginSample()
        {
            // Skips while a previous ReadProcedure is still running, which in LoadingAll can take
            // many seconds, and when Init did not find both buffers.
            if (m_sampling || !m_enablesampling)
                return;
            m_beginsampletime = DateTime.Now;
            m_sampling = true;

            // Sample is async void and returns at its first await, so the timestamp below is taken
            // once the background read has started, not when it ends.
            Sample();
            m_LastSampleTimeStamp = DateTime.Now;
        }

        async private void Sample()
        {
            // ReadProcedure runs on a thread-pool task; m_sampling is cleared only after it
            // returns, so the poller cannot start an overlapping read.
            await Task.Run(() => { return ReadProcedure(); });
            m_sampling = false;
        }

        /// <summary>
        /// Performs one step of the read state machine and returns 0; a failed read or a working
        /// buffer of the wrong length sends the state back to Init so the next call starts over.
        /// </summary>
        private int ReadProcedure()
        {
            OPCNetReadResult rres = OPCNetReadResult.Read;
            object val;
            Quality quality;
            int index;
            byte[] buf;
            States state;

            // The working buffer must read with good quality and be exactly six bytes; otherwise
            // nothing else is read in this call.
            Engine.OPCNetServer.ReadSync(m_WorkingBuffer, OPCNetTypeCode.ByteArray, ref rres, out val, out quality);
            if (quality == Quality.GoodNonSpecific)
            {
                buf = (byte[])val;
                if (buf.Length == 6)
                {
                    // Takes four bytes from offset 2, keeps the low 24 bits as an address and
                    // subtracts the data start; e.g. address 0x0001F4 with m_dataaddress 0x1A0
                    // gives offset 84.
                    index = (BitConverter.ToInt32(buf, 2) & 0xffffff) - m_dataaddress;

                    lock (this)
                        state = m_reasdingstate;

                    switch (state)
                    {
                        case States.Init:
                            // Reads the single position at the current write offset: a nonzero
                            // byte starts the full pass at that offset, clamped to the last
                            // position, and a zero byte starts it at 0.
                            m_tmpData.Address = string.Format("{0:X6}", m_dataaddress + index);
                            m_tmpData.Len = 1;
                            Engine.OPCNetServer.ReadSync(m_tmpData, OPCNetTypeCode.ByteArray, ref rres, out val, out quality);
                            if (quality == Quality.GoodNonSpecific)
                            {
                                if (((byte[])val)[0] != 0)
                                    m_fromindex = Math.Min(index, m_Data.Len - 1);
                                else
                                    m_fromindex = 0;
                                m_recyclefrom0 = false;
                                // Remembers where the writer was, so LoadingAll knows where to
                                // stop after wrapping.
                                m_originalindex = index;
                                m_reasdingstate = States.LoadingAll;
                            }
                            else
                            {
                                m_reasdingstate = States.Init;
                            }
                            break;
                        case States.LoadingAll:
                            {
                                // Reads the entire buffer within this one call, pausing a second
                                // between slices; m_sampling stays set throughout, so the poller
                                // starts no other read meanwhile.
                                while (true)
                                {
                                    // A slice ends after m_slicelenght positions or at the last
                                    // position, whichever comes first.
                                    m_toindex = Math.Min(m_fromindex + m_slicelenght - 1, m_Data.Len - 1);
                                    m_tmpData.Address = string.Format("{0:X6}", m_dataaddress + m_fromindex);
                                    m_tmpData.Len = m_toindex - m_fromindex + 1;
                                    Engine.OPCNetServer.ReadSync(m_tmpData, OPCNetTypeCode.ByteArray, ref rres, out val, out quality);
                                    if (quality == Quality.GoodNonSpecific)
                                    {
                                        ParseAndSaveData((byte[])val);
                                        // Reaching the last position wraps the next slice to 0 and
                                        // marks the wrap.
                                        if (m_toindex == m_Data.Len - 1)
                                        {
                                            m_fromindex = 0;
                                            m_recyclefrom0 = true;
                                            m_toindex = Math.Min(m_fromindex + m_slicelenght - 1, m_Data.Len - 1);
                                        }
                                        else
                                        {
                                            m_fromindex = m_toindex + 1;
                                        }
                                        // Stops once the pass has wrapped and reached the
                                        // remembered offset. E.g. Len 1000, slice 300, offset 400:
                                        // reads 400-699 and 700-999, wraps, reads 0-299 and
                                        // 300-599, then 600 >= 400 moves to LoadLast with the next
                                        // read starting at 600.
                                        if (m_recyclefrom0 && m_fromindex >= m_originalindex)
                                        {
                                            m_recyclefrom0 = false;
                                            m_reasdingstate = States.LoadLast;
                                            break;
                                        }
                                    }
                                    else
                                    {
                                        // A failed slice abandons the pass; the next call begins
                                        // again at Init.
                                        m_reasdingstate = States.Init;
                                        break;
                                    }
                                    System.Threading.Thread.Sleep(1000);
                                }
                            }
                            break;
                        case States.LoadLast:
                            // Nothing new to read when the write offset has not moved since the
                            // previous call.
                            if (m_originalindex == index)
                                return 0;
                            // When the writer is ahead of m_fromindex, reads up to one before it,
                            // capped at one slice; otherwise the writer has wrapped, so it reads
                            // to the end of the buffer and wraps to 0 below. E.g. from 600 with
                            // offset 650, it reads 600-649 and next starts at 650.
                            if (index > m_fromindex)
                                m_toindex = Math.Min(m_fromindex + m_slicelenght - 1, index - 1);
                            else
                                m_toindex = m_Data.Len - 1;
                            m_tmpData.Address = string.Format("{0:X6}", m_dataaddress + m_fromindex);
                            m_tmpData.Len = m_toindex - m_fromindex + 1;
                            Engine.OPCNetServer.ReadSync(m_tmpData, OPCNetTypeCode.ByteArray, ref rres, out val, out quality);
                            if (quality == Quality.GoodNonSpecific)
                            {
                                ParseAndSaveData((byte[])val);
                                if (m_toindex == m_Data.Len - 1)
                                {
                                    m_fromindex = 0;
                                    m_recyclefrom0 = true;
                                    m_toindex = Math.Min(m_fromindex + m_slicelenght - 1, m_Data.Len - 1);
                                }
                                else
                                {
                                    m_fromindex = m_toindex + 1;
                                }
                            }
                            else
                            {
                                m_reasdingstate = States.Init;
                            }
                            break;
                    }
                    // Stores the offset seen in this call for the next LoadLast comparison.
                    m_originalindex = index;
                }
                else
                {
                    m_reasdingstate = States.Init;
                }
            }
            else
            {
                m_reasdingstate = States.Init;
            }
            return 0;
        }

        /// <summary>
        /// Pulses the clear item true, waits one second, then writes false; only when both writes
        /// succeed does it forget the last stored record time and defer to base.Clear. Returns
        /// false when m_Clear is missing or either write fails.
        /// </summary>
        public override bool Clear()
        {
            if (m_Clear != null)
            {
                OPCNetWriteResult writeres = OPCNetWriteResult.Write;

                Engine.OPCNetServer.WriteSync(m_Clear, true, ref writeres);
                if (writeres == OPCNetWriteResult.Ok)
                {
                    System.Threading.Thread.Sleep(1000);

                    Engine.OPCNetServer.WriteSync(m_Clear, false, ref writeres);
                    if (writeres == OPCNetWriteResult.Ok)
                    {
                        // With MinValue here, ParseAndSaveData stops skipping records by timestamp
                        // until this value is set again.
                        m_LastRecSampleTimeStamp = DateTime.MinValue;
                        return base.Clear();
                    }
                    else
                        lock (this)
                            m_reasdingstate = States.Init;
                }
            }
            return false;
        }

        /// <summary>
        /// Walks the bytes in SampleLen strides and uses a record only when its first byte is 0xa0.
        /// Bytes 1 to 6 hold seconds, minutes, hour, day, month and the year as an offset from
        /// 2000; column values follow from byte 7, two bytes each in column order.
        /// </summary>
        private void ParseAndSaveData(byte[] data)
        {
            TrendDDCColumn column;
            double[] values;
            Quality[] qualities;
            int valueindex;
            DateTime timestamp;

            for (int i = 0; i < data.Length; i += SampleLen)
            {
                if (data[i] == 0xa0)
                {
                    // Any exception for one record, such as invalid date bytes, a record running
                    // past the end of data, or a column that is not a TrendDDCColumn, is
                    // swallowed, and only that record is skipped.
                    try
                    {
                        values = new double[Columns.Count];
                        qualities = new Quality[Columns.Count];

                        timestamp = new DateTime(data[i + 6] + 2000, data[i + 5], data[i + 4], data[i + 3], data[i + 2], data[i + 1]);
                        // Records not newer than the last stored record time are skipped, so
                        // rereading a region does not duplicate samples.
                        if (timestamp <= m_LastRecSampleTimeStamp)
                            continue;

                        valueindex = 0;

                        for (int index = 0; index < Columns.Count; index++)
                        {
                            qualities[index] = Quality.GoodNonSpecific;
                            column = Columns[index] as TrendDDCColumn;

                            // Only two-byte integer types are decoded; any other type ends parsing
                            // of this whole buffer, including the records after it.
                            switch (column.PrimitiveDataType)
                            {
                                case OPCNetTypeCode.Integer2: m_parser.SetVariableValue("Me", BitConverter.ToInt16(data, i + 7 + valueindex)); valueindex += 2; break;
                                case OPCNetTypeCode.Unsigned2: m_parser.SetVariableValue("Me", BitConverter.ToUInt16(data, i + 7 + valueindex)); valueindex += 2; break;
                                default: return;
                            }
                            // The evaluated result becomes the column value; parsed records always
                            // get good quality.
                            values[index] = m_parser.Evaluate(column.Formula);
                        }

                        AddSample(timestamp, values, qualities);
                    }
                    catch
                    {
                    }
                }
            }
        }
    }

    /// <summary>
    /// Samples columns through an OPCNet group: BeginSample issues an asynchronous read of the item
    /// handles, and Group_ReadCompleted builds the sample, stores it and clears m_sampling under
    /// lock(this).
    /// </summary>
    public class ServerTrend : Trend
    {
        internal OPCNetGroup Group;
        /// <summary>
        /// Shared counter giving each group its own client handle; it grows by one on each Init
        /// that creates a group.
        /// </summary>
        internal static int m_trendclienthandle = 1;

        /// <summary>
        /// Reads the flag under the same lock the callback uses to clear it.
        /// </summary>
        internal bool IsSampling
        {
            get
            {
                bool issampling;
                lock (this)
                    issampling = m_sampling;
                return issampling;
            }
        }

        /// <summary>
        /// With no columns, no group is created and Group stays null, which makes BeginSample and
        /// Close return without doing anything.
        /// </summary>
        public override bool Init(string ParentID)
        {
            if (Columns.Count > 0)
            {
                m_trendID = ParentID;
                m_tablename = ParentID + "_" + Name;
                int result;

                // The group is named after the table, ParentID_Name, and uses SampleTime as its
                // rate.
                Group = Engine.OPCNetServer.AddGroup(m_tablename, SampleTime, m_trendclienthandle++, out result);

                Group.ReadCompleted += Group_ReadCompleted;

                // Kept inactive; this class requests its reads explicitly in BeginSample.
                Group.Active = false;

                List<OPCNetItem> items = new List<OPCNetItem>();
                int clienthanlde = 0;
                foreach (TrendColumnBase column in Columns)
                {
                    // The client handle equals the column's position, and every item asks for
                    // Double values.
                    OPCNetItem item = new OPCNetItem(column.ItemID, clienthanlde++);
                    item.RequestedDataType = OPCNetTypeCode.Double;
                    items.Add(item);
                }
                OPCNetItem[] itemsarray = items.ToArray();

                Group.AddItems(itemsarray);
                clienthanlde = 0;
                // After AddItems, each item's NamespaceElement shows whether its ID resolved:
                // analog items supply unit and description, digital items are marked IsDigital
                // with an empty unit, and unresolved ones are disabled so the read callback fills
                // them itself.
                foreach (TrendColumnBase column in Columns)
                {
                    if ((itemsarray[clienthanlde].NamespaceElement != null) && itemsarray[clienthanlde].NamespaceElement is OPCNetAnalogElement)
                    {
                        OPCNetAnalogElement ditem = itemsarray[clienthanlde].NamespaceElement as OPCNetAnalogElement;
                        column.UM = ditem.UM;
                        column.Description = ditem.Description;
                        column.Disabled = false;
                    }
                    else if ((itemsarray[clienthanlde].NamespaceElement != null) && itemsarray[clienthanlde].NamespaceElement is OPCNetDigitalElement)
                    {
                        OPCNetDigitalElement ditem = itemsarray[clienthanlde].NamespaceElement as OPCNetDigitalElement;
                        column.UM = "";
                        column.Description = ditem.Description;
                        column.IsDigital = true;
                        column.Disabled = false;
                    }
                    else
                    {
                        column.Disabled = true;
                    }
                    clienthanlde++;
                }
            }

            // base.Init runs even when no group was created.
            return base.Init(ParentID);
        }

        public override void Close()
        {
            if (Group == null)
                return;

            // Taken under DBSyncro so the group is not removed while the polling thread is inside
            // BeginSample.
            lock (Engine.DBSyncro)
            {
                Group.ReadCompleted -= Group_ReadCompleted;
                Engine.OPCNetServer.RemoveGroup(Group.ServerHandle);
            }
        }

        /// <summary>
        /// Walks columns in order, reading e.Values and e.Qualities with an index that advances
        /// only for enabled columns. Disabled columns get 0, with good quality when their ItemID is
        /// empty and BadConfigurationError otherwise. A value that is neither double nor float
        /// stays 0 but keeps the reported quality.
        /// </summary>
        void Group_ReadCompleted(object sender, OPCNetGroup.ReadCompletedEventArgs e)
        {
            double[] values = new double[Columns.Count];
            Quality[] qualities = new Quality[Columns.Count];
            int valueindex = 0;
            object[] readvalues = e.Values;

            for (int index = 0; index < Columns.Count; index++)
            {
                if (!Columns[index].Disabled)
                {
                    qualities[index] = e.Qualities[valueindex];
                    if (readvalues[valueindex] is double)
                        values[index] = (double)readvalues[valueindex];
                    if (readvalues[valueindex] is float)
                        values[index] = Convert.ToDouble(readvalues[valueindex]);
                    valueindex++;
                }
                else
                {
                    if (Columns[index].ItemID == "")
                    {
                        qualities[index] = Quality.GoodNonSpecific;
                        values[index] = 0;
                    }
                    else
                    {
                        qualities[index] = Quality.BadConfigurationError;
                        values[index] = 0;
                    }
                }
            }

            string  ss = "";
            for (int i = 0; i < Columns.Count; i++)
            {
                if (OPCNetItem.QualityIsGood(qualities[i]))
                {
                    ss += string.Format("{0:0.00} G  ", values[i]);
                }
                else
                {
                    ss += "--.-- E ";
                }
            }
            // The sample is stored under the time the read was issued in BeginSample, not the time
            // the callback arrived.
            CheckStoreSample(m_LastSampleTimeStamp, values, qualities);

            // Clearing the flag lets the next poll start a new read.
            lock (this)
                m_sampling = false;
        }

        public ServerTrend()
        {
            Columns = new List<TrendColumnBase>();
            TrendLineColumns = new List<TrendColumnRefLine>();
        }

        /// <summary>
        /// A read pending for more than three minutes has its flag reset, so a lost callback cannot
        /// block sampling forever; if the flag is still set, the method returns early.
        /// </summary>
        internal override void BeginSample()
        {
            lock (this)
            {
                if (m_sampling && m_beginsampletime != DateTime.MinValue)
                {
                    if (DateTime.Now.Subtract(m_beginsampletime).TotalMinutes > 3)
                    {
                        System.Console.WriteLine("Mancata callback dalla lettura trend " + Name + ", reset campionamento per timeout di 3 minuti di attesa");
                        m_sampling = false;
                    }
                }
                if (m_sampling)
                {
                    if (DateTime.Now.Subtract(m_beginsampletime).TotalMinutes > 5)
                    {
                        System.Console.WriteLine("Campionamento trend " + Name + " bloccato da almeno 5 minuti");
                    }
                }
                if (m_sampling)
                    return;

                m_beginsampletime = DateTime.Now;
            }

            // Group is null when Init found no columns.
            if (Group == null)
                return;

            int[] handles = Group.GetItemsServerHandles();
            // With no item handles, m_sampling stays false, so the next poll tries again.
            if ((handles != null) && (handles.Length > 0))
            {
                m_sampling = true;

                OPCNetReadResult[] results;

                OPCNetTypeCode[] requesteddatatypes = new OPCNetTypeCode[handles.Length];
                for (int index = 0; index < handles.Length; index++)
                    requesteddatatypes[index] = OPCNetTypeCode.Double;

                Group.ReadAsync(handles, 0, requesteddatatypes, out results, true);
                m_LastSampleTimeStamp = DateTime.Now;
            }
        }

        /// <summary>
        /// Returns null when no group exists.
        /// </summary>
        internal int[] GetItemsServerHandles()
        {
            if (Group != null)
                return Group.GetItemsServerHandles();
            return null;
        }
    }

    /// <summary>
    /// Produces synthetic sine values on each call without reading any item.
    /// </summary>
    public class SimulationTrend : Trend
    {
        int m_time;
        public SimulationTrend()
        {
            Columns = new List<TrendColumnBase>();
            TrendLineColumns = new List<TrendColumnRefLine>();
        }

        internal override void BeginSample()
        {
            if (m_sampling)
                return;
            m_sampling = true;
            m_beginsampletime = DateTime.Now;
            double[] values = new double[Columns.Count];
            Quality[] qualities = new Quality[Columns.Count];

            for (int i = 0; i < values.Length; i++)
            {
                // m_time / 20 is integer division and m_time grows by 10 per sample, so the phase
                // steps by 1 every second sample (m_time 0 and 10 give 0, 20 and 30 give 1);
                // column i is shifted by i radians, and values stay within -20 to 20.
                values[i] = (Math.Sin(i + (m_time / 20))) * 20;
                qualities[i] = Quality.GoodNonSpecific;
            }

            // The sample is stored synchronously, so m_sampling is set only for the length of this
            // call.
            CheckStoreSample(DateTime.Now, values, qualities);
            m_LastSampleTimeStamp = DateTime.Now;

            m_time += 10;
            m_sampling = false;
        }
    }

    /// <summary>
    /// Holds connection and table settings for a historian database; the constructor fills defaults
    /// for an MSSQL setup with a timestamp column named Timestamp.
    /// </summary>
    public class HistorianTrend : Trend
    {
        public string DBName { get; set; }
        public string DBUsername { get; set; }
        public string DBPassword { get; set; }
        public bool DBIntegratedSecurity { get; set; }
        public string DBTableName { get; set; }
        public string DBCatalog { get; set; }
        public string DBTimestampColumnName { get; set; }
        public bool UseOnlyOPCQuality { get; set; }
        public string DBType { get; set; }

        static Dictionary<string, SqlConnection> m_msSqlconnections = new Dictionary<string, SqlConnection>();

        private OleDbConnection m_DBAccessConnection;
        private SqlConnection   m_DBSQLconnection;

        public HistorianTrend()
        {
            DBType = "MSSQL";
            DBName = "PC\\" + "SQLEXPRESS";
            DBCatalog = "DBSelrivo";
            DBUsername = "dbSelrivoUser";
            DBPassword = "<db-password>";
            DBTableName = "";
            UseOnlyOPCQuality = false;
            DBTimestampColumnName = "Timestamp";
        }
    }

    /// <summary>
    /// Adds no members; being its own type lets TrendsNamespace serialize it under the HistorianDB
    /// element.
    /// </summary>
    public class HistorianDB : HistorianTrend
    {
        public HistorianDB()
        {
        }
    }

    /// <summary>
    /// Per-column settings shared by every trend kind. Properties marked XmlIgnore are not saved;
    /// ServerTrend.Init fills them from the resolved items at run time.
    /// </summary>
    public class TrendColumnBase
    {
        public string ItemID { get; set; }
        public double ValueFilter { get; set; }
        public bool IsTrigger { get; set; }
        public bool IsDigital { get; set; }
        public double IntegrationTime { get; set; }
        public string EnergyUM { get; set; }
        public string EnergyDescription { get; set; }

        [System.Xml.Serialization.XmlIgnore]
        public bool Disabled { get; set; }
        [System.Xml.Serialization.XmlIgnore]
        public string UM { get; set; }
        [System.Xml.Serialization.XmlIgnore]
        public string Description { get; set; }

        public TrendColumnBase()
        {
            ValueFilter = 0;
            IsTrigger = true;
            IsDigital = false;
            Disabled = false;
            IntegrationTime = 3600;
            EnergyUM = "";
            EnergyDescription = "Energia";
        }
    }

    /// <summary>
    /// A column whose values come from the ReferenceValues text rather than from an item;
    /// subclasses parse that text in GetValues.
    /// </summary>
    public class TrendColumnRefLine : TrendColumnBase
    {
        public string ReferenceValues { get; set; }
        public string UMRef { get; set; }

        public string Format { get; set; }
        public string DescriptionRef { get; set; }

        [System.Xml.Serialization.XmlIgnore]
        public double[] Values
        {
            // Parsed on first access and cached, so later changes to ReferenceValues are not seen;
            // when GetValues returns null, as the base does, nothing is cached and it runs again
            // on every access.
            get
            {
                if (m_values == null)
                {
                    m_values = GetValues();
                }
                return m_values;
            }
        }
        
        double[] m_values;
        public TrendColumnRefLine()
        {
        }

        public virtual double[] GetValues()
        {
            return null;
        }

        /// <summary>
        /// The base returns 0 with the Quality value 0.
        /// </summary>
        public virtual double GetValue(DateTime datetime, out Quality quality)
        {
            quality = 0;
            return 0;
        }
    }

    /// <summary>
    /// A reference line with one value per calendar month.
    /// </summary>
    public class TrendColumnMonthLine : TrendColumnRefLine
    {
        public TrendColumnMonthLine()
        {
        }

        /// <summary>
        /// Expects exactly 12 semicolon-separated numbers in invariant culture, the first for month
        /// 1; any other count yields twelve zeros, and an unparsable entry leaves that month at 0.
        /// E.g. "1;2;3;4;5;6;7;8;9;10;11;12.5" gives 12.5 for month 12.
        /// </summary>
        public override double[] GetValues()
        {
            string[] splitted = this.ReferenceValues.Split(new char[] { ';' });
            double[] retvalue = new double[12];
            if(splitted.Length == 12)
            {
                double dvalue = 0;
                for(int i =0; i < 12; i++)
                {
                    if(Double.TryParse(splitted[i], System.Globalization.NumberStyles.Number, System.Globalization.NumberFormatInfo.InvariantInfo, out dvalue))
                    {
                        retvalue[i] = dvalue;
                    }
                }
            }
            return retvalue;
        }

        public override double GetValue(DateTime datetime, out Quality quality)
        {
            if (Values != null)
            {
                quality = Quality.GoodNonSpecific;
                // Month 1 to 12 maps to index 0 to 11; GetValues here never returns null, so
                // Values is an array whenever it is reached.
                return Values[datetime.Month - 1];
            }
            else
            {
                quality = Quality.GoodNonSpecific;
                return 0;
            }
        }
    }

    /// <summary>
    /// A plain column whose ItemID defaults to empty; ServerTrend treats a disabled column with an
    /// empty ItemID as a good zero.
    /// </summary>
    public class TrendColumn : TrendColumnBase
    {
        public TrendColumn()
        {
            ItemID = "";
        }
    }

    /// <summary>
    /// Its UM and Description hide the XmlIgnore members of TrendColumnBase; code that sets them
    /// through a TrendColumnBase reference, as ServerTrend.Init does, writes the base members
    /// instead.
    /// </summary>
    public class TrendHistorianDBColumn : TrendHistorianColumn
    {
        public string UM { get; set; }
        public string Description { get; set; }
        public string Format { get; set; }
        public bool DBIsPowerColumn { get; set; }
        public bool DBIsEnergyColumn { get; set; }
        public TrendHistorianDBColumn()
        {
            Format = "0.0";
        }
    }

    /// <summary>
    /// A column mapped to a database table and to its value and quality columns.
    /// </summary>
    public class TrendHistorianColumn : TrendColumnBase
    {
        public string DBTable { get; set; }
        public string DBValueColumn { get; set; }
        public string DBQualityColumn { get; set; }
        public string ColumnDescription { get; set; }

        public TrendHistorianColumn()
        {
            ItemID = "";
            ColumnDescription = "";
        }
    }

    /// <summary>
    /// A column decoded from a DDCTrend record: PrimitiveDataType picks the two-byte layout, and
    /// Formula turns the raw value into the stored one. Its UM and Description hide the base
    /// members of the same name.
    /// </summary>
    public class TrendDDCColumn : TrendColumnBase
    {
        public string Description { get; set; }
        public string UM { get; set; }
        public string Formula { get; set; }
        public OPCNetTypeCode PrimitiveDataType { get; set; }
        public TrendDDCColumn()
        {
            Formula = "";
            PrimitiveDataType = OPCNetTypeCode.Integer2;
        }
    }

    /// <summary>
    /// One sample: a timestamp plus parallel value and quality arrays with one entry per column.
    /// </summary>
    public struct TrendSample
    {
        public DateTime TimeStamp;
        public double[] Values;
        public Quality[] Qualities;
        public double TTS;
        /// <summary>
        /// Each value is prefixed with G for GoodNonSpecific or B for any other quality, and TTS is
        /// divided by 1000; e.g. values 1.5 (good) and 0 (bad) with TTS 250 give " G:1.5 B:0.0
        /// TTS:0.25" after the time.
        /// </summary>
        public override string ToString()
        {
            string s = TimeStamp.ToLongTimeString();
            string q = "";
            for (int i = 0; i < Values.Length; i++)
            {
                if (Qualities[i] == Quality.GoodNonSpecific)
                    q = "G";
                else
                    q = "B";
                s += string.Format(" {1}:{0:0.0}", Values[i], q);
            }
            s += string.Format(" TTS:{0:0.00}", TTS / 1000);
            return s;
        }
    }

    /// <summary>
    /// Owns the trend list, the shared database connection and the polling thread. DBSyncro guards
    /// the list and every BeginSample call from the poller; the NoLock methods are for callers that
    /// already hold it.
    /// </summary>
    public class TrendEngine : IDisposable
    {
        /// <summary>
        /// Lock object shared with the trends; ServerTrend.Close also takes it.
        /// </summary>
        public object DBSyncro;

        bool m_runthread;
        System.Threading.Thread m_thread;
        List<Trend> m_trends;

        internal OleDbConnection DBConnection;
        internal OPCNetServer OPCNetServer;

        public List<Trend> Trends
        {
            get
            {
                return m_trends;
            }
        }

        /// <summary>
        /// The connection is opened at once, so construction throws if it cannot be opened.
        /// </summary>
        public TrendEngine(string dbfilename, OPCNetServer opcnetserever)
        {
            OPCNetServer = opcnetserever;

            DBSyncro = new object();
            m_runthread = false;
            m_trends = new List<Trend>();

            DBConnection = new OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0" + ";" + "Data Source=" + dbfilename);
            DBConnection.Open();
        }

        public void AddTrend(string ParentID, Trend trend)
        {
            lock(DBSyncro)
            {
                AddNoLockTrend(ParentID, trend);
            }
        }

        public void AddNoLockTrend(string ParentID, Trend trend)
        {
            // Engine must be set before Init, because Init implementations look up items through
            // Engine.OPCNetServer.
            trend.Engine = this;
            trend.Init(ParentID);
            m_trends.Add(trend);
        }

        public void RemoveTrend(string ParentID, Trend trend)
        {
            lock(DBSyncro)
            {
                RemoveNoLockTrend(ParentID, trend);
            }
        }

        public void RemoveNoLockTrend(string ParentID, Trend trend)
        {
            m_trends.Remove(trend);
            trend.Close();
        }

        /// <summary>
        /// Keeps the replacement at the old trend's position. When the old trend was last, pos
        /// equals Count after removal and the new one is appended, which is the same place; when
        /// the old trend is not found, the new one is appended too.
        /// </summary>
        public void ReplaceTrend(string ParentID, Trend oldtrend, Trend newtrend)
        {
            lock (DBSyncro)
            {
                int pos = -1;
                for (int index = 0; index < m_trends.Count; index++)
                {
                    if (oldtrend == m_trends[index])
                    {
                        pos = index;
                        break;
                    }
                }
                m_trends.Remove(oldtrend);
                oldtrend.Close();
                newtrend.Engine = this;
                newtrend.Init(ParentID);
                if ((pos >= 0) && (pos < m_trends.Count))
                {
                    m_trends.Insert(pos, newtrend);
                }
                else
                {
                    m_trends.Add(newtrend);           
                }
            }
        }

        /// <summary>
        /// Starts the polling thread once; later calls do nothing while it runs.
        /// </summary>
        public void Play()
        {
            if (m_runthread)
                return;

            m_runthread = true;
            m_thread = new System.Threading.Thread(new System.Threading.ThreadStart(TrendsPolling));
            m_thread.Start();
        }

        /// <summary>
        /// Waits 20 seconds, then every 500 ms checks one trend in round-robin order, so each trend
        /// is checked once per Count × 0.5 s; e.g. with 4 trends, every 2 s.
        /// </summary>
        void TrendsPolling()
        {
            Trend et = null;
            int index = 0;

            System.Threading.Thread.Sleep(20000);

            while(m_runthread)
            {
                lock (DBSyncro)   
                {
                    // The index is rechecked under the lock because trends may have been removed
                    // since the last pass.
                    if(index >= m_trends.Count)
                        index = 0;
                    if (m_trends.Count > 0)
                    {
                        et = m_trends[index];
                        if (et.IsTimeToSample()) { et.BeginSample(); } 
                        index++;
                        if (index >= m_trends.Count)
                            index = 0;
                    }
                }
                System.Threading.Thread.Sleep(500);
            }
        }

        /// <summary>
        /// Clears the flag, waits for the thread to leave its current sleep and exit, then closes
        /// every trend and the database connection.
        /// </summary>
        public void Stop()
        {
            lock(DBSyncro)   
                m_runthread = false;
            if (m_thread != null)
                m_thread.Join();
            foreach (Trend trend in m_trends)
                trend.Close();
            DBConnection.Close();
        }

        public void Dispose()
        {
            Stop();
        }
    }

    /// <summary>
    /// Root object of the XML trend configuration.
    /// </summary>
    public class TrendsNamespace
    {
        /// <summary>
        /// Maps element names to trend types; only these five types can appear in the file.
        /// </summary>
        [System.Xml.Serialization.XmlArray("Trends")]
        [System.Xml.Serialization.XmlArrayItem("SimulationTrend", typeof(SimulationTrend))]
        [System.Xml.Serialization.XmlArrayItem("ServerTrend", typeof(ServerTrend))]
        [System.Xml.Serialization.XmlArrayItem("DDCTrend", typeof(DDCTrend))]
        [System.Xml.Serialization.XmlArrayItem("HistorianTrend", typeof(HistorianTrend))]
        [System.Xml.Serialization.XmlArrayItem("HistorianDB", typeof(HistorianDB))]
        public List<Trend> Trends;

        public TrendsNamespace()
        {
            Trends = new List<Trend>();
        }

        /// <summary>
        /// Opens the file read-only and deserializes it; exceptions reach the caller after the
        /// stream is closed. The returned trends have no Engine and are not yet initialized.
        /// </summary>
        public static TrendsNamespace Load(string filename)
        {
            System.IO.FileStream stream = null;
            System.Xml.Serialization.XmlSerializer serializer;
            try
            {
                stream = new System.IO.FileStream(filename, System.IO.FileMode.Open, System.IO.FileAccess.Read);
                serializer = new System.Xml.Serialization.XmlSerializer(typeof(SelriVo.DataLogger.TrendsNamespace));
                return serializer.Deserialize(stream) as SelriVo.DataLogger.TrendsNamespace;
            }
            catch(Exception ex)
            {
                throw ex;
            }
            finally
            {
                if(stream != null)
                    stream.Close();
            }
        }

        /// <summary>
        /// FileMode.Create replaces any existing file.
        /// </summary>
        public static void Save(string filename, TrendsNamespace trends)
        {
            System.IO.FileStream stream = null;
            System.Xml.Serialization.XmlSerializer serializer;
            try
            {
                stream = new System.IO.FileStream(filename, System.IO.FileMode.Create, System.IO.FileAccess.Write);
                serializer = new System.Xml.Serialization.XmlSerializer(trends.GetType());
                serializer.Serialize(stream, trends);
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
        /// Makes a deep copy through an XML round trip in memory, so XmlIgnore members such as
        /// Disabled, UM and Description are not copied; any failure returns null.
        /// </summary>
        public object Clone()
        {
            System.IO.MemoryStream stream = null;
            System.Xml.Serialization.XmlSerializer serializer;
            try
            {
                stream = new System.IO.MemoryStream();
                serializer = new System.Xml.Serialization.XmlSerializer(this.GetType());
                serializer.Serialize(stream, this);
                stream.Position = 0;
                return serializer.Deserialize(stream);
            }
            catch (Exception)
            {
                return null;
            }
            finally
            {
                if (stream != null)
                    stream.Close();
            }
        }
    }
}
