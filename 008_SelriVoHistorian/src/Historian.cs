using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Threading;
using System.ServiceModel;
using System.Timers;
using System.Windows.Forms;

using SelriVo.IO.Drivers;
using SelriVo.IO.Drivers.Protocols;
using SelriVo.IO.OPCNet;

namespace SelriVo.Historian
{
    public static class HistorianLibrary
    {
        public delegate void DiagnosticChangedEventHandler(object sender, FBHistorianDiagnostic e);
        public static event DiagnosticChangedEventHandler DiagnosticChanged;
        private static object m_locker = new object();
        private static object m_channelslocker = new object();

        private static List<IOChannel> m_iochannels = new List<IOChannel>();
        private static List<DBHistorianEngine> m_DBengines = new List<DBHistorianEngine>();
        private static Dictionary<string, FBHistorianEngine> m_FBengines = new Dictionary<string, FBHistorianEngine>();
        private static TextBox m_txtConsole;
        private static bool m_consoleMode;
        private static bool m_verbose;
        private static bool m_startAsService;
        private static EventLog m_log;
        private static ServiceHost m_ServiceHost;
        public static HistorianConfiguration Configuration;
        public static IOEngine ioEngine;
        

        public static bool StartAsService { get { return m_startAsService; } }

        public static bool AddSampleToHistorian(string historianName, string columns, SampleCache sample)
        {
            lock (m_locker)
            {
                foreach (DBHistorianEngine h in m_DBengines)
                {
                    if (h.GetHistorianName().ToLower() == historianName.ToLower())
                    {
                        h.AddSample(columns, sample);
                        return true;
                    }
                }
                return false;
            }
        }

        /// <summary>
        /// Inicializar la configuración de servicio
        /// </summary>
        public static bool Init(string[] configurationPath, bool startAsService, bool consoleMode, TextBox consolewindow)
        {
            lock (m_locker)
            {
                m_startAsService = startAsService;
                m_txtConsole = consolewindow;
                m_consoleMode = consoleMode;

                if (!EventLog.SourceExists("SEHistorian")) { EventLog.CreateEventSource("SEHistorian", "SEEvents"); }

                m_log = new EventLog();
                m_log.Log = "SEEvents";
                m_log.Source = "SEHistorian";
                m_log.EnableRaisingEvents = false;
                AddEvent(Resources.Strings.MESSAGE_HISTORIANSTART, EventLogEntryType.Information);

                Configuration = new HistorianConfiguration();
                foreach (string path in configurationPath)
                {
                    try
                    {
                        HistorianConfiguration C = HistorianConfiguration.LoadOrCreate(path + "/Historian.xml");

                        if (C.ListenServiceEndPoint != "")
                            Configuration.ListenServiceEndPoint = C.ListenServiceEndPoint;

                        foreach (HistorianDataTable h in C.HistorianDataTables)
                        {
                            bool existe = false;
                            foreach (HistorianDataTable j in Configuration.HistorianDataTables)
                            {
                                if (j.Name == h.Name || j.DBTableName == h.DBTableName)
                                {
                                    existe = true;
                                    break;
                                }
                            }
                            if (!existe)
                                Configuration.HistorianDataTables.Add(h);
                        }
                        foreach (ChannelConfiguration ch in C.Channels)
                        {
                            bool existe = false;
                            foreach (ChannelConfiguration j in Configuration.Channels)
                            {
                                if (j.Name == ch.Name)
                                {
                                    existe = true;
                                    break;
                                }
                            }
                            if (!existe)
                                Configuration.Channels.Add(ch);
                        }
                    }
                    catch { }
                }

                try
                {
                    if (Configuration != null)
                    {
#if !DEBUG
                        bool isfb = false;
                        foreach (HistorianDataTable h in Configuration.HistorianDataTables)
                        {
                            if (h.HistorianFBEnabled)
                            {
                                isfb = true;
                                break;
                            }
                        }
                        if (isfb)
                        {
                            if (StartServiceHost())
                                AddEvent(string.Format(Resources.Strings.MESSAGE_HISTORIANSERVICE_START, Configuration.ListenServiceEndPoint), EventLogEntryType.Information); 
                            else
                                AddEvent(string.Format(Resources.Strings.MESSAGE_HISTORIANSERVICE_CANNOTSTART, Configuration.ListenServiceEndPoint), EventLogEntryType.Error); 
                        }
#endif
                     
                        int TASKID = 1;
                        foreach (HistorianDataTable h in Configuration.HistorianDataTables)
                        {
                            foreach (HistorianMC M in h.HistorianMetacolumns)
                                M.Init();

                            if (h.HistorianDBEnabled)
                            {
                                DBHistorianEngine DBE = new DBHistorianEngine(h);
                                m_DBengines.Add(DBE);
                                DBE.Start();
                            }

                            h.ComunicationTask.TaskID = "TASK_" + TASKID.ToString();

                            if (h.HistorianFBEnabled)
                            {
                                if (ioEngine == null)
                                    CreateChannels();

                                FBHistorianEngine FBE = new FBHistorianEngine(h);
                                m_FBengines.Add(h.ComunicationTask.TaskID, FBE);
                                FBE.Start();
                            }

                            TASKID++;
                        }
                    }
                    else
                        return false;
                }
                catch (Exception)
                {
                    return false;
                }

                return true;
            }
        }

