using System;
using System.Collections.Generic;
using System.Linq;
using System.IO.Ports;
using System.Diagnostics;
using System.Net.Sockets;
using System.Threading;
using SelriVo.IO.Drivers.Protocols;

namespace SelriVo.IO.Drivers
{
    /// <summary>
    /// Manage Channels Server (Listener for client connections dispatcher)
    /// 
    /// When socket comes from a client connection:
    /// 
    /// Socket is placed in channel and a DataReceivedCompleted is waken to signal connection has been established.
    /// 
    /// </summary>
    internal class ChannelsServer
    {
        /// <summary>
        /// Connected Channels
        /// </summary>
        private Dictionary<string, Channel> m_connectedchannels;
        /// <summary>
        /// Channels Configuration
        /// </summary>
        private List<ChannelConfiguration> m_channelsconfiguration;
        /// <summary>
        /// Listener
        /// </summary>
        private Listener m_listener;
        /// <summary>
        /// Reference to IOEngine to Trace messages
        /// </summary>
        internal IOEngine IOEngine;
        /// <summary>
        /// Closing
        /// </summary>
        private bool m_closing;

        /// <summary>
        /// Constructor
        /// </summary>
        public ChannelsServer()
        {
            m_connectedchannels = new Dictionary<string, Channel>();
            m_channelsconfiguration = new List<ChannelConfiguration>();
        }

        /// <summary>
        /// Returns Actives Channels
        /// </summary>
        public List<Channel> Channels
        {
            get
            {
                //Return Active Channels List
                return m_connectedchannels.Values.ToList();
            }
        }

        /// <summary>
        /// Start List of Channels configurated
        /// </summary>
        public void Start(string hostName, int port, bool RecognizeAnyPlant, List<byte[]> IDRequests)
        {
            //Set Closing
            m_closing = false;

            //Start listener thread
            m_listener = new Listener(this, hostName, port, RecognizeAnyPlant, IDRequests);
        }

        /// <summary>
        /// Stop channels
        /// </summary>
        public void Stop()
        {
            //Closing
            m_closing = true;

            lock (this)
            {
                //Iterate Connected Channels
                foreach (Channel tempchannel in m_connectedchannels.Values)
                {
                    //Check if TCPClientChannel
                    if (tempchannel is TCPClientChannel
                        && tempchannel.Connected == false)
                    {
                        //Stop this socket
                        (tempchannel as TCPClientChannel).StopSocket();

                        //New to break foreach
                        break;
                    }
                }
            }

            //Close if not null
            if (m_listener != null)
            {
                //Tell thread listener to stop listening
                m_listener.Stop();
            }
        }

        /// <summary>
        /// Add Channel
        /// </summary>
        /// <param name="channelconfiguration"></param>
        public void AddChannel(ChannelConfiguration channelconfiguration)
        {
        }

        #region Implement Conect Channels
        /// <summary>
        /// Listener accept Callback
        /// </summary>
        internal void ListenerAcceptCompleted(IAsyncResult ar)
        {
            //Check if Closing
            if (m_closing == true)
            {
                //Return without Listens anymore
                return;
            }

            //Get Acceptor Socket
            Socket acceptor = (Socket)ar.AsyncState;

            try
            {
                //Get Work Socket
                Socket worksocket = acceptor.EndAccept(ar);

                lock (this)
                {
                    //Check if not recognition ID Process
                    if (m_listener.IDRequests == null || m_listener.RecognizeAnyPlant == true)
                    {
                        //RecognizeAnyPlant
                        //Look for any channel not connected and connect with this TCPSocket
                        bool done = false;
                        foreach (Channel temp in m_connectedchannels.Values)
                        {
                            //Check Client without listener
                            if (temp is TCPClientChannel && temp.Connected == false)
                            {
                                //Set Socket
                                (temp as TCPClientChannel).SetSocket(worksocket);

                                //PERFORM COMPLETE CONNECTION HERE!!! Channel Connection Completed
                                (temp as TCPClientChannel).PerformConnectionCompleted(true, Channel.ChannelFaults.NONE);

                                //Exit
                                done = true;
                                break;
                            }
                        }

                        //Check if not Client Found a TCP Channel to associate with then Send this TCPSocket
                        if (!done)
                        {
                            try
                            {
                                //Inform to engine trace a connection Failed
                                IOEngine.PerformConnectionIDFailed(worksocket);

                                //Cerrar solicitud de comunicaciones
                                worksocket.Disconnect(false);
                            }
                            finally
                            {
                                //Release accepted socket
                                worksocket.Close();
                            }
                        }
                    }
                    else
                    {
                        //Start Recognition ID Process
                        new IDRecognitionDelegate(IDRecognition).BeginInvoke(worksocket, null, null);

                        //New Delay for other devices
                        Thread.Sleep(250);
                    }
                }

                //Listen new connections
                m_listener.Listen();
            }
            catch
            {
                //Keep listening new connections unless closing
                if (m_closing == false)
                {
                    try
                    {
                        m_listener.Listen();
                    }
                    catch
                    {
                        //Listener not available
                    }
                }
            }
           
        }

