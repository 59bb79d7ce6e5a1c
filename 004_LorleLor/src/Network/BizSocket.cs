/*
 * Runs a small TCP server. A background listen thread accepts clients, refuses any beyond three,
 * and gives each accepted client its own thread that reads the stream and raises the parent's
 * receive event with the bytes read. Finished clients mark themselves for deletion, and the
 * listener prunes those entries before counting on each accept. A shared static lock guards the
 * client list during pruning, counting and shutdown. Call StartListen before Stop, because Stop
 * joins the thread created there.
 */
using System;
using System.Collections;
using System.Net.Sockets;
using System.Threading;
using System.Net;

namespace LorleLor.Network
{
         
    public class BizSocket
    {
        public class SocketReceiveArgs : System.EventArgs
        {
            /// <summary>
            /// Holds exactly the bytes returned by one Read, trimmed to that length, not the whole
            /// 300-byte receive buffer.
            /// </summary>
            public readonly byte[] ReceivedBuffer;

            public readonly BizTCPClientSocket Socket;

            public SocketReceiveArgs(BizTCPClientSocket socket, byte[] receivedbuffer)
            {
                ReceivedBuffer = receivedbuffer;
                Socket = socket;
            }
        }

        /// <summary>
        /// Carries no data and serves for both connect and disconnect notifications.
        /// </summary>
        public class SocketConnectArgs : System.EventArgs
        {
            public SocketConnectArgs()
            {
            }
        }

        public delegate void SocketReceiveDelegate(SocketReceiveArgs e);

        public event SocketReceiveDelegate SocketReceive;

        public delegate void SocketConnectDelegate(SocketConnectArgs e);

        public event SocketConnectDelegate SocketConnect;

        public event SocketConnectDelegate SocketDisconnect;

        /// <summary>
        /// Polled by ListenThread's loop and set by Stop or by a SocketException from the listener.
        /// </summary>
        internal bool m_stopServer;
        /// <summary>
        /// StartListen starts a new thread only while this is false; ListenThread sets it on entry
        /// and clears it after its loop.
        /// </summary>
        private bool m_listening;
        private Thread m_listenthread;

        private ArrayList m_tcpClients;
        private TcpListener m_socketListenerServer;
        private const int MAX_CONNECTIONS = 3;
        /// <summary>
        /// Static, so this lock is shared by every BizSocket instance in the process.
        /// </summary>
        private static Object Semaphore = new Object();

        public BizSocket(String ipaddress, int port)
        {
            m_tcpClients = new ArrayList();
            m_stopServer = false;
            m_listening = false;

            m_socketListenerServer = new System.Net.Sockets.TcpListener(System.Net.IPAddress.Parse(ipaddress), port);
        }

        public void StartListen()
        {
            if (m_listening == false)
            {
                m_listenthread = new System.Threading.Thread(new System.Threading.ThreadStart(ListenThread));
                m_listenthread.Name = "LISTEN THREAD";

                // Reset so a server stopped earlier can listen again.
                m_stopServer = false;
                m_socketListenerServer.Start();
                m_listenthread.Start();
            }
        }

        /// <summary>
        /// Stopping the listener makes the blocking AcceptTcpClient throw, which lets the listen
        /// thread leave its loop; each thread gets 2.5 seconds before it is aborted.
        /// </summary>
        public void Stop()
        {
            StopAllClients();
            m_stopServer = true;
            m_socketListenerServer.Stop();
            m_listenthread.Join(2500);
            if (m_listenthread.IsAlive) m_listenthread.Abort();
        }

        private void StopAllClients()
        {
            Monitor.Enter(Semaphore);
            foreach (BizTCPClientSocket item in m_tcpClients)
            {
                // The flag is only checked between reads, so a client blocked in Read stays there
                // until data or a close arrives, or until the join times out and the thread is
                // aborted.
                item.m_stopClient = true;
                item.ClientThread.Join(2500);

                if (item.ClientThread.IsAlive) item.ClientThread.Abort();
                
            }
            m_tcpClients.Clear();
            Monitor.Exit(Semaphore);
        }

        /// <summary>
        /// Collects entries first because removing from an ArrayList while enumerating it with
        /// foreach throws.
        /// </summary>
        private void CancelUnusedClients()
        {
            Monitor.Enter(Semaphore);
            ArrayList toberemoved = new ArrayList();
            foreach (BizTCPClientSocket item in m_tcpClients)
            {
                if(item.m_todelete)
                {
                    toberemoved.Add(item);    
                }
            }
            foreach (BizTCPClientSocket item in toberemoved)
            {
                m_tcpClients.Remove(item);    
            }
            toberemoved.Clear();
            Monitor.Exit(Semaphore);
        }
       