        internal static void PerformDiagnosticChanged (HistorianDataTable sender, FBHistorianDiagnostic fbd)
        {
            lock (m_locker)
            {
                if (DiagnosticChanged != null)
                    DiagnosticChanged(sender, fbd);
            }
        }

        internal static OPCNetTypeCode GetNetType(string typename, out bool typecorrect, out bool reversebytes, out bool reversewords)
        {
            typecorrect = true;
            reversebytes = false;
            reversewords = false;

            string tname = typename.ToUpper();

            if (tname.Substring(tname.Length - 2, 2).ToLower() == "xx")
            {
                tname = tname.Substring(0, tname.Length - 2);
                reversebytes = true;
                reversewords = true;
            }
            else if (tname.Substring(tname.Length - 2, 2).ToLower() == "nx")
            {
                tname = tname.Substring(0, tname.Length - 2);
                reversebytes = false;
                reversewords = true;
            }
            else if (tname.Substring(tname.Length - 2, 2).ToLower() == "xn")
            {
                tname = tname.Substring(0, tname.Length - 2);
                reversebytes = true;
                reversewords = false;
            }
            else if (tname.Substring(tname.Length - 2, 2).ToLower() == "nn")
            {
                tname = tname.Substring(0, tname.Length - 2);
                reversebytes = false;
                reversewords = false;
            }

            if (tname == "INT16")
                return OPCNetTypeCode.INT16;
            else if (tname == "UINT16")
                return OPCNetTypeCode.UNSIGNED_INT16;
            else if (tname == "UINT32")
                return OPCNetTypeCode.UNSIGNED_INT32;
            else if (tname == "INT32")
                return OPCNetTypeCode.INT32;
            else if (tname == "UINT64")
                return OPCNetTypeCode.UNSIGNED_INT64;
            else if (tname == "INT64")
                return OPCNetTypeCode.INT64;
            else if (tname == "UINT8")
                return OPCNetTypeCode.UNSIGNED_INT8;
            else if (tname == "SINGLE")
                return OPCNetTypeCode.SINGLE;
            else if (tname == "DOUBLE")
                return OPCNetTypeCode.DOUBLE;
            else if (tname == "FLOAT")
                return OPCNetTypeCode.SINGLE;

            typecorrect = false;
            return OPCNetTypeCode.UNSIGNED_INT16;
        }

        internal static IOChannel GetChannel(string chname)
        {
            lock (m_channelslocker)
            {
                foreach (IOChannel ch in m_iochannels)
                {
                    if (ch.Name.ToUpper() == chname.ToUpper())
                        return ch;
                }

                return null;
            }
        }

