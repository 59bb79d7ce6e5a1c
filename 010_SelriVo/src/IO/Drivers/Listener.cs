/*
 * Opens a TCP listening socket on behalf of a ChannelsServer and hands each accepted connection to
 * that server's ListenerAcceptCompleted. The constructor turns the host name into an IPv4 address,
 * binds with a backlog of 1000 and starts the first accept at once.
 */
using System;
using System.Collections.Generic;
using System.Net;
using System.Net.Sockets;

namespace SelriVo.IO.Drivers
{
    class Listener
    {
        public string ListenIP { get; private set; }
        public int ListenPort { get; private set; }
        public List<byte[]> IDRequests { get; private set; }
        public bool RecognizeAnyPlant { get; private set; }
        /// <summary>
        /// RecognitionTimeout defaults to 5000. This class only stores it, along with IDRequests
        /// and RecognizeAnyPlant.
        /// </summary>
        public int RecognitionTimeout { get; set; }

        private Socket m_socket;

        private ChannelsServer m_channelsmanager;

        public Listener(ChannelsServer channelsmanager, string listenHostName, int listenport, bool recognizeAnyPlant, List<byte[]> IDrequests)
        {
            m_channelsmanager = channelsmanager;
            IDRequests = IDrequests;
            ListenIP = listenHostName;
            RecognitionTimeout = 5000;
            RecognizeAnyPlant = recognizeAnyPlant;

            // An empty host binds to all interfaces, and an IP literal is used as given. Any other
            // name is resolved by DNS and its first IPv4 address is taken; if DNS returns none,
            // iplisten stays null and the IPEndPoint constructor throws.
            IPAddress iplisten = null;
            if (listenHostName != "")
            {
                if (!IPAddress.TryParse(listenHostName, out iplisten))
                {
                    IPHostEntry listenhostentry = Dns.GetHostEntry(listenHostName);
                    for (int a = 0; a < listenhostentry.AddressList.Length; a++)
                    {
                        if (listenhostentry.AddressList[a].AddressFamily == AddressFamily.InterNetwork)
                        {
                            iplisten = listenhostentry.AddressList[a];
                            break;
                        }
                    }
                }
            }
            else
            {
                iplisten = IPAddress.Any;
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
            // BeginAccept takes a single connection, so Listen has to be called again for each
            // further client.
            m_socket.BeginAccept(new AsyncCallback(m_channelsmanager.ListenerAcceptCompleted), m_socket);
        }

        internal void Stop()
        {
            if (m_socket != null)
                m_socket.Close();
        }
    }
}
