/*
 * Gives user C# scripts an API into the server. FrameworkEngine keeps a list of Context objects.
 * Each Context compiles script source in memory and runs the script's SelriVoScript.Main on its
 * own thread, passing itself in. Through the Context a script reaches three helpers: Trends reads
 * and writes the data logger's trend tables for trends whose TrendID matches the context id;
 * Channels reads and writes device channels and OPC items on the shared server; VirtualMemory
 * wraps a memory buffer owned by that context. Every Trends method holds the data logger's
 * DBSyncro lock while it looks up and queries a trend.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Threading;

using System.CodeDom.Compiler;
using System.Reflection;

using Microsoft.CSharp;

using SelriVo.IO;
using SelriVo.IO.OPCNet;
using SelriVo.IO.OPCNet.Namespace;
using SelriVo.IO.Drivers;
using SelriVo.IO.Drivers.Protocols;

using SelriVo.DataLogger;

using Scada.Server;
using System.Resources;

namespace SelriVo.Framework
{
    /// <summary>
    /// Trend access limited to one context. Each method picks the first trend whose TrendID equals
    /// the context id and whose Name equals trendname, comparing both after ToLower, and returns
    /// false when no trend matches.
    /// </summary>
    public class Trends
    {
        /// <summary>
        /// Back-reference whose m_id decides which trends this instance can see.
        /// </summary>
        Context m_context;

        /// <summary>
        /// Internal, so scripts get an instance through Context.Trends instead of constructing one.
        /// </summary>
        internal Trends(Context context)
        {
            m_context = context;
        }

        /// <summary>
        /// Calcola le statistiche.
        /// </summary>
        /// <param name="trendname">Nome del Trend.</param>
        /// <param name="tracknumber">Numero del track del Trend.</param>
        /// <param name="startdate">Data di inizio per il calcolo della statistica.</param>
        /// <param name="enddate">Data si fine per il calcolo della statistica.</param>
        /// <param name="average">Media statistica.</param>
        /// <param name="min">Minimo assoluto dell'intervallo.</param>
        /// <param name="max">MAssimo assoluto dell'intervallo.</param>
        /// <param name="firstsampleTS">Timestamp del primo campione valido.</param>
        /// <param name="lastsampleTS">Timestamp dell'ultimo campione valido.</param>
        /// <returns>True se vengono recuperati dei campioni validi nell'intervallo dato in ingresso.</returns>
        public bool Statistics(string trendname, int tracknumber, DateTime startdate, DateTime enddate, out double average, out double integralpersecond, out double min, out double max, out DateTime firstsampleTS, out DateTime lastsampleTS)
        {
            // Integrates the track over time with the trapezoid rule over good-quality samples:
            // each pair of consecutive good samples adds (v1+v2)*dt/2, and average is the integral
            // divided by the total seconds spanned. Example: good samples of 10 at t=0 s and 20 at
            // t=10 s give integral 150, deltatime 10, average 15, min 10 and max 20.
            lock (Scada.Server.Server.DataLogger.DBSyncro)
            {
                // These defaults are what the caller gets when no good sample exists: zeros for
                // the numbers and the requested bounds as first and last timestamps. The method
                // still returns true then; false comes only from an unknown trend or a track
                // number that is not below the column count.
                average = 0;
                min = 0;
                max = 0;
                firstsampleTS = startdate;
                lastsampleTS = enddate;
                integralpersecond = 0;

                Trend trend = null;

                foreach (Trend t in Scada.Server.Server.DataLogger.Trends)
                {
                    if (m_context.m_id.ToLower() == t.TrendID.ToLower() && trendname.ToLower() == t.Name.ToLower())
                    {
                        trend = t;
                        break;
                    }
                }

                if (trend != null)
                {
                    // tracknumber indexes each sample's Values and Qualities arrays, so it has to
                    // be below the trend's column count.
                    if (tracknumber < trend.Columns.Count)
                    {
                        // The whole interval is loaded into one array before the loop, all while
                        // DBSyncro is held.
                        TrendSample[] samples = trend.GetInterval(startdate, enddate, Int32.MaxValue, null);

                        DateTime start = DateTime.MinValue;
                        double startvalue = 0;
                        bool firstsample = true;
                        double integral = 0;
                        double deltatime = 0;
                        // Sentinel starting values let the checks after the loop tell whether any
                        // good sample arrived; Double.MinValue is the most negative double, not
                        // the smallest positive one.
                        double trendmin = Double.MaxValue;
                        double trendmax = Double.MinValue;

                        foreach (TrendSample sample in samples)
                        {
                            // Bad-quality samples are skipped without resetting the chain, so the
                            // next good sample pairs with the last good one and its trapezoid
                            // spans the gap.
                            if (OPCNetItem.QualityIsGood(sample.Qualities[tracknumber]))
                            {
                                // The first good sample seeds the trapezoid and the min and max.
                                if (firstsample)
                                {
                                    firstsample = false;
                                    trendmin = sample.Values[tracknumber];
                                    trendmax = sample.Values[tracknumber];
                                    startvalue = sample.Values[tracknumber];
                                    start = sample.TimeStamp;
                                    firstsampleTS = sample.TimeStamp;
                                }
                                else
                                {
                                    lastsampleTS = sample.TimeStamp;

                                    // Seconds since the previous good sample. The sum assumes
                                    // ascending timestamps, because a sample earlier than the
                                    // previous one makes this value negative.
                                    double partialdeltatime = sample.TimeStamp.Subtract(start).TotalSeconds;

                                    integral += ((sample.Values[tracknumber] + startvalue) * partialdeltatime) / 2;
                                    deltatime += partialdeltatime;

                                    if (sample.Values[tracknumber] >= trendmax)
                                        trendmax = sample.Values[tracknumber];

                                    if (sample.Values[tracknumber] <= trendmin)
                                        trendmin = sample.Values[tracknumber];

                                    // The current sample becomes the left edge of the next
                                    // trapezoid.
                                    start = sample.TimeStamp;
                                    startvalue = sample.Values[tracknumber];
                                }
                            }
                        }

                        if (trendmin != Double.MaxValue)
                            min = trendmin;

                        if (trendmax != Double.MinValue)
                            max = trendmax;

                        if (deltatime > 0)
                            average = integral / deltatime;

                        // integralpersecond gets the integral itself, in value times seconds, not
                        // divided by time. With a single good sample both it and average stay 0,
                        // while min and max equal that sample.
                        integralpersecond = integral;

                        return true;
                    }
                    else
                        return false;
                }
                else
                    return false;
            }
        }

        /// <summary>
        /// Campione più recente.
        /// </summary>
        public bool LastSample(string trendname, int tracknumber, out object value, out DateTime timestamp)
        {
            // Outputs are set before the lock, so every false return leaves value null and
            // timestamp at DateTime.MinValue.
            value = null;
            timestamp = DateTime.MinValue;

            lock (Scada.Server.Server.DataLogger.DBSyncro)
            {

                Trend trend = null;

                foreach (Trend t in Scada.Server.Server.DataLogger.Trends)
                {
                    if (m_context.m_id.ToLower() == t.TrendID.ToLower() && trendname.ToLower() == t.Name.ToLower())
                    {
                        trend = t;
                        break;
                    }
                }

                if (trend != null)
                {
                    if (tracknumber < trend.Columns.Count)
                    {
                        // Succeeds only when GetLastSample yields exactly one sample. The value is
                        // returned boxed from the double in Values, and its quality is not
                        // checked.
                        TrendSample[] samples = trend.GetLastSample();

                        if (samples.Length == 1)
                        {
                            value = samples[0].Values[tracknumber];
                            timestamp = samples[0].TimeStamp;

                            return true;
                        }
                        else
                            return false;
                    }
                    else
                        return false;
                }
                else
                    return false;
            }
        }

        /// <summary>
        /// Mirrors LastSample but uses GetFirstSample. It returns true only when exactly one sample
        /// comes back, and it returns the value whatever its quality.
        /// </summary>
        public bool FirstSample(string trendname, int tracknumber, out object value, out DateTime timestamp)
        {
            value = null;
            timestamp = DateTime.MinValue;

            lock (Scada.Server.Server.DataLogger.DBSyncro)
            {
                Trend trend = null;

                foreach (Trend t in Scada.Server.Server.DataLogger.Trends)
                {
                    if (m_context.m_id.ToLower() == t.TrendID.ToLower() && trendname.ToLower() == t.Name.ToLower())
                    {
                        trend = t;
                        break;
                    }
                }

                if (trend != null)
                {
                    if (tracknumber < trend.Columns.Count)
                    {
                        TrendSample[] samples = trend.GetFirstSample();

                        if (samples.Length == 1)
                        {
                            value = samples[0].Values[tracknumber];
                            timestamp = samples[0].TimeStamp;

                            return true;
                        }
                        else
                            return false;
                    }
                    else
                        return false;
                }
                else
                    return false;
            }
        }
        
        /// <summary>
        /// Somma i valori di un Track in un trend nell'intervallo selcionato.
        /// </summary>
        /// <param name="trendname">Nome del Trend.</param>
        /// <param name="tracknumber">Track number.</param>
        /// <param name="dt1">Inizio intervallo.</param>
        /// <param name="dt2">Fine intervallo.</param>
        /// <param name="sum">Somma.</param>
        /// <returns>Risultato dell'operaizone.</returns>
        public bool AddValues(string trendname, int tracknumber, DateTime dt1, DateTime dt2, out double sum)
        {
            sum = 0d;
            
            lock (Scada.Server.Server.DataLogger.DBSyncro)
            {
                Trend trend = null;

                foreach (Trend t in Scada.Server.Server.DataLogger.Trends)
                {
                    if (m_context.m_id.ToLower() == t.TrendID.ToLower() && trendname.ToLower() == t.Name.ToLower())
                    {
                        trend = t;
                        break;
                    }
                }

                if (trend != null)
                {
                    if (tracknumber < trend.Columns.Count)
                    {
                        // Summing is left to Trend.AddValues, and its return value becomes this
                        // method's result; sum stays 0 on the false paths here.
                        return trend.AddValues(tracknumber, dt1, dt2, out sum);
                    }
                    else
                        return false;
                }
                else
                    return false;
            }
        }

        /// <summary>
        /// Inserimento di record nel trend.
        /// </summary>
        public bool InsertValues(string trendname, DateTime timestamp, double[] values, Quality[] qualities)
        {
            // Unlike the read methods, this makes no track-count check. The values and qualities
            // arrays go to AddRecord as given, and AddRecord's result is returned.
            lock (Scada.Server.Server.DataLogger.DBSyncro)
            {
                Trend trend = null;

                foreach (Trend t in Scada.Server.Server.DataLogger.Trends)
                {
                    if (m_context.m_id.ToLower() == t.TrendID.ToLower() && trendname.ToLower() == t.Name.ToLower())
                    {
                        trend = t;
                        break;
                    }
                }

                if (trend != null)
                {
                    if (trend.AddRecord(timestamp, values, qualities) == true)
                        return true;
                    else
                        return false;
                    
                }
                else
                    return false;
            }
        }

        /// <summary>
        /// The parameter order is month, then year.
        /// </summary>
        public bool FirstMonthSample(string trendname, int month, int year, int tracknumber, out object value, out DateTime timestamp)
        {
            value = null;
            timestamp = DateTime.MinValue;

            lock (Scada.Server.Server.DataLogger.DBSyncro)
            {
                Trend trend = null;

                foreach (Trend t in Scada.Server.Server.DataLogger.Trends)
                {
                    if (m_context.m_id.ToLower() == t.TrendID.ToLower() && trendname.ToLower() == t.Name.ToLower())
                    {
                        trend = t;
                        break;
                    }
                }

                if (trend != null)
                {
                    if (tracknumber < trend.Columns.Count)
                    {
                        // The window runs from the 1st at 00:00:00 to the last day at 23:59:59;
                        // for February 2024 DaysInMonth gives 29, so the end is 29 Feb 23:59:59. A
                        // month outside 1 to 12 makes the DateTime constructor throw
                        // ArgumentOutOfRangeException instead of returning false.
                        DateTime startdate = new DateTime(year, month, 1, 0, 0, 0);
                        DateTime enddate = new DateTime(year, month, DateTime.DaysInMonth(year, month), 23, 59, 59);

                        // Passes 1 as the third GetInterval argument and takes samples[0] as the
                        // result, without checking its quality.
                        TrendSample[] samples = trend.GetInterval(startdate, enddate, 1, null);

                        if (samples.Length >= 1)
                        {
                            value = samples[0].Values[tracknumber];
                            timestamp = samples[0].TimeStamp;

                            return true;
                        }
                        else
                            return false;
                    }
                    else
                        return false;
                }
                else
                    return false;
            }
        }

        /// <summary>
        /// Same as FirstMonthSample but over one calendar day, with the parameters in the order
        /// month, year, day.
        /// </summary>
        public bool FirstDaySample(string trendname, int month, int year, int day, int tracknumber, out object value, out DateTime timestamp)
        {
            value = null;
            timestamp = DateTime.MinValue;

            lock (Scada.Server.Server.DataLogger.DBSyncro)
            {
                Trend trend = null;

                foreach (Trend t in Scada.Server.Server.DataLogger.Trends)
                {
                    if (m_context.m_id.ToLower() == t.TrendID.ToLower() && trendname.ToLower() == t.Name.ToLower())
                    {
                        trend = t;
                        break;
                    }
                }

                if (trend != null)
                {
                    if (tracknumber < trend.Columns.Count)
                    {
                        // An impossible date, such as day 31 in April, throws from the DateTime
                        // constructor instead of returning false.
                        DateTime startdate = new DateTime(year, month, day, 0, 0, 0);
                        DateTime enddate = new DateTime(year, month, day, 23, 59, 59);

                        TrendSample[] samples = trend.GetInterval(startdate, enddate, 1, null);

                        if (samples.Length >= 1)
                        {
                            value = samples[0].Values[tracknumber];
                            timestamp = samples[0].TimeStamp;

                            return true;
                        }
                        else
                            return false;
                    }
                    else
                        return false;
                }
                else
                    return false;
            }
        }



        /// <summary>
        /// Replaces the record at an exact timestamp by removing it and adding a new one inside a
        /// transaction on the data logger's DBConnection.
        /// </summary>
        public bool UpdateValues(string trendname, DateTime timestamp, double[] values, Quality[] qualities)
        {
            lock (Scada.Server.Server.DataLogger.DBSyncro)
            {
                Trend trend = null;

                foreach (Trend t in Scada.Server.Server.DataLogger.Trends)
                {
                    if (m_context.m_id.ToLower() == t.TrendID.ToLower() && trendname.ToLower() == t.Name.ToLower())
                    {
                        trend = t;
                        break;
                    }
                }

                if (trend != null)
                {
                    // Removal and insert happen under the same lock, so readers never see the
                    // record missing. If AddRecord fails, the transaction is rolled back and the
                    // old sample stays.
                    using (var transaction = Scada.Server.Server.DataLogger.DBConnection.BeginTransaction())
                    {
                        trend.RemoveSample(timestamp);

                        if (trend.AddRecord(timestamp, values, qualities) == true)
                        {
                            transaction.Commit();
                            return true;
                        }
                        else
                            return false;
                    }

                }
                else
                    return false;
            }
        }
    }

    /// <summary>
    /// Script access to device channels and OPC items, all looked up on the shared
    /// Scada.Server.Server.OPCNetServer.
    /// </summary>
    public class Channels
    {
        Context m_context;

        internal Channels(Context context)
        {
            m_context = context;
        }
        
        /// <summary>
        /// Raw protocol read. The channel is found by name; a missing or disconnected channel
        /// returns ERROR_CHANNEL with data left null and no I/O attempted.
        /// </summary>
        public ChannelResult Read(string channelName, Protocols protocol, int node, int address, int len, out byte[] data)
        {
            IOChannel channel = Scada.Server.Server.OPCNetServer.GetChannel(channelName);

            data = null;

            if (channel != null)
            {
                if (channel.Connected)
                {
                    IOChannel.IOChannelComunicationErrors error;
                    channel.Read(GetProtocol(protocol), node, address, len, out data, out error);

                    // Every completed transfer blocks the calling script thread for another 50 ms
                    // before the result is mapped.
                    System.Threading.Thread.Sleep(50);

                    // Driver error codes map one-to-one onto ChannelResult, and any code not
                    // listed here also becomes ERROR_CHANNEL.
                    if (error == IOChannel.IOChannelComunicationErrors.Success)
                        return ChannelResult.SUCCESS;
                    else if (error == IOChannel.IOChannelComunicationErrors.Timeout)
                        return ChannelResult.ERROR_TIMEOUT;
                    else if (error == IOChannel.IOChannelComunicationErrors.CRC)
                        return ChannelResult.ERROR_CRC;
                    else if (error == IOChannel.IOChannelComunicationErrors.Protocol)
                        return ChannelResult.ERROR_PROTOCOL;
                    else
                        return ChannelResult.ERROR_CHANNEL;

                }
                else
                    return ChannelResult.ERROR_CHANNEL;
            }
            else
                return ChannelResult.ERROR_CHANNEL;
        }

        /// <summary>
        /// The byte count comes from DataItem.Len, so a type that Len does not list is read with a
        /// length of 0.
        /// </summary>
        public ChannelResult Read(DataItem dataitem, out byte[] data)
        {
            return Read(dataitem.ChannelName, dataitem.Protocol, dataitem.Node, dataitem.Address, dataitem.Len, out data);   
        }

        /// <summary>
        /// Synchronous OPC item read. It returns false, with value null and quality
        /// QualityAccessDenied, only when FindItem finds no item. Once the item exists it returns
        /// true, and the caller must check result and quality to learn how the read went.
        /// </summary>
        public bool Read(string itemID, OPCNetTypeCode requestdatatype, ref OPCNetReadResult result, out object value, out Quality quality)
        {
            value = null;
            quality = Quality.QualityAccessDenied;

            OPCNetElement element = Scada.Server.Server.OPCNetServer.FindItem(itemID);

            if (element != null)
            {
                Scada.Server.Server.OPCNetServer.ReadSync(  element,
                                                        requestdatatype,
                                                        ref result,
                                                        out value,
                                                        out quality);
                return true;
            }
            else
                return false;
        }




        /// <summary>
        /// Write counterpart of the raw Read, with the same channel lookup, the same 50 ms pause
        /// and the same error mapping. Nothing is written when the channel is missing or
        /// disconnected.
        /// </summary>
        public ChannelResult Write(string channelName, Protocols protocol, int node, int address, byte[] data)
        {
            IOChannel channel = Scada.Server.Server.OPCNetServer.GetChannel(channelName);

            if (channel != null)
            {
                if (channel.Connected)
                {
                    IOChannel.IOChannelComunicationErrors error;
                    channel.Write(GetProtocol(protocol), node, address, data, out error);

                    System.Threading.Thread.Sleep(50);

                    if (error == IOChannel.IOChannelComunicationErrors.Success)
                        return ChannelResult.SUCCESS;
                    else if (error == IOChannel.IOChannelComunicationErrors.Timeout)
                        return ChannelResult.ERROR_TIMEOUT;
                    else if (error == IOChannel.IOChannelComunicationErrors.CRC)
                        return ChannelResult.ERROR_CRC;
                    else if (error == IOChannel.IOChannelComunicationErrors.Protocol)
                        return ChannelResult.ERROR_PROTOCOL;
                    else
                        return ChannelResult.ERROR_CHANNEL;
                }
                else
                    return ChannelResult.ERROR_CHANNEL;
            }
            else
                return ChannelResult.ERROR_CHANNEL;

        }

        /// <summary>
        /// Maps the framework's Protocols enum onto the driver enum. EASYLOGIC and MODBUS_TCP map
        /// by name, and every other value falls back to Modbus.
        /// </summary>
        private SelriVo.IO.Drivers.Protocols.Protocols GetProtocol(Protocols protocol)
        {
            if (protocol == Protocols.EASYLOGIC)
                return IO.Drivers.Protocols.Protocols.Easylogic;
            else if (protocol == Protocols.MODBUS_TCP)
                return IO.Drivers.Protocols.Protocols.ModbusTCP;
            else
                return IO.Drivers.Protocols.Protocols.Modbus;
        }

        /// <summary>
        /// One typed location on a device, so Read can be called without spelling out a length.
        /// </summary>
        public class DataItem
        {
            public string ChannelName;
            public Protocols Protocol;
            public int Node;
            public int Address;
            public OPCNetTypeCode Type;

            /// <summary>
            /// Byte width used as the read length. For example, an INT24 item gives 3 and a DOUBLE
            /// gives 8; any type not listed gives 0.
            /// </summary>
            public int Len
            {
                get
                {
                    switch (Type)
                    {
                        case OPCNetTypeCode.BYTE:
                            return  1;
                        case OPCNetTypeCode.SBYTE:
                            return  1;
                        case OPCNetTypeCode.SHORT:
                            return  2;
                        case OPCNetTypeCode.SWORD:
                            return  2;
                        case OPCNetTypeCode.INT24:
                            return  3;
                        case OPCNetTypeCode.UINT24:
                            return  3;
                        case OPCNetTypeCode.INT32:
                            return  4;
                        case OPCNetTypeCode.UINT32:
                            return 4;
                        case OPCNetTypeCode.REAL:
                            return  4;
                        case OPCNetTypeCode.DOUBLE:
                            return  8;
                        default:
                            return 0;
                    }
                }
            }

            public DataItem(string channelName, Protocols protocol, int node, int address, OPCNetTypeCode type)
            {
                ChannelName = channelName;
                Protocol = protocol;
                Address = address;
                Node = node;
                Type = type;
            }
        }
    }

    /// <summary>
    /// Wrapper around the driver's VirtualMemory. Each Context builds its own instance, so contexts
    /// share no contents through this class.
    /// </summary>
    public class VirtualMemory
    {
        internal SelriVo.IO.Drivers.VirtualMemory m_memory;

        internal VirtualMemory()
        {
            m_memory = new SelriVo.IO.Drivers.VirtualMemory(65535);
        }

        public void Write(int address, byte data)
        {
            m_memory.Write(address, new byte[] { data });
        }

        /// <summary>
        /// Multi-byte values are split with BitConverter.GetBytes, which follows the machine's byte
        /// order; on little-endian hardware the short 0x1234 is passed on as the bytes 0x34, 0x12.
        /// </summary>
        public void Write(int address, short data)
        {
            m_memory.Write(address, BitConverter.GetBytes(data));
        }

        public void Write(int address, ushort data)
        {
            m_memory.Write(address, BitConverter.GetBytes(data));
        }

        public void Write(int address, int data)
        {
            m_memory.Write(address, BitConverter.GetBytes(data));
        }

        public void Write(int address, uint data)
        {
            m_memory.Write(address, BitConverter.GetBytes(data));
        }

        public void Write(int address, float data)
        {
            m_memory.Write(address, BitConverter.GetBytes(data));
        }

        public void Write(int address, double data)
        {
            m_memory.Write(address, BitConverter.GetBytes(data));
        }

        /// <summary>
        /// The bit operations return the driver's result unchanged.
        /// </summary>
        public bool SetBit(int address, int bit)
        {
            return m_memory.SetBit(address, bit);
        }

        public bool ResetBit(int address, int bit)
        {
            return m_memory.ResetBit(address, bit);
        }

    }

    /// <summary>
    /// Owns the list of script contexts. AddContext and RemoveContext lock on the engine instance,
    /// so they can be called from different threads.
    /// </summary>
    internal class FrameworkEngine
    {
        List<Context> m_contexts;

        

        internal FrameworkEngine()
        {
            m_contexts = new List<Context>();
        }

        /// <summary>
        /// Existing ids are not checked, so adding the same id twice creates two contexts, and
        /// RemoveContext then removes only the first one.
        /// </summary>
        internal Context AddContext(string contextID)
        {
            lock (this)
            {
                Context context = new Context(contextID);

                m_contexts.Add(context);

                return context;
            }
        }

        /// <summary>
        /// Ids are compared case-sensitively here, while Trends compares them case-insensitively.
        /// The matched context's script thread is stopped before the context leaves the list.
        /// </summary>
        internal void RemoveContext(string contextID)
        {
            lock (this)
            {
                Context c = null;

                foreach (Context context in m_contexts)
                    if (context.m_id == contextID)
                    {
                        c = context;
                        break;
                    }

                if (c != null)
                    c.Dispose();

                m_contexts.Remove(c);
            }
        }

        /// <summary>
        /// Stops every context's script and swallows exceptions, so one failing context does not
        /// keep the others from being disposed.
        /// </summary>
        internal void Dispose()
        {
            foreach (Context c in m_contexts)
            {
                try
                {
                    c.Dispose();
                }
                catch { }
            }
        }

    }

    /// <summary>
    /// One script environment: an id, its own VirtualMemory, and Trends and Channels helpers that
    /// point back here. CompileAndRunScript builds the script and starts it on m_scriptThread, and
    /// Dispose stops that thread.
    /// </summary>
    public class Context
    {
        Thread m_scriptThread;
        /// <summary>
        /// Kept in a field so RunScript, which runs on the new thread, can reach the compiled
        /// assembly.
        /// </summary>
        CompilerResults m_result;

        /// <summary>
        /// Names the context in FrameworkEngine and selects trends by TrendID.
        /// </summary>
        internal string m_id;
        internal VirtualMemory m_virtualmemory;
        internal Trends m_trends;
        internal Channels m_channels;

        public VirtualMemory VirtualMemory { get { return m_virtualmemory; } }

        public Trends Trends { get { return m_trends; } }

        public Channels Channels { get { return m_channels; } }

        internal Context(string id)
        {
            m_id = id;
            m_virtualmemory = new VirtualMemory();
            m_trends = new Trends(this);
            m_channels = new Channels(this);
        }

        internal bool CompileAndRunScript(string code, out string compilerresults)
        {
            compilerresults = "";
            
            // The CompilerVersion option v4.0 selects the C# 4 compiler of the .NET Framework
            // CodeDOM provider.
            CSharpCodeProvider cp = new CSharpCodeProvider(new Dictionary<string, string>() { { "CompilerVersion", "v4.0" } });

            CompilerParameters compileparams = new CompilerParameters();

            compileparams.GenerateInMemory = true;
            compileparams.GenerateExecutable = false;
            compileparams.CompilerOptions = "/optimize";

            // The server executable is referenced so the script compiles against SelriVo.Framework
            // types such as Context; the path is StartupPath plus a fixed file name.
            string strPath = Scada.Server.Server.StartupPath + "/SelriVo Server.exe";

            string[] refs = new String[] { "System.dll", strPath };

            compileparams.ReferencedAssemblies.AddRange(refs);

            m_result = cp.CompileAssemblyFromSource(compileparams, code);

            bool result = false;

            // The outcome follows three rules. No diagnostics gives the text Compiled. Warnings
            // alone still succeed, and their texts are returned in compilerresults. Any real error
            // makes the result false, and no thread is started.
            if (m_result.Errors.Count == 0)
            {
                compilerresults = "Compiled";

                result = true;
            }
            else
            {
                result = true;

                foreach (CompilerError er in m_result.Errors)
                {
                    compilerresults += er.ErrorText + Environment.NewLine;

                    if (!er.IsWarning)
                        result = false;

                }
            }


            if (result)
            {
                // Each call replaces m_scriptThread and m_result, so Dispose stops only the thread
                // started by the latest call.
                m_scriptThread = new Thread(RunScript);
                m_scriptThread.Priority = ThreadPriority.BelowNormal;
                m_scriptThread.Start();
            }

            return result;

        }

        private void RunScript()
        {
            try
            {
                // The script must define SelriVo.Framework.SelriVoScript with a public Main
                // that takes the Context; otherwise the error is logged.
                Object script = m_result.CompiledAssembly.CreateInstance("SelriVo.Framework.SelriVoScript");

                // Main is found by name with GetMethod and invoked with this context as its only
                // argument. An exception thrown inside Main arrives here wrapped in
                // TargetInvocationException.
                script.GetType().GetMethod("Main").Invoke(script, new Object[] { this }); 

            }
            catch (ThreadAbortException) { }
            catch (Exception exc)
            {
                // Script failures are written to the Windows event log with the context id and not
                // rethrown, so they do not bring down the process.
                Scada.Server.Program.WindowsLog.WriteEntry(String.Format("Runtime Error in script {0}:\n\r{1}", m_id, exc.Message), System.Diagnostics.EventLogEntryType.Error); 
            }
        }

        /// <summary>
        /// Abort raises ThreadAbortException in the script thread, and RunScript catches it so it
        /// is not logged. Join then waits until the thread has ended. Nothing happens if no script
        /// was started.
        /// </summary>
        internal void Dispose()
        {
            if (m_scriptThread != null)
            {
                m_scriptThread.Abort();
                m_scriptThread.Join();
            }
        }

    }
}
