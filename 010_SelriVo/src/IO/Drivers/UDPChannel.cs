/*
 * Reuses TCPChannel's socket field and fault handling for datagrams. Each send and receive picks
 * its endpoint from a routing table keyed by the node of the action being processed, and falls
 * back to the default endpoint. Connecting only creates a UDP socket the first time and sets a
 * flag; disconnecting only clears the flag and keeps the socket. The constructor resolves the
 * default host and reads the routing entries once.
 */
using System;
using System.Net;
using System.Net.Sockets;
using System.IO;

namespace SelriVo.IO.Drivers
{
    //UDP has special methods to handle receiving a buffer, because with UDP you don't have a Stream but you have a Datagram!!!
    public class UDPChannel : TCPChannel
    {
        #region Class Route
        /// <summary>
        /// Maps one node number to the endpoint its datagrams are sent to.
        /// </summary>
        private class Route
        {
            public IPEndPoint Endpoint;
            public int Node;
        }

        #endregion Class Route

        string m_defaultHost;
        string[] m_routingtable;
        IPEndPoint m_defaultEndpoint;        
        System.Collections.Generic.List<Route> RoutingTable;
       
        /// <summary>
        /// Only the flag set by BeginConnect and cleared by BeginDisconnect; socket state is not
        /// checked.
        /// </summary>
        public override bool Connected
        {
            get
            {
                return m_udpconnected;
            }
        }

        #region Constructors

        /// <summary>
        /// Uses the same blacklist defaults as the other channels. The default host is resolved
        /// here, and a DNS failure for it propagates to the caller. An empty host leaves the
        /// default endpoint null.
        /// </summary>
        public UDPChannel(string defaultHost, int listenPort, string[] routingtable)
        {
           //Set common things
            BlackListMode = true;
            BlackListTryAgain = 20 * 1000;          //Let 20 seconds to retry
            BlackListResponses = 2;             //Enter in blacklist...          
			SpeedRatio = 1;
            ReceiveTimeout = 4000;              //By default wait 4 seconds for a answer
			
            TimeoutResponses = 1;   //By default enter blacklist at the first timeout

            m_udpconnected = false;
            m_defaultHost = defaultHost;
            m_ListenPort = listenPort;
            m_routingtable = routingtable;
            RoutingTable = new System.Collections.Generic.List<Route>();
            
            if (m_defaultHost != "")
            {

                IPAddress ipAddress = null;
                if (!IPAddress.TryParse(m_defaultHost, out ipAddress))
                {
                    IPHostEntry hostentry = Dns.GetHostEntry(m_defaultHost);
                    for (int i = 0; i < hostentry.AddressList.Length; i++)
                    {
                        if (hostentry.AddressList[i].AddressFamily == AddressFamily.InterNetwork)
                        {
                            ipAddress = hostentry.AddressList[i];
                            break;
                        }
                    }
                }

                m_defaultEndpoint = new IPEndPoint(ipAddress, m_ListenPort);                
            }

            if ((m_routingtable != null) && (m_routingtable.Length > 0))
            {
                foreach (String str in m_routingtable)
                {
                    try
                    {
                        // An entry splits on commas and colons into a hex node, a host and a port.
                        // For example, "1A,plc2:5000" gives node 26, host plc2 and port 5000.
                        // Entries that fail to parse or resolve are skipped by the empty catch.
                        string[] actroute = str.Split(new char[] { ',', ':' });
                        int nodenumber = System.Convert.ToInt32(actroute[0].Trim(), 16);
                        string ip = actroute[1].Trim();
                        int port = System.Convert.ToInt32(actroute[2].Trim());
                        IPAddress ipAddress = null;
                        if (!IPAddress.TryParse(ip, out ipAddress))
                        {
                            IPHostEntry hostentry = Dns.GetHostEntry(ip);
                            for (int i = 0; i < hostentry.AddressList.Length; i++)
                            {
                                if (hostentry.AddressList[i].AddressFamily == AddressFamily.InterNetwork)
                                {
                                    ipAddress = hostentry.AddressList[i];
                                    break;
                                }
                            }
                        }
                        Route route = new Route();
                        route.Endpoint = new IPEndPoint(ipAddress, port);
                        route.Node = nodenumber;                        
                        RoutingTable.Add(route);                        
                    }
                    catch { }
                }
            }            
        }