        private static void CreateChannels()
        {
            if (Configuration != null && Configuration.Channels.Count > 0)
            {
                ioEngine = new IOEngine();

                foreach (ChannelConfiguration ch in Configuration.Channels)
                {
                    if (ch is SerialChannelConfiguration)
                    {
                        SerialChannelConfiguration sc = ch as SerialChannelConfiguration;
                        m_iochannels.Add(ioEngine.CreateIOChannel(sc.PortName, sc.BaudRate, sc.DataBits, sc.Parity, sc.StopBits, sc.ReadTimeout, sc.WriteTimeout));
                        m_iochannels[m_iochannels.Count - 1].Name = ch.Name;
                    }
                    else if (ch is TCPChannelConfiguration)
                    {
                        TCPChannelConfiguration tc = ch as TCPChannelConfiguration;
                        m_iochannels.Add(ioEngine.CreateIOChannel(tc.Address, tc.Port));
                        m_iochannels[m_iochannels.Count - 1].Name = ch.Name;
                    }
                }
            }

            foreach (IOChannel ch in m_iochannels)
            {
                ch.ConnectAsyncCompleted += new IOChannel.ConnectAsyncCompletedDelegate(Ch_ConnectAsyncCompleted);
                ch.ChannelFault += new IOChannel.ChannelFaultDelegate(Ch_ChannelFault);
                ch.ConnectAsync();
            }
        }

        static void Ch_ChannelFault(object sender, IOChannel.ChannelFaultEventArgs e)
        {
            IOChannel ch = (sender as IOChannel);
            if (!ch.Connected)
            {
                AddEvent(string.Format(Resources.Strings.MESSAGE_CHANNELDISCONNECTED, (sender as IOChannel).GetChannelDescription()), EventLogEntryType.Warning);
                System.Threading.Thread.Sleep(5000);
                ch.ConnectAsync();
            }
        }

        static void Ch_ConnectAsyncCompleted(object sender, IOChannel.ConnectAsyncCompletedEventArgs e)
        {
            if (e.Connected)
                AddEvent(string.Format(Resources.Strings.MESSAGE_CHANNELCONNECTED, (sender as IOChannel).ToString()), EventLogEntryType.Information);
            else
            {
                AddEvent(string.Format(Resources.Strings.MESSAGE_CHANNELCONNECTFAILED, (sender as IOChannel).GetChannelDescription()), EventLogEntryType.Warning);
                System.Threading.Thread.Sleep(20000);
                (sender as IOChannel).ConnectAsync();
            }
        }

        public static void Exit()
        {

            foreach (DBHistorianEngine h in m_DBengines)
            {
                h.Stop();
            }

            foreach (FBHistorianEngine h in m_FBengines.Values)
            {
                h.Stop();
            }
#if !DEBUG
            foreach (IOChannel ch in m_iochannels)
            {
                ch.Disconnect();
            }

            if (ioEngine != null)
                ioEngine.Dispose();
#endif
            if (m_ServiceHost != null)
            {
                m_ServiceHost.Close();
            }
            
            AddEvent(Resources.Strings.MESSAGE_CLOSE, EventLogEntryType.Information);
        }

        public static HistorianDataTable GentDataTableConfig(string ID)
        {
            lock (m_locker)
            {
                if (m_FBengines.ContainsKey(ID))
                {
                    return m_FBengines[ID].Configuration;
                }
                return null;
            }
        }

        public static FBHistorianEngine GenFBEngine(string ID)
        {
            lock (m_locker)
            {
                if (m_FBengines.ContainsKey(ID))
                {
                    return m_FBengines[ID];
                }
                return null;
            }
        }

        public static bool StartServiceHost()
        {
            try
            {
#if !DEBUG
                if (m_ServiceHost == null)
                {
                    Uri httpUrl = new Uri(Configuration.ListenServiceEndPoint);

                    m_ServiceHost = new ServiceHost(typeof(HistorianService), httpUrl);
                    
                    // add a service endpoint.
                    BasicHttpBinding httpBinding = new BasicHttpBinding();
                    httpBinding.MaxBufferSize = 10000000;
                    httpBinding.MaxReceivedMessageSize = 10000000;
                    httpBinding.SendTimeout = TimeSpan.FromSeconds(60);
                    httpBinding.ReceiveTimeout = TimeSpan.FromSeconds(60);
                    httpBinding.OpenTimeout = TimeSpan.FromSeconds(60);
                    httpBinding.CloseTimeout = TimeSpan.FromSeconds(60);

                    m_ServiceHost.AddServiceEndpoint(typeof(IHistorianService), httpBinding, "");
                }

                if (m_ServiceHost.State != CommunicationState.Opened)
                {
                    m_ServiceHost.Open();
                }
                return true;
#else
                return false;
#endif
            }
            catch (Exception)
            {
                m_ServiceHost = null;
                return false;
            }
        }

