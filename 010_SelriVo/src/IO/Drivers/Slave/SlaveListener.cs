/*
 * Binds the TCP listening socket for an IOSlaveEngine and passes each accepted connection to the
 * engine's ListenerAcceptCompleted, which calls Listen again to keep accepting.
 */
using System;
using System.Collections.Generic;
using System.Net;
using System.Net.Sockets;
using SelriVo.IO.Drivers.Protocols;

namespace SelriVo.IO.Drivers.Slave
{
    class SlaveListener
    {
        public string ListenIP { get; private set; }
        public int ListenPort { get; private set; }
        public List<byte[]> IDRequests { get; private set; }
        

        private Socket m_socket;

        private IOSlaveEngine m_slaveengine;

        public SlaveListener(string listenHostName, int listenport, IOSlaveEngine slaveengine)
        { 
            ListenIP = listenHostName;
            m_slaveengine = slaveengine;

            // The host name always goes through DNS. The first IPv4 address is used, or loopback
            // if none is found; unlike Listener, there is no all-interfaces case.
            IPHostEntry listenhostentry = Dns.GetHostEntry(listenHostName);
            IPAddress iplisten = IPAddress.Loopback;
            for (int a = 0; a < listenhostentry.AddressList.Length; a++)
            {
                if (listenhostentry.AddressList[a].AddressFamily == AddressFamily.InterNetwork)
                {
                    iplisten = listenhostentry.AddressList[a];
                    break;
                }
            }

            ListenPort = listenport;
            IPEndPoint listenep = new IPEndPoint(iplisten, listenport);
            m_socket = new Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp);
            m_socket.Bind(listenep);
            m_socket.Listen(1000);        

            Listen();

        }

        internal void Listen()
        {
            m_socket.BeginAccept(new AsyncCallback(m_slaveengine.ListenerAcceptCompleted), m_socket);
        }

        internal void Close()
        {
            if (m_socket.Connected)
            {
                m_socket.Disconnect(false);
            }            
            
            // Closing completes any pending accept. Because the engine sets m_closing before
            // calling this, that callback then returns at once.
            m_socket.Close();
        }
    }
}
