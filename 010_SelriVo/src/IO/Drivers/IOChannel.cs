/*
 * Wraps one Channel and one IOEngine behind a single API for reading and writing device memory,
 * registers and bits, and for connecting and disconnecting. Each request is built as an IO action
 * object, bound to the channel, and handed to the engine, either run to completion at once (the
 * synchronous methods) or queued (the Async methods), which then return an ID for later cancel,
 * pause or rate change. Results of queued actions and of connection changes come back through the
 * events, raised by the Perform methods, while the synchronous methods report through a bool plus
 * an out error code. SetChannel and SetIOEngine must both be called before most members work,
 * since the engine field is used without null checks. CanReconnect, Dispose and the async connect
 * callback share a backoff counter and delay that space out reconnection attempts after a
 * disconnection.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Xml.Serialization;
using System.IO.Ports;


namespace SelriVo.IO.Drivers
{
    /// <summary>
    /// Front end for one channel; the channel and engine it uses are injected through SetChannel
    /// and SetIOEngine rather than the constructor.
    /// </summary>
    public class IOChannel
    {
        /// <summary>
        /// Counts reconnection attempts allowed by CanReconnect; it selects the backoff step there
        /// and is reset to 0 after an async connect that ends with no fault.
        /// </summary>
        protected int m_reconnectionsdelay = 0;

        protected Channel m_channel = null;
        /// <summary>
        /// Every Read, Write, Async and cancel call goes through this engine without a null check,
        /// so SetIOEngine must run first.
        /// </summary>
        protected IOEngine m_IOEngine = null;

        /// <summary>
        /// Static, so IDs are unique across all IOChannel instances in the process rather than per
        /// channel.
        /// </summary>
        protected static int IDsCounters = 0;

        /// <summary>
        /// Post-increment hands out the current value and then advances it, so the first ID issued
        /// is 0, then 1, and so on.
        /// </summary>
        internal static int GetNewID() 
        {
            return (IDsCounters++);  
        }

        /// <summary>
        /// Ensures a channel fault is reported to ChannelFault subscribers only once;
        /// CheckChannelFault sets it, and Connect and ConnectAsync clear it so the next fault after
        /// a new attempt is reported again.
        /// </summary>
        private bool m_channelFaultNotified = false;
        internal bool channelFaultNotified 
        {

            get { return m_channelFaultNotified; }
            set { m_channelFaultNotified = value; }
        }


        /// <summary>
        /// Collapses protocol-level message errors into the coarser channel error codes that
        /// callers see, for example CRC_ERROR becomes BAD_CRC_ERROR and all four of the address,
        /// function, value and format errors become PROTOCOL_ERROR.
        /// </summary>
        internal static IOChannelComunicationErrors ConvertError(SelriVo.IO.Drivers.Protocols.ProtocolMessage.MessageErrors error)
        {
            switch (error)
            {
                case Protocols.ProtocolMessage.MessageErrors.CRC_ERROR:
                    return IOChannel.IOChannelComunicationErrors.BAD_CRC_ERROR;
                case Protocols.ProtocolMessage.MessageErrors.ILLEGAL_DATA_ADDRESS:
                case Protocols.ProtocolMessage.MessageErrors.ILLEGAL_FUNCTION:
                case Protocols.ProtocolMessage.MessageErrors.ILLEGAL_DATA_VALUE:
                case Protocols.ProtocolMessage.MessageErrors.BAD_FORMAT:
                    return IOChannel.IOChannelComunicationErrors.PROTOCOL_ERROR;
                case Protocols.ProtocolMessage.MessageErrors.NONE:
                    return IOChannel.IOChannelComunicationErrors.NONE;
                case Protocols.ProtocolMessage.MessageErrors.ILLEGAL_EEPROM_DATA_ADDRESS:
                    return IOChannel.IOChannelComunicationErrors.BAD_ADDRESS_EEPROM_ERROR;
            }
            // Any MessageErrors value not listed above, including ones added later, falls through
            // to PROTOCOL_ERROR rather than NONE.
            return IOChannel.IOChannelComunicationErrors.PROTOCOL_ERROR;
        }

        /// <summary>
        /// Several names share one numeric value, so comparing NoErrors, Success, None and NONE
        /// gives equal results, and a switch can list only one name per value.
        /// </summary>
        public enum IOChannelComunicationErrors
        {
            NONE = 0,
            DEVICE_TIMEOUT_ERROR = 1,
            BAD_CRC_ERROR = 2,
            CHANNEL_NOTEXISTS = 3,
            PROTOCOL_ERROR = 4,
            CHANNEL_NOTOPEN = 5,
            BAD_ADDRESS_EEPROM_ERROR = 6,
            // Names of the same values used by other versions of the callers.
            None = NONE,
            NoErrors = NONE,
            InvalidAddress = BAD_ADDRESS_EEPROM_ERROR,
            Success = NONE,
            Timeout = DEVICE_TIMEOUT_ERROR,
            CRC = BAD_CRC_ERROR,
            Protocol = PROTOCOL_ERROR,
            // 006 (PLCSketch.Channel): its names, and two errors no driver here reports.
            CheckSumMismatch = BAD_CRC_ERROR, GeneralProtocolError = PROTOCOL_ERROR, WClosed = CHANNEL_NOTOPEN,
            DataMismatch = 7, DualFatalError = 8
        }

        /// <summary>
        /// Unlike Connected and Connecting, these forwarders dereference the channel directly, so
        /// they require SetChannel to have been called with a non-null channel.
        /// </summary>
        public override string ToString()
        {
            return m_channel.ToString();
        }
        public string GetChannelDescription()
        {
            return ( m_channel.GetChannelDescription() );
        }

        public Channel Channel
        {
            get
            {
                return (m_channel);
            }
        }

        /// <summary>
        /// Statistics belong to the channel, so CanReconnect and Dispose read and write the same
        /// counters any other holder of that channel sees.
        /// </summary>
        public ChannelStatistics Statistics
        {
              get
              {
                  return (m_channel.Statistics);
              }
        }

        /// <summary>
        /// When set, CanReconnect always allows a reconnect and skips the backoff entirely, without
        /// touching the attempt counter.
        /// </summary>
        public bool ConnectionByHost
        {
            get; internal set;
        }
        public string Name
        {
            get;
            set;
        }

        public object Tag
        {
            get;
            set;
        }

        /// <summary>
        /// With no channel assigned this reports false instead of throwing, so it is usable before
        /// SetChannel.
        /// </summary>
        public virtual bool Connected
        {
            get
            {
                if (m_channel!=null)
                {
                    return (m_channel.Connected);
                }
                return (false);
            }
        }

        public bool Connecting
        {
            get
            {
                if (m_channel != null)
                {
                    return (m_channel.Connecting);
                }
                return (false);
            }
        }

        /// <summary>
        /// Replaces the channel without touching queued engine actions, fault flag or backoff
        /// state.
        /// </summary>
        internal void SetChannel(Channel channel)
        {
            m_channel = channel;
        }

        internal void SetIOEngine(IOEngine ioengine)
        {
            m_IOEngine = ioengine;
        }
        /// <summary>
        /// Carries the outcome of one read action; the Addresses and Lens arrays are the action's
        /// own references, passed without copying here, and Data is null when the caller supplied
        /// no buffer.
        /// </summary>
        public class ReadAsyncCompletedEventArgs : EventArgs
        {
                public IOChannelComunicationErrors Error;    
                public SelriVo.IO.Drivers.Protocols.Protocols Protocol { get; private set; }
                public  int Node{ get; private set; }
                public  int[] Addresses{ get; private set; }
                public  int[] Lens{ get; private set; }
                public  int RequestID{ get; private set; }
                public  byte[] Data{ get; private set; }

                /// <summary>
                /// Error is a public field while the rest are read-only properties, so only Error
                /// can be changed by a handler after construction.
                /// </summary>
                internal ReadAsyncCompletedEventArgs(int requestID,
                                                     SelriVo.IO.Drivers.Protocols.Protocols protocol,
                                                    int node,
                                                    int[] address,
                                                    int[] len,
                                                    byte[] data,
                                                    IOChannelComunicationErrors error)
                {
                    Protocol = (protocol);
                    Addresses = (address);
                    Node = (node);
                    Lens = (len);
                    Data = (data);
                    Error = error;
                    RequestID = requestID;
                }

         }

        /// <summary>
        /// Same shape as the read arguments but without Data, since a write result carries only the
        /// outcome and the request identity.
        /// </summary>
        public class WriteAsyncCompletedEventArgs : EventArgs
        {

                public IOChannelComunicationErrors Error;     
                public SelriVo.IO.Drivers.Protocols.Protocols Protocol { get; private set; }
                public int Node { get; private set; }
                public int[] Addresses { get; private set; }
                public int[] Lens { get; private set; }
                public int RequestID { get; private set; }

                internal WriteAsyncCompletedEventArgs(int requestID, 
                                                     SelriVo.IO.Drivers.Protocols.Protocols protocol,
                                                     int node,
                                                     int[] address,
                                                     int[] len,
                                                     IOChannelComunicationErrors error)
                {
                    Protocol = (protocol);
                    Addresses = (address);
                    Node = (node);
                    Lens = (len);
                    Error = error;
                    RequestID = requestID;
                }
        }


        /// <summary>
        /// Error holds a Channel fault code rather than a communication error code, so connection
        /// outcomes and read/write outcomes use different enums.
        /// </summary>
        public class ConnectAsyncCompletedEventArgs : EventArgs
        {

            public bool Connected { get; private set; }
            public Channel.ChannelFaults Error { get; private set; }

            internal ConnectAsyncCompletedEventArgs(bool connected,
                                                    Channel.ChannelFaults error)
            {
                Connected = connected;
                Error = error;
            }
        }

        /// <summary>
        /// Disconnected is true when the channel is no longer connected at the time the event is
        /// built.
        /// </summary>
        public class DisconnectAsyncCompletedEventArgs : EventArgs
        {
            public bool Disconnected { get; private set; }

            internal DisconnectAsyncCompletedEventArgs(bool disconnected)
            {
                Disconnected = (disconnected);
            }
        }

        /// <summary>
        /// Passed once per fault episode, as gated by the fault-notified flag in CheckChannelFault.
        /// </summary>
        public class ChannelFaultEventArgs : EventArgs
        {

            public Channel.ChannelFaults ChannelFault { get; private set; }

            internal ChannelFaultEventArgs(Channel.ChannelFaults channelfault)
            {
                ChannelFault = channelfault;
            }
        }

        public delegate void ReadAsyncCompletedDelegate(object sender, ReadAsyncCompletedEventArgs e);
        public delegate void WriteAsyncCompletedDelegate(object sender, WriteAsyncCompletedEventArgs e);
        public delegate void ConnectAsyncCompletedDelegate(object sender, ConnectAsyncCompletedEventArgs e);
        public delegate void DisconnectAsyncCompletedDelegate(object sender, DisconnectAsyncCompletedEventArgs e);
        public delegate void ChannelFaultDelegate(object sender, ChannelFaultEventArgs e);

        public event ReadAsyncCompletedDelegate ReadAsyncCompleted;
        public event WriteAsyncCompletedDelegate WriteAsyncCompleted;
        public event ConnectAsyncCompletedDelegate ConnectAsyncCompleted;
        public event DisconnectAsyncCompletedDelegate DisconnectAsyncCompleted;
        public event ChannelFaultDelegate ChannelFault;

        /// <summary>
        /// One argument object is shared by every handler, so a handler that changes Error or the
        /// arrays affects what later handlers see.
        /// </summary>
        internal virtual void PerformReadCompletedEvent(IOAction action, byte[] data, IOChannelComunicationErrors error)
        {
            if (ReadAsyncCompleted!=null)
            {
                // Asynchronous raise on a thread-pool thread, so the engine does not block on
                // subscriber code. BeginInvoke takes a single handler, so each attached handler
                // is begun on its own.
                ReadAsyncCompletedEventArgs args = new ReadAsyncCompletedEventArgs(action.ID, action.Protocol, action.Node, action.Addresses, action.Lens, data, error);
                foreach (ReadAsyncCompletedDelegate handler in ReadAsyncCompleted.GetInvocationList())
                    handler.BeginInvoke(this, args, null, null);
            }
        }

        /// <summary>
        /// Synchronous counterpart of PerformReadCompletedEvent: handlers run on the calling
        /// thread, in subscription order, before this returns.
        /// </summary>
        internal virtual void PerformNowReadCompletedEvent(IOAction action, byte[] data, IOChannelComunicationErrors error)
        {
            if (ReadAsyncCompleted != null)
            {
                ReadAsyncCompleted.Invoke(this, new ReadAsyncCompletedEventArgs(action.ID, action.Protocol, action.Node, action.Addresses, action.Lens, data, error));
            }
        }

        /// <summary>
        /// Raised asynchronously for every handler, unlike the direct raises in ConnectAsync and
        /// its callback, which run on the caller's or the callback's thread.
        /// </summary>
        internal virtual void PerformConnectionCompletedEvent(bool connected, Channel.ChannelFaults error)
        {
            if (ConnectAsyncCompleted != null)
            {
                ConnectAsyncCompletedEventArgs args = new ConnectAsyncCompletedEventArgs(connected, error);
                foreach (ConnectAsyncCompletedDelegate handler in ConnectAsyncCompleted.GetInvocationList())
                    handler.BeginInvoke(this, args, null, null);
            }
        }

        /// <summary>
        /// Raised synchronously; the connected argument is passed straight through as the
        /// Disconnected value and the error argument is not used.
        /// </summary>
        internal virtual void PerformDisconnectionCompletedEvent(bool connected, Channel.ChannelFaults error)
        {
            if (DisconnectAsyncCompleted != null)
            {
                DisconnectAsyncCompleted.Invoke(this, new DisconnectAsyncCompletedEventArgs(connected));
            }
        }

        /// <summary>
        /// The data argument is accepted for symmetry with the read path but is not placed into the
        /// write event arguments.
        /// </summary>
        internal virtual void PerformWriteCompletedEvent(IOAction action, byte[] data, IOChannelComunicationErrors error)
        {
            if (WriteAsyncCompleted != null)
            {
                WriteAsyncCompletedEventArgs args = new WriteAsyncCompletedEventArgs(action.ID, action.Protocol, action.Node, action.Addresses, action.Lens, error);
                foreach (WriteAsyncCompletedDelegate handler in WriteAsyncCompleted.GetInvocationList())
                    handler.BeginInvoke(this, args, null, null);
            }
        }

        /// <summary>
        /// Synchronous raise on the caller's thread, mirroring PerformNowReadCompletedEvent for
        /// writes.
        /// </summary>
        internal virtual void PerformNowWriteCompletedEvent(IOAction action, byte[] data, IOChannelComunicationErrors error)
        {
            if (WriteAsyncCompleted != null)
            {
                WriteAsyncCompleted.Invoke(this, new WriteAsyncCompletedEventArgs(action.ID, action.Protocol, action.Node, action.Addresses, action.Lens, error));
            }
        }

        #region ASYNC CONNECTION MANAGEMENT 

        /// <summary>
        /// Blocking connect: starts the channel's async connect and waits up to 5 seconds,
        /// returning the Connected state at that moment, so a connection that completes after the
        /// wait still returns false here; an already connected channel returns true at once.
        /// </summary>
        public virtual bool Connect()
        {

            if (m_channel != null)
            {
                if (!m_channel.Connected)
                {
                    // Cleared before connecting so that a fault raised during or after this
                    // attempt is reported again by CheckChannelFault.
                    m_channelFaultNotified = false;
                    IAsyncResult ar = m_channel.BeginConnect(null, null);
                    if (ar != null)
                    {
                        ar.AsyncWaitHandle.WaitOne(5000);
                        return (m_channel.Connected);
                    }
                    // When BeginConnect returns no IAsyncResult, nothing is waited on and true is
                    // returned without checking Connected.
                    return (true);
                }
                else
                {
                    return (true);
                }
            }
            throw new ChannelIOException();
        }

        /// <summary>
        /// Blocking disconnect with the same 5 second wait as Connect; it returns true when the
        /// channel ends up not connected, and, unlike DisconnectAsync, it does not ask the engine
        /// to dispose the channel's actions.
        /// </summary>
        public virtual bool Disconnect()
        {
            if (m_channel != null)
            {
                if (m_channel.Connected)
                {
                    
                    IAsyncResult ar = m_channel.BeginDisconnect(null, null);
                    if (ar != null)
                    {
                        ar.AsyncWaitHandle.WaitOne(5000);
                        return (!m_channel.Connected);
                    }
                    return (!m_channel.Connected);
                }
                else
                {
                    return (true);
                }
            }

            throw new ChannelIOException();

        }

        /// <summary>
        /// Non-blocking connect that always answers through ConnectAsyncCompleted; the early-exit
        /// cases raise the event synchronously on the caller's thread before returning.
        /// </summary>
        public virtual void ConnectAsync()
        {
            if (m_channel != null)
            {
                // Checking Connecting first turns a second call during a pending connect into a
                // CHANNEL_ISALREADY_CONNECTING event instead of a second BeginConnect.
                if (!m_channel.Connecting)
                {
                    if (!m_channel.Connected)
                    {
                        // A TCPClientChannel that is not connected is never started from here; the
                        // caller instead gets CHANNEL_ALREADY_CONNECTED with Connected false.
                        if (!(m_channel is TCPClientChannel))
                        {
                            // Connecting is set before BeginConnect so that a re-entrant call
                            // during the connect sees it; the callback clears it.
                            m_channel.Connecting = true;
                            m_channelFaultNotified = false;
                            m_channel.BeginConnect(ConnectAsyncCallback, m_channel);
                        }
                        else
                        {
                            if (ConnectAsyncCompleted != null)
                            {
                                ConnectAsyncCompleted(this, new ConnectAsyncCompletedEventArgs(m_channel.Connected, Channel.ChannelFaults.CHANNEL_ALREADY_CONNECTED));
                            }
                        }
                    }
                    else
                    {
                        if (ConnectAsyncCompleted != null)
                        {
                            ConnectAsyncCompleted(this, new ConnectAsyncCompletedEventArgs(m_channel.Connected, Channel.ChannelFaults.CHANNEL_ALREADY_CONNECTED));
                        }
                    }
                }
                else
                {
                    if (ConnectAsyncCompleted != null)
                    {
                        ConnectAsyncCompleted(this, new ConnectAsyncCompletedEventArgs(false, Channel.ChannelFaults.CHANNEL_ISALREADY_CONNECTING));
                    }
                }
            }
            else
            {
                if (ConnectAsyncCompleted != null)
                {
                    ConnectAsyncCompleted(this, new ConnectAsyncCompletedEventArgs(false, Channel.ChannelFaults.CHANNEL_NOT_AVAILABLE));
                }
            }
        }

        /// <summary>
        /// Runs when the channel completes the connect started by ConnectAsync; AsyncState is the
        /// channel passed there, so a null state means the result did not come from that call.
        /// </summary>
        private void ConnectAsyncCallback(IAsyncResult ar)
        {
            Channel channel = ar.AsyncState as Channel;

            if (channel != null)
            {
                // Connecting is cleared before EndConnect, so the flag is down even if EndConnect
                // throws.
                m_channel.Connecting = false;
                channel.EndConnect(ar);

                // A fault-free connect resets the backoff, so the next disconnection starts again
                // from the shortest 10 second step in CanReconnect.
                if (channel.FaultError == Channel.ChannelFaults.NONE)
                {
                    m_reconnectionsdelay = 0;
                    m_delaytoreconnect = TimeSpan.FromSeconds(0.0);
                }

                if (ConnectAsyncCompleted != null)
                {
                    ConnectAsyncCompleted(this, new ConnectAsyncCompletedEventArgs(channel.Connected, channel.FaultError));
                }
            }
            else
            {
                if (ConnectAsyncCompleted != null)
                {
                    ConnectAsyncCompleted(this, new ConnectAsyncCompletedEventArgs(false, Channel.ChannelFaults.CHANNEL_NOT_AVAILABLE));
                }
            }
        }

        /// <summary>
        /// Non-blocking disconnect; when already disconnected the event fires immediately with
        /// Disconnected true, and with no channel it fires with Disconnected false.
        /// </summary>
        public virtual void DisconnectAsync()
        {
            if (m_channel != null)
            {

                if (m_channel.Connected)
                {
                    m_channel.BeginDisconnect(DisconnectAsyncCallback, m_channel);
                }
                else
                {
                    if (DisconnectAsyncCompleted != null)
                    {
                        DisconnectAsyncCompleted(this, new DisconnectAsyncCompletedEventArgs(!m_channel.Connected));
                    }
                }
            }
             else
             {
                 if (DisconnectAsyncCompleted != null)
                 {
                     DisconnectAsyncCompleted(this, new DisconnectAsyncCompletedEventArgs(false));
                 }
             }
            
        }

        /// <summary>
        /// Completes a DisconnectAsync: ends the channel operation, hands the channel to the
        /// engine's DisposeActions, and only then tells subscribers, so handlers run after the
        /// engine has been asked to drop that channel's actions.
        /// </summary>
        private void DisconnectAsyncCallback(IAsyncResult ar)
        {
            Channel channel = ar.AsyncState as Channel;

            if (channel != null)
            {
                channel.EndDisconnect(ar);

                m_IOEngine.DisposeActions(channel);

                if (DisconnectAsyncCompleted != null)
                {
                    DisconnectAsyncCompleted(this, new DisconnectAsyncCompletedEventArgs(!channel.Connected));
                }
            }
            else
            {
                if (DisconnectAsyncCompleted != null)
                {
                    DisconnectAsyncCompleted(this, new DisconnectAsyncCompletedEventArgs(false));
                }
            }

        }


        #endregion


        #region SYNC I/O CLASS

        /// <summary>
        /// Blocking read of len bytes at address using the channel's own ProtocolsParameters;
        /// returns true with data filled only when the action finishes with no error, otherwise
        /// data stays null and error explains why.
        /// </summary>
        public bool Read(Protocols.Protocols protocol, int node, int address, int len, out byte[] data, out IOChannelComunicationErrors error)
        {
            data = null;
            error = IOChannelComunicationErrors.NONE;

            if (m_channel != null)
            {
                if (m_channel.Connected)
                {
                    IOReadAction ar = new IOReadAction(this, protocol, node, address, len, m_channel.ProtocolsParameters); 
                    
                    // Zero messages means the action could not encode the request, so it fails
                    // with PROTOCOL_ERROR without involving the engine.
                    if (ar.Messages.Count == 0) //BAD FORMAT
                    {
                        error = IOChannelComunicationErrors.PROTOCOL_ERROR;
                        return false;
                    }

                    ar.Channel = m_channel;
                    
        
                    // The outcome is read straight after this returns, so this path relies on
                    // PerformAction running the action to completion on the calling thread.
                    m_IOEngine.PerformAction(ar, m_channel);                    

                    if (ar.Error == IOChannelComunicationErrors.NONE)
                    {
                        data = ar.GetAllBuffers();
                        return (true);
                    }
                    else
                    {
                        error = ar.Error;
                    }
                }
                else
                {
                    // A channel that exists but is not connected is reported with the same
                    // CHANNEL_NOTEXISTS code as a missing channel.
                    error = IOChannelComunicationErrors.CHANNEL_NOTEXISTS;
                }
            }
            else
            {
                error = IOChannelComunicationErrors.CHANNEL_NOTEXISTS;
            }

            return (false);
        }

        /// <summary>
        /// Same as the previous Read, except that the caller's protocolparameters string replaces
        /// the channel's ProtocolsParameters when building the action.
        /// </summary>
        public bool Read(Protocols.Protocols protocol, int node, int address, int len, string protocolparameters, out byte[] data, out IOChannelComunicationErrors error)
        {
            data = null;
            error = IOChannelComunicationErrors.NONE;

            if (m_channel != null)
            {
                if (m_channel.Connected)
                {
                    IOReadAction ar = new IOReadAction(this, protocol, node, address, len, protocolparameters);

                    if (ar.Messages.Count == 0) //FORMAT ERROR
                    {
                        error = IOChannelComunicationErrors.PROTOCOL_ERROR;
                        return false;
                    }

                    ar.Channel = m_channel;


                    m_IOEngine.PerformAction(ar, m_channel);

                    if (ar.Error == IOChannelComunicationErrors.NONE)
                    {
                        data = ar.GetAllBuffers();
                        return (true);
                    }
                    else
                    {
                        error = ar.Error;
                    }
                }
                else
                {
                    error = IOChannelComunicationErrors.CHANNEL_NOTEXISTS;
                }
            }
            else
            {
                error = IOChannelComunicationErrors.CHANNEL_NOTEXISTS;
            }

            return (false);
        }

        /// <summary>
        /// Blocking read of several address ranges in one action, with addresses[i] paired with
        /// lens[i]; GetAllBuffers returns the results joined into one array.
        /// </summary>
        public bool Read(Protocols.Protocols protocol, int node, int[] addresses, int[] lens, out byte[] data, out IOChannelComunicationErrors error)
        {
            data = null;
            error = IOChannelComunicationErrors.NONE;

            if (m_channel != null)
            {
                if (m_channel.Connected)
                {
                    IOReadMultiAction ar = new IOReadMultiAction(this, protocol, node, addresses, lens, m_channel.ProtocolsParameters);

                    // This overload has no zero-message check, so a request the action cannot
                    // encode still goes to the engine and its outcome is whatever ar.Error holds
                    // afterwards.
                    ar.Channel = m_channel;

                    m_IOEngine.PerformAction(ar, m_channel); 
                    
                    if (ar.Error == IOChannelComunicationErrors.NONE)
                    {
                        data = ar.GetAllBuffers();
                        return (true);
                    }
                    else
                    {
                        error = ar.Error;
                    }
                }
                else
                {
                    error = IOChannelComunicationErrors.CHANNEL_NOTEXISTS;
                }
            }
            else
            {
                error = IOChannelComunicationErrors.CHANNEL_NOTEXISTS;
            }

            return(false);

        }


        #endregion

        #region ASYNC I/O CLASSES

        /// <summary>
        /// Convenience form that queues a one-shot, non-polling read with update rate 0.
        /// </summary>
        public bool ReadAsync(Protocols.Protocols protocol, int node, int address, int len, out int ID, bool priority = true)
        {
            return(ReadAsync(protocol, node, address, len, false, 0, out ID, priority));
        }

        /// <summary>
        /// Queues a read and returns at once with its ID; it does not require the channel to be
        /// connected, so the action can sit in the engine until the link comes up, and the result
        /// arrives through ReadAsyncCompleted.
        /// </summary>
        public virtual bool ReadAsync(Protocols.Protocols protocol, int node, int address, int len, bool polling, int updaterate, out int ID, bool priority = true)
        {
            ID = -1;

            if (m_channel != null)
            {
                IOReadAction ar = new IOReadAction(this, protocol, node, address, len , m_channel.ProtocolsParameters);
                ar.Priority = priority;

                // An unencodable request returns false with ID still -1, so callers can treat -1
                // as no action queued.
                if (ar.Messages.Count == 0)
                {
                    return (false);
                }

                ID = ar.ID;
                ar.Channel = m_channel;
                ar.Polling = polling;
                ar.UpdateRate = updaterate;
                // Backdates the last sample by one scaled period, for example updaterate 100 with
                // SpeedRatio 2 puts it 200 ms in the past, so the first sample already counts as
                // one full period old when queued.
                ar.LastSampleTimeStamp = DateTime.Now.Subtract(TimeSpan.FromMilliseconds(updaterate * m_channel.SpeedRatio));
                m_IOEngine.AddAction(ar, m_channel);
                return (true);
            }

            return(false);

        }

        /// <summary>
        /// Queues a polling multi-address task with a lifetime in seconds; Polling is forced true
        /// regardless of caller, and the task is also recorded in the channel's communication task
        /// list.
        /// </summary>
        public bool ReadTaskAsync(Protocols.Protocols protocol, int node, int[] addresses, int[] lens, int updaterate, int alivetime, out int ID, bool priority = true)
        {
            ID = -1;

            if (m_channel != null)
            {
                IOReadComunicationTask ar = new IOReadComunicationTask(this, protocol, node, addresses, lens, m_channel.ProtocolsParameters);
               
                ar.Priority = priority;
                ar.AliveTimeSec= alivetime;

                ID = ar.ID;
            
                ar.Channel = m_channel;
                ar.Polling = true;
                ar.UpdateRate = updaterate;

                // The task is added to the channel's list before it is queued in the engine, so
                // the list already holds it when the engine first sees it.
                m_channel.m_comunicationTasks.Add(ar);

                ar.LastSampleTimeStamp = DateTime.Now.Subtract(TimeSpan.FromMilliseconds(updaterate * m_channel.SpeedRatio));
                m_IOEngine.AddAction(ar, m_channel);


                return (true);
            }

            return(false);

        }

        /// <summary>
        /// Multi-address counterpart of ReadAsync; like ReadTaskAsync it has no zero-message check,
        /// so it returns true whenever a channel is present.
        /// </summary>
        public bool ReadAsync(Protocols.Protocols protocol, int node, int[] addresses, int[] lens, bool polling, int updaterate, out int ID, bool priority = true)
        {
            ID = -1;

            if (m_channel != null)
            {
                IOReadMultiAction ar = new IOReadMultiAction(this, protocol, node, addresses, lens, m_channel.ProtocolsParameters);

                ar.Priority = priority;

                ID = ar.ID;

                ar.Channel = m_channel;
                ar.Polling = polling;
                ar.UpdateRate = updaterate;
                ar.LastSampleTimeStamp = DateTime.Now.Subtract(TimeSpan.FromMilliseconds(updaterate * m_channel.SpeedRatio));

                m_IOEngine.AddAction(ar, m_channel);

                return (true);
            }

            return (false);

        }

        /// <summary>
        /// Forwards to the engine, which locates the queued action by ID on this channel;
        /// syncrodatetime is passed through unchanged, and false is returned when no channel is
        /// set.
        /// </summary>
        internal bool ChangeUpdateRate(int ID, int newupdaterate, DateTime syncrodatetime)
        {
            if (m_channel != null)
            {
                 return (m_IOEngine.ChangeUpdateRate(m_channel, ID, newupdaterate, syncrodatetime));
            }

            return (false);
        }

        /// <summary>
        /// Removes the queued action with this ID from the engine for this channel; the bool is the
        /// engine's own answer.
        /// </summary>
        public virtual bool CancelRead(int ID)
        {
            return (m_IOEngine.RemoveAction(ID, m_channel));
        }

        /// <summary>
        /// PauseRead and PlayRead both call PauseAction, passing true to pause and false to resume
        /// the same action ID.
        /// </summary>
        public virtual bool PauseRead(int ID)
        {
            return (m_IOEngine.PauseAction(ID, true, m_channel));
        }

        public virtual bool PlayRead(int ID)
        {
            return (m_IOEngine.PauseAction(ID, false, m_channel));
        }


        #endregion


        // #WRITE
        public bool Write(Protocols.Protocols protocol, int node, int address, byte[] data, out IOChannelComunicationErrors error)
        {
            // Blocking write of data at address with the channel's parameters; error stays NONE on
            // success, and the same not-connected and unencodable rules as Read apply.
            error = IOChannelComunicationErrors.NONE;

            if (m_channel != null)
            {
                if (m_channel.Connected)
                {
                    IOWriteAction ar = new IOWriteAction(this, protocol, node, address, data, m_channel.ProtocolsParameters);

                    if (ar.Messages.Count == 0)
                    {
                        error = IOChannelComunicationErrors.PROTOCOL_ERROR;
                        return false;
                    }

                    ar.Channel = m_channel;
                    m_IOEngine.PerformAction(ar, m_channel);

                    if (ar.Error == IOChannelComunicationErrors.NONE)
                    {
                        return (true);
                    }
                    else
                    {
                        error = ar.Error;
                    }
                }
                else
                {
                    error = IOChannelComunicationErrors.CHANNEL_NOTEXISTS;
                }
            }
            else
            {
                error = IOChannelComunicationErrors.CHANNEL_NOTEXISTS;
            }

            return (false);
        }

        /// <summary>
        /// Same as the previous Write, but encoded with the caller's protocolparameters instead of
        /// the channel's.
        /// </summary>
        public bool Write(Protocols.Protocols protocol, int node, int address, byte[] data, string protocolparameters, out IOChannelComunicationErrors error)
        {
            error = IOChannelComunicationErrors.NONE;

            if (m_channel != null)
            {
                if (m_channel.Connected)
                {
                    IOWriteAction ar = new IOWriteAction(this, protocol, node, address, data, protocolparameters);

                    if (ar.Messages.Count == 0)
                    {
                        error = IOChannelComunicationErrors.PROTOCOL_ERROR;
                        return false;
                    }

                    ar.Channel = m_channel;
                    m_IOEngine.PerformAction(ar, m_channel);

                    if (ar.Error == IOChannelComunicationErrors.NONE)
                    {
                        return (true);
                    }
                    else
                    {
                        error = ar.Error;
                    }
                }
                else
                {
                    error = IOChannelComunicationErrors.CHANNEL_NOTEXISTS;
                }
            }
            else
            {
                error = IOChannelComunicationErrors.CHANNEL_NOTEXISTS;
            }

            return (false);
        }


        /// <summary>
        /// Blocking write through IOWriteConstantMemoryAction; it is typed as IOWriteAction so the
        /// rest of the method matches Write.
        /// </summary>
        public bool WriteConstantMemory(Protocols.Protocols protocol, int node, int address, byte[] data, out IOChannelComunicationErrors error)
        {
            error = IOChannelComunicationErrors.NONE;

            if (m_channel != null)
            {
                if (m_channel.Connected)
                {
                    IOWriteAction ar = new IOWriteConstantMemoryAction(this, protocol, node, address, data, m_channel.ProtocolsParameters);

                    if (ar.Messages.Count == 0)
                    {
                        error = IOChannelComunicationErrors.PROTOCOL_ERROR;
                        return false;
                    }

                    ar.Channel = m_channel;
                    m_IOEngine.PerformAction(ar, m_channel);

                    if (ar.Error == IOChannelComunicationErrors.NONE)
                    {
                        return (true);
                    }
                    else
                    {
                        error = ar.Error;
                    }
                }
                else
                {
                    error = IOChannelComunicationErrors.CHANNEL_NOTEXISTS;
                }
            }
            else
            {
                error = IOChannelComunicationErrors.CHANNEL_NOTEXISTS;
            }

            return (false);
        }

        //WRITE eZ80 EEPROM
        public bool WriteRegister(Protocols.Protocols protocol, int node, int register, int offset, byte[] data, out IOChannelComunicationErrors error, bool eeprom = true)
        { 

            // With eeprom true the register and offset go separately to
            // IOWriteConstantMemoryAction; otherwise they are packed into one address for a plain
            // IOWriteAction.
            error = IOChannelComunicationErrors.NONE;

            if (m_channel != null)
            {
                if (m_channel.Connected)
                {
                    IOWriteAction ar;
                    if (eeprom)
                    {
                        ar = new IOWriteConstantMemoryAction(this, protocol, node, register, offset, data, m_channel.ProtocolsParameters);
                    }
                    else
                    {
                        // Packs register and offset into one address: register 0x12 with offset 3
                        // gives 0x12 | 0xFF0000 | 0x300 = 0xFF0312; a register above 0xFF shares
                        // bits with the shifted offset, and the OR merges them.
                        ar = new IOWriteAction(this, protocol, node, (register | 0xFF0000) | (offset << 8), data, m_channel.ProtocolsParameters);
                    }
                  

                    if (ar.Messages.Count == 0)
                    {
                        error = IOChannelComunicationErrors.PROTOCOL_ERROR;
                        return false;
                    }

                    ar.Channel = m_channel;
                    m_IOEngine.PerformAction(ar, m_channel);

                    if (ar.Error == IOChannelComunicationErrors.NONE)
                    {
                        return (true);
                    }
                    else
                    {
                        error = ar.Error;
                    }
                }
                else
                {
                    error = IOChannelComunicationErrors.CHANNEL_NOTEXISTS;
                }
            }
            else
            {
                error = IOChannelComunicationErrors.CHANNEL_NOTEXISTS;
            }

            return (false);
        }



        // READ eZ80 EEPROM
        public bool ReadConstantMemory(Protocols.Protocols protocol, int node, int address, int len, out byte[] data, out IOChannelComunicationErrors error)
        {
            // Blocking read through IOReadConstantMemoryAction, typed as IOReadAction so the
            // result handling matches Read.
            data = null;
            error = IOChannelComunicationErrors.NONE;

            if (m_channel != null)
            {
                if (m_channel.Connected)
                {
                    IOReadAction ar = new IOReadConstantMemoryAction(this, protocol, node, address, len, m_channel.ProtocolsParameters);

                    if (ar.Messages.Count == 0) //BAD FORMAT
                    {
                        error = IOChannelComunicationErrors.PROTOCOL_ERROR;
                        return false;
                    }

                    ar.Channel = m_channel;
                    
                    m_IOEngine.PerformAction(ar, m_channel);

                    if (ar.Error == IOChannelComunicationErrors.NONE)
                    {
                        data = ar.GetAllBuffers();
                        return (true);
                    }
                    else
                    {
                        error = ar.Error;
                    }
                }
                else
                {
                    error = IOChannelComunicationErrors.CHANNEL_NOTEXISTS;
                }
            }
            else
            {
                error = IOChannelComunicationErrors.CHANNEL_NOTEXISTS;
            }

            return (false);
        }


        // READ eZ80 EEPROM

        public bool ReadRegister(Protocols.Protocols protocol, int node,int register, int offset, int len, out byte[] data, out IOChannelComunicationErrors error)
        {
            // Blocking read that passes register and offset separately to
            // IOReadConstantMemoryAction, the read counterpart of WriteRegister with eeprom true.
            data = null;
            error = IOChannelComunicationErrors.NONE;

            if (m_channel != null)
            {
                if (m_channel.Connected)
                {
                    IOReadAction ar = new IOReadConstantMemoryAction(this, protocol, node, register, offset, len, m_channel.ProtocolsParameters);

                    if (ar.Messages.Count == 0) //BAD FORMAT
                    {
                        error = IOChannelComunicationErrors.PROTOCOL_ERROR;
                        return false;
                    }

                    ar.Channel = m_channel;

                    m_IOEngine.PerformAction(ar, m_channel);

                    if (ar.Error == IOChannelComunicationErrors.NONE)
                    {
                        data = ar.GetAllBuffers();
                        return (true);
                    }
                    else
                    {
                        error = ar.Error;
                    }
                }
                else
                {
                    error = IOChannelComunicationErrors.CHANNEL_NOTEXISTS;
                }
            }
            else
            {
                error = IOChannelComunicationErrors.CHANNEL_NOTEXISTS;
            }

            return (false);
        }


        // ERASE eZ80 EEPROM
        public bool EraseConstantMemory(Protocols.Protocols protocol, int node, int address, int len, out IOChannelComunicationErrors error)
        {
            // Blocking erase of len bytes from address through IOEraseConstantMemoryAction, run
            // like a write and reporting only success or an error code.
            error = IOChannelComunicationErrors.NONE;

            if (m_channel != null)
            {
                if (m_channel.Connected)
                {
                    IOWriteAction ar = new IOEraseConstantMemoryAction(this, protocol, node, address, len, m_channel.ProtocolsParameters);

                    if (ar.Messages.Count == 0)
                    {
                        error = IOChannelComunicationErrors.PROTOCOL_ERROR;
                        return false;
                    }

                    ar.Channel = m_channel;
                    m_IOEngine.PerformAction(ar, m_channel);

                    if (ar.Error == IOChannelComunicationErrors.NONE)
                    {
                        return (true);
                    }
                    else
                    {
                        error = ar.Error;
                    }
                }
                else
                {
                    error = IOChannelComunicationErrors.CHANNEL_NOTEXISTS;
                }
            }
            else
            {
                error = IOChannelComunicationErrors.CHANNEL_NOTEXISTS;
            }

            return (false);
        }


        /// <summary>
        /// Blocking single-bit write; the bit index and desired state go to the IOWriteAction bit
        /// overload, which builds its own messages.
        /// </summary>
        public bool WriteBit(Protocols.Protocols protocol, int node, int address, int bit, bool bitstatus, out IOChannelComunicationErrors error)
        {
            error = IOChannelComunicationErrors.NONE;

            if (m_channel != null)
            {
                if (m_channel.Connected)
                {
                    IOWriteAction ar = new IOWriteAction(this, protocol, node, address, bit, bitstatus, m_channel.ProtocolsParameters);

                    if (ar.Messages.Count == 0)
                    {
                        error = IOChannelComunicationErrors.PROTOCOL_ERROR;
                        return false;
                    }

                    ar.Channel = m_channel;
                    m_IOEngine.PerformAction(ar, m_channel);

                    if (ar.Error == IOChannelComunicationErrors.NONE)
                    {
                        return (true);
                    }
                    else
                    {
                        error = ar.Error;
                    }
                }
                else
                {
                    error = IOChannelComunicationErrors.CHANNEL_NOTEXISTS;
                }
            }
            else
            {
                error = IOChannelComunicationErrors.CHANNEL_NOTEXISTS;
            }

            return (false);
        }


        /// <summary>
        /// Queues a write at high priority and returns its ID; unlike ReadAsync it requires the
        /// channel to be connected, and it has no zero-message check before queuing.
        /// </summary>
        public virtual bool WriteAsync(Protocols.Protocols protocol, int node, int address, byte[] data, out int ID)
        {
            ID = -1;

            if (m_channel != null)
            {
                if (m_channel.Connected)
                {
                    IOWriteAction ar = new IOWriteAction(this, protocol, node, address, data, m_channel.ProtocolsParameters);
                    ID = ar.ID;
                    ar.Channel = m_channel;

                    // AddHiPriorityAction is used for writes, while reads go through AddAction
                    // with a Priority flag set on the action.
                    m_IOEngine.AddHiPriorityAction(ar,m_channel);
                    return (true);
                }
                else
                {
                    return (false);
                }
            }
            else
            {
                return (false);
            }
        }

        /// <summary>
        /// Queued single-bit write following the same rules as WriteAsync: connected channel
        /// required, high-priority queue, ID -1 on refusal.
        /// </summary>
        public bool WriteBitAsync(Protocols.Protocols protocol, int node, int address, int bit, bool bitstatus, out int ID)
        {
            ID = -1;

            if (m_channel != null)
            {
                if (m_channel.Connected)
                {
                    IOWriteAction ar = new IOWriteAction(this, protocol, node, address, bit, bitstatus, m_channel.ProtocolsParameters);
                    ID = ar.ID;
                    ar.Channel = m_channel;

                    m_IOEngine.AddHiPriorityAction(ar, m_channel);
                    return (true);
                }
                else
                {
                    return (false);
                }
            }
            else
            {
                return (false);
            }
        }

        /// <summary>
        /// Returns true only on the call that actually notifies subscribers; a fault with no
        /// ChannelFault handler leaves the flag clear, so a handler attached later is still told
        /// about that fault.
        /// </summary>
        internal virtual bool CheckChannelFault()
        {
            if (m_channel.FaultError != Channel.ChannelFaults.NONE)
            {
                if (ChannelFault != null)
                {
                    // Once set, later calls return false for the rest of this fault episode until
                    // Connect or ConnectAsync clears the flag.
                    if (!m_channelFaultNotified)
                    {
                        m_channelFaultNotified = true;
                        // Raised asynchronously through BeginInvoke, once for each attached
                        // handler, since BeginInvoke takes a single handler.
                        ChannelFaultEventArgs args = new ChannelFaultEventArgs(m_channel.FaultError);
                        foreach (ChannelFaultDelegate handler in ChannelFault.GetInvocationList())
                            handler.BeginInvoke(this, args, null, null);
                        return (true);
                    }
                }
            }

            return (false);

        }

        /// <summary>
        /// Builds a complete framed read reply carrying ID as ASCII, for the EZ80_MODBUS protocol
        /// only; any other protocol gets null.
        /// </summary>
        public static byte[] CreateProtocolResponse(Protocols.Protocols protocol, int node, string ID)
        {
            if (protocol == Drivers.Protocols.Protocols.EZ80_MODBUS)
            {
                SelriVo.IO.Drivers.Protocols.eZ80ProtocolReadMemoryMessage message = new Protocols.eZ80ProtocolReadMemoryMessage(node, 0x00, ID.Length);

                byte[] bytesid = Encoding.ASCII.GetBytes(ID);

                // Layout is node, READ code, length, payload, then two CRC bytes, so ID "AB" gives
                // 7 bytes and an empty ID gives 5; the length byte is ID.Length cast to byte,
                // which wraps above 255.
                message.ReceivedBuffer = new byte[3 + bytesid.Length +2];//HEADER + LEN + CRC
                message.ReceivedBuffer[0] = (byte)node;
                message.ReceivedBuffer[1] = Protocols.eZ80Protocol.READ;
                message.ReceivedBuffer[2] = (byte)ID.Length;
                Enumerable.Reverse(bytesid);

                for (int ind = 0; ind < bytesid.Length; ind++)
                {
                    message.ReceivedBuffer[3 + ind] = bytesid[ind];
                }

                // The CRC covers every byte except the last two, and is stored low byte first,
                // then high byte.
                UInt16 crc = Protocols.eZ80Protocol.CRC16(message.ReceivedBuffer, message.ReceivedBuffer.Length - 2);

                message.ReceivedBuffer[message.ReceivedBuffer.Length - 2] = (byte)(crc & 0xFF);
                message.ReceivedBuffer[message.ReceivedBuffer.Length - 1] = (byte)(crc >> 8);

                return message.ReceivedBuffer;
            }
            else
            {
                return null;
            }
        }
        /// <summary>
        /// Returns the encoded send buffer of a single read request for EZ80_MODBUS, or null for
        /// any other protocol since the list then stays empty.
        /// </summary>
        public static byte[] CreateProtocolRequest(Protocols.Protocols protocol, int node, int address, int len)
        {
            List<byte[]> bytes = new List<byte[]>();
            if (protocol == Drivers.Protocols.Protocols.EZ80_MODBUS)
            {
                SelriVo.IO.Drivers.Protocols.eZ80ProtocolReadMemoryMessage message = new Protocols.eZ80ProtocolReadMemoryMessage(node,address,len);
 
                bytes.Add(message.SendBuffer);

            }
            if (bytes.Count == 0)
            {
                return null;
            }
            return (bytes[0]);
        }

        /// <summary>
        /// Records a disconnection in the channel statistics and clears the channel's in-progress
        /// action and receiving flag; the timestamp set here is the reference point CanReconnect
        /// measures its backoff from.
        /// </summary>
        internal virtual void Dispose()
        {


            Statistics.Disconnections++;
            Statistics.LastDisconnection = DateTime.Now;

            m_channel.ProcessingAction = null;
            m_channel.AlreadyReceiving = false;

        }

        /// <summary>
        /// Minimum time since the last disconnection before CanReconnect allows another attempt; it
        /// starts at zero and each allowed attempt raises it.
        /// </summary>
        protected TimeSpan m_delaytoreconnect = TimeSpan.FromSeconds(0.0);

        /// <summary>
        /// Each allowed attempt both returns true and raises the wait for the next one; a call
        /// inside the current wait returns false and leaves the counter unchanged.
        /// </summary>
        internal bool CanReconnect()
        {
            if (this.ConnectionByHost)
            {
                return (true);
            }

            // Time is measured from LastDisconnection, not from the previous attempt, so with a 10
            // second delay a call 12 seconds after the disconnection passes even if the previous
            // attempt was only a second ago.
            if (DateTime.Now.Subtract(Statistics.LastDisconnection) > m_delaytoreconnect)
            {
            
                // Steps by attempts already allowed: counts 0 to 5 set 10 s, 6 to 10 set 1 min, 11
                // to 20 set 5 min, 21 to 100 set 30 min, and anything higher 60 min; so the
                // seventh allowed attempt is the first to set a one minute wait.
                if (m_reconnectionsdelay <= 5)
                {
                    //reconect in seconds
                    m_delaytoreconnect = TimeSpan.FromSeconds(10.0);
                }
                else if (m_reconnectionsdelay <= 10)
                {
                    //reconect in minutes
                    m_delaytoreconnect = TimeSpan.FromMinutes(1.0);
                }
                else if (m_reconnectionsdelay <= 20)
                {
                    //reconect in minutes
                    m_delaytoreconnect = TimeSpan.FromMinutes(5.0);
                }
                else if (m_reconnectionsdelay <= 100)
                {
                    //reconect in minutes
                    m_delaytoreconnect = TimeSpan.FromMinutes(30.0);
                }
                else
                {
                    //reconect in minutes
                    m_delaytoreconnect = TimeSpan.FromMinutes(60.0);
                }

                // Incremented after choosing the step, so the delay picked now depends on the
                // count before this attempt.
                m_reconnectionsdelay++;
                return (true);                

            }
            return (false);

        }

        /// <summary>
        /// Thrown by Connect and Disconnect when no channel has been assigned; it carries no
        /// message or inner exception.
        /// </summary>
        public class ChannelIOException : ApplicationException
        {
            
            public ChannelIOException()
                : base()
            {
            }
        }

    }
}
