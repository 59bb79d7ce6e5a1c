/*
 * Runs a polling data server over a set of I/O channels. It loads channel configurations,
 * namespaces of addressable elements and lists of communication tasks, and builds IOChannel
 * objects through an IOEngine. Items that client groups register are merged into a shared list of
 * cache entries; each entry owns one periodic read request on a channel, and channel read
 * completions flow back into those entries and on to the items. A background polling thread
 * retries dropped channels every five seconds and passes changed items of each due, active group
 * to that group's data-changed notification. Asynchronous group reads and writes are held as
 * pending actions, matched to channel completions by request ID, with groupslocker guarding groups
 * and cache and the action list locking itself.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

using SelriVo.IO.Drivers;
using SelriVo.IO.OPCNet.Namespace;
using System.Threading;
using SelriVo.IO.Drivers.Protocols;
using System.Net.Sockets;

namespace SelriVo.IO.OPCNet
{
    /// <summary>
    /// Classe che rappresenta un server
    /// </summary>
    public class OPCNetServer : IDisposable
    {
        #region Constants

        /// <summary>
        /// Lower bound, in milliseconds, for the update rate of a cache entry: OptimizeCache and
        /// RefillCacheUpdateRates pass every rate through Math.Max with this value, so an item
        /// asking for 20 ms is polled every 100 ms.
        /// </summary>
        internal const int MAX_ITEMUPDATERATE = 100;

        #endregion
      
        /// <summary>
        /// Each server event handler receives this server as sender and one of the nested argument
        /// classes below.
        /// </summary>
        public delegate void ConnectCompletedDelegate(object sender, ConnectCompletedEventArgs e);
        public delegate void DisconnectCompletedDelegate(object sender, DisconnectCompletedEventArgs e);
        public delegate void ChannelFaultDelegate(object sender, ChannelFaultEventArgs e);
        public delegate void ListenerFaultDelegate(object sender, ListenerFaultEventArgs e);
        public delegate void ListenerConnectedDelegate(object sender, ListenerConnectedEventArgs e);
        public delegate void UnknownClientConnectionDelegate(object sender, UnknownClientConnectionEventArgs e);

        /// <summary>
        /// Carries the socket of a connection that the IO engine did not attach to a known channel;
        /// it reaches subscribers through the static UnknownClientConnection event.
        /// </summary>
        public class UnknownClientConnectionEventArgs : EventArgs
        {
            public Socket UnknownSocket;

            internal UnknownClientConnectionEventArgs(Socket unknownsocket)
            {
                UnknownSocket = unknownsocket;
            }
        }

        /// <summary>
        /// Result of a connection attempt, paired with the configuration whose Name matches the
        /// channel that raised it.
        /// </summary>
        public class ConnectCompletedEventArgs : EventArgs
        {
            public bool Connected { get; private set; }
            public ChannelConfiguration Channel { get; private set; }
            public Channel.ChannelFaults Error { get; private set; }

            internal ConnectCompletedEventArgs(bool connected, ChannelConfiguration channel)
            {
                Connected = connected;
                Channel = channel;
            }
        }

        /// <summary>
        /// Result of a disconnection; it is raised after the cache entries of that channel have
        /// been set to NotConnected.
        /// </summary>
        public class DisconnectCompletedEventArgs : EventArgs
        {
            public bool Disconnected { get; private set; }
            public ChannelConfiguration Channel { get; private set; }

            internal DisconnectCompletedEventArgs(bool disconnected, ChannelConfiguration channel)
            {
                Channel = channel;
                Disconnected = disconnected;
            }

        }

        /// <summary>
        /// Pairs a channel fault code with the configuration of the faulting channel; it is raised
        /// after that channel's cache entries have been set to NotConnected.
        /// </summary>
        public class ChannelFaultEventArgs : EventArgs
        {
            public Channel.ChannelFaults ChannelFault { get; private set; }
            public ChannelConfiguration Channel { get; private set; }
            
            internal ChannelFaultEventArgs(Channel.ChannelFaults channelfault, ChannelConfiguration channel)
            {
                Channel = channel;
                ChannelFault = channelfault;
            }
        }

        /// <summary>
        /// Raised when StartListener throws, in Start or in a retry; ExceptionMessage holds the
        /// exception's message, and the next 25-second retry is already armed when the event fires.
        /// </summary>
        public class ListenerFaultEventArgs : EventArgs
        {
            public TCPIPListenerConfiguration Listener { get; private set; }
            
            public string ExceptionMessage;
            internal ListenerFaultEventArgs(string exceptionMessage, TCPIPListenerConfiguration listener)
            {
                Listener = listener;
                ExceptionMessage = exceptionMessage;
            }

        }

        /// <summary>
        /// Raised after StartListener returns without throwing, in Start or in a retry.
        /// </summary>
        public class ListenerConnectedEventArgs : EventArgs
        {
            public TCPIPListenerConfiguration Listener { get; private set; }

            internal ListenerConnectedEventArgs(TCPIPListenerConfiguration listener)
            {
                Listener = listener;
            }
        }

        /// <summary>
        /// Live channels keyed by configuration Name; Dictionary.Add in AddChannel throws for a
        /// name that is already present.
        /// </summary>
        private Dictionary<string, IOChannel > m_channels;
        /// <summary>
        /// Holds the channel configuration list and the listener settings; the connect, disconnect
        /// and fault handlers search its Channels list to map a channel back to its configuration
        /// by name.
        /// </summary>
        private ChannelsConfiguration m_channelsconfiguration;
        /// <summary>
        /// ReadAsync and WriteAsync add entries, and the completion handlers remove each one once
        /// IsCompleted reports every address done; every access locks the list itself.
        /// </summary>
        private List<OPCNetAsyncAction> m_asyncactions; //elenco delle letture/scritture asincrone in corso
        /// <summary>
        /// Factory and owner of the low-level channels and of the listener; Close disposes it.
        /// </summary>
        private IOEngine m_IOEngine;
        /// <summary>
        /// Loaded namespaces keyed by a caller-chosen key and guarded by namespacelocker; FindItem
        /// searches all of them.
        /// </summary>
        private Dictionary<string, OPCNetNamespace> m_namespaces;
        /// <summary>
        /// Communication task lists keyed by a caller-chosen key and locked on the dictionary
        /// itself; after each successful connection, the tasks that name that channel are issued
        /// again.
        /// </summary>
        private Dictionary<string, ComunicationTasks> m_comunicationtasks;
     
        /// <summary>
        /// Static, so subscribers receive unknown connections from every server instance in the
        /// process; the raising server is passed as sender.
        /// </summary>
        public static event UnknownClientConnectionDelegate UnknownClientConnection;
        
        public event ConnectCompletedDelegate ConnectCompleted;
        public event DisconnectCompletedDelegate DisconnectCompleted;
        public event ChannelFaultDelegate ChannelFault;
        public event ListenerFaultDelegate ListenerFault;
        public event ListenerConnectedDelegate ListenerConnected;
     
        internal object namespacelocker; //utilizzato per impedire che due client facciano richieste nel medesimo istante al server	
        /// <summary>
        /// Guards Groups, m_itemsCache and m_channels during scans. The polling thread holds it for
        /// a whole pass, and where m_asyncactions is also needed it is taken first, with the action
        /// list locked inside it.
        /// </summary>
        public object groupslocker; //utilizzato per impedire che due client facciano richieste nel medesimo istante al server	
        /// <summary>
        /// Each entry stands for one read request on a channel that can serve several items
        /// (OptimizedItems) whose address ranges were merged, and each linked item points back to
        /// it through item.Cache.
        /// </summary>
        private List<OPCNetCacheItem> m_itemsCache; //lista di item presenti in cache

        /// <summary>
        /// AddGroup and RemoveGroup change this list under groupslocker, which the polling thread
        /// also holds while it iterates the list.
        /// </summary>
        public List<OPCNetGroup> Groups { get; private set; }
      
        /// <summary>
        /// Counter behind GetNextServerHandle; the first handle issued is 1.
        /// </summary>
        private int m_handles;
        /// <summary>
        /// Start creates this thread, and Close stops it through m_endpollingThread, which the loop
        /// checks once per pass, after its 10 ms sleep.
        /// </summary>
        private Thread m_pollingThread;
        private bool m_endpollingThread;

        /// <summary>
        /// Returns null, and ignores assignments, when no configuration object exists; otherwise it
        /// reads and writes the configuration's listener, which Start uses.
        /// </summary>
        public TCPIPListenerConfiguration Listener
        {
            get
            {
                if (m_channelsconfiguration != null)
                {
                    return m_channelsconfiguration.Listener;
                }

                return null;
            }
            set
            {
                if (m_channelsconfiguration != null)
                {
                    m_channelsconfiguration.Listener = value;
                }
            }
        }

        /// <summary>
        /// Inizializza una nuova istanza della classe OPCNetServer
        /// </summary>
        public OPCNetServer()
        {
            // Every collection and the IOEngine are created before any channel exists, and the
            // engine's unknown-client event is relayed through m_IOEngine_UnknownClientConnection
            // to the static event of this class.
            namespacelocker = new object();

            groupslocker = new object();
            m_channels = new Dictionary<string, IOChannel>();
            m_namespaces = new Dictionary<string, OPCNetNamespace>();
            m_itemsCache = new List<OPCNetCacheItem>();
            m_asyncactions = new List<OPCNetAsyncAction>();
            m_channelsconfiguration = new ChannelsConfiguration();
            m_IOEngine = new IOEngine();
            m_IOEngine.UnknownClientConnection += new IOEngine.UnknownClientConnectionDelegate(m_IOEngine_UnknownClientConnection);

            Groups = new List<OPCNetGroup>();
            m_comunicationtasks = new Dictionary<string, ComunicationTasks>();

        }

        /// <summary>
        /// Rilascia le risorse utilizzare da questa istanza
        /// </summary>
        public void Dispose()
        {
            // Dispose only calls Close, so either one stops polling and releases the engine and
            // the channels.
            Close();
        }
        
        /// <summary>
        /// Inizia il processo di polling
        /// </summary>
        public void Start()
        {
            //attiva il Polling efettivo sui canali
            if (m_pollingThread == null && m_IOEngine != null)
            {
                // Start does nothing once m_pollingThread has been assigned. The listener is
                // started only when the engine reports it stopped and a listener is configured.
                // Each IDMatchRequests entry is a list of hex bytes joined by hyphens, so "0A-FF"
                // becomes {0x0A, 0xFF}, and every parsed array goes to StartListener.
                if (!m_IOEngine.ListenerStarted && m_channelsconfiguration.Listener != null)
                {
                    List<byte[]> idmatchrequests = new List<byte[]>();
                    foreach (string idmatchreq in m_channelsconfiguration.Listener.IDMatchRequests)
                    {
                        byte[] idbytes = null;
                        string[] idstring = idmatchreq.Split("-".ToCharArray());
                        // Split always returns at least one element, so the array is sized to the
                        // number of hex groups in the entry.
                        if (idstring.Length > 0)
                        {
                            idbytes = new byte[idstring.Length];
                        }

                        for (int i = 0; i < idstring.Length; i++)
                        {
                            // Convert.ToByte in base 16 throws for a group that is not a valid hex
                            // byte; the parsing is outside the try block, so Start itself throws
                            // in that case.
                            idbytes[i] = Convert.ToByte(idstring[i], 16);
                        }

                        idmatchrequests.Add(idbytes);
                    }

                    // A disabled listener still has its IDs parsed above but is never started, and
                    // no retry timer is armed for it.
                    if (m_channelsconfiguration.Listener.Enabled)
                    {
                        try
                        {
                            // On success ListenerConnected fires. On any exception a one-shot
                            // timer is armed to retry in 25 seconds with the parsed list as state,
                            // and ListenerFault reports the message.
                            m_IOEngine.StartListener(m_channelsconfiguration.Listener.Address, m_channelsconfiguration.Listener.ListenPort, m_channelsconfiguration.Listener.RecognizeAnyPlant, idmatchrequests);
                            if (ListenerConnected != null)
                            {
                                ListenerConnected(this, new ListenerConnectedEventArgs(m_channelsconfiguration.Listener));
                            }
                        }
                        catch (Exception exc)
                        {
                            // The timer is stored in a field so it stays referenced while it is
                            // pending; the retry reuses the same list, so the IDs are not parsed
                            // again.
                            m_listenertimer = new Timer(new TimerCallback(ListenerReconnectTimer), idmatchrequests, 25000, System.Threading.Timeout.Infinite);
                            
                            if (ListenerFault != null)
                            {
                                ListenerFault(this, new ListenerFaultEventArgs(exc.Message, m_channelsconfiguration.Listener));
                            }
                        }
                    }
                }

                // Polling starts whether or not the listener came up, so channel polling does not
                // depend on the listener.
                m_endpollingThread = false;
                m_pollingThread = new Thread(PollingThread);
                m_pollingThread.Start();
            }
        }

        private Timer m_listenertimer;
        /// <summary>
        /// A retry callback for the listener. Each failure schedules a new timer, and a success
        /// clears the reference. Each timer fires only once, 25 s after it is created.
        /// </summary>
        private void ListenerReconnectTimer(object state)
        {
            // Runs on a thread-pool thread. If the listener was disabled in the meantime, the
            // callback does nothing and arms no further timer, which ends the retry chain.
            if (m_channelsconfiguration.Listener.Enabled)
            {
                try
                {
                    List<byte[]> idmatchrequests = (List<byte[]>)state;
                    // Cleared before the attempt so that no timer reference remains after a
                    // success; the catch block stores a fresh one.
                    m_listenertimer = null;
                    m_IOEngine.StartListener(m_channelsconfiguration.Listener.Address, m_channelsconfiguration.Listener.ListenPort, m_channelsconfiguration.Listener.RecognizeAnyPlant, idmatchrequests);
                    if (ListenerConnected != null)
                    {
                        ListenerConnected(this, new ListenerConnectedEventArgs(m_channelsconfiguration.Listener));
                    }
                }
                catch (Exception exc)
                {
                    m_listenertimer = new Timer(new TimerCallback(ListenerReconnectTimer), state, 25000, System.Threading.Timeout.Infinite);
                    if (ListenerFault != null)
                    {
                        ListenerFault(this, new ListenerFaultEventArgs(exc.Message, m_channelsconfiguration.Listener));
                    }
                }
            }

        }

        /// <summary>
        /// Chiude il server forzandone il rilascio delle risorse utilizzate
        /// </summary>
        public void Close()
        {
            // The polling thread is asked to stop and given five seconds; if it is still running
            // after that, Close writes a console message and goes on to dispose the engine and the
            // channels anyway.
            if (m_pollingThread != null)
            {
                m_endpollingThread = true;
                if (!m_pollingThread.Join(5000))
                {
                    Console.WriteLine("Il Thread di polling non è terminato");
                }
            }
            
            // Each channel's five handlers are removed before the channel is disposed, so events
            // raised while it shuts down no longer call into this server.
            m_IOEngine.Dispose();
            foreach (IOChannel channel in m_channels.Values)
            {
                channel.WriteAsyncCompleted -= new IOChannel.WriteAsyncCompletedDelegate(channel_WriteAsyncCompleted);
                channel.ReadAsyncCompleted -= new IOChannel.ReadAsyncCompletedDelegate(channel_ReadAsyncCompleted);
                channel.DisconnectAsyncCompleted -= new IOChannel.DisconnectAsyncCompletedDelegate(channel_DisconnectAsyncCompleted);
                channel.ConnectAsyncCompleted -= new IOChannel.ConnectAsyncCompletedDelegate(channel_ConnectAsyncCompleted);
                channel.ChannelFault -= new IOChannel.ChannelFaultDelegate(channel_ChannelFault);
                channel.Dispose();
            }

        }

        /// <summary>
        /// ritorna il prossimo handle server disponibile
        /// </summary>
        /// <returns></returns>
        internal int GetNextServerHandle()
        {
            // Not synchronized. Handles rise by one per call, so the first group gets 1 and the
            // second gets 2, and a handle is not issued again after RemoveGroup.
            m_handles++;
            return m_handles;
        }

        /// <summary>
        /// Aggiunge una namespace al server
        /// </summary>
        /// <param name="key">Chiave da associare alla namespace</param>
        /// <param name="filename">Path del file contente la namespace</param>
        /// <returns></returns>
        public bool AddNamespace(string key, string filename)
        {
            // Returns false for a key already present or when loading throws. It returns true when
            // Load returns null even though nothing is stored, so FindItem will not see that key.
            lock (namespacelocker)
            {
                if (m_namespaces.ContainsKey(key)) return false;
                try
                {
                    // Carica una istanza della namespace nella posizione richiesta
                    OPCNetNamespace newnamespace = OPCNetNamespace.Load(filename);
                    if (newnamespace != null) m_namespaces.Add(key, newnamespace);
                    return true;
                }
                catch
                {
                    return false;
                }
            }
        }

        /// <summary>
        /// Aggiunge un elenco di task di comunicazione al canale
        /// </summary>
        /// <param name="key">Chiave da associare alle task di comunicazione</param>
        /// <param name="filename">Path del file contente le task di comunicazione</param>
        /// <returns></returns>
        public bool AddComunicationTasks(string key, string filename)
        {
            // The dictionary is its own lock here, the same lock channel_ConnectAsyncCompleted
            // takes before it issues tasks again. The outcomes match AddNamespace: false on a
            // duplicate key or an exception, and true with nothing stored if Load returns null.
            lock (m_comunicationtasks)
            {
                if (m_comunicationtasks.ContainsKey(key)) return false;
                try
                {
                    // Carica una istanza delle task di comunicazione nella posizione richiesta
                    ComunicationTasks newcomunicationtasks = ComunicationTasks.Load(filename);
                    if (newcomunicationtasks != null) m_comunicationtasks.Add(key, newcomunicationtasks);
                    return true;
                }
                catch
                {
                    return false;
                }
            }
        }

        /// <summary>
        /// Ricarica una namespace al server
        /// </summary>
        /// <param name="key">Chiave da associare alla namespace</param>
        /// <param name="filename">Path del file contente la namespace</param>
        /// <returns></returns>
        public bool ReloadNamespace(string key, string filename)
        {
            lock (namespacelocker)
            {
                try
                {
                    // Load runs before the map is touched, so if it throws, the catch returns
                    // false and any namespace already under the key stays in place.
                    OPCNetNamespace newnamespace = null;
                    // Carica una istanza della namespace nella posizione richiesta
                    newnamespace = OPCNetNamespace.Load(filename);

                    // An existing key is removed, and replaced only when the load returned a
                    // namespace.
                    if (m_namespaces.ContainsKey(key))
                    {
                        m_namespaces.Remove(key);
                        if (newnamespace != null) m_namespaces.Add(key, newnamespace);
                        return true;
                    }

                    if (newnamespace != null) m_namespaces.Add(key, newnamespace);
                    return true;
                }
                catch
                {
                    return false;
                }
            }
        }
        
        /// <summary>
        /// Aggiunge un canale al server
        /// </summary>
        /// <param name="channelconfiguration">Configurazione del canale da aggiungere</param>
        public void AddChannel(ChannelConfiguration channelconfiguration)
        {
            // Runs under groupslocker, the lock the polling thread holds while it walks
            // m_channels. The configuration is appended first, so it stays in the list even when
            // no IOChannel is created for it.
            lock (groupslocker)
            {
                m_channelsconfiguration.Channels.Add(channelconfiguration);

                IOChannel channel = null;
                if (channelconfiguration is SerialChannelConfiguration)
                {
                    SerialChannelConfiguration serialchcfg = channelconfiguration as SerialChannelConfiguration;
                    // A serial configuration with an empty port name stays in the configuration
                    // list but gets no channel; returning here also skips event wiring and
                    // registration.
                    if (serialchcfg.PortName == "") return;
                    // Modem configurations pass PhoneNumber and ModemSettings as well as the same
                    // serial parameters that a direct port uses.
                    if (serialchcfg.Modem)
                    {
                        channel = m_IOEngine.CreateIOChannel(
                            serialchcfg.PhoneNumber,
                            serialchcfg.ModemSettings,
                            serialchcfg.PortName,
                            serialchcfg.BaudRate,
                            serialchcfg.DataBits,
                            serialchcfg.Parity,
                            serialchcfg.StopBits,
                            serialchcfg.ReadTimeout,
                            serialchcfg.WriteTimeout);
                    }
                    else
                    {
                        channel = m_IOEngine.CreateIOChannel(
                            serialchcfg.PortName,
                            serialchcfg.BaudRate,
                            serialchcfg.DataBits,
                            serialchcfg.Parity,
                            serialchcfg.StopBits,
                            serialchcfg.ReadTimeout,
                            serialchcfg.WriteTimeout);
                    }
                }
                else if (channelconfiguration is UDPChannelConfiguration)
                {
                    UDPChannelConfiguration udpchcfg = channelconfiguration as UDPChannelConfiguration;
                    // A missing routing table is passed as an empty array rather than null.
                    channel = m_IOEngine.CreateIOChannel(
                        udpchcfg.DefaultHost,
                        udpchcfg.ListenPort,
                        udpchcfg.RoutingTable != null ? udpchcfg.RoutingTable.ToArray() : new string[0]);

                }
                else if (channelconfiguration is TCPChannelConfiguration)
                {
                    TCPChannelConfiguration tcpchcfg = channelconfiguration as TCPChannelConfiguration;
                    // A client-mode TCP channel gets an identification response parsed the same
                    // way as the listener IDs, so "01-02" becomes {0x01, 0x02}; a server-mode
                    // channel gets only address and port.
                    if (tcpchcfg.Client)
                    {
                        byte[] idmatchresponse = null;

                        string[] idstring = tcpchcfg.IDMatchResponse.Split("-".ToCharArray());
                        if (idstring.Length > 0)
                        {
                            idmatchresponse = new byte[idstring.Length];
                        }

                        for (int i = 0; i < idstring.Length; i++)
                        {
                            idmatchresponse[i] = Convert.ToByte(idstring[i], 16);
                        }

                        channel = m_IOEngine.CreateIOChannel(
                        tcpchcfg.Address,
                        tcpchcfg.Port,
                        idmatchresponse);
                    }
                    else
                    {
                        channel = m_IOEngine.CreateIOChannel(
                            tcpchcfg.Address,
                            tcpchcfg.Port);
                    }
                }
                else if (channelconfiguration is IOVirtualChannelConfiguration)
                {
                    IOVirtualChannelConfiguration iovchcfg = channelconfiguration as IOVirtualChannelConfiguration;
                    // Virtual channels take the speed ratio on the IOVirtualChannel object itself,
                    // not through channel.Channel.
                    channel = m_IOEngine.CreateIOVirtualChannel(
                        iovchcfg.Source,
                        iovchcfg.PersistentMemory,
                        iovchcfg.PersistentMemoryPath);
                    
                    (channel as IOVirtualChannel).SpeedRatio = channelconfiguration.SpeedRatio;
                }
           

                // A configuration type that matches none of the branches above leaves channel
                // null, so nothing is registered for it.
                if (channel != null)
                {
                    
                    channel.Name = channelconfiguration.Name;
                   
                    // Timing, blacklist and protocol parameters are applied only when the
                    // IOChannel exposes an underlying Channel object.
                    if (channel.Channel != null)
                    {
                        channel.Channel.SpeedRatio = channelconfiguration.SpeedRatio;

                        channel.Channel.ReceiveTimeout = channelconfiguration.ReceiveTimeout;
                        channel.Channel.TimeoutResponses = channelconfiguration.TimeoutResponses;
                        channel.Channel.BlackListTryAgain = channelconfiguration.BlackListTryAgain;
                        channel.Channel.BlackListResponses = channelconfiguration.BlackListResponses;
                        channel.Channel.BlackListMode = channelconfiguration.BlackListMode;

                        channel.Channel.ProtocolsParameters = channelconfiguration.ProtocolsParameters;
                     }

                    // All five channel events are routed to this server before the channel is
                    // added to m_channels; Close removes the same five.
                    channel.WriteAsyncCompleted += new IOChannel.WriteAsyncCompletedDelegate(channel_WriteAsyncCompleted);
                    channel.ReadAsyncCompleted += new IOChannel.ReadAsyncCompletedDelegate(channel_ReadAsyncCompleted);
                    channel.DisconnectAsyncCompleted += new IOChannel.DisconnectAsyncCompletedDelegate(channel_DisconnectAsyncCompleted);
                    channel.ConnectAsyncCompleted += new IOChannel.ConnectAsyncCompletedDelegate(channel_ConnectAsyncCompleted);
                    channel.ChannelFault += new IOChannel.ChannelFaultDelegate(channel_ChannelFault);
                    // The key is the configuration Name, which channel.Name was also set to, so
                    // the handlers can match sender, dictionary key and configuration by name.
                    m_channels.Add(channelconfiguration.Name, channel);
                }
            }
        }
        
        #region Events

        /// <summary>
        /// Finds the pending write action that owns e.RequestID and records a result for that
        /// address. Once every address of the action is performed, it removes the action and hands
        /// the results to the group.
        /// </summary>
        private void channel_WriteAsyncCompleted(object sender, IOChannel.WriteAsyncCompletedEventArgs e)
        {
            OPCNetWriteAsyncAction asyncwriteaction = null;
            lock (m_asyncactions)
            {
                foreach (OPCNetAsyncAction action in m_asyncactions)
                {
                    if (action is OPCNetWriteAsyncAction)
                    {
                        int addressnumber = -1;
                        // Contains gives the index of the address whose request ID matches, or a
                        // negative value when this action does not own the request; that index
                        // addresses Performed, Results and ServerHandles in parallel.
                        if ((addressnumber = action.Contains(e.RequestID)) >= 0)
                        {
                            action.Performed[addressnumber] = true;

                            if (e.Error == IOChannel.IOChannelComunicationErrors.NONE)
                            {
                                (action as OPCNetWriteAsyncAction).Results[addressnumber] = OPCNetWriteResult.Success;
                            }
                            else if (e.Error == IOChannel.IOChannelComunicationErrors.CHANNEL_NOTEXISTS)
                            {
                                (action as OPCNetWriteAsyncAction).Results[addressnumber] = OPCNetWriteResult.BadChannel;
                            }
                            else if (e.Error == IOChannel.IOChannelComunicationErrors.DEVICE_TIMEOUT_ERROR)
                            {
                                (action as OPCNetWriteAsyncAction).Results[addressnumber] = OPCNetWriteResult.TimeoutError;
                            }
                            else if (e.Error == IOChannel.IOChannelComunicationErrors.BAD_CRC_ERROR)
                            {
                                (action as OPCNetWriteAsyncAction).Results[addressnumber] = OPCNetWriteResult.BadCRC;
                            }
                            else
                            {
                                (action as OPCNetWriteAsyncAction).Results[addressnumber] = OPCNetWriteResult.Failed;
                            }

                            // The loop stops at the first action that owns the ID, whether or not
                            // the action is now complete; the action is captured only when this
                            // completion was its last outstanding address.
                            if (action.IsCompleted())
                            {
                                asyncwriteaction = action as OPCNetWriteAsyncAction;
                                break;
                            }
                            
                            break;
                        }
                    }
                }

                //se la richiesta di scrittura asincrona che è stata servita può chiamare il metodo di notifica, lo fa
                if (asyncwriteaction != null)
                {
                    // Removed while the lock is still held, so no later completion can find the
                    // finished action in the list.
                    m_asyncactions.Remove(asyncwriteaction);
                }
            }

            //fare questo al di fuori di m_asyncactions è più performante
            if (asyncwriteaction != null)
            {
                // The group callback runs after the lock is released, so other completions and new
                // requests are not held up while the group handles the results.
                asyncwriteaction.Group.PerformWriteCompleted(asyncwriteaction.TransactionID, asyncwriteaction.ServerHandles, asyncwriteaction.Results);
            }
        }

        /// <summary>
        /// A completion is first treated as a polling answer: every cache entry whose RequestID
        /// equals e.RequestID is updated, since the loop does not stop at the first match, and the
        /// linked items are then synchronized. Only when no cache entry matches is it treated as
        /// the answer to a pending one-shot read action. The whole handler runs under groupslocker,
        /// with m_asyncactions locked inside it.
        /// </summary>
        private void channel_ReadAsyncCompleted(object sender, IOChannel.ReadAsyncCompletedEventArgs e)
        {
            bool performedcache = false;
            //cerca se esistono degli item del gruppo di cui è stata fatta una lettura e aggiorna i dati di quegli item
            lock (groupslocker)
            {
                //setta il risultato della chiamata all'interno delle cache
                foreach (OPCNetCacheItem itemcache in m_itemsCache)
                {
                    //se la risposta è nella cache, allora setta la cache
                    if (itemcache.RequestID == e.RequestID)
                    {
                        //applica il valore sull'item 
                        performedcache = true;
                        // Updated tells SyncronizeItems to push this entry to its items. The
                        // timestamp is set on every answer, error or not, and the
                        // waiting-for-initial-data flag that OptimizeCache sets is cleared.
                        itemcache.Updated = true;
                        itemcache.TimeStamp = DateTime.Now;
                        itemcache.InvalidDataWaitingForNewInitialData = false;

                        // Only a clean answer with data replaces the buffer, and the buffer is
                        // cloned so later changes to the channel's array do not reach the cache.
                        // On an error the previous bytes stay and only the quality changes:
                        // ConfigError for a missing channel, DeviceFailure for a timeout, and Bad
                        // for anything else.
                        if (e.Error == IOChannel.IOChannelComunicationErrors.NONE && e.Data != null)
                        {
                            itemcache.Primitivebuffer = (byte[])e.Data.Clone();
                            itemcache.Quality = Quality.Good;
                        }
                        else if (e.Error == IOChannel.IOChannelComunicationErrors.CHANNEL_NOTEXISTS)
                        {
                            itemcache.Quality = Quality.ConfigError;
                        }
                        else if (e.Error == IOChannel.IOChannelComunicationErrors.DEVICE_TIMEOUT_ERROR)
                        {
                            itemcache.Quality = Quality.DeviceFailure;
                        }
                        else if (e.Error == IOChannel.IOChannelComunicationErrors.PROTOCOL_ERROR)
                        {
                            itemcache.Quality = Quality.Bad;
                        }
                        else
                        {
                            itemcache.Quality = Quality.Bad;
                        }
                    }
                }

                //se è una risposta di cache riallinea gli item alla cache
                if (performedcache)
                {
                    SyncronizeItems();
                }

                if (!performedcache)
                {
                    OPCNetReadAsyncAction asyncreadaction = null;
                    lock (m_asyncactions)
                    {
                        //cerca tra le richieste asincrone quella a cui corrisponde la risposta e assegna il valore agli item interessati
                        foreach (OPCNetAsyncAction action in m_asyncactions)
                        {
                            if (action is OPCNetReadAsyncAction)
                            {
                                int addressnumber = -1;
                                if ((addressnumber = action.Contains(e.RequestID)) >= 0)
                                {
                                    action.Performed[addressnumber] = true;
                                    (action as OPCNetReadAsyncAction).Qualities[addressnumber] = Quality.Good;

                                    // Quality was preset to Good just above; each error branch
                                    // overwrites it, so only a NONE answer keeps Good.
                                    if (e.Error == IOChannel.IOChannelComunicationErrors.NONE)
                                    {
                                        //cerca l'item corrispondente all'elemento e assegna il valore nell'item

                                        OPCNetCacheItem cacheitem;
                                        OPCNetItem item = null;
                                        // The value is decoded by finding the group item with the
                                        // same ItemID as the requested element and storing a
                                        // temporary cache entry into it; that item's NewValue and
                                        // Timestamp become the action's value and timestamp. If no
                                        // item matches, the slot gets no value but is still marked
                                        // Success.
                                        foreach (OPCNetItem it in action.Group.Items)
                                        {
                                            if (it.ItemID == action.Elements[addressnumber].ItemID)
                                            {
                                                cacheitem = new OPCNetCacheItem(it);
                                                cacheitem.Primitivebuffer = (byte[])e.Data.Clone();
                                                cacheitem.Quality = Quality.Good;
                                                it.StoreData(cacheitem);
                                                item = it;

                                                break;
                                            }
                                        }

                                        if (item != null)
                                        {
                                            (action as OPCNetReadAsyncAction).Values[addressnumber] = item.NewValue;
                                            (action as OPCNetReadAsyncAction).Timestamps[addressnumber] = item.Timestamp;
                                        }

                                        (action as OPCNetReadAsyncAction).Results[addressnumber] = OPCNetReadResult.Success;
                                    }
                                    else if (e.Error == IOChannel.IOChannelComunicationErrors.CHANNEL_NOTEXISTS)
                                    {
                                        (action as OPCNetReadAsyncAction).Qualities[addressnumber] = Quality.NotConnected;
                                        (action as OPCNetReadAsyncAction).Results[addressnumber] = OPCNetReadResult.BadChannel;
                                    }
                                    else if (e.Error == IOChannel.IOChannelComunicationErrors.DEVICE_TIMEOUT_ERROR)
                                    {
                                        (action as OPCNetReadAsyncAction).Qualities[addressnumber] = Quality.DeviceFailure;
                                        (action as OPCNetReadAsyncAction).Results[addressnumber] = OPCNetReadResult.TimeoutError;
                                    }
                                    else if (e.Error == IOChannel.IOChannelComunicationErrors.BAD_CRC_ERROR)
                                    {
                                        (action as OPCNetReadAsyncAction).Qualities[addressnumber] = Quality.DeviceFailure;
                                        (action as OPCNetReadAsyncAction).Results[addressnumber] = OPCNetReadResult.BadCRC;
                                    }
                                    else
                                    {
                                        (action as OPCNetReadAsyncAction).Qualities[addressnumber] = Quality.DeviceFailure;
                                        (action as OPCNetReadAsyncAction).Results[addressnumber] = OPCNetReadResult.Failed;
                                    }

                                    // As with writes, the first action that owns the ID ends the
                                    // search; a completed action is reported to its group and
                                    // removed while both locks are still held.
                                    if (action.IsCompleted())
                                    {
                                        asyncreadaction = action as OPCNetReadAsyncAction;
                                        break;
                                    }

                                    break;
                                }
                            }

                        }

                        //se la richiesta di lettura asincrona che è stata servita può chiamare il metodo di notifica, lo fa
                        if (asyncreadaction != null)
                        {
                            asyncreadaction.Group.PerformReadCompleted(asyncreadaction);
                            m_asyncactions.Remove(asyncreadaction);
                        }
                    }
                }
            }
        }
        #endregion

        /// <summary>
        /// Swaps each adjacent pair of bytes, so {0x01, 0x02, 0x03, 0x04} becomes {0x02, 0x01,
        /// 0x04, 0x03}; the input is expected to have an even length.
        /// </summary>
        private byte[] Reverse2Bytes(byte[] buffer)
        {
            byte[] outbuffer = new byte[buffer.Length];
            for (int i = 0; i < buffer.Length; i += 2)
            {
                outbuffer[i] = buffer[i + 1];
                outbuffer[i + 1] = buffer[i];
            }

            return outbuffer;
        }

       
        /// <summary>
        /// Prende testo il Thread si scambio dati con la cache
        /// </summary>
        private void SyncronizeItems()
        {
            // Pushes each cache entry flagged Updated, and not in ErrorMode, to every group item
            // whose Cache is that entry, then clears the flag. Every caller in this class holds
            // groupslocker, which covers both the cache list and Groups during this nested scan.
            foreach (OPCNetCacheItem cacheitem in m_itemsCache)
            {
                if (!cacheitem.ErrorMode && cacheitem.Updated)
                {
                    cacheitem.Updated = false;
                    foreach (OPCNetGroup gr in Groups)
                    {
                        foreach (OPCNetItem it in gr.Items)
                        {
                            if (it.Cache == cacheitem)
                            {
                                it.StoreData(cacheitem);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Relays to the static event with this server as sender and the same socket.
        /// </summary>
        void m_IOEngine_UnknownClientConnection(object sender, IOEngine.UnknownClientConnectionEventArgs e)
        {
            if (UnknownClientConnection != null)
            {
                UnknownClientConnection(this, new UnknownClientConnectionEventArgs(e.UnknownSocket));
            }
        }

        /// <summary>
        /// Maps the sender back to its configuration by name, marks that channel's cache entries
        /// NotConnected and raises DisconnectCompleted. Nothing happens, not even the cache update,
        /// when DisconnectCompleted has no subscribers.
        /// </summary>
        void channel_DisconnectAsyncCompleted(object sender, IOChannel.DisconnectAsyncCompletedEventArgs e)
        {
            if (DisconnectCompleted != null)
            {
                foreach (string channelname in m_channels.Keys)
                {
                    if (m_channels[channelname] == sender)
                    {
                        foreach (ChannelConfiguration chcfg in m_channelsconfiguration.Channels)
                        {
                            if ((sender as IOChannel).Name == chcfg.Name)
                            {
                                SetCacheToBadState(chcfg.Name);
                                
                                DisconnectCompleted(this, new DisconnectCompletedEventArgs(e.Disconnected, chcfg));
                                break;
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// After each connection attempt, pending actions of the underlying channel are discarded
        /// and ConnectCompleted is raised with the matching configuration. On success, every
        /// polling read of that channel's cache entries and every communication task naming the
        /// channel is issued again with new request IDs. The whole body is skipped when
        /// ConnectCompleted has no subscribers.
        /// </summary>
        void channel_ConnectAsyncCompleted(object sender, IOChannel.ConnectAsyncCompletedEventArgs e)
        {

           if (ConnectCompleted != null)
            {
                if ((sender as IOChannel).Channel != null)
                {
                    // Locking the engine's m_actionsSyncronizer serializes DisposeActions with any
                    // other code that locks the same object.
                    lock (m_IOEngine.m_actionsSyncronizer)
                    {
                        (sender as IOChannel).Channel.DisposeActions();                    
                    }
                }


                foreach (string channelname in m_channels.Keys)
                {
                    if (m_channels[channelname] == sender)
                    {
                        foreach (ChannelConfiguration chcfg in m_channelsconfiguration.Channels)
                        {
                            if ((sender as IOChannel).Name == chcfg.Name)
                            {
                                ConnectCompleted(this, new ConnectCompletedEventArgs(e.Connected, chcfg));
                                if (e.Connected)
                                {

                                    // Request parameters are copied under groupslocker into
                                    // cachedata, with each source entry kept in sourceitems at the
                                    // same index, so ReadAsync runs without holding the lock. j
                                    // then pairs each issued request with its entry when the new
                                    // RequestID is stored.
                                    List<OPCNetCacheItem> cachedata = new List<OPCNetCacheItem>();
                                    List<OPCNetCacheItem> sourceitems = new List<OPCNetCacheItem>();
                                    lock (groupslocker)
                                    {
                                        foreach (OPCNetCacheItem it in m_itemsCache)
                                        {
                                            if (it.ChannelID == chcfg.Name)
                                            {
                                                // Cleared so that UpdateCacheNotLocked does not
                                                // issue a second initial read for an entry that is
                                                // read again here.
                                                it.Created = false;
                                                OPCNetCacheItem ci = new OPCNetCacheItem();
                                                ci.Protocol = it.Protocol;
                                                ci.Node = it.Node;
                                                ci.Address = it.Address;
                                                ci.Len = it.Len;
                                                ci.UpdateRate = it.UpdateRate;

                                                cachedata.Add(ci);
                                                sourceitems.Add(it);
                                            }
                                        }
                                    }

                                    int j = 0;
                                    foreach (OPCNetCacheItem ci in cachedata)
                                    {
                                        int requestID = -1;
                                        (sender as IOChannel).ReadAsync(ci.Protocol, ci.Node, ci.Address, ci.Len, true, ci.UpdateRate, out requestID, true);

                                        lock (groupslocker)
                                        {
                                            if (sourceitems[j] != null)
                                            {
                                                sourceitems[j].RequestID = requestID;
                                            }
                                        }

                                        j++;
                                    }
                                    cachedata.Clear();
                                    sourceitems.Clear();
                                }
                            }
                        }

                        // Only the first dictionary entry that is the sender is handled.
                        break;
                    }
                }

                // Tasks are matched to the sender by channel name, and each task that is issued
                // again stores its new request ID.
                lock (m_comunicationtasks)
                {
                    foreach(ComunicationTasks comunicationtasks in m_comunicationtasks.Values)
                    {
                        foreach (ComunicationTask task in comunicationtasks.Tasks)
                        {
                            if ((sender as IOChannel).Name == task.ChannelName)
                            {
                                int requestID = -1;
                                ReadTaskAsync((sender as IOChannel), task.Protocol, task.Node, task.GetAddresses(), task.GetLens(), task.UpdateRate, task.AliveTime, out requestID);
                                task.RequestID = requestID;
                            }
                        }
                    }
                }
             }
        }

        /// <summary>
        /// Unlike the disconnect handler, this one sets the cache to NotConnected even when
        /// ChannelFault has no subscribers; only raising the event depends on a subscriber.
        /// </summary>
        void channel_ChannelFault(object sender, IOChannel.ChannelFaultEventArgs e)
        {
            {
                foreach (string channelname in m_channels.Keys)
                {
                    if (m_channels[channelname] == sender)
                    {
                        foreach (ChannelConfiguration chcfg in m_channelsconfiguration.Channels)
                        {
                            if ((sender as IOChannel).Name == chcfg.Name)
                            {
                                SetCacheToBadState(chcfg.Name);
                                if (ChannelFault != null) ChannelFault(this, new ChannelFaultEventArgs(e.ChannelFault, chcfg));

                                break;
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Marks every entry of the named channel as NotConnected and Updated, then synchronizes so
        /// the linked items receive that quality; the buffered bytes are left as they were.
        /// </summary>
        private void SetCacheToBadState(string channelID)
        {
            lock (groupslocker)
            {
                foreach (OPCNetCacheItem pollingitem in m_itemsCache)
                {
                    if (pollingitem.ChannelID == channelID)
                    {
                        pollingitem.Updated = true;
                        pollingitem.Quality = Quality.NotConnected;
                    }
                }
                SyncronizeItems();
            }
        }

        /// <summary>
        /// Salva la configurazione dei canali
        /// </summary>
        /// <param name="filename"></param>
        public void SaveChannelConfiguration(string filename)
        {
            // Saves the current configuration. After LoadChannelConfiguration it holds only the
            // enabled channels of the loaded file, any channels added directly, and the listener.
            ChannelsConfiguration.Save(filename, m_channelsconfiguration);
        }

        /// <summary>
        /// Carica una configurazione dei canali
        /// </summary>
        /// <param name="filename"></param>
        public void LoadChannelConfiguration(string filename)
        {
            // The configuration list is cleared and refilled by AddChannel with enabled channels
            // only. Entries already in m_channels stay, so a file that repeats an existing channel
            // name throws from Dictionary.Add.
            m_channelsconfiguration.Channels.Clear();
            ChannelsConfiguration addconfiguration = ChannelsConfiguration.Load(filename);
            foreach (ChannelConfiguration ch in addconfiguration.Channels)
            {
                if (ch.Enabled)
                {
                    //indica alla cartella di lavoro dove trovare la memoria virtuale
                    if (ch is IOVirtualChannelConfiguration)
                    {
                        // The persistent memory path of a virtual channel is set relative to the
                        // folder that contains the configuration file.
                        if ((ch as IOVirtualChannelConfiguration).PersistentMemory)
                        {
                            (ch as IOVirtualChannelConfiguration).SetPersistentPath(System.IO.Path.GetDirectoryName(filename));
                        }
                    }
                    AddChannel(ch);
                }
            }
            // The listener is replaced last; Start reads it, so loading must come before Start for
            // this listener to be used.
            m_channelsconfiguration.Listener = addconfiguration.Listener;
        }

        /// <summary>
        /// Cerca un item nell'elenco degli item delle namespace
        /// </summary>
        /// <param name="itemID"></param>
        /// <returns></returns>
        public OPCNetElement FindItem(string itemID)
        {
            // Returns the element from the first namespace whose DictionaryItems holds the ID, or
            // null when none does or the search throws. If two namespaces share an ID, the one
            // found first in the dictionary's enumeration wins.
            try
            {
                lock (namespacelocker)
                {
                    // Cicla tra gli item delle namespace
                    foreach (OPCNetNamespace ns in m_namespaces.Values)
                    {
                        if (ns.DictionaryItems.ContainsKey(itemID))
                        {
                            return ns.DictionaryItems[itemID];
                        }
                    }
                    return null;
                }
            }
            catch
            {
                return null;
            }

        }
        
        /// <summary>
        /// aggiunge un gruppo al server
        /// </summary>
        /// <param name="groupname">Nome del gruppo da creare</param>
        /// <param name="updaterate">Millisecondi di aggiornamento del gruppo</param>
        /// <param name="clienthandle">ClientHandle del gruppo da creare</param>
        /// <param name="serverhandle">ServerHandle del gruppo da creare</param>
        /// <returns>Se creato ritorna il gruppo</returns>
        public OPCNetGroup AddGroup(string groupname, int updaterate, int clienthandle, out int serverhandle)
        {
            // Groups are created inactive, so the polling thread skips them until Active is set.
            // The server handle comes from the shared counter and is also returned through the out
            // parameter, and only the list insertion is locked.
            OPCNetGroup group = new OPCNetGroup();
            group.ClientHandle = clienthandle;
            serverhandle = group.ServerHandle = GetNextServerHandle();
            group.Name = groupname;
            group.UpdateRate = updaterate;
            group.Server = this;
            group.Active = false;
            lock (groupslocker)
            {
                Groups.Add(group);
            }

            return group;
        }

        /// <summary>
        /// Ritorna la lista dei clienthandle dei gruppo
        /// </summary>
        /// <returns>la lista ClientHandle</returns>
        public int[] GetGroupClientHandles()
        {
            // Returns null, not an empty array, when there are no groups, whereas
            // GetGroupServerHandles returns an empty array in that case.
            int[] clienthandles = null;
            int i = 0;
            lock (groupslocker)
            {
                if (Groups != null && Groups.Count > 0)
                {
                    clienthandles = new int[Groups.Count];

                    foreach (OPCNetGroup group in Groups)
                    {
                        clienthandles[i++] = group.ClientHandle;
                    }
                }
            }
            return clienthandles;
        }

        /// <summary>
        /// Ritorna la lista dei serverhandle dei gruppo
        /// </summary>
        /// <returns>la lista ServerHandle</returns>
        public int[] GetGroupServerHandles()
        {
            int[] serverhandles;
            int i = 0;
            lock (groupslocker)
            {
                serverhandles = new int[Groups.Count];

                foreach (OPCNetGroup group in Groups)
                {
                    serverhandles[i++] = group.ServerHandle;
                }
            }
            return serverhandles;
        }


        /// <summary>
        /// Rimuove il gruppo identificato da serverhandle
        /// </summary>
        /// <param name="serverhandle"></param>
        /// <returns>true se la rimozione è stata eseguita</returns>
        public bool RemoveGroup(int serverhandle)
        {
            // Removes the first group with the handle, clears its items, and calls
            // UpdateCacheNotLocked with whatever items the group still lists; the unlocked variant
            // is used because groupslocker is already held. An unknown handle returns false.
            lock (groupslocker)
            {
                OPCNetGroup removegroup = null;
                foreach (OPCNetGroup group in Groups)
                {
                    if (group.ServerHandle == serverhandle)
                    {
                        removegroup = group;
                        break;
                    }
                }

                if (removegroup != null)
                {
                    Groups.Remove(removegroup);
                    removegroup.RemoveAllItems();
                    UpdateCacheNotLocked(removegroup.Items.ToArray());
                    return true;
                }
                else
                {
                    return false;
                }
            }
        }

        /// <summary>
        /// thread esterno al server che viene eseguito per il ciclo di polling
        /// </summary>
        private void PollingThread()
        {
            // Runs until m_endpollingThread is set. Each pass holds groupslocker for the whole
            // scan and then sleeps 10 ms, so group and cache changes from other threads get the
            // lock only between passes.
            m_endpollingThread = false;
            List<OPCNetItem> updatelist = new List<OPCNetItem>(16);

            // Setting the check time 999 seconds in the past makes the first pass run the
            // reconnection sweep at once. After that the sweep runs when at least 5 seconds have
            // passed, for example at 0 s, 5 s and 10 s.
            DateTime checkinterval = DateTime.Now.Subtract(TimeSpan.FromSeconds(999));

            while (!m_endpollingThread)
            {
                //blocca il lock finchè non ha completato il ciclo di scansione interno
                lock (groupslocker)
                {
                    DateTime timestamp = DateTime.Now;
                    if (timestamp.Subtract(checkinterval).TotalSeconds >= 5)
                    {
                        foreach (IOChannel channel in m_channels.Values)
                        {
                            // Virtual channels reconnect whenever they are down, not connecting
                            // and not host-connected, without checking CanReconnect; other
                            // channels also need CanReconnect to return true.
                            if (channel is IOVirtualChannel)
                            {
                                IOVirtualChannel virtualchannel = channel as IOVirtualChannel;
                                if (!virtualchannel.Connected && !virtualchannel.Connecting && !virtualchannel.ConnectionByHost)
                                {
                                    virtualchannel.ConnectAsync();
                                }
                            }
                            else if (!channel.Connected && !channel.Connecting && (!channel.ConnectionByHost && channel.CanReconnect()))
                            {
                                channel.ConnectAsync();
                            }
                            else if (!channel.Connected && !channel.Connecting && channel.ConnectionByHost)
                            {
                                // Channels that the remote host connects are not dialled from
                                // here. While such a channel is down, each sweep marks its cache
                                // entries NotConnected and pushes them to the items.
                                bool atleastone = false;
                                foreach (OPCNetCacheItem pollingitem in m_itemsCache)
                                {
                                    if (pollingitem.ChannelID == channel.Name)
                                    {
                                        pollingitem.Quality = Quality.NotConnected;
                                        pollingitem.Updated = true;
                                        atleastone = true;
                                    }
                                }
                                if (atleastone)
                                {
                                    SyncronizeItems();
                                }
                            }
                        }

                        // The next sweep is timed from the start of this pass, not from the end of
                        // the sweep.
                        checkinterval = timestamp;
                    }

                    // A group is sampled when it is active and either its update interval has
                    // passed since LastSampleTimestamp or a refresh was requested.
                    foreach (OPCNetGroup group in Groups)
                    {
                        if (group.Active)
                        {
                            //esegue un sampling del tempo corrente e se controlla se a passato l'intervallo di sample time del gruppo
                            if (group.IsTimeToSample(timestamp) || group.RefreshMode)
                            {
                                updatelist.Clear();

                                //memorizza il nuovo tempo da assumere per il sampling
                                group.LastSampleTimestamp = timestamp;

                                //appende gli itemid da campionare al vettore
                                foreach (OPCNetItem pollitem in group.Items)
                                {
                                    // The first sample of an active item is reported without
                                    // UpdateToNewValue and only clears FirstUpdate. After that, an
                                    // active item that is updated and changed moves its new value
                                    // into place and is reported. Because && binds tighter than
                                    // ||, in refresh mode every item not taken by the first branch
                                    // is reported, including inactive ones.
                                    if (pollitem.Active & pollitem.FirstUpdate)
                                    {
                                        //esegue il trigger dell'evento dell'item
                                        pollitem.FirstUpdate = false;
                                        updatelist.Add(pollitem);
                                    }
                                    else if (pollitem.Active && pollitem.Updated && pollitem.IsChanged() && !pollitem.FirstUpdate || group.RefreshMode)
                                    {
                                        pollitem.UpdateToNewValue();
                                        pollitem.Updated = false;
                                        updatelist.Add(pollitem);
                                    }
                                }

                                // RefreshMode is a one-shot request cleared after a single pass;
                                // the notification is skipped when no item qualified.
                                group.RefreshMode = false;

                                if (updatelist.Count > 0)
                                {
                                    // PerformDataChanged runs on the polling thread with
                                    // groupslocker held; updatelist is the same list object that
                                    // is cleared and refilled for the next group sampled.
                                    group.PerformDataChanged(updatelist);
                                }
                            }
                        }
                    }
                }

                lock (groupslocker)
                {
                }

                System.Threading.Thread.Sleep(10);

            }
        }

        /// <summary>
        /// ottimizza la cache aggiungendo dati nuovi
        /// </summary>
        internal void OptimizeCache(OPCNetItem[] items)
        {
            // For each active item created successfully, looks for a cache entry on the same
            // channel, node and protocol whose range can take the item, widens that entry when
            // needed, and links the item to the first such entry. Otherwise it makes a new entry
            // for the item alone. Gaps below the protocol's maximum optimized distance are
            // bridged, so one read can cover several items.
            foreach (OPCNetItem item in items)
            {
                // Only active items that were created in the namespace take part. Inactive items
                // get no cache entry here.
                if (item.Created == OPCNetCreateResults.Success && item.Active)
                {
                    bool optimize = false;
                    foreach (OPCNetCacheItem itemcache in m_itemsCache)
                    {
                        if (item.Node == itemcache.Node &&
                            item.Protocol == itemcache.Protocol &&
                            item.ChannelID == itemcache.ChannelID)
                        {
                            // The allowed gap starts from the protocol default and, when the
                            // channel is registered, is looked up per node: with the channel's
                            // protocol parameters for real channels and an empty string for
                            // virtual ones. It is computed for every candidate entry before the
                            // range tests.
                            int maxdist = Protocol.GetDefaultMaxOptimizedDistance(item.Protocol);
                            if (m_channels.ContainsKey(item.ChannelID))
                            {
                                IOChannel channelconfiguration = m_channels[item.ChannelID];
                                if (channelconfiguration is IOVirtualChannel)
                                {
                                    maxdist = Protocol.GetMaxOptimizedDistance(item.Protocol, item.Node,"");
                                }
                                else
                                {
                                    maxdist = Protocol.GetMaxOptimizedDistance(item.Protocol, item.Node, channelconfiguration.Channel.ProtocolsParameters);
                                }
                            }

                            // Cases in order, for an entry spanning 100 to 109: an item 102 to 105
                            // lies inside and joins unchanged, unless it is already linked to this
                            // entry; 105 to 112 overlaps the end and stretches EndAddress to 112;
                            // 95 to 103 overlaps the start and moves Address to 95; and 95 to 112
                            // covers the entry and takes both bounds.
                            if (item.Address >= itemcache.Address && item.EndAddress <= itemcache.EndAddress)
                            {
                                if (item.Cache != null && item.Cache == itemcache)
                                {
                                    optimize = false;
                                }
                                else
                                {
                                    optimize = true;
                                }
                            }
                            else if (item.Address >= itemcache.Address && item.Address <= itemcache.EndAddress && item.EndAddress > itemcache.EndAddress)
                            {
                                optimize = true;
                                itemcache.EndAddress = item.EndAddress;
                            }
                            else if (item.Address <= itemcache.Address && item.EndAddress <= itemcache.EndAddress && item.EndAddress >= itemcache.Address)
                            {
                                optimize = true;
                                // EndAddress is read before Address changes and written back
                                // afterwards, so the end stays where it was, whatever assigning
                                // Address does.
                                int endaddress = itemcache.EndAddress;
                                itemcache.Address = item.Address;
                                itemcache.EndAddress = endaddress;
                            }
                            else if (item.Address <= itemcache.Address && item.EndAddress >= itemcache.EndAddress)
                            {
                                optimize = true;
                                itemcache.Address = item.Address;
                                itemcache.EndAddress = item.EndAddress;
                            }
                            else if (item.Address >= itemcache.EndAddress && ((item.Address - itemcache.EndAddress) < maxdist))
                            {
                                // A disjoint item after the entry joins when the gap is below
                                // maxdist. With maxdist 8 and an entry 100 to 109, an item 114 to
                                // 115 has gap 5 and stretches EndAddress to 115, while 120 to 121
                                // has gap 11 and does not join this entry.
                                optimize = true;
                                itemcache.EndAddress = item.EndAddress;
                            }
                            else if (item.EndAddress <= itemcache.Address && ((itemcache.Address - item.EndAddress) < maxdist))
                            {
                                // In the same way, an item that ends before the entry joins when
                                // the entry's Address minus the item's EndAddress is below
                                // maxdist, and the entry's start moves back to the item's Address.
                                optimize = true;
                                int endaddress = itemcache.EndAddress;
                                itemcache.Address = item.Address;
                                itemcache.EndAddress = endaddress;
                            }


                            if (optimize)
                            {
                                // A merged entry that was not newly created is flagged Modified,
                                // which makes UpdateCacheNotLocked cancel its read request and
                                // issue a new one for the widened range.
                                if (!itemcache.Created)
                                {
                                    itemcache.Modified = true;
                                }

                                // References counts the linked items and drives
                                // CleanCacheNotLocked; ActiveReferences counts the active ones and
                                // drives pausing. OptimizedItems is the list that
                                // RefillCacheUpdateRates and GetStatistics read.
                                itemcache.References++;
                                itemcache.OptimizedItems.Add(item);
                                if (item.Active)
                                {
                                    itemcache.ActiveReferences++;
                                }


                                item.Cache = itemcache;

                                //adatta il buffer alle nuove richieste
                                int prot2len = Protocol.ProtocolDataLen(itemcache.Protocol, itemcache.Address);
                                // The buffer is reallocated when its size no longer equals Len
                                // times the protocol's per-unit byte length; for example, Len 12
                                // at 2 bytes per unit needs 24 bytes. The entry then reports
                                // WaitingForInitialData until the next answer clears the flag.
                                if (itemcache.Primitivebuffer.Length != (itemcache.Len * prot2len))
                                {
                                    itemcache.Quality = Quality.WaitingForInitialData;
                                    itemcache.InvalidDataWaitingForNewInitialData = true;
                                    itemcache.Primitivebuffer = new byte[itemcache.Len * prot2len];
                                }

                                // This only makes the entry faster: a faster item lowers its rate,
                                // floored at MAX_ITEMUPDATERATE, and any slowing down is left to
                                // RefillCacheUpdateRates.
                                if (itemcache.UpdateRate > item.CurrentUpdateRate)
                                {
                                    itemcache.UpdateRate = Math.Max(item.CurrentUpdateRate, MAX_ITEMUPDATERATE);
                                }
                                // Stops at the first entry that took the item, so within one call
                                // an item is linked to a single entry.
                                break;
                            }
                        }
                    }

                    //se non è ottimizzabile, genero una nuova voce in cache
                    if (!optimize)
                    {
                        // A new entry is built from the item with one reference. Created is set so
                        // that UpdateCacheNotLocked issues its first read, and the item's rate is
                        // floored at MAX_ITEMUPDATERATE.
                        OPCNetCacheItem itemcache = new OPCNetCacheItem(item);
                        itemcache.Created = true;
                        itemcache.References = 1;
                        if (item.Active)
                        {
                            itemcache.ActiveReferences = 1;
                        }
                        m_itemsCache.Add(itemcache);

                        item.Cache = itemcache;
                        item.Cache.UpdateRate = Math.Max(item.CurrentUpdateRate, MAX_ITEMUPDATERATE);
                        itemcache.ChannelID = item.ChannelID;
                    }
                }
            }
        }

        /// <summary>
        /// Locked entry point for callers that do not already hold groupslocker; RemoveGroup, which
        /// does hold it, calls UpdateCacheNotLocked directly.
        /// </summary>
        internal void UpdateCache(OPCNetItem[] items)
        {
            lock (groupslocker)
            {
                UpdateCacheNotLocked(items);
            }
        }

        /// <summary>
        /// aggiorna le informazioni nella cache cancellando le inutilizzate, ottimizzando le richieste, cambiando gli update rate
        /// </summary>
        internal void UpdateCacheNotLocked(OPCNetItem[] items)
        {
            //cancella tutte le cache che non hanno piu' riferimenti
            CleanCacheNotLocked();

            //disabilita la gestione dei polling delle cache non piu utilizzate
            PauseCacheInactiveNotLocked();

            //ottimizza la cache sulla base dei riferimenti ai tag di output
            OptimizeCache(items);

            // After cleanup, pausing and merging, each entry is checked against the channel list.
            // Entries whose channel is not registered get ConfigError and ErrorMode; Modified
            // entries have their old request cancelled and a new one issued; Created entries get
            // their first request. Rates are realigned last, once each entry has a request ID.
            foreach (OPCNetCacheItem itemcache in m_itemsCache)
            {
                IOChannel channel = null;

                if (!m_channels.ContainsKey(itemcache.ChannelID))
                {
                    itemcache.Updated = true;
                    itemcache.Quality = Quality.ConfigError;
                    itemcache.ErrorMode = true;
                }
                else
                {
                    channel = m_channels[itemcache.ChannelID];

                    if (channel != null)
                    {
                        if (itemcache.Modified)
                        {
                            itemcache.Modified = false;
                            channel.CancelRead(itemcache.RequestID);
                            int requestID = 0;
                            // The read is issued as a polling request at the entry's UpdateRate,
                            // and answers that carry this RequestID are matched in
                            // channel_ReadAsyncCompleted.
                            ReadAsyncWithProtocol(channel, itemcache.Protocol, itemcache.Node, itemcache.Address, itemcache.Len, true, itemcache.UpdateRate, out requestID);
                            itemcache.RequestID = requestID;
                        }
                        else if (itemcache.Created)
                        {
                            int requestID = 0;
                            ReadAsyncWithProtocol(channel, itemcache.Protocol, itemcache.Node, itemcache.Address, itemcache.Len, true, itemcache.UpdateRate, out requestID);
                            itemcache.RequestID = requestID;
                            itemcache.Created = false;
                        }
                    }
                }
            }

            RefillCacheUpdateRates();
        }

        /// <summary>
        /// esegue una lettura asincrona col modo del protocollo
        /// </summary>
        /// <param name="address"></param>
        /// <param name="len"></param>
        private void ReadAsyncWithProtocol(IOChannel channel, Protocols protocol, int node, int address, int len, bool polling, int updaterate, out int requestID)
        {
            // Wraps IOChannel.ReadAsync, passing true for the polling argument and the trailing
            // flag, and returns the channel's request ID through requestID.
            requestID = -1;
            int datalen = Protocol.ProtocolDataLen(protocol, address);
            channel.ReadAsync(protocol, node, address, len, true, updaterate, out requestID, true);
        }

        internal void ReadTaskAsync(IOChannel channel, Protocols protocol, int node, int[] address, int[] len, int updaterate, int alivetime, out int requestID)
        {
            // Forwards a multi-address task read in which addresses and lengths pair by index; the
            // channel supplies the request ID.
            requestID = -1;
            channel.ReadTaskAsync(protocol, node, address, len, updaterate, alivetime, out requestID, true);
        }

        /// <summary>
        /// riallinea gli update rate della cache con gli updaterate degli item
        /// </summary>
        private void RefillCacheUpdateRates()
        {
            // For each entry, gcd becomes the smallest CurrentUpdateRate among its OptimizedItems,
            // floored at MAX_ITEMUPDATERATE: items at 50 and 250 ms give 100 ms, and items at 300
            // and 500 ms give 300 ms. When that differs from the entry's rate, both the entry and
            // its channel request are changed; entries with no items keep their rate.
            DateTime timestamp = DateTime.Now;
            //aggiorna la cache con l'updaterate degli item
            foreach (OPCNetCacheItem cacheitem in m_itemsCache)
            {
                int gcd = int.MaxValue;

                foreach (OPCNetItem item in cacheitem.OptimizedItems)
                {
                    if (item.CurrentUpdateRate < gcd) gcd = item.CurrentUpdateRate;
                }
                gcd = Math.Max(gcd, MAX_ITEMUPDATERATE);
                if (cacheitem.OptimizedItems.Count > 0 && cacheitem.UpdateRate != gcd)
                {
                    cacheitem.UpdateRate = Math.Max(gcd, MAX_ITEMUPDATERATE);
                    if (m_channels.ContainsKey(cacheitem.ChannelID))
                    {
                        m_channels[cacheitem.ChannelID].ChangeUpdateRate(cacheitem.RequestID, gcd, timestamp);
                    }
                }
            }
         }

        /// <summary>
        /// disabilita il polling per le richieste di polling che non hanno item attivi associati
        /// </summary>
        private void PauseCacheInactiveNotLocked()
        {
            // Pauses the channel request of each entry that has no active items; resuming is done
            // through PauseRead with false.
            foreach (OPCNetCacheItem itemcache in m_itemsCache)
            {
                //se gli item attivi sono 0 metto la richiesta di polling nello stato di pausa
                if (itemcache.ActiveReferences <= 0)
                {
                    PauseRead(itemcache, true);
                }
            }
        }

        /// <summary>
        /// Prova a mettere in pausa/avviare il polling di una cache di polling
        /// </summary>
        /// <param name="itemcache"></param>
        internal void PauseRead(OPCNetCacheItem itemcache, bool state)
        {
            // Does nothing when the entry's channel is not registered; otherwise true pauses and
            // false resumes the request with the entry's RequestID.
            IOChannel channel = null;

            if (m_channels.ContainsKey(itemcache.ChannelID))
            {
                channel = m_channels[itemcache.ChannelID];
                if (state)
                {
                    channel.PauseRead(itemcache.RequestID);
                 }
                else
                {
                    channel.PlayRead(itemcache.RequestID);
                }
            }
        }  

        /// <summary>
        /// elimina le richieste di polling che non sono piu utilizzate dai tags
        /// </summary>
        internal void CleanCacheNotLocked()
        {
            // Entries are collected first and removed in a second loop, because removing from
            // m_itemsCache while enumerating it would throw. An entry is removed and its request
            // cancelled only when its channel is registered; entries of unknown channels stay in
            // the list.
            List<OPCNetCacheItem> removecache = new List<OPCNetCacheItem>();

            foreach (OPCNetCacheItem itemcache in m_itemsCache)
            {
                if (itemcache.References <= 0)
                {
                    removecache.Add(itemcache);
                }
            }

            foreach (OPCNetCacheItem itemcache in removecache)
            {
                IOChannel channel = null;

                if (m_channels.ContainsKey(itemcache.ChannelID))
                {
                    channel = m_channels[itemcache.ChannelID];

                    if (channel != null)
                    {

                        channel.CancelRead(itemcache.RequestID);
                        m_itemsCache.Remove(itemcache);
                    }
                }
            }
        }
        
        /// <summary>
        /// Ritorna il canale identificato da chiave
        /// </summary>
        /// <param name="channelid"></param>
        /// <returns>il canale se esiste</returns>
        public IOChannel GetChannel(string channelid)
        {
            // Returns null for an unknown ID.
            if (m_channels.ContainsKey(channelid))
            {
                return m_channels[channelid];
            }
            return null;
        }

        /// <summary>
        /// Blocking read that returns the raw bytes. For an unknown channel the result stays Failed
        /// with null data, and CHANNEL_NOTEXISTS maps to Failed rather than BadChannel.
        /// </summary>
        public OPCNetReadResult ReadSync(string ChannelID,Protocols protocol, int node, int address, int len, out byte[] data)
        {
            data = null;
            OPCNetReadResult result = OPCNetReadResult.Failed;;

            if (m_channels.ContainsKey(ChannelID))
            {
                IOChannel  channel = m_channels[ChannelID];

                IOChannel.IOChannelComunicationErrors channelcomunicationerror = IOChannel.IOChannelComunicationErrors.NONE;

                if (channel.Read(protocol, node, address, len, out data, out channelcomunicationerror))
                {
                    result = OPCNetReadResult.Success;
                }
                else
                {
                    switch (channelcomunicationerror)
                    {
                        case IOChannel.IOChannelComunicationErrors.NONE:
                            result = OPCNetReadResult.Success;
                        break;
                        case IOChannel.IOChannelComunicationErrors.DEVICE_TIMEOUT_ERROR:
                            result = OPCNetReadResult.TimeoutError;
                        break;
                        case IOChannel.IOChannelComunicationErrors.BAD_CRC_ERROR:
                            result = OPCNetReadResult.BadCRC;
                        break;
                        case IOChannel.IOChannelComunicationErrors.CHANNEL_NOTEXISTS:
                            result = OPCNetReadResult.Failed;
                        break;
                        default:
                            result = OPCNetReadResult.Failed;
                        break;
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Effettua una lettura sincrona su di un elemento
        /// </summary>
        /// <param name="element"></param>
        /// <param name="result"></param>
        /// <returns></returns>
        public void ReadSync(OPCNetElement element, OPCNetTypeCode requestdatatype, ref OPCNetReadResult result, out object value, out Quality quality)
        {
            // The outputs are preset to null, Bad and Failed, so an unknown channel leaves them
            // that way. The element's Address is a hex string, so "1A" is read as 26, and on
            // success GetDataFromBuffer converts the bytes to the requested type and sets the
            // quality.
            value = null;
            quality = Quality.Bad;
            result = OPCNetReadResult.Failed;

            if (m_channels.ContainsKey(element.ChannelID))
            {
                IOChannel  channel = m_channels[element.ChannelID];

                IOChannel.IOChannelComunicationErrors channelcomunicationerror = IOChannel.IOChannelComunicationErrors.NONE;
                byte[] buffer = null;
                if (channel.Read(element.Protocol, element.Node, Convert.ToInt32(element.Address, 16), element.Len, out buffer, out channelcomunicationerror))
                {
                    //tenta la conversione del dato
                    value = OPCNetItem.GetDataFromBuffer(element, buffer, requestdatatype, out quality);
                    result = OPCNetReadResult.Success;
                }
                else
                {
                    switch (channelcomunicationerror)
                    {
                        case IOChannel.IOChannelComunicationErrors.NONE:
                            result = OPCNetReadResult.Success;
                            break;
                        case IOChannel.IOChannelComunicationErrors.DEVICE_TIMEOUT_ERROR:
                            result = OPCNetReadResult.TimeoutError;
                            break;
                        case IOChannel.IOChannelComunicationErrors.BAD_CRC_ERROR:
                            result = OPCNetReadResult.BadCRC;
                            break;
                        case IOChannel.IOChannelComunicationErrors.CHANNEL_NOTEXISTS:
                            result = OPCNetReadResult.Failed;
                            break;
                        default:
                            result = OPCNetReadResult.Failed;
                            break;
                    }
                }
            }

        }

        /// <summary>
        /// Effettua una scrittura sincrona su di un elemento
        /// </summary>
        /// <param name="element"></param>
        /// <param name="result"></param>
        /// <returns></returns>
        public void WriteSync(OPCNetElement element, object value, ref OPCNetWriteResult result)
        {
            // Leaves the caller's result untouched when the channel is not registered. Non-digital
            // elements are encoded by GetItemBuffer and written as words, and an encoding failure
            // is returned without touching the channel. Digital elements write one bit, and a
            // value that GetDigitalItemValue cannot turn into a bool gives Failed.
            if (m_channels.ContainsKey(element.ChannelID))
            {
                IOChannel  channel = m_channels[element.ChannelID];
                byte[] buffer = null;

                IOChannel.IOChannelComunicationErrors channelcomunicationerror = IOChannel.IOChannelComunicationErrors.NONE;

                if ((element is OPCNetDigitalElement) == false)     //scrittura word address
                {
                    OPCNetWriteResult writeresult = OPCNetWriteResult.Failed;
                    buffer = OPCNetItem.GetItemBuffer(element, value, ref writeresult);
                    if (writeresult == OPCNetWriteResult.Success)
                    {
                        if (channel.Write(element.Protocol, element.Node, Convert.ToInt32(element.Address, 16), buffer, out channelcomunicationerror))
                        {
                            result = OPCNetWriteResult.Success;
                        }
                        else
                        {
                            switch (channelcomunicationerror)
                            {
                                case IOChannel.IOChannelComunicationErrors.NONE:
                                    result = OPCNetWriteResult.Success;
                                    break;
                                case IOChannel.IOChannelComunicationErrors.DEVICE_TIMEOUT_ERROR:
                                    result = OPCNetWriteResult.TimeoutError;
                                    break;
                                case IOChannel.IOChannelComunicationErrors.BAD_CRC_ERROR:
                                    result = OPCNetWriteResult.BadCRC;
                                    break;
                                case IOChannel.IOChannelComunicationErrors.CHANNEL_NOTEXISTS:
                                    result = OPCNetWriteResult.Failed;
                                    break;
                                default:
                                    result = OPCNetWriteResult.Failed;
                                    break;
                            }
                        }
                    }
                    else
                    {
                        result = writeresult;
                    }
                }
                else        //scrittura digital address
                {
                    bool?curvalue = OPCNetItem.GetDigitalItemValue(element, value);
                    if (curvalue != null)
                    {
                        if (channel.WriteBit(element.Protocol, element.Node, Convert.ToInt32(element.Address, 16), (element as OPCNetDigitalElement).Bit, (bool)curvalue, out channelcomunicationerror))
                        {
                            result = OPCNetWriteResult.Success;
                        }
                        else
                        {
                            switch (channelcomunicationerror)
                            {
                                case IOChannel.IOChannelComunicationErrors.NONE:
                                    result = OPCNetWriteResult.Success;
                                    break;
                                case IOChannel.IOChannelComunicationErrors.DEVICE_TIMEOUT_ERROR:
                                    result = OPCNetWriteResult.TimeoutError;
                                    break;
                                case IOChannel.IOChannelComunicationErrors.BAD_CRC_ERROR:
                                    result = OPCNetWriteResult.BadCRC;
                                    break;
                                case IOChannel.IOChannelComunicationErrors.CHANNEL_NOTEXISTS:
                                    result = OPCNetWriteResult.Failed;
                                    break;
                                default:
                                    result = OPCNetWriteResult.Failed;
                                    break;
                            }
                        }
                    }
                    else
                    {
                        result = OPCNetWriteResult.Failed;
                    }
                }

            }

        }

        /// <summary>
        /// Prova ad eseguire una lettura asincrona - il pacchetto
        /// da inviare viene spedito al canale specificato
        /// </summary>
        /// <returns></returns>
        internal void ReadAsync(OPCNetGroup group, OPCNetElement[] elements, int transactionID, int[] serverhandles, OPCNetTypeCode[] requesteddatatypes, ref OPCNetReadResult[] results, bool priority = true)
        {
            // Builds one action that covers all elements. Slots whose incoming result is anything
            // other than Failed are copied into the action as already performed, while Failed
            // slots are sent to their channel, with the request ID stored in IDs at the same
            // index. The action is kept only if at least one request went out.
            bool atleastonetowrite = false;
            int i = 0;

            OPCNetReadAsyncAction asyncaction = new OPCNetReadAsyncAction(group, transactionID, elements, requesteddatatypes);
            // Requests are issued while the action list is locked, so a completion handler, which
            // locks the same list, cannot search for a request before its action has been added.
            lock (m_asyncactions)
            {

            foreach (OPCNetElement element in elements)
            {
                asyncaction.ServerHandles[i] = serverhandles[i];
              
                //se l'indirizzamento non è andato a buon fine
                //setta la lettura come completata e assegna gli errori
                if (results[i] != OPCNetReadResult.Failed)
                {
                    asyncaction.Results[i] = results[i];
                    asyncaction.Performed[i] = true;
                    i++;
                }
                else
                {
                    // No request is sent for an element whose channel is not registered.
                    if (m_channels.ContainsKey(element.ChannelID))
                    {
                        IOChannel channel = m_channels[element.ChannelID];
                        channel.ReadAsync(element.Protocol, element.Node, Convert.ToInt32(element.Address, 16), element.Len, out asyncaction.IDs[i], priority);
                        atleastonetowrite = true;
                    }

                    i++;
                }
            }

            if (atleastonetowrite)
            {
                lock (m_asyncactions)
                {
                    m_asyncactions.Add(asyncaction);
                }
            }
            }

        }

        /// <summary>
        /// Prova ad eseguire una scrittura asincrona - il pacchetto
        /// da inivare viene spedito al canale specificato
        /// </summary>
        /// <returns></returns>
        internal void WriteAsync(OPCNetGroup group, OPCNetElement[] elements, int transactionID, int[] serverhandles, object[] values, ref OPCNetWriteResult[] results)
        {
            // Same structure as ReadAsync, with one lock held for the whole method. For elements
            // sent to a channel, results[i] becomes Success to report that the request was queued;
            // the final outcome arrives later through channel_WriteAsyncCompleted and
            // PerformWriteCompleted.
            lock (m_asyncactions)
            {

                int i = 0;
                bool atleastonetowrite = false;
                OPCNetWriteAsyncAction asyncaction = new OPCNetWriteAsyncAction(group, transactionID, elements);

                foreach (OPCNetElement element in elements)
                {
                    asyncaction.ServerHandles[i] = serverhandles[i];
                    
                    //se l'indirizzamento non è andato a buon fine
                    //setta la scrittura come completata e assegna gli errori
                    if (results[i] != OPCNetWriteResult.Failed)
                    {
                        asyncaction.Results[i] = results[i];
                        asyncaction.Performed[i] = true;
                        i++;
                    }
                    else
                    {
                        if (m_channels.ContainsKey(element.ChannelID))
                        {
                            IOChannel channel = m_channels[element.ChannelID];

                            if ((element is OPCNetDigitalElement) == false)     //scrittura word address
                            {
                                OPCNetWriteResult writeresult = OPCNetWriteResult.Failed;
                                // values is indexed in parallel with elements and serverhandles;
                                // an encoding failure is written both to results and to the action
                                // and is marked performed.
                                byte[] buffer = OPCNetItem.GetItemBuffer(element, values[i], ref writeresult);
                                if (writeresult == OPCNetWriteResult.Success)
                                {
                                    results[i] = OPCNetWriteResult.Success;
                                    //lancia la richiesta asincrona di scrittura a canale
                                    channel.WriteAsync(element.Protocol, element.Node, Convert.ToInt32(element.Address, 16), buffer, out asyncaction.IDs[i]);
                                    atleastonetowrite = true;
                                }
                                else
                                {
                                    results[i] = writeresult;
                                    asyncaction.Results[i] = writeresult;
                                    asyncaction.Performed[i] = true;
                                }
                            }
                            else        //scrittura digital address
                            {
                                bool? curvalue = OPCNetItem.GetDigitalItemValue(element, values[i]);
                                if (curvalue != null)
                                {
                                    results[i] = OPCNetWriteResult.Success;
                                    //lancia la richiesta asincrona di scrittura a canale
                                    channel.WriteBitAsync(element.Protocol, element.Node, Convert.ToInt32(element.Address, 16), (element as OPCNetDigitalElement).Bit, (bool)curvalue, out asyncaction.IDs[i]);
                                    atleastonetowrite = true;
                                }
                                else
                                {
                                    results[i] = OPCNetWriteResult.Failed;
                                    asyncaction.Results[i] = OPCNetWriteResult.Failed;
                                    asyncaction.Performed[i] = true;
                                }
                            }
                        }
                        
                        i++;
                    }
                }

                //se almeno uno ha eseguito una scrittura accoda la azione asincrona alla lista delle write in atto
                if (atleastonetowrite)
                {
                    m_asyncactions.Add(asyncaction);
                }
            }
        }

        /// <summary>
        /// Ritorna il gruppo identificato dall'handle indicato, null se non trovato
        /// </summary>
        /// <param name="groupHandle">L'handle del gruppo da ricercare</param>
        /// <returns></returns>
        public OPCNetGroup GetGroupByHandle(int groupHandle)
        {
            // Linear search that does not take groupslocker; it returns the first match or null.
            foreach (OPCNetGroup group in Groups)
            {
                if (group.ServerHandle == groupHandle)
                {
                    return group;
                }
            }
            return null;
        }


        /// <summary>
        /// Names are compared through ToLower, so every channel whose name matches in any casing
        /// has its statistics reset.
        /// </summary>
        public void ResetChannelStatistics(string channelname)
            {
            lock (m_asyncactions)
            {
                foreach (IOChannel channel in m_channels.Values)
                {
                    if (channel.Name.ToLower() == channelname.ToLower())
                    {
                        channel.Statistics.Reset();
                    }
                }
            }
        }

        /// <summary>
        /// ritorna lo stato di connessione di ogni canale OPC
        /// </summary>
        /// <returns></returns>
        public List<string> GetChannelsStatus()
        {
            // Returns one "Name:CONNECTED" or "Name:DISCONNECTED" line for each registered
            // channel.
            List<string> lines = new List<string>();
            
            lock (m_asyncactions)
            {
                foreach (IOChannel channel in m_channels.Values)
                {
                    lines.Add(channel.Name + ":" + (channel.Connected ? "CONNECTED" : "DISCONNECTED"));
                }
            }
            return lines;
  
        }

        /// <summary>
        /// ritorna le statistiche di ogni canale OPC
        /// </summary>
        /// <returns></returns>
        public List<ChannelStatistics> GetStatistics()
        {
            // Takes the engine's per-channel statistics and renames each record to the server-side
            // channel name by matching the underlying channel's UniqueID case-insensitively. It
            // then appends a cache summary, one line per cache entry and the communication tasks.
            // Both server locks are taken, groupslocker first and then m_asyncactions.
            List<ChannelStatistics> allstats = m_IOEngine.GetChannelStatistics();

            lock (groupslocker)
            {
                lock (m_asyncactions)
                {
                    foreach (ChannelStatistics stats in allstats)
                    {
                        foreach (IOChannel channel in m_channels.Values)
                        {
                            if (channel.Channel != null && channel.Channel.UniqueID.ToLower() == stats.ChannelName.ToLower())
                            {
                                stats.ChannelName = channel.Name;
                                stats.AppendInfoLine("");
                         
                                int totalcachechannel = 0;
                                int totalactiveborderchannel = 0;
                                foreach (OPCNetCacheItem pollingitem in m_itemsCache)
                                {
                                    if (pollingitem.ChannelID.ToLower() == channel.Name.ToLower())
                                    {
                                        totalcachechannel++;
                                        totalactiveborderchannel += pollingitem.OptimizedItems.Count;
                                    }
                                }

                                // The percentage is the share of reads saved by merging: 3 entries
                                // serving 12 items give (1 - 3/12) × 100 = 75.0%, and with no
                                // items it prints 0.0.
                                stats.AppendInfoLine(string.Format("Optimizer Total:{0} Channel:{1} Items:{2}({3:0.0}%)", m_itemsCache.Count, totalcachechannel, totalactiveborderchannel, ((totalactiveborderchannel > 0)?((1.0 - (((double)totalcachechannel)/((double)totalactiveborderchannel))) * 100.0):0.0)));

                                if (totalcachechannel > 0)
                                {
                                    stats.AppendInfoLine("==================================================================");

                                    int i = 1;
                                    foreach (OPCNetCacheItem pollingitem in m_itemsCache)
                                    {
                                        if (pollingitem.ChannelID.ToLower() == channel.Name.ToLower())
                                        {
                                            // Each entry line shows node and address in hex and
                                            // decimal, length, protocol, the rate in seconds
                                            // (UpdateRate is in milliseconds), quality, item count
                                            // and the buffer as hyphen-separated hex.
                                            stats.AppendInfoLine(string.Format("{0:00}: 0x{1:X2}({1}) 0x{2:X6}({2}) {3} {4} {7:0.00}sec Q:{5} OptItems:{6} Data:{8}", i, pollingitem.Node, pollingitem.Address, pollingitem.Len, pollingitem.Protocol, pollingitem.Quality, pollingitem.OptimizedItems.Count, pollingitem.UpdateRate/1000.0, System.BitConverter.ToString(pollingitem.Primitivebuffer)));
                                            i++;
                                        }
                                    }

                                    stats.AppendInfoLine("==================================================================");
                                }
                                
                                break;
                            }
                        }

                        // This loop runs for every statistics record and appends the communication
                        // tasks of every channel that has an underlying Channel, not only the
                        // matched one.
                        foreach (IOChannel channel in m_channels.Values)
                        {
                            if (channel.Channel != null)
                            {
                                if (channel.Channel.m_comunicationTasks.Count>0)
                                {
                                    stats.AppendInfoLine("==================================================================");
                                    
                                    stats.AppendInfoLine(string.Format(" Comunication Task ({0}) Ch:{1}", stats.ComunicationTaskServiced, channel.Name));

                                    int i = 1;
                                    foreach (IOReadComunicationTask task in channel.Channel.m_comunicationTasks)
                                    {
                                        stats.AppendInfoLine(string.Format("{0:00}: 0x{1:X2}({1}) {2:0.00} sec {5:0} sec {3} {4}", i, task.Node, task.UpdateRate / 1000, task.Protocol, (task.Error == IOChannel.IOChannelComunicationErrors.NONE ? "Good" : task.Error.ToString()),task.AliveTimeSec));
                                        
                                        // AliveData holds the task's answers back to back, so each
                                        // address's bytes are cut at a running offset: lens {2, 4}
                                        // take bytes 0 to 1 and then 2 to 5. Without AliveData
                                        // each address prints "-".
                                        int offsetdata = 0;
                                        for (int j = 0; j < task.Lens.Length; j++)
                                        {
                                            string aliasdata = "-";
                                            if (task.AliveData != null)
                                            {
                                                byte[] itemvalue = new byte[task.Lens[j]];
                                                Array.Copy(task.AliveData, offsetdata, itemvalue, 0, task.Lens[j]);
                                                aliasdata = System.BitConverter.ToString(itemvalue);

                                                offsetdata += task.Lens[j];
                                            }
                                            
                                            stats.AppendInfoLine(string.Format("   -{0:00}: 0x{1:X6}({1}) {2}:{3}", j + 1, task.Addresses[j], task.Lens[j], aliasdata));
                                        }
                                        i++;
                                    }

                                    stats.AppendInfoLine("==================================================================");
                                }
                            }
                        }
                        
                     }
                }
            }

            return allstats;
  
        }

        /// <summary>
        /// Gives the memory to every virtual channel whose Source matches case-insensitively; other
        /// channel types are skipped, and when nothing matches nothing is attached.
        /// </summary>
        public void AttachVirtualMemory(string source, VirtualMemory virtualMemory)
        {
            foreach (IOChannel channel in m_channels.Values)
            {
                if (channel is IOVirtualChannel)
                {
                    if ((channel as IOVirtualChannel).Source.ToLower() == source.ToLower())
                    {
                        (channel as IOVirtualChannel).SetVirtualMemory(virtualMemory);
                    }
                }
            }
        }
    }
}