        public static void AddEvent(string message)
        {
            AddEvent(message, EventLogEntryType.Information);
        }

        public static void AddEvent(string message, EventLogEntryType type)
        {
            m_log.WriteEntry(message, type, 10);

            if (!StartAsService)
            {
                if (m_txtConsole != null)
                {
                    m_txtConsole.BeginInvoke(new Action(
                        delegate()
                    {
                        string descripcion;
                        if (type == EventLogEntryType.Information)
                            descripcion = "INFO ";
                        else if (type == EventLogEntryType.Error)
                            descripcion = "ERROR";
                        else if (type == EventLogEntryType.Warning)
                            descripcion = "WARN ";
                        else
                            descripcion = "*****";

                        m_txtConsole.Text += "[" + DateTime.Now.ToString() + "] " + descripcion + " - " + message + Environment.NewLine;
                        m_txtConsole.SelectionStart = m_txtConsole.Text.Length;
                        m_txtConsole.ScrollToCaret();
                    }));
                }
                else if (m_consoleMode)
                {
                    ConsoleColor previous = System.Console.ForegroundColor;

                    string descripcion;
                    if (type == EventLogEntryType.Information)
                        descripcion = "HIST INFO ";
                    else if (type == EventLogEntryType.Error)
                        descripcion = "HIST ERROR";
                    else if (type == EventLogEntryType.Warning)
                        descripcion = "HIST WARN ";
                    else
                        descripcion = "*****";

                    if (type == EventLogEntryType.Information)
                    {
                        System.Console.ForegroundColor = ConsoleColor.DarkGray;
                        System.Console.WriteLine("[" + DateTime.Now.ToString() + "] " + descripcion + " - " + message);
                        System.Console.ForegroundColor = previous;
                    }
                    else if (type == EventLogEntryType.Error)
                    {
                        System.Console.ForegroundColor = ConsoleColor.Red;
                        System.Console.WriteLine("[" + DateTime.Now.ToString() + "] " + descripcion + " - " + message);
                        System.Console.ForegroundColor = previous;
                    }
                    else if (type == EventLogEntryType.Warning)
                    {
                        System.Console.ForegroundColor = ConsoleColor.DarkGreen;
                        System.Console.WriteLine("[" + DateTime.Now.ToString() + "] " + descripcion + " - " + message);
                        System.Console.ForegroundColor = previous;
                    }
                }
            }
        }

        internal static bool TryParse(string data, int minval, int maxval, out int val)
        {
            val = 0;

            try
            {
                if (data.Length > 2 && data.Substring(0, 2) == "0x")
                {
                    val = Convert.ToInt32(data.Substring(2, data.Length - 2), 16);
                    if (val < minval || val > maxval)
                        return false;
                    else
                        return true;
                }
                else
                {
                    if (int.TryParse(data, out val))
                    {
                        if (val < minval || val > maxval)
                            return false;
                        else
                            return true;
                    }
                }
            }
            catch { }

            return false;
        }
    }


    /// <summary>
    /// Historian Engine
    /// </summary>
    public class FBHistorianEngine
    {
        private enum States
        {
            OPEN_COMUNICATION,
            TASK_READING,
            ALLTASK_READ,
            READ_DATA,
            CALC_AVERAGE,
            CLOSE,
            DELAY,
            WAITFOR_NEXTSAMPLE,
            WAITFOR_NEXTTIMESTAMP
        }

        System.Timers.Timer scheduleTimer;

        DateTime m_currenttimestamp;
        DateTime m_lastreadtimestamp;
        int m_totalsamples;
        int m_currentsample;

        internal FBHistorianDiagnostic m_diagnostic;

        private States m_state;
        private States m_nextstateAfterDelay;
        private int m_programDelay;
        private int m_loopms = 1000;
        private List<ComTask> m_comTask;
        private object m_locker = new object();
        private Queue<SampleCache> m_queue;
        private HistorianDataTable m_configuration;