        /// <summary>
        /// ID Recognition delegate Pair to BeginProcess
        /// </summary>
        /// <param name="socket"></param>
        private delegate void IDRecognitionDelegate(Socket socket);

        /// <summary>
        /// Id Recognition Send Id request and compares ID with received Response
        /// Then look for a TCPIP Client in NotConnected State and set this socket.
        /// </summary>
        /// <param name="worksocket"></param>
        private void IDRecognition(Socket worksocket)
        {
            //Set Initial Request index
            int index = 0;
            //Byte[] Array for IDRequest
            Byte[] idrequest;
            //Receive Buffer
            Byte[] buffer = new byte[1024];
            //Receive Size
            int receivelen;
            //All ID Requests
            while (index < m_listener.IDRequests.Count)
            {
                //Set ReceiveTimeout
                worksocket.ReceiveTimeout = 5000;
                //Actual ID Request
                idrequest = m_listener.IDRequests[index++];
                Console.Write("ID Request:{0} <=", BitConverter.ToString(idrequest));
                //Send ID Request
                worksocket.Send(idrequest);
                Thread.Sleep(m_listener.RecognitionTimeout);
                //Process Response
                receivelen = 0;
                try
                {
                    receivelen = worksocket.Receive(buffer);
                    if (receivelen > 0 && receivelen < buffer.Length)
                    {
                        Console.WriteLine("{0}", BitConverter.ToString(buffer, 0, receivelen));
                    }
                }
                catch
                {
                    //Exception
                }
                //Test if Any Data
                if (receivelen > 0)
                {
                    lock (this)
                    {
                        //Copy Data
                        Byte[] response = new byte[receivelen];
                        Array.Copy(buffer, response, receivelen);
                        //Get ID
                        string ID = TCPChannel.GetUniqueID(m_listener.ListenIP, m_listener.ListenPort, response);
                        //Check Channel
                        if (CheckChannel(ID, worksocket) == true)
                        {
                            //Exit Thread OK
                            return;
                        }
                    }
                }
            }

            //ID Not Recognized!!! 

            //Inform to engine trace a connection Failed
            IOEngine.PerformConnectionIDFailed(worksocket);

            //Cerrar solicitud de comunicaciones
            worksocket.Disconnect(false);
        }

        /// <summary>
        /// Check Channel if pending connection found a channel compatible
        /// </summary>
        /// <param name="key"></param>
        /// <param name="worksocket"></param>
        /// <returns></returns>
        private bool CheckChannel(string key, Socket worksocket)
        {
            //Look for any channel not connected and connect with this TCPSocket
            foreach (Channel temp in m_connectedchannels.Values)
            {
                //Check Client with array of bytes
                if (temp is TCPClientChannel && temp.Connected == false)
                {
                    Console.WriteLine("Check {0} vs {1}", (temp as TCPClientChannel).UniqueID, key);

                    if ((temp as TCPClientChannel).UniqueID == key
                        || key.Contains((temp as TCPClientChannel).UniqueID))
                    {
                        //Set Socket
                        (temp as TCPClientChannel).SetSocket(worksocket);

                        //PERFORM COMPLETE CONNECTION HERE!!! Channel Connection Completed
                        (temp as TCPClientChannel).PerformConnectionCompleted(true, Channel.ChannelFaults.NONE);
                        
                        Console.WriteLine("Ok");

                        //Cortar y salir
                        return true;
                    }
                }
            }

            Console.WriteLine("Unrecognized Plant Attack");

            //No encontrado
            return false;
        }
        #endregion

        #region Generic Channel Manager

        /// <summary>
        /// Create and Set a Serial Channel
        /// </summary>
        /// <param name="portName"></param>
        /// <param name="baudRate"></param>
        /// <param name="dataBits"></param>
        /// <param name="parity"></param>
        /// <param name="stopBits"></param>
        /// <param name="readTimeout"></param>
        /// <param name="writeTimeout"></param>
        /// <returns></returns>
        internal Channel CreateSerialChannel(string portName, int baudRate, int dataBits, Parity parity, StopBits stopBits, int readTimeout, int writeTimeout)
        {
            lock (this)
            {
                //Channel a retornar
                Channel newchannel = null;

                //Check if exists this connected port
                if (m_connectedchannels.ContainsKey(portName.ToLower()) == true)
                {
                    //Get Port Actual Channel
                    newchannel = m_connectedchannels[portName.ToLower()];
                    newchannel.ReceiveTimeout = readTimeout;
                    (newchannel as SerialChannel).SetTimeouts(readTimeout, writeTimeout);
                }
                else
                {
                    //Create New Port Channel
                    newchannel = new SerialChannel(portName, baudRate, dataBits, parity, stopBits, readTimeout, writeTimeout);
                    newchannel.ReceiveTimeout = readTimeout;
                    m_connectedchannels.Add(newchannel.UniqueID, newchannel);
                }

                //Channel in service
                return newchannel;
            }
        }

