using System;
using System.Collections.Generic;
using SelriVo.IO.Drivers.Protocols;
using System.Threading;
using System.IO.Ports;
using System.Net.Sockets;

namespace SelriVo.IO.Drivers
{
    /// <summary>
    /// The main engine used to create and exploit Input/Output channels.
    /// </summary>
    public class IOEngine:IDisposable
    {
        /// <summary>
        /// This events is raised when a client connection receives an ID response that doesn't match any of the declared IO Channels. <para></para> 
        /// The client socket is then provided to this event if you want to use it (with no response for it will get a communcation
        /// timeout after some requests and it will have to reconnect), or simply Close and forget about it.
        /// </summary>
        public event UnknownClientConnectionDelegate UnknownClientConnection;

        /// <summary>
        /// Owns every physical channel and the TCP listener; receives this engine so unmatched
        /// client connections can be reported back through PerformConnectionIDFailed.
        /// </summary>
        ChannelsServer m_channelserver;
        /// <summary>
        /// Every IOChannel created here, including virtual ones. Always locked on the list itself,
        /// because the polling thread walks it each cycle to look for faulted channels.
        /// </summary>
        List<IOChannel> m_iochannels;
        /// <summary>
        /// A single lock shared by the polling thread, the send and receive callbacks and all queue
        /// changes. No action state or channel queue is touched outside it, except the channel list
        /// work that nests m_channelserver inside it.
        /// </summary>
        internal Object m_actionsSyncronizer;
        /// <summary>
        /// True when the server listener has been started.
        /// </summary>
        public bool ListenerStarted { get; private set; }

        /// <summary>
        /// Creates a new IOEngine.
        /// </summary>
        public IOEngine()
        {
            // create the channel server to manage all channels
            m_channelserver = new ChannelsServer();
            // Set before any channel exists, so the server can raise UnknownClientConnection
            // through this engine as soon as the listener accepts a socket.
            m_channelserver.IOEngine = this;

            // create the iochannel protocol handlers
            m_iochannels = new List<IOChannel>();

            // syncronize starting new actions and receiving/sending
            m_actionsSyncronizer = new Object();

            // create the internal thread that provides messages polling and channel management
            m_channelThread = new Thread(ChannelThreadPolling);
            // Cleared before Start, so the loop cannot see a stale true on its first check.
            // Dispose sets it to stop the thread.
            m_endChannelThread = false;
            // The polling thread starts in the constructor and runs until Dispose, even if no
            // channel is ever created.
            m_channelThread.Start();
        }
        /// <summary>
        /// This method starts the server TCP listener.
        /// </summary>
        /// <param name="recognizeAnyPlant">This parameter means that the server listener can recognize plants based on they sending their ID response. So plants can connect from outside their network to the listenig server.</param>
        /// <param name="IDRequests">This is the ID Request that plants server response must match to indentify themselves. This parameter is a List that containst responses (byte[]) for all different IDs that can be recognized.</param>
        public void StartListener(string hostName,int port, bool recognizeAnyPlant, List<byte[]> IDRequests)
        {
            // ListenerStarted is set only after Start returns. If Start throws, the flag stays
            // false.
            m_channelserver.Start(hostName,port,recognizeAnyPlant, IDRequests);            
            ListenerStarted = true;
        }
        /// <summary>
        /// This method stops the server listener.
        /// </summary>
        public void StopListener()
        {
            m_channelserver.Stop();
            ListenerStarted = false;
        }
        /// <summary>
        /// Creates an IO Channel by creating a new Serial port channel for commuincating with Input/Output plants
        /// </summary>
        public IOChannel CreateIOChannel(string portName, int baudRate, int dataBits, Parity parity, StopBits stopBits, int readTimeout, int writeTimeout)
        {
            // Each factory overload follows the same order: build the Channel, link both
            // directions with AddParentChannel and SetChannel, attach the engine, and only then
            // publish the new IOChannel under the list lock. The polling thread therefore never
            // sees a half-wired channel.
            Channel channel = m_channelserver.CreateSerialChannel(portName, baudRate, dataBits, parity, stopBits, readTimeout, writeTimeout);
            if (channel != null)
            {
                IOChannel ioChannel = new IOChannel();
                channel.AddParentChannel(ioChannel);
                ioChannel.SetChannel(channel);
                ioChannel.SetIOEngine(this);
                lock (m_iochannels)
                {
                    m_iochannels.Add(ioChannel);
                }
                return ioChannel;
            }

            // A null from the server means the settings could not produce a channel. The caller
            // gets an exception, never a null IOChannel.
            throw new IOChannelBadConfiguration();
        }

        /// <summary>
        /// Creates an IO Channel by creating a new GSM modem serial port channel for commuincating with Input/Output plants by GPRS
        /// </summary>
        public IOChannel CreateIOChannel(string number, string modemsettings, string portName, int baudRate, int dataBits, Parity parity, StopBits stopBits, int readTimeout, int writeTimeout)
        {
            Channel channel = m_channelserver.CreateModemChannel(number, modemsettings, portName, baudRate, dataBits, parity, stopBits, readTimeout, writeTimeout);
            if (channel != null)
            {
                IOChannel ioChannel = new IOChannel();
                channel.AddParentChannel(ioChannel);
                ioChannel.SetChannel(channel);
                ioChannel.SetIOEngine(this);
                lock (m_iochannels)
                {
                    m_iochannels.Add(ioChannel);
                }
                return ioChannel;
            }

            throw new IOChannelBadConfiguration();
        }