        public HistorianDataTable Configuration { get { return m_configuration; } }

        /// <summary>
        /// Construir
        /// </summary>
        public FBHistorianEngine(HistorianDataTable config)
        {
            m_configuration = config;
            m_diagnostic = new FBHistorianDiagnostic();
            m_diagnostic.Tasks = new ComTask[config.ComunicationTask.Tasks.Count];
            m_queue = new Queue<SampleCache>();
        }

        public void Start()
        {
            foreach (HistorianMC M in Configuration.HistorianMetacolumns)
                M.Init();

            scheduleTimer = new System.Timers.Timer(m_loopms);
            scheduleTimer.AutoReset = true;
            scheduleTimer.Elapsed += new ElapsedEventHandler(Schedule);

            m_comTask = new List<ComTask>();
            int taskn = -1;

            foreach (HistorianTask ht in Configuration.ComunicationTask.Tasks)
            {
                taskn++;
                string[] tk = ht.TaskRead.Split(',');
                
                int Node;  
                int Address;
                int Len;
                
                if (tk.Length == 5)
                {
                    if (HistorianLibrary.TryParse(tk[2], 1, 254, out Node) == false)
                        continue;

                    if (HistorianLibrary.TryParse(tk[3], 0, 16777215, out Address) == false)
                        continue;

                    if (HistorianLibrary.TryParse(tk[4], 1, 248, out Len) == false)
                        continue;

                    IOChannel ch = HistorianLibrary.GetChannel(tk[0]);
                    string ptl = tk[1].ToUpper();

                    if (ch != null)
                    {
                        ComTask ct = new ComTask();
                        if (ptl == "MODBUS_RTU")
                        {
                            ct.Protocol = Protocols.MODBUS_RTU;
                        }
                        else if (ptl == "MODBUS_TCP")
                        {
                            ct.Protocol = Protocols.MODBUS_TCP;
                        }
                        else if (ptl == "EZ80_MODBUS")
                        {
                            ct.Protocol = Protocols.EZ80_MODBUS;
                        }
                        else if (ptl == "EZ80_MODBUS_PLUS")
                        {
                            ct.Protocol = Protocols.EZ80_MODBUS_PLUS;
                        }
                        else if (ptl == "SELRIVO_OVERIP")
                        {
                            ct.Protocol = Protocols.SELRIVO_OVERIP;
                        }
                        else if (ptl == "SELRIVO_SERIAL")
                        {
                            ct.Protocol = Protocols.SELRIVO_SERIAL;
                        }
                        else
                        {
                            ct.Protocol = Protocols.EZ80_MODBUS;
                        }

                        ct.Task = taskn;
                        ct.Node = Node;
                        ct.Address = Address;
                        ct.Len = Len;
                        ct.Channel = ch;

                        m_comTask.Add(ct);
                    }
                }
            }

            m_totalsamples = Configuration.SampleAvgTime / Configuration.SampleTime;

            HistorianLibrary.AddEvent(string.Format(Resources.Strings.MESSAGE_FBENGINE_STARTED, m_configuration.ComunicationTask.TaskID) , EventLogEntryType.Information); 
            
            Schedule(null, null);

            scheduleTimer.Start();
        }

        public void Stop()
        {
            lock (m_locker)
            {
                if (scheduleTimer != null)
                {
                    scheduleTimer.Stop();
                }
                m_state = States.CLOSE;
            }

            Schedule(null, null);

            HistorianLibrary.AddEvent(string.Format(Resources.Strings.MESSAGE_FBENGINE_STOP, m_configuration.ComunicationTask.TaskID), EventLogEntryType.Information); 
        }

        /// <summary>
        /// Sacar una muestra de la cola
        /// </summary>
        internal SampleCache Dequeue()
        {
            SampleCache sample = null;
            if (Monitor.TryEnter(m_locker))
            {
                if (m_queue.Count == 0)
                    sample = null;
                else
                    sample = m_queue.Dequeue();

                m_diagnostic.QueueFillSize = m_queue.Count;

                Monitor.Exit(m_locker);
                return sample;
            }
            return null;
        }

