/*
 * Acts as a TCP slave that serves protocol requests from connected masters. Each accepted master
 * gets a SocketState. Bytes arrive one at a time into its buffer, and after every byte the
 * protocol matcher is asked whether a complete message is there. Complete requests are queued per
 * master, and CheckResponses hands out only one request at a time across all masters through
 * ProtocolRequest, guarded by m_channelbusy. The handler answers through RequestCompleted, which
 * queues the built response for CheckResponses to send, and all shared state is touched under
 * lock(this).
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net.Sockets;
using SelriVo.IO.Drivers.Protocols;

namespace SelriVo.IO.Drivers.Slave
{
    public class IOSlaveEngine : IDisposable
    {
        //attributes

        private List<SocketState> m_masters;

        /// <summary>
        /// True while a request has been handed out and not yet answered. A sent response, a
        /// completion, the 2 s request timeout, a message timeout or a master disconnect clears it.
        /// </summary>
        private bool m_channelbusy;

        public Protocols.Protocols Protocol;

        private int m_receiveTimeout;
        private int m_messageTimeout;

        /// <summary>
        /// Rate time in milliseconds, to starts a new receive after a timeout
        /// </summary>
        public int ReceiveTimeout
        {
            get { return m_receiveTimeout; }
            // Clamped to at least 50 ms, so setting 20 stores 50.
            set { m_receiveTimeout = Math.Max(50, value); }
        }

        /// <summary>
        /// Total time  in milliseconds, to receive a complete message
        /// </summary>
        public int MessageTimeout
        {
            get { return m_messageTimeout; }
            // Clamped to at least 1000 ms, so setting 500 stores 1000.
            set { m_messageTimeout = Math.Max(1000, value); }
        }

        /// <summary>
        /// Connections beyond this count are accepted and then disconnected at once.
        /// </summary>
        public int MaxMasters = 1;

        //events

        public event ClientConnectedDelegate ClientConnected;

        public event ClientDisconnectedDelegate ClientDisconnected;

        public event ProtocolRequestDelegate ProtocolRequest;

        private bool m_closing;

        public IOSlaveEngine()
        {
            m_masters = new List<SocketState>();
            ReceiveTimeout = 200;
            Protocol = Protocols.Protocols.MODBUS_RTU;
            MessageTimeout = 10000;
            MaxMasters = 1;
        }

        private SlaveListener m_listener;
        private bool m_listenerstarted;

        public void StartListener(string hostName, int port)
        {
            // A second call while a listener is running is ignored. Resetting m_closing lets
            // accepts be handled again after a Close.
            if (!m_listenerstarted)
            {
                m_closing = false;
                m_listener = new SlaveListener(hostName, port, this);
                m_listenerstarted = true;
            }
        }

        public void Close()
        {
            // The pending accept completes on the closed listener and must find the engine closing.
            m_closing = true;
            foreach (SocketState master in m_masters.ToArray())
            {
                // Each master socket is disconnected before the list is cleared.
                master.Socket.Disconnect(false);
            }

            m_masters.Clear();

            if (m_listenerstarted)
            {                
                m_listener.Close();
                m_listenerstarted = false;
            }

        }

        public void Dispose()
        {
            m_closing = true;

            if (m_listener != null)
                m_listener.Close();
            Close();
        }


        internal void ListenerAcceptCompleted(IAsyncResult ar)
        {
            // After Close, the accept callback returns without EndAccept and without re-arming the
            // listener.
            if (m_closing)
                return;
            Socket listensocket = (Socket)ar.AsyncState;

            Socket acceptsocket = listensocket.EndAccept(ar);           

            SocketState state = new SocketState();

            // Over the limit the new socket is dropped, and the listener waits for the next client.
            lock (this)
            {
                if (m_masters.Count >= MaxMasters)
                {
                    // The refused socket is disconnected and the listener re-armed, so rejecting
                    // one client does not stop later accepts.
                    acceptsocket.Disconnect(false);
                    m_listener.Listen();
                    return;
                }

                m_masters.Add(state);
            }

            state.Socket = acceptsocket;            
            // Receiving one byte at a time means every byte passes through the matcher, and the
            // timing checks see each gap between bytes.
            acceptsocket.BeginReceive(state.RXBuffer, 0, 1, SocketFlags.None, new AsyncCallback(DataReceived), state);
        
                   
            
            if (ClientConnected != null)
            {
                ClientConnected(this, new ClientConnectedEventArgs(acceptsocket));
            }

            // Re-arming comes last, so the next accept starts only after ClientConnected returns.
            m_listener.Listen();
        }




        internal void DataReceived(IAsyncResult ar)
        {
            
            
                lock (this)
                {
                    SocketState state = (SocketState)ar.AsyncState;
                    Socket socket = state.Socket;
                    try
                    {
                        int len = socket.EndReceive(ar);

                        // A zero-length receive means the peer closed the connection. The master
                        // is removed and the shared busy flag is freed so other masters can
                        // proceed.
                        if (!socket.Connected || len == 0)
                        {
                            state.ActualRequest = null;
                            m_channelbusy = false;
                            m_masters.Remove(state);
                            if (ClientDisconnected != null)
                            {
                                ClientDisconnected(this, new ClientDisconnectedEventArgs(socket));
                            }
                            return;
                        }

                        if (len > 0)
                        {
                            if (state.OffsetRXMessage == 0)
                            {
                                state.LastByteReceived = DateTime.Now;
                                state.FirstByteReceived = DateTime.Now;
                            }

                            state.OffsetRXMessage += len;


                            ProtocolSlaveOperation requestRX;

                            // The matcher is given the bytes gathered so far; null means the
                            // message is not complete yet.
                            requestRX = Protocols.Protocol.MatchProtocolMessage(Protocol, state.RXBuffer, state.OffsetRXMessage);
                            //if the request in complete
                            if (requestRX != null)
                            {
                                requestRX.Socket = socket;
                                if (requestRX is ProtocolSlaveResponse)
                                {

                                    // A matched response is queued on this same master, and
                                    // CheckResponses later sends it back over this socket.
                                    state.Responses.Enqueue((requestRX as ProtocolSlaveResponse));

                                }
                                else
                                    if (requestRX is ProtocolSlaveRequest)
                                    {
                                        (requestRX as ProtocolSlaveRequest).StateID = state.ID;

                                        // StateID lets RequestCompleted find this master again
                                        // once the handler answers.
                                        state.Requests.Enqueue(requestRX as ProtocolSlaveRequest);
                                    }


                                //Do Clean
                                state.OffsetRXMessage = 0;

                            }
                            else
                            {
                                // The gaps are checked in order. If more than ReceiveTimeout
                                // passed since the last byte, the partial message is dropped and
                                // only the byte just received is kept as the start of a new one:
                                // after bytes at indexes 0 to 4, a late byte at index 5 is copied
                                // to index 0 and the offset becomes 1.
                                DateTime actualtime = DateTime.Now;

                                //the time between receive a bytes it very high
                                if (actualtime.Subtract(state.LastByteReceived).TotalMilliseconds > ReceiveTimeout)
                                {
                                    //start new receive
                                    state.RXBuffer[0] = state.RXBuffer[state.OffsetRXMessage - len];
                                    state.OffsetRXMessage = 1;
                                    state.FirstByteReceived = DateTime.Now;
                                }
                                else
                                //the time between the first receive bytes and this actual it very high 
                                if (actualtime.Subtract(state.FirstByteReceived).TotalMilliseconds > MessageTimeout)
                                {
                                    //Do Clean
                                    state.OffsetRXMessage = 0;

                                    // This branch is reached only when bytes keep arriving within
                                    // ReceiveTimeout but no message matches for MessageTimeout ms.
                                    // The buffer is then discarded and the channel freed.
                                    m_channelbusy = false;
                                }
                            }

                            state.LastByteReceived = DateTime.Now;
                        }

                        // The next byte is stored right after the ones already held. A message
                        // that reaches 1024 bytes without matching makes BeginReceive throw, and
                        // the catch below treats that like a disconnect.
                        socket.BeginReceive(state.RXBuffer, state.OffsetRXMessage, 1, SocketFlags.None, new AsyncCallback(DataReceived), state);

                    }
                    catch
                    {
                        // Any error while receiving ends the master the same way as a clean close
                        // does.
                        state.ActualRequest = null;
                        m_channelbusy = false;
                        m_masters.Remove(state);
                        if (ClientDisconnected != null)
                        {
                            ClientDisconnected(this, new ClientDisconnectedEventArgs(socket));
                        }
                    }
                }
            

            // This runs after each received byte, outside the receive lock. Active-request
            // timeouts are checked only here and in RequestCompleted, so with no traffic a stuck
            // request is not timed out.
            CheckResponses();           
        }

        private void CheckResponses()
        {
            //Check if there are some response to send back and can be sent
            lock (this)
            {
                // At most one queued response per master is sent on each call, and sending it
                // frees the busy flag.
                foreach (SocketState state in m_masters)
                {
                    if (state.Responses.Count > 0)
                    {
                        ProtocolSlaveResponse response = state.Responses.Dequeue();
                        state.Socket.BeginSend(response.ResponseBuffer, 0, response.ResponseBuffer.Length, SocketFlags.None, null, null);
                        m_channelbusy = false;
                    }
                }


                //Check if i can raise a new request
                foreach (SocketState state in m_masters)
                {
                    // Only one request in the whole engine is out at a time, and masters earlier
                    // in the list get the first turn on each call.
                    if (!m_channelbusy && state.Requests.Count > 0)
                    {
                        m_channelbusy = true;
                        state.RequestStarted = DateTime.Now;
                        ProtocolSlaveRequest request = state.Requests.Dequeue();
                        state.ActualRequest = request;
                        if (ProtocolRequest != null)
                        {

                            ProtocolRequest(this, new ProtocolRequestEventArgs(request));
                        }
                    }

                    if (state.ActualRequest != null)
                    {
                        //Check the timeout of active request
                        if (DateTime.Now.Subtract(state.RequestStarted).TotalMilliseconds > 2000)
                        {
                            m_channelbusy = false;
                            state.ActualRequest.Garbaged = true;
                            state.ActualRequest = null;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// The handler calls this with its result. Only NONE and the four listed protocol errors
        /// produce a response; any other error sends nothing back but still frees the channel. If
        /// the master has disconnected in the meantime, nothing is queued.
        /// </summary>
        public void RequestCompleted(ProtocolSlaveRequest request, ProtocolMessage.MessageErrors error)
        {
            if (request.Garbaged)
                return;

            //Make response                                 

            //and add on the responses queue
            lock (this)
            {
                SocketState finder = null;

                //Before find the master request
                foreach (SocketState state in m_masters)
                {
                    if (state.ID == request.StateID)
                    {
                        finder = state;
                        break;
                    }
                }


                if (finder != null)
                {
                    ProtocolSlaveResponse response = null;
                    if (error == ProtocolMessage.MessageErrors.NONE ||
                        error == ProtocolMessage.MessageErrors.ILLEGAL_DATA_ADDRESS ||
                        error == ProtocolMessage.MessageErrors.ILLEGAL_DATA_VALUE ||
                        error == ProtocolMessage.MessageErrors.ILLEGAL_FUNCTION ||
                        error == ProtocolMessage.MessageErrors.DEVICE_BUSY)
                    {
                        response = Protocols.Protocol.CreateProtocolSlaveResponse(request, error);
                        finder.Responses.Enqueue(response);
                        
                    }

                    finder.ActualRequest = null;
                    m_channelbusy = false;
                }


                // This call is made while the lock is held. lock(this) is reentrant, so the nested
                // lock in CheckResponses does not block, and the new response goes out at once.
                CheckResponses();
            }
        }


        #region delegates and events args

        public delegate void ClientConnectedDelegate(object sender, ClientConnectedEventArgs e);

        public class ClientConnectedEventArgs : EventArgs
        {
            public Socket Socket;

            internal ClientConnectedEventArgs(Socket socket)
            {
                Socket = socket;
            }
        }

        public delegate void ClientDisconnectedDelegate(object sender, ClientDisconnectedEventArgs e);

        public class ClientDisconnectedEventArgs : EventArgs
        {
            public Socket Socket;

            internal ClientDisconnectedEventArgs(Socket socket)
            {
                Socket = socket;
            }
        }

        public delegate void ProtocolRequestDelegate(object sender, ProtocolRequestEventArgs e);

        public class ProtocolRequestEventArgs : EventArgs
        {
            public ProtocolSlaveRequest Request;

            internal ProtocolRequestEventArgs(ProtocolSlaveRequest request)
            {
                Request = request;
            }
        }

        #endregion
    }

    /// <summary>
    /// Holds the receive buffer, timing and queues for one master. ID comes from a static counter,
    /// so each new connection gets a fresh number.
    /// </summary>
    class SocketState
    {
        public Socket Socket;
        public DateTime LastByteReceived;
        public DateTime FirstByteReceived;
        public DateTime RequestStarted;
        public int OffsetRXMessage;
        public ProtocolSlaveRequest ActualRequest;
        /// <summary>
        /// Holds the partial message; its 1024-byte size caps how long a matchable message can be.
        /// </summary>
        public byte[] RXBuffer = new byte[1024];
        public Queue<ProtocolSlaveResponse> Responses;
        public Queue<ProtocolSlaveRequest> Requests;

        public int ID;

        private static int m_IDCounter;

        public SocketState()
        {
            ID = m_IDCounter++;
            LastByteReceived = FirstByteReceived = DateTime.Now;
            OffsetRXMessage = 0;
            Responses = new Queue<ProtocolSlaveResponse>();
            Requests = new Queue<ProtocolSlaveRequest>();
        }


    }
}