        /// <summary>
        /// Creates an IO Channel by creating a new TCP server channel for commuincating with Input/Output plants via LAN or the Internet.
        /// </summary>
        public IOChannel CreateIOChannel(string hostName, int port)
        {
            Channel channel = m_channelserver.CreateTCPServerChannel(hostName, port);
            if (channel != null)
            {
                IOChannel ioChannel = new IOChannel();
                channel.AddParentChannel(ioChannel);
                ioChannel.SetChannel(channel);
                ioChannel.SetIOEngine(this);
                lock (m_iochannels)
                {
                    m_iochannels.Add(ioChannel);
                }
                return ioChannel;
            }

            throw new IOChannelBadConfiguration();
        }
        /// <summary>
        /// Creates an IO Channel by creating a new TCP client channel for commuincating with Input/Output plants via LAN or the Internet.
        /// </summary>
        public IOChannel CreateIOChannel(string IPListener, int portListener, byte[] IDMatchResponse)
        {
            Channel channel = m_channelserver.CreateTCPClientChannel(IPListener, portListener, IDMatchResponse);
            if (channel != null)
            {
                IOChannel ioChannel = new IOChannel();
                channel.AddParentChannel(ioChannel);
                ioChannel.SetChannel(channel);
                ioChannel.SetIOEngine(this);
                // Only the TCP client overload sets ConnectionByHost, marking a channel that the
                // remote host connects to and that is matched by IDMatchResponse.
                ioChannel.ConnectionByHost = true;
                lock (m_iochannels)
                {
                    m_iochannels.Add(ioChannel);
                }
                return ioChannel;
            }

            throw new IOChannelBadConfiguration();
        }

        /// <summary>
        /// Creates an IO Channel by creating a new UDP channel.
        /// </summary>
        public IOChannel CreateIOChannel(string defaultHost, int listenPort, string[] routingtable)
        {
            Channel channel = m_channelserver.CreateUDPChannel(defaultHost, listenPort, routingtable);
            if (channel != null)
            {
                IOChannel ioChannel = new IOChannel();
                channel.AddParentChannel(ioChannel);
                ioChannel.SetChannel(channel);
                ioChannel.SetIOEngine(this);
                lock (m_iochannels)
                {
                    m_iochannels.Add(ioChannel);
                }
                return ioChannel;
            }

            throw new IOChannelBadConfiguration();
        }
        /// <summary>
        /// Removes an IO Channel
        /// </summary>
        public bool RemoveChannel(IOChannel iochannel)
        {
            // A connected channel is never removed; false is returned and nothing changes. The
            // IOChannel stays in m_iochannels in either case.
            if (iochannel.Connected == false)
            {
                if (m_channelserver.RemoveChannel(iochannel.Channel))
                    return true;
            }

            return false;
        }
        /// <summary>
        /// Creates a IO virtual channel where outputs can be mapped on inputs to simulate PLCs.
        /// </summary>
        /// <param name="source">Xml source where virtual channel simulates inputs. Every time this source file change its values, virtual channel is updated accordingly.</param>
        /// <param name="persistentmemory">Store virtual memory to persistent file</param>
        /// <param name="persistentmemorypath">Path to the persistent file to store memory</param>
        public IOVirtualChannel CreateIOVirtualChannel(string source, bool persistentmemory, string persistentmemorypath)
        {
            // Virtual channels get no physical Channel from the server. They are only added to
            // m_iochannels, so the fault check in the polling loop still visits them.
            IOVirtualChannel channel = new IOVirtualChannel(source, persistentmemory, persistentmemorypath);
            channel.SetIOEngine(this);

            lock (m_iochannels)
            {
                m_iochannels.Add(channel);
            }

            return channel;
        }

        // internally called to change the update rate of an action
        internal bool ChangeUpdateRate(Channel channel, int ID,int newupdaterate,DateTime syncrodatetime)
        {
            // Runs under the action lock so the polling thread cannot pick up the action while its
            // rate and sync time are changing.
            lock (m_actionsSyncronizer)
            {
                return channel.ChangeUpdateRate(ID,newupdaterate, syncrodatetime);
            }
        }
        /// <summary>
        /// A Priority action goes to the head of the normal queue. That is distinct from the
        /// high-priority queue, which PerformAction uses.
        /// </summary>
        internal void AddAction(IOAction action, Channel channel)
        {
            lock (m_actionsSyncronizer)
            {
                if (action.Priority == true)
                    channel.EnqueueActionOnHead(action);
                else
                    channel.EnqueueAction(action);
            }
        }