        /// <summary>
        /// Runs on the calling client's thread, so handlers for different clients can run at the
        /// same time.
        /// </summary>
        internal void ThrowReceiveEvent(BizSocket.SocketReceiveArgs e)
        {
            if (SocketReceive != null)
            {
                SocketReceive(e);
            }
        }

        public void ListenThread()
        {
            m_listening = true;
                      
            while (m_stopServer == false)
            {   
                //WaitForConnection
                try
                {
                    TcpClient TcpClient = m_socketListenerServer.AcceptTcpClient();
                    // Pruning first frees slots held by disconnected clients: with three listed
                    // and one finished, the count is 2 and the new client is kept.
                    CancelUnusedClients();

                    Monitor.Enter(Semaphore);
                    int activeClients = m_tcpClients.Count;
                    Monitor.Exit(Semaphore);
                    if (activeClients >= MAX_CONNECTIONS)
                    {
                        TcpClient.Close();
                        continue;
                    }

                    BizTCPClientSocket newClient = new BizTCPClientSocket(this,TcpClient);

                    if (SocketConnect != null)
                        SocketConnect(new SocketConnectArgs());

                    Thread newClientThread = new Thread(new ThreadStart(newClient.RXTXThread));
                    // Uses the count before Add, so with two clients listed the new thread is
                    // named Socket 3; names can repeat after pruning.
                    newClientThread.Name = "Socket " + (m_tcpClients.Count+1).ToString();
                    newClient.ClientThread = newClientThread;

                    m_tcpClients.Add(newClient);
                    newClientThread.Start();
                }
                catch (SocketException)
                {
                    // Also the path taken on Stop, since stopping the listener makes the pending
                    // accept throw.
                    m_stopServer = true;
                    StopAllClients();
                }

            }

            m_listening = false;

            if (SocketDisconnect != null)
                SocketDisconnect(new SocketConnectArgs());
            
        }
       
    }

    public class BizTCPClientSocket
    {
        /// <summary>
        /// Raised on this client's thread after its stream closes, unlike the parent's
        /// SocketDisconnect, which fires only when listening ends.
        /// </summary>
        public event BizSocket.SocketConnectDelegate SocketDisconnect;

        private static Object Semaphore = new Object(); 
        
        /// <summary>
        /// Volatile because other threads write or read these flags while the client loop runs.
        /// </summary>
        internal volatile bool m_stopClient;
        internal volatile bool m_todelete;

        private BizSocket m_parent;
        private TcpClient m_client;
        private NetworkStream m_stream;

        public Thread ClientThread;

        public BizTCPClientSocket(BizSocket parent, TcpClient client)
        {
            m_client = client;
            m_parent = parent;
            m_todelete = false;
            ClientThread = null;
        }

        /// <summary>
        /// Writes synchronously on the caller's thread and swallows an IOException from a dropped
        /// connection; m_stream is assigned only once RXTXThread starts.
        /// </summary>
        public void SendData(byte[] txbuffer)
        {
            if (m_stopClient == false)
            {
                try
                {
                    m_stream.Write(txbuffer, 0, txbuffer.Length);
                }
                catch (System.IO.IOException)
                {
                }
            }
        }
        

        public void RXTXThread()
        {
           
            // One read returns at most 300 bytes, so a larger message arrives split over several
            // receive events.
            byte[] rxbuffer = new byte[300];

            m_stream = m_client.GetStream();            
            m_todelete = false;
            try
            {
            while ((m_stopClient == false))
            {
                try
                {
                    int bytesread;
                    bytesread = m_stream.Read(rxbuffer, 0, rxbuffer.Length);
                    // Read returns 0 when the peer closes the connection.
                    if (bytesread == 0)
                    {
                        // disconnessione
                        m_stopClient = true;
                        break;
                    }
                    byte[] received = new byte[bytesread];
                    Array.Copy(rxbuffer, received, bytesread);
                    m_parent.ThrowReceiveEvent(new BizSocket.SocketReceiveArgs(this, received));

                  
                    // Data arriving during this pause stays buffered in the socket and comes back
                    // on the next Read.
                    Thread.Sleep(20);
                }
                catch (SocketException)
                {
                    m_stopClient = true;

                }
                catch (System.IO.IOException)
                {
                    // disconnessione

                    m_stopClient = true;
    

                }
            }
            }
            finally
            {
                // Runs even if a receive handler throws an exception the loop does not catch.
                m_stream.Close();
            }
            // Lets the listener remove this entry on its next accept.
            m_todelete = true;
          

            if (this.SocketDisconnect != null)
                SocketDisconnect(new BizSocket.SocketConnectArgs());
                

        }

        

    }


}