        private void Schedule(object sender, ElapsedEventArgs e)
        {
            if (Monitor.TryEnter(m_locker))
            {
                switch (m_state)
                {
                    case States.OPEN_COMUNICATION:
                        m_lastreadtimestamp = DateTime.Now;
                        m_currenttimestamp = DateTime.MinValue;
                        m_state = States.WAITFOR_NEXTTIMESTAMP;
                        break;
                    case States.TASK_READING:
                        m_lastreadtimestamp = DateTime.Now;
                        int i = 0;

                        foreach (ComTask h in m_comTask)
                        {
                            m_diagnostic.Tasks[i] = h;
                            m_diagnostic.TotalComunication++;
                            h.Calls++;
                            IOChannel.IOChannelComunicationErrors comError;
                            if (h.Channel.Connected && h.Channel.Read(h.Protocol, h.Node, h.Address, h.Len, out h.Buffer, out comError))
                            {
                                h.GoodCalls++;
                                h.IsGood = true;
                                m_diagnostic.GoodComunications++;
                            }
                            else
                            {
                                h.BadCalls++;
                                h.IsGood = false;
                                m_diagnostic.BadComunications++;
                            }

                            foreach (HistorianMC M in Configuration.HistorianMetacolumns)
                                M.FillColumns(h.Task, h.IsGood, h.Buffer);

                            i++;
                        }
                        m_currentsample++;
                        if (m_currentsample >= m_totalsamples)
                        {
                            m_currentsample = 0;

                            foreach (HistorianMC M in Configuration.HistorianMetacolumns)
                                M.CalcColumn();

                            SampleCache sample = new SampleCache();
                            sample.TimeStamp = m_currenttimestamp;
                            sample.V = new double[Configuration.GetTotalColumns()];

                            int mcindex = 0;
                            foreach (HistorianMC M in Configuration.HistorianMetacolumns)
                            {
                                M.FillSample(mcindex, sample);
                                mcindex += M.GetTotalColumns();
                            }

                            m_queue.Enqueue(sample);
                            m_diagnostic.QueueFillSize = m_queue.Count;

                            m_state = States.WAITFOR_NEXTTIMESTAMP;
                        }
                        else
                            m_state = States.WAITFOR_NEXTSAMPLE;
                        break;
                    case States.WAITFOR_NEXTSAMPLE:
                        if (DateTime.Now.Subtract(m_lastreadtimestamp).TotalSeconds >= Configuration.SampleTime)
                        {
                            m_state = States.TASK_READING;
                        }
                        break;
                    case States.WAITFOR_NEXTTIMESTAMP:
                        Int64 msn = DateTime.Now.Ticks / 10000 / 1000;
                        Int64 msmod = msn % Configuration.SampleAvgTime;
                        if (msmod <= 5 * m_loopms/1000)
                        {
                            if (DateTime.Now.Subtract(m_currenttimestamp).TotalSeconds >= Configuration.SampleTime)
                            {
                                m_currenttimestamp = new DateTime(((msn - msmod) * 10000) * 1000);
                                m_state = States.TASK_READING;
                            }
                        }
                        break;
                    case States.DELAY:
                        m_programDelay--;
                        if (m_programDelay <= 0)
                        {
                            m_state = m_nextstateAfterDelay;
                        }
                        break;
                }
                Monitor.Exit(m_locker);
            }

            m_diagnostic.Toggle = !m_diagnostic.Toggle;
            HistorianLibrary.PerformDiagnosticChanged(m_configuration, m_diagnostic);
        }

        private void StartDelay(TimeSpan delay, States nextstate)
        {

            if (delay.TotalMilliseconds > 0)
            {
                m_state = States.DELAY;
                m_programDelay = (int)(delay.TotalMilliseconds / m_loopms);
                m_nextstateAfterDelay = nextstate;
            }
            else
            {
                m_state = nextstate;
            }
        }
    }

    public class ComTask
    {
        public IOChannel Channel;
        public Protocols Protocol;
        public int Node;
        public int Address;
        public int Len;
        public int Task;
        public byte[] Buffer;
        public bool IsGood;
        public uint Calls;
        public uint GoodCalls;
        public uint BadCalls;
    }
}