        /// <summary>
        /// The polling loop always takes from this queue before ActionQueue.
        /// </summary>
        internal void AddHiPriorityAction(IOAction action, Channel channel)
        {
            lock (m_actionsSyncronizer)
            {
                channel.EnqueueHiPriorityAction(action);
            }
        }

        // internally called to remove an action
        internal bool RemoveAction(int ID, Channel channel)
        {
            lock (m_actionsSyncronizer)
            {
                return channel.RemoveAction(ID);
            }
        }
        // implements pausing state
        internal bool PauseAction(int ID, bool state, Channel channel)
        {
            lock (m_actionsSyncronizer)
            {
                return channel.PauseAction(ID, state);
            }
        }

        // dispose all actions belong to this channel
        internal void DisposeActions(Channel channel)
        {
            // Takes the action lock. The polling thread, which already holds it, must call
            // DisposeActionsNotLocked, because Monitor is reentrant but the unlocked variant skips
            // the extra lock.
            lock (m_actionsSyncronizer)
            {
                DisposeActionsNotLocked(channel);
            }
        }
        internal void DisposeActionsNotLocked(Channel channel)
        {
            channel.DisposeActions();
        }

        // called when message response bytes have been received.
        // Response frame is checked for errors and checksumed.
        // if all is ok a new request for the next message os sent, else error notified.
        internal void ReceiveCompleted(IAsyncResult ar)
        {
            // This callback runs on an I/O thread. The whole body is under the action lock, so it
            // is serialized against the polling thread that may be timing the same action out.
            lock (m_actionsSyncronizer)
            {
                Channel channel = (Channel)ar.AsyncState;
                // Read before EndReceive. If the polling thread has already timed the action out,
                // ProcessingAction is null, and the late bytes are consumed by EndReceive and
                // dropped.
                IOAction action = channel.ProcessingAction;

                // EndReceive is always called, even when no action is pending, so every
                // BeginReceive is completed.
                int nb = channel.EndReceive(ar);

                if (action == null)
                    return;

                if (nb > 0)
                {
                    // Reset timeouts counter (we received something
                    action.TimeoutResponses = 0;

                    // Any received byte counts as life from the node. The timeout counters are
                    // cleared and the node leaves the blacklist, which is how a blacklisted node
                    // gets back in.
                    action.Channel.Statistics.TotalDataReceived += nb;

                    // if action was force timeouted...
                    action.ForceTimeout = false;

                    // it is a way for a node to be able to come back
                    if (channel.BlackListMode && channel.Nodesblacklist.ContainsKey(action.Node))
                        channel.Nodesblacklist.Remove(action.Node);

                    // attach to buffer to existing buffer
                    if ((channel.ReceivedBytes < channel.ReceivedBuffer.Length) && (channel.ReceivedBytes + nb <= channel.ReceivedBuffer.Length))
                    {
                        // A chunk is appended only if it fits entirely. For
                        // example, with a 256-byte buffer holding 250 bytes, a 10-byte chunk is
                        // not copied, yet ReceivedBytes still becomes 260.
                        Array.Copy(channel.ReceivingBuffer, 0, channel.ReceivedBuffer, channel.ReceivedBytes, nb);
                    }
                    // Counts every byte received, copied or not, so MessageReceiveComplete sees
                    // the full length that arrived.
                    channel.ReceivedBytes = channel.ReceivedBytes + nb;

                    // The action gets its own copy, so later receives into the channel buffer
                    // cannot change what the action parses.
                    action.ReceivedBuffer = (byte[])channel.ReceivedBuffer.Clone();
                    action.ReceivedBytes = channel.ReceivedBytes;
                }

                // IsMine decides whether the buffered bytes belong to this action. If they do not,
                // the buffer count is reset and the bytes are discarded.
                if (action.IsMine())
                {
                    // check for all frames received
                    if (action.MessageReceiveComplete() == true)
                    {
                        // message complete, null previous timeout action (if exists)
                        channel.PreviousTimeoutAction = null;
                        // The average time is computed before ProcessMessageResponse, so the
                        // response time excludes the parsing.
                        channel.Statistics.CalcAverageTime(channel, action);

                        // process message response
                        action.ProcessMessageResponse();

                        // check for message complete 
                        if (action.ActionCompleted() == true)
                        {
                            byte[] data = null;
                            // Data is extracted only on success. Callbacks for failed actions get
                            // null data along with the error.
                            if (action.Error == IOChannel.IOChannelComunicationErrors.NONE)
                            {
                                if (action is IOReadAction)
                                    data = ((IOReadAction)action).GetAllBuffers();
                                else if (action is IOReadMultiAction)
                                    data = ((IOReadMultiAction)action).GetAllBuffers();
                                else if (action is IOReadComunicationTask)
                                    ((IOReadComunicationTask)action).StoreData();
                            }

                            // The error is copied before the action is released, so statistics and
                            // the completion event use the same value.
                            IOChannel.IOChannelComunicationErrors error = action.Error;

                            action.Channel.Statistics.TotalResponses++;

                            if (error != IOChannel.IOChannelComunicationErrors.NONE)
                                action.Channel.Statistics.TotalBadResponses++;
                            else
                                action.Channel.Statistics.TotalGoodResponses++;

                            // Releasing ProcessingAction frees the channel, and the polling loop
                            // may then start the next action on its next cycle.
                            action.Processing = false;
                            action.LastSampleTimeStamp = DateTime.Now;
                            action.Channel.ProcessingAction = null;

                            // async or syncron call
                            if (action.Ansyncronous)
                            {
                                // For asynchronous actions the result goes out as an event. A
                                // completed asynchronous IOReadComunicationTask raises no event
                                // here; its data was kept by StoreData.
                                if (action is IOReadAction)
                                {
                                    action.IOChannel.PerformReadCompletedEvent(action, data,error);
                                    return;
                                }
                                else if (action is IOReadMultiAction)
                                {
                                    action.IOChannel.PerformReadCompletedEvent(action, data,error);
                                    return;
                                }
                                else if (action is IOWriteAction)
                                {
                                    action.IOChannel.PerformWriteCompletedEvent(action, data,error);
                                    return;
                                }
                            }
                            else
                            {
                                // A synchronous caller is blocked in PerformAction on this event.
                                // Setting it wakes that caller with the action's Error already
                                // set.
                                if (action.ManualEvent != null)
                                {
                                    action.ManualEvent.Set();
                                    return;
                                }
                            }
                        }
                        else
                        {
                            // send successful so store data and send request for the next value.
                            Thread.Sleep(100);
                            // A multi-message action sends its next request straight from the
                            // callback while keeping ProcessingAction set, so no other action can
                            // take the channel between frames. The two sleeps add about 200 ms per
                            // extra frame while the action lock is held.
                            action.ProcessNextMessage();

                            Thread.Sleep(100);
                            
                            byte[] sendBuffer = action.GetSendBuffer();
                            action.Channel.BeginSend(sendBuffer, sendBuffer.Length, new AsyncCallback(SendCompleted), action.Channel);
                            return;
                        }
                    }
                    else
                    {
                        // wait for more data and check if
                        // response with some data but those data are wrong
                        // or no response at all
                        if (action.Ansyncronous == false)
                        {
                            // syncronous mode
                            if (action.ElapsedTime.TotalMilliseconds > channel.ReceiveTimeout)
                                return;
                        }

                        // just received some data but we are still waiting for more
                        if (nb > 0 && action.Channel.AlreadyReceiving == false)
                        {
                            // we must wait for more data to arrive
                            action.Channel.BeginReceive(action.Channel.ReceivingBuffer, action.Channel.ReceivingBuffer.Length, new AsyncCallback(ReceiveCompleted), action.Channel);
                            return;
                        }
                    }
                }
                else
                {
                    // Bytes not matching this action are thrown away by resetting the count. The
                    // action keeps waiting for its own response until it times out.
                    channel.ReceivedBytes = 0;

                    if (action.Ansyncronous == false)
                    {
                        // syncronous mode
                        if (action.ElapsedTime.TotalMilliseconds > channel.ReceiveTimeout)
                            return;
                    }

                    if (nb > 0 && action.Channel.AlreadyReceiving == false)
                    {
                        // just received some data but we are still waiting for more
                        action.Channel.BeginReceive(action.Channel.ReceivingBuffer, action.Channel.ReceivingBuffer.Length, new AsyncCallback(ReceiveCompleted), action.Channel);
                    }
                }

            }
        }
        // called when send is completed
        internal void SendCompleted(IAsyncResult ar)
        {
            lock (m_actionsSyncronizer)
            {
                Channel channel = (Channel)ar.AsyncState;
                IOAction action = channel.ProcessingAction;

                if (action != null)
                {
                    // EndSend is called only while an action is pending. A send that completes
                    // after a timeout released the channel is never ended here.
                    int nb = action.Channel.EndSend(ar);

                    // if no response for echoing connection - no receive no more requests
                    if (nb > 0)
                    {
                        // AlreadyReceiving prevents a second outstanding receive on the same
                        // channel. The receive buffer is shared, and two pending reads would
                        // overwrite it.
                        if (action.Channel.AlreadyReceiving == false)
                        {
                            // now wait for response
                            action.Channel.BeginReceive(channel.ReceivingBuffer, channel.ReceivingBuffer.Length, new AsyncCallback(ReceiveCompleted), action.Channel);
                        }
                    }
                }
            }
        }
        