        /// <summary>
        /// Create and Set a Modem Channel
        /// </summary>
        /// <param name="portName"></param>
        /// <param name="baudRate"></param>
        /// <param name="dataBits"></param>
        /// <param name="parity"></param>
        /// <param name="stopBits"></param>
        /// <param name="readTimeout"></param>
        /// <param name="writeTimeout"></param>
        /// <param name="modemsettings"></param>
        /// <param name="number"></param>
        /// <returns></returns>
        internal Channel CreateModemChannel(string number, string modemsettings, string portName, int baudRate, int dataBits, Parity parity, StopBits stopBits, int readTimeout, int writeTimeout)
        {
            lock (this)
            {
                //Channel a retornar
                Channel newchannel = null;

                //Check if exists this connected port
                if (m_connectedchannels.ContainsKey(portName.ToLower()) == true)
                {
                    //Get Port Actual Channel
                    newchannel = m_connectedchannels[portName.ToLower()];
                }
                else
                {
                    newchannel = new ModemChannel(number, modemsettings, portName, baudRate, dataBits, parity, stopBits, readTimeout, writeTimeout);
                    m_connectedchannels.Add(newchannel.UniqueID, newchannel);
                }

                //Channel in service
                return newchannel;
            }
        }

        /// <summary>
        /// Create and Set a TCPIP Server Channel
        /// </summary>
        /// <param name="hostName"></param>
        /// <param name="port"></param>
        /// <returns></returns>
        internal Channel CreateTCPServerChannel(string hostName, int port)
        {
            lock (this)
            {
                //Channel a retornar
                Channel newchannel = null;

                //Check if exists this connected port
                if (m_connectedchannels.ContainsKey(hostName.ToLower() + ":" + port.ToString()) == true)
                {
                    //Get Port Actual Channel
                    newchannel = m_connectedchannels[hostName.ToLower() + ":" + port.ToString()];
                }
                else
                {
                    //Create New 
                    newchannel = new TCPServerChannel(hostName, port);
                    m_connectedchannels.Add(newchannel.UniqueID, newchannel);
                }

                //Channel in service
                return newchannel;
            }
        }

        /// <summary>
        /// Create and Set a TCPIP Client Channel
        /// </summary>
        /// <param name="IPListener"></param>
        /// <param name="portListener"></param>
        /// <param name="IDMatchResponse"></param>
        /// <returns></returns>
        internal Channel CreateTCPClientChannel(string IPListener, int portListener, Byte[] IDMatchResponse)
        {
            lock (this)
            {
                //Channel a retornar
                Channel newchannel = null;

                //Get ID
                String ID = TCPChannel.GetUniqueID(IPListener, portListener, IDMatchResponse);

                //Check if exists this connected port
                if (m_connectedchannels.ContainsKey(ID) == true)
                {
                    //Get Port Actual Channel
                    newchannel = m_connectedchannels[ID];
                }
                else
                {
                    newchannel = new TCPClientChannel(IPListener, portListener, IDMatchResponse);
                    m_connectedchannels.Add(newchannel.UniqueID, newchannel);
                }

                //Channel in service
                return newchannel;
            }
        }

        /// <summary>
        /// Create a UDP Channel
        /// </summary>
        /// <param name="defaultHost">Default Host for datagram</param>
        /// <param name="listenPort">UDP port to listen</param>
        /// <returns></returns>
        internal Channel CreateUDPChannel(string defaultHost, int listenPort, string[] routingtable)
        {
            lock (this)
            {
                //Channel a retornar
                Channel newchannel = null;

                //Check if exists this connected port
                if (m_connectedchannels.ContainsKey(defaultHost.ToLower() + ":" + listenPort.ToString()) == true)
                {
                    //Get Port Actual Channel
                    newchannel = m_connectedchannels[defaultHost.ToLower() + ":" + listenPort.ToString()];
                }
                else
                {
                    //Create New UDP Channel
                    newchannel = new UDPChannel(defaultHost, listenPort, routingtable);
                    m_connectedchannels.Add(newchannel.UniqueID, newchannel);
                }

                //Channel in service
                return newchannel;
            }
        }

        /// <summary>
        /// Remove from Channel server
        /// a channel that is closed.
        /// Set if channel to be removed
        /// </summary>
        /// <param name="channel"></param>
        internal bool RemoveChannel(Channel channel)
        {
            //Block 
            lock (this)
            {
                //Look for in connected channels.
                if (m_connectedchannels.ContainsKey(channel.UniqueID))
                {
                    //Remove Channel
                    m_connectedchannels.Remove(channel.UniqueID);

                    //Channel Removed
                    return true;
                }
            }
            
            //Channel not Found
            return false;
        }
        #endregion
    }

    /// <summary>
    /// Class excption for a bad configuration of server or channels
    /// </summary>
    class IOChannelBadConfiguration : ApplicationException
    {
        /// <summary>
        /// Constructor
        /// </summary>
        public IOChannelBadConfiguration()
        {
        }
    }
}