        #endregion Constructors

        internal override string UniqueID
        {
            get
            {
                return GetUniqueID(m_defaultHost, m_ListenPort);;
            }
        }

        public override string ToString()
        {              
            return m_defaultHost + "," + m_ListenPort.ToString() + (Connected?" Connected":" Disconneted");
        }

        #region Connection Methods

        /// <summary>
        /// The socket is created and ConnectionStart stamped only the first time. The method
        /// returns null and never calls the callback.
        /// </summary>
        public override IAsyncResult BeginConnect(AsyncCallback callback, object state)
        {            
            if (m_socket == null)
            {                
				Statistics.ConnectionStart = DateTime.Now;
				m_socket = new Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp);
            }
            m_udpconnected = true;
            return null;                        
        }

        private bool m_udpconnected;

        /// <summary>
        /// The socket is kept, so the next BeginConnect reuses it.
        /// </summary>
        public override IAsyncResult BeginDisconnect(AsyncCallback callback, object objectstate)
        {
            FaultError = ChannelFaults.NONE;
            m_udpconnected = false;
            return null;
        }
                
        #endregion Connection Methods

        #region Send and Receive methods

        private int m_ListenPort;
        /// <summary>
        /// Passed by reference to BeginReceiveFrom and EndReceiveFrom; the socket overwrites it
        /// with the sender's endpoint.
        /// </summary>
        EndPoint m_currentreceivingip;

        /// <summary>
        /// ProcessingAction must be set whenever the routing table has entries, because it is read
        /// inside the loop. If several routes share a node, the first one wins.
        /// </summary>
        public override IAsyncResult BeginSend(byte[] buffer, int len, AsyncCallback callback, object objectstate)
        {            
            IAsyncResult connResult = null;
            try
            {
                if (Connected)
                {
                    Statistics.TotalDataSent += len;
                    
                    IPEndPoint remoteEP = m_defaultEndpoint;

                    foreach(Route route in RoutingTable)
                    {
                        if(ProcessingAction.Node == route.Node)
                        {
                            remoteEP = route.Endpoint;
                            break;
                        }
                    }

                    m_socket.BeginSendTo(buffer, 0, len, 0, remoteEP, callback, objectstate);
                }
            }
            catch (SocketException ex)
            {
                FaultError = ChannelFaults.CHANNEL_DISCONNECTED_BYHOST;
                m_socketerrorCode = ex.ErrorCode;
            }
            return connResult;
        }

        public override IAsyncResult BeginReceive(byte[] buffer, int len, AsyncCallback callback, object objectstate)
        {
            IAsyncResult connResult = null;
            try
            {
                if (Connected)
                {
                    AlreadyReceiving = true;

                    EndPoint remoteEP = m_defaultEndpoint;

                    foreach (Route route in RoutingTable)
                    {
                        if (ProcessingAction.Node == route.Node)
                        {
                            remoteEP = route.Endpoint;
                            break;
                        }
                    }

                    m_currentreceivingip = remoteEP;

                    // Seeds the endpoint with the routed address; when the receive completes, it
                    // holds the actual sender.
                    connResult = m_socket.BeginReceiveFrom(buffer, 0, len, 0, ref m_currentreceivingip, callback, objectstate);
                }
            }
            catch (SocketException ex)
            {
                FaultError = ChannelFaults.CHANNEL_DISCONNECTED_BYHOST;
                m_socketerrorCode = ex.ErrorCode;
            }
            return connResult;
        }

        public override int EndSend(IAsyncResult res)
        {            
            try
            {
                return m_socket.EndSendTo(res);
            }
            catch
            {
                FaultError = ChannelFaults.CHANNEL_DISCONNECTED_BYHOST;                
                return 0;
            }
        }

        /// <summary>
        /// A failed receive is treated as a lost host; AlreadyReceiving is cleared on both paths.
        /// </summary>
        public override int EndReceive(IAsyncResult res)
        {
            try
            {
                AlreadyReceiving = false;
                return m_socket.EndReceiveFrom(res, ref m_currentreceivingip);
            }
            catch
            {
                AlreadyReceiving = false;
                FaultError = ChannelFaults.CHANNEL_DISCONNECTED_BYHOST;
                return 0;
            }
        }
        #endregion Send and Receive methods
    }
}