        internal void PerformAction(IOAction action, Channel channel)
        {
            // A fresh non-signalled event for each call. The synchronous path relies on
            // ReceiveCompleted or the timeout branch to Set it.
            action.ManualEvent = new ManualResetEvent(false);
            action.Ansyncronous = false;
            AddHiPriorityAction(action, channel);
            // Blocks the caller for up to 20000 ms. On expiry the action is marked
            // DEVICE_TIMEOUT_ERROR, but it is not removed from the queue here.
            if (action.ManualEvent.WaitOne(20000) == false)// 20 seconds to wait
                action.Error = IOChannel.IOChannelComunicationErrors.DEVICE_TIMEOUT_ERROR;

        }

        /// <summary>
        /// Reset channel statistics for a given channel
        /// </summary>
        public void ResetChannelStatistics(string channelname)
        {
            lock (m_actionsSyncronizer)
            {
                List<Channel> channels = m_channelserver.Channels;
                foreach (Channel ch in channels)
                {
                    // Names are compared case-insensitively, and only the first matching channel
                    // is reset. Statistics.ChannelName must be non-null, or ToLower throws.
                    if (ch.Statistics.ChannelName.ToLower() == channelname.ToLower())
                    {
                        ch.Statistics.Reset();
                        break;
                    }
                }
            }
        }

        internal List<ChannelStatistics> GetChannelStatistics()
        {
            List<ChannelStatistics> statisticslist = new List<ChannelStatistics>();

            lock (m_actionsSyncronizer)
            {
                List<Channel> channels = m_channelserver.Channels;
                foreach (Channel ch in channels)
                {
                    // Callers get clones with the name and connection state filled in, so they can
                    // read them without holding the action lock.
                    ChannelStatistics cs = (ChannelStatistics)ch.Statistics.Clone();
                    cs.ChannelName = ch.UniqueID;
                    cs.Connected = ch.Connected;
                    statisticslist.Add(cs);
                }
            }

            return statisticslist;
        }



        #region message polling thread - Field Read Thread Function

        bool m_endChannelThread;
        Thread m_channelThread;

        // General channel processing loop
        private void ChannelThreadPolling()
        {
            bool isHiPriority = false;
            // Counts loop cycles down from 30. The info text and the timeout and blacklist tables
            // are rebuilt only when it reaches zero, which is once every 30 cycles.
            int cont = 0;

            while (m_endChannelThread == false)
            {
                isHiPriority = false;
                lock (m_actionsSyncronizer)
                {
                    if (cont <= 0)
                    {
                        // compute server statistics every 30 cycles
                        cont = 30;
                        foreach (Channel channel in m_channelserver.Channels)
                        {
                            channel.Statistics.ClearInfo();
                            channel.Statistics.AppendInfoLine(String.Format("Server Time:{0} {1}  Channel:{2}", DateTime.Now.ToLongTimeString(), DateTime.Now.ToShortDateString(), channel.UniqueID));
                            channel.GetLastTimeoutsTable();
                            channel.GetBlackListTable();
                        }
                    }
                    cont--;

                    lock (m_channelserver)
                    {
                        foreach (Channel channel in m_channelserver.Channels)
                        {
                            // Suspended channels are skipped only on the cycle where cont is 10,
                            // that is, once every 30 cycles. On every other cycle they are still
                            // processed.
                            if (cont == 10 && channel.IsSuspended())
                                continue;

                            // check all channel queues.
                            int numqueuedactions = channel.HiPriorityActionQueue.Count + channel.ActionQueue.Count;

                            channel.Statistics.QueueActions = numqueuedactions;
                            if (numqueuedactions > channel.Statistics.MaxQueueActions)
                                channel.Statistics.MaxQueueActions = numqueuedactions;

                            // channel not connected: queued actions are reported as timed out
                            if (channel.Connected == false && channel.ProcessingAction == null)
                            {
                                // action queue has some items
                                if (numqueuedactions > 0)
                                {
                                    channel.PreviousTimeoutAction = null;
                                    // process all queued actions
                                    for (int i = 0; i < numqueuedactions; i++)
                                    {
                                        IOAction action;

                                        if (channel.HiPriorityActionQueue.Count > 0)
                                        {
                                            action = channel.HiPriorityActionQueue.Dequeue();
                                            isHiPriority = true;
                                        }
                                        else
                                        {
                                            action = channel.ActionQueue.Dequeue();
                                            isHiPriority = false;
                                        }

                                        // received data must be verified for errors - timeouts error
                                        if (action.Processing == false)
                                        {
                                            // A one-shot action that was already processed is not
                                            // reported again. Polling actions are reported every
                                            // time their sample time comes round.
                                            if (action.Polling || action.Processed == false)
                                            {
                                                // see if we are at sample time of the required action 
                                                if (action.IsTimeToSample() && action.Pause == false)
                                                {
                                                    // if so process it
                                                    action.TimeoutResponses = 0;

                                                    // data received (if some data was received) is then passed to the callabck function
                                                    action.Error = IOChannel.IOChannelComunicationErrors.DEVICE_TIMEOUT_ERROR;
                                                    if (action is IOReadAction)
                                                    {
                                                        action.IOChannel.PerformReadCompletedEvent(action, null, IOChannel.IOChannelComunicationErrors.DEVICE_TIMEOUT_ERROR);
                                                    }
                                                    else if (action is IOReadMultiAction)
                                                    {
                                                        action.IOChannel.PerformReadCompletedEvent(action, null, IOChannel.IOChannelComunicationErrors.DEVICE_TIMEOUT_ERROR);
                                                    }
                                                    else if (action is IOReadComunicationTask)
                                                    {
                                                        action.IOChannel.PerformReadCompletedEvent(action, null, IOChannel.IOChannelComunicationErrors.DEVICE_TIMEOUT_ERROR);
                                                    }
                                                    else if (action is IOWriteAction)
                                                    {
                                                        action.IOChannel.PerformWriteCompletedEvent(action, null, IOChannel.IOChannelComunicationErrors.DEVICE_TIMEOUT_ERROR);
                                                    }
                                                    action.Processing = false;
                                                    action.ForceTimeout = false;
                                                    action.LastSampleTimeStamp = DateTime.Now;
                                                    action.Channel.ProcessingAction = null;
                                                    action.ResetTimeStamp();
                                                }
                                            }
                                        }

                                        // Each action visited is marked processed. Only polling
                                        // actions are put back; one-shot actions leave the queue
                                        // here, whether or not they were due.
                                        action.Processed = true;
                                        // if must do polling action
                                        // reinsert polling action at the back of the queue else let it go
                                        if (action.Polling)
                                        {
                                            if (isHiPriority)
                                                channel.HiPriorityActionQueue.Enqueue(action);
                                            else
                                                channel.ActionQueue.Enqueue(action);
                                        }

                                    }
                                }
                            }

                            // process TCP actions - response expected!
                            // if we are not waiting for a response, check the Queue and process an action
                            else if (channel.Connected && channel.ProcessingAction == null)
                            {
                                // action queue has some items
                                if (numqueuedactions > 0)
                                {
                                    // Actions are peeked, not dequeued, so one that is not due
                                    // stays in place. The first due action is sent, and the break
                                    // ends the scan, so at most one request per channel is started
                                    // per cycle.
                                    for (int i = 0; i < numqueuedactions; i++)
                                    {
                                        IOAction action;

                                        if (channel.HiPriorityActionQueue.Count > 0)
                                        {
                                            action = channel.HiPriorityActionQueue.Peek();
                                            isHiPriority = true;
                                        }
                                        else
                                        {
                                            action = channel.ActionQueue.Peek();
                                            isHiPriority = false;
                                        }

                                        // this node is blacklisted and we are not writing to it, skip this action forever if timeout again
                                        if (channel.BlackListMode && (action is IOWriteAction) == false && channel.Nodesblacklist.ContainsKey(action.Node) && channel.Nodesblacklist[action.Node].TimeoutResponses >= channel.BlackListResponses)
                                        {
                                            channel.Nodesblacklist[action.Node].SetEnterTimeStamp();
                                            if (DateTime.Now.Subtract(channel.Nodesblacklist[action.Node].EnterTimeStamp).TotalMilliseconds < channel.BlackListTryAgain)
                                            {
                                                // timeoutresponse now
                                                channel.Statistics.TotalTimeoutResponses++;

                                                // data received (if some data was received) is then passed to the callabck function
                                                if (action is IOReadAction)
                                                {
                                                    action.IOChannel.PerformReadCompletedEvent(action, null, IOChannel.IOChannelComunicationErrors.DEVICE_TIMEOUT_ERROR);
                                                }
                                                if (action is IOReadMultiAction)
                                                {
                                                    action.IOChannel.PerformReadCompletedEvent(action, null, IOChannel.IOChannelComunicationErrors.DEVICE_TIMEOUT_ERROR);
                                                }
                                                if (action is IOReadComunicationTask)
                                                {
                                                    action.IOChannel.PerformReadCompletedEvent(action, null, IOChannel.IOChannelComunicationErrors.DEVICE_TIMEOUT_ERROR);
                                                }

                                                // polling actions are continously passed at the back of the queue
                                                if (action.Polling)
                                                {
                                                    if (isHiPriority)
                                                        channel.HiPriorityActionQueue.Enqueue(channel.HiPriorityActionQueue.Dequeue());
                                                    else
                                                        channel.ActionQueue.Enqueue(channel.ActionQueue.Dequeue());
                                                }
                                                else
                                                {
                                                    if (isHiPriority)
                                                        channel.HiPriorityActionQueue.Dequeue();
                                                    else
                                                        channel.ActionQueue.Dequeue();
                                                }

                                                continue;
                                            }
                                            else // remove now from blacklist and try again
                                            {
                                                // Once the retry window has passed, the entry time
                                                // is restarted. The action then falls through and is
                                                // actually sent, giving the node one more try.
                                                channel.Nodesblacklist[action.Node].ResetEnterTimeStamp();
                                                channel.Nodesblacklist[action.Node].SetEnterTimeStamp();
                                            }
                                        }

                                        // received data must be verified for errors - timeouts error
                                        if (action.Processing == false)
                                        {
                                            if (action.Polling || action.Processed == false)
                                            {
                                                // see if we are at sample time of the required action 
                                                if (action.IsTimeToSample() && action.Pause == false)
                                                {
                                                    // device flood timeout prevention - if previous timedout action is equal to this (it is a
                                                    // polling action and it is timedout after a long time) then suspend channel for twice the receive timeout to clear device buffers
                                                    if (channel.PreviousTimeoutAction != null && channel.EqualResponseActions(channel.PreviousTimeoutAction, action))
                                                    {
                                                        channel.Statistics.TotalExtraTimeouts++;
                                                        channel.PreviousTimeoutAction = null;
                                                        channel.SuspendChannelUpdate(TimeSpan.FromMilliseconds(channel.ReceiveTimeout * 2));
                                                        break;
                                                    }
                                                    else
                                                        channel.PreviousTimeoutAction = null;

                                                    channel.Statistics.TotalRequests++;

                                                    // polling actions are continously passed at the back of the queue
                                                    if (action.Polling)
                                                    {
                                                        // Polling actions rotate to the back of their own
                                                        // queue before sending, so each due polling action
                                                        // gets a turn in order.
                                                        if (isHiPriority)
                                                            channel.HiPriorityActionQueue.Enqueue(channel.HiPriorityActionQueue.Dequeue());
                                                        else
                                                            channel.ActionQueue.Enqueue(channel.ActionQueue.Dequeue());

                                                        // Called only for polling actions, just before their
                                                        // request is built.
                                                        Protocol.UpdateAction(action);
                                                    }
                                                    else
                                                    {
                                                        action.Processed = true;
                                                        if (isHiPriority)
                                                            channel.HiPriorityActionQueue.Dequeue();
                                                        else
                                                            channel.ActionQueue.Dequeue();
                                                    }

                                                    // wait a bit
                                                    Thread.Sleep(10);

                                                    // get messages to add when composing the response
                                                    action.ProcessNextMessage();

                                                    // get message send buffer
                                                    Thread.Sleep(10);
                                                    byte[] sendBuffer = action.GetSendBuffer();

                                                    // reset actual timestamp
                                                    action.ResetTimeStamp();

                                                    // Some plain reads are handed to the channel's
                                                    // communication task. In that case nothing is sent
                                                    // from here, but the scan still ends for this cycle.
                                                    if (PerformActionByTask(action))
                                                        break;

                                                    // send request
                                                    action.Channel.BeginSend(sendBuffer, sendBuffer.Length, new AsyncCallback(SendCompleted), action.Channel);

                                                    break;
                                                }
                                            }
                                        }

                                        // action processed place at the back of the queue
                                        if (isHiPriority)
                                            channel.HiPriorityActionQueue.Enqueue(channel.HiPriorityActionQueue.Dequeue());
                                        else
                                            channel.ActionQueue.Enqueue(channel.ActionQueue.Dequeue());
                                    }
                                }

                            }
                            else if (channel.ProcessingAction != null) // channel is busy
                            {
                                // channel is waiting a response for the current action
                                if (channel.ProcessingAction.ElapsedTime.TotalMilliseconds > channel.ReceiveTimeout || channel.ProcessingAction.ForceTimeout)
                                {
                                    IOAction action;

                                    action = channel.ProcessingAction;
                                    action.TimeoutResponses++;

                                    // In blacklist mode a timeout of an asynchronous action only
                                    // counts against its node and never retries or raises an error
                                    // here. A new node starts from a fresh BlackNode.
                                    if (channel.BlackListMode && action.Ansyncronous)
                                    {
                                        if (channel.Nodesblacklist.ContainsKey(action.Node))
                                            channel.Nodesblacklist[action.Node].TimeoutResponses++;
                                        else
                                            channel.Nodesblacklist.Add(action.Node, new BlackNode());
                                    }
                                    else
                                    {
                                        // timeout action can be reinserted a N times until error is raised
                                        if (action.TimeoutResponses < channel.TimeoutResponses)
                                        {
                                            if (action.Polling == false)
                                            {
                                                // polling actions don't ever expire
                                                action.Processed = false;
                                                action.Processing = false;
                                                action.ResetTimeStamp();
                                                if (isHiPriority)
                                                    channel.HiPriorityActionQueue.Enqueue(action);
                                                else
                                                    channel.ActionQueue.Enqueue(action);
                                            }
                                        }
                                        // data not received error
                                        else if (action.TimeoutResponses >= channel.TimeoutResponses)
                                        {
                                            // The counter is reset when the error is reported, so
                                            // a polling action gets a fresh set of retries on its
                                            // next sample.
                                            action.TimeoutResponses = 0;
                                            // data received (if some data was received) is then passed to the callabck function
                                            action.Error = IOChannel.IOChannelComunicationErrors.DEVICE_TIMEOUT_ERROR;
                                            channel.Statistics.TotalTimeoutResponses++;

                                            if (action.Ansyncronous)
                                            {
                                                if (action is IOReadAction)
                                                {
                                                    action.IOChannel.PerformReadCompletedEvent(action, null, IOChannel.IOChannelComunicationErrors.DEVICE_TIMEOUT_ERROR);
                                                }
                                                if (action is IOReadMultiAction)
                                                {
                                                    action.IOChannel.PerformReadCompletedEvent(action, null, IOChannel.IOChannelComunicationErrors.DEVICE_TIMEOUT_ERROR);
                                                }
                                                // A failed communication task records bad data
                                                // instead of raising a read event.
                                                if (action is IOReadComunicationTask)
                                                {
                                                    ((IOReadComunicationTask)action).StoreBadData();
                                                }
                                                if (action is IOWriteAction)
                                                {
                                                    (action as IOWriteAction).IOChannel.PerformWriteCompletedEvent(action, null, IOChannel.IOChannelComunicationErrors.DEVICE_TIMEOUT_ERROR);
                                                }
                                            }
                                            else
                                            {
                                                if (action.ManualEvent != null)
                                                {
                                                    action.ManualEvent.Set();
                                                }
                                            }
                                        }
                                    }

                                    // These steps run for every expiry, retried or not, so the
                                    // channel is freed for the next action on the following cycle.
                                    action.Processing = false;
                                    action.ForceTimeout = false;
                                    action.LastSampleTimeStamp = DateTime.Now;
                                    action.Channel.ProcessingAction = null;
                                    action.ResetTimeStamp();

                                    // Erase-constant-memory actions never arm the flood check and
                                    // are never logged as timeout nodes.
                                    if ((action is IOEraseConstantMemoryAction) == false)
                                    {
                                        // store previous timeout action
                                        channel.PreviousTimeoutAction = action;
                                        channel.AddTimeoutNode(action);

                                    }
                                }
                            }

                        }
                    }
                    // check for faulted channels
                    lock (m_iochannels)
                    {
                        // Runs under both the action lock and the list lock. Channel creation and
                        // fault disposal therefore cannot interleave with queue processing.
                        foreach (IOChannel iochannel in m_iochannels)
                        {
                            // notify channel fault (if notify once is false also when the channel is disconnected)
                            if (iochannel.channelFaultNotified == false && iochannel.CheckChannelFault())
                            {
                                // in order not to lose the last processing action (seems that even remove
                                // an action on processing renders an exception) add it again
                                // to the action queue so disposition will act on it gracefully
                                if (iochannel.Channel.ProcessingAction != null)
                                    iochannel.Channel.ActionQueue.Enqueue(iochannel.Channel.ProcessingAction);

                                // Uses the unlocked variant because this thread already holds
                                // m_actionsSyncronizer.
                                DisposeActionsNotLocked(iochannel.Channel);
                                iochannel.Dispose();
                            }
                        }
                    }
                }

                // STATISTICS: channel thread delay in milliseconds
                if (Channel.ChannelSpeed == Channel.ChannelSpeeds.ZEROWAIT)
                    Thread.Sleep(0);
                else if (Channel.ChannelSpeed == Channel.ChannelSpeeds.FAST)
                    Thread.Sleep(10);
                else if (Channel.ChannelSpeed == Channel.ChannelSpeeds.MEDIUM)
                    Thread.Sleep(50);
                else if (Channel.ChannelSpeed == Channel.ChannelSpeeds.SLOW)
                    Thread.Sleep(150);
                else if (Channel.ChannelSpeed == Channel.ChannelSpeeds.VERYSLOW)
                    Thread.Sleep(350);
                else
                    Thread.Sleep(200);


            }
        }

        // some actions may be realized in different ways
        private bool PerformActionByTask(IOAction action)
        {
            // Only plain IOReadAction instances, never IOReadComunicationTask, are offered to the
            // channel's communication task. A true result means the channel took over the action.
            Channel channel = action.Channel;

            // this action must be performed in highspeed mode alone in a thread
            if (channel != null && action is IOReadAction && (action is IOReadComunicationTask) == false && channel.PerformComunicationTask(action))
                return true;

            return false;
        }

        #endregion

        /// <summary>
        /// Dispose the IOEngine and perform final mops up
        /// </summary>
        public void Dispose()
        {
            // stop workding thread
            m_endChannelThread = true;
            // Waits at most 10 seconds for the polling loop to see the stop flag. The queued
            // actions are then disposed whether or not the thread has ended.
            if (m_channelThread.Join(10000) == false) // wait up to 10 seconds for the thread to end
                Console.WriteLine("Il Thread del canale non è terminato");

            // dismiss actions waiting in queues
            foreach (Channel channel in m_channelserver.Channels)
                channel.DisposeActions();

        }
        internal void PerformConnectionIDFailed(Socket worksocket)
        {
            // With no handler attached, the unknown socket is left as it is; nothing here closes
            // it. The sender passed to handlers is always null.
            if (UnknownClientConnection != null)
            {
                UnknownClientConnection(null, new UnknownClientConnectionEventArgs(worksocket));
            }
        }

        #region User Events
        /// <summary>
        /// This represents the events arguments send as UnknownClientConnection event's parameter
        /// </summary>
        public class UnknownClientConnectionEventArgs : EventArgs
        {
            /// <summary>
            /// The socket that didn't returned the expected ID.
            /// </summary>
            public Socket UnknownSocket;

            internal UnknownClientConnectionEventArgs(Socket unknownsocket)
            {
                UnknownSocket = unknownsocket;
            }

        }
        /// <summary>
        /// Event delegate for a Unknow Client Connection on the TCP server
        /// </summary>
        public delegate void UnknownClientConnectionDelegate(object sender, UnknownClientConnectionEventArgs e);

        #endregion
    }
}
