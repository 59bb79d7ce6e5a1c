/*
 * Wraps a Socket for stream channels. Begin and End Send and Receive pass straight through to the
 * socket's async methods. Socket failures become CHANNEL_DISCONNECTED_BYHOST, and the last socket
 * error code is kept. Connected needs no fault, a socket, and a connected socket. TCPServerChannel
 * resolves its host to an IPv4 address and starts an outgoing connection; the inherited EndConnect
 * completes it. GetUniqueID builds the keys channels are identified by.
 */
using System;
using System.Net;
using System.Net.Sockets;
using System.IO;

namespace SelriVo.IO.Drivers
{
    public class TCPChannel : Channel
    {
        protected Socket m_socket=null;
        protected int m_socketerrorCode;

        internal int SocketLastErrorCode
        {
            get {return m_socketerrorCode;}
        }

        /// <summary>
        /// Adds the ID bytes as hex pairs joined by dashes. Example: ("plc", 502, {0x01, 0xAB})
        /// gives "plc:502:01-AB", and a null ID gives "plc:502:NOID".
        /// </summary>
        internal static string GetUniqueID(string IPListener, int portListener, byte[] IDMatchResponse)
        {
            if (IDMatchResponse != null)
                return IPListener.ToString() + ":" + portListener.ToString() + ":" + System.BitConverter.ToString(IDMatchResponse);
            else                
                return IPListener.ToString() + ":" + portListener.ToString()+":NOID";
        }

        /// <summary>
        /// Has no third part, so its key never equals the null-ID form of the other overload.
        /// </summary>
        internal static string GetUniqueID(string IPListener, int portListener)
        {           
            return IPListener.ToString() + ":" + portListener.ToString();
        }

        public override bool Connected
        {
			get
			{
                return ((FaultError == ChannelFaults.NONE) && (m_socket != null) && m_socket.Connected);
			}
		}
        #region  Channel communication Methods, metods to receiving and sending data

        /// <summary>
        /// Counts the bytes as sent before the socket call starts. Only a SocketException is
        /// caught. The result is null when the channel is not connected or the call failed.
        /// </summary>
        public override IAsyncResult BeginSend(byte[] buffer, int len, AsyncCallback callback, object objectstate)
        {
			IAsyncResult connResult = null;
			try 
			{
				if(Connected) {
                    Statistics.TotalDataSent += len;
					connResult = m_socket.BeginSend(buffer, 0, len, 0, callback, objectstate);
				}
			} 
			catch(SocketException ex)
			{
                FaultError = ChannelFaults.CHANNEL_DISCONNECTED_BYHOST;
                m_socketerrorCode = ex.ErrorCode;
                // Prints the error code in hex and in decimal; for example, 10054 prints "2746
                // (10054)".
                Console.WriteLine("{0:X} ({0})", ex.ErrorCode);
			}
			return connResult;
		}

		public override IAsyncResult BeginReceive(byte[] buffer, int len, AsyncCallback callback, object objectstate)
        {
            IAsyncResult connResult = null;

			try 
			{
				if(Connected) {
					// Stays true while a receive is pending; EndReceive clears it on both paths.
					AlreadyReceiving = true;
					connResult = m_socket.BeginReceive(buffer, 0, len, 0, callback, objectstate);
				}
			} 
			catch(SocketException ex)
			{
                FaultError = ChannelFaults.CHANNEL_DISCONNECTED_BYHOST;
                m_socketerrorCode = ex.ErrorCode;
                Console.WriteLine("{0:X} ({0})", ex.ErrorCode);
			}
			return connResult;
		}

		/// <summary>
		/// Any exception is treated as a lost host and returns 0 bytes.
		/// </summary>
		public override int EndSend(IAsyncResult res)
		{
			try 
			{
				return m_socket.EndSend(res);
			}
			catch 
			{				
				FaultError = ChannelFaults.CHANNEL_DISCONNECTED_BYHOST;
				return 0;
			}
		}

		/// <summary>
		/// A return of 0 means either a closed connection or a failure; only FaultError tells them
		/// apart.
		/// </summary>
		public override int EndReceive(IAsyncResult res)
		{
			try 
			{
				AlreadyReceiving = false;
				return m_socket.EndReceive(res);
			}
			catch
			{
				AlreadyReceiving = false;
				FaultError = ChannelFaults.CHANNEL_DISCONNECTED_BYHOST;
				return 0;
			}
		}
        #endregion Channel communication Methods, metods to receiving and sending data

        #region Connection and Disconnection Methods

		/// <summary>
		/// ConnectionStart is stamped before EndConnect, so it is set even when the connect fails.
		/// Failures are swallowed, and Connected then reports the socket's own state.
		/// </summary>
		public override void EndConnect(IAsyncResult res)
		{			
			try 
			{
                Statistics.ConnectionStart = DateTime.Now;
				m_socket.EndConnect(res);
			} 
			catch
			{
				//Do nothing!
			}			
		}

        /// <summary>
        /// Passing false means the socket is not kept for reuse. The method returns null, and
        /// records a cannot-disconnect fault, when the call throws.
        /// </summary>
        public override IAsyncResult BeginDisconnect(AsyncCallback callback, object objectstate)
        {
			IAsyncResult disconnResult = null;
			try 
			{
                disconnResult = m_socket.BeginDisconnect(false, callback, objectstate);
			} 
			catch
			{
				FaultError = ChannelFaults.CHANNEL_CANNOTDISCONNECT;
			}
            return disconnResult;
        }

        public override void EndDisconnect(IAsyncResult res)
        {
			try 
			{
				m_socket.EndDisconnect(res);
			} 
			catch
			{
				FaultError = ChannelFaults.CHANNEL_DISCONNECTED_BYHOST;
			}
        }
        #endregion Connection and Disconnection Methods
    }

    /// <summary>
    /// A channel that makes its own outgoing TCP connection to a fixed host and port.
    /// </summary>
    public class TCPServerChannel : TCPChannel
    {
		string m_hostname;
		int m_port;
		public TCPServerChannel(string hostName, int port)
		{
            //Set common things
            BlackListMode = true;
			BlackListTryAgain = 20 * 1000;          //Let 20 seconds to retry
			BlackListResponses = 2;             //Enter in blacklist...          
			SpeedRatio = 1;
			ReceiveTimeout = 4000;              //By default wait 4 seconds for a answer

			TimeoutResponses = 1;   //By default enter blacklist at the first timeout

			m_hostname = hostName;
			m_port = port;
		}

        internal override string UniqueID
        {
            get { return GetUniqueID(m_hostname, m_port); }
        }

        public override string ToString()
        {
            return m_hostname+","+ m_port.ToString() + (Connected ? " Connected" : " Disconneted");
        }

        public override string GetChannelDescription()
        {
            return m_hostname + "," + m_port.ToString();
        }

        #region Methods

        /// <summary>
        /// A literal IP is used as is; otherwise the first IPv4 address from DNS is used. If the
        /// lookup throws, the name is parsed once more, and failures are only logged. Each call
        /// makes a new socket, counts a reconnection and clears the fault. With no address, it
        /// reports failure through PerformConnectionCompleted with CHANNEL_NOT_AVAILABLE and
        /// returns null without using the callback.
        /// </summary>
        public override IAsyncResult BeginConnect(AsyncCallback callback, object state)
        {            
            IPAddress ipAddress = null;
            try
            {
                if (!IPAddress.TryParse(m_hostname, out ipAddress))
                {
                    IPHostEntry hostentry = Dns.GetHostEntry(m_hostname);
                    for (int i = 0; i < hostentry.AddressList.Length; i++)
                    {
                        if (hostentry.AddressList[i].AddressFamily == AddressFamily.InterNetwork)
                        {
                            ipAddress = hostentry.AddressList[i];
                            break;
                        }
                    }
                }
            }
            catch (Exception)
            {
                try
                {
                    Console.WriteLine("DNS doesn't exist");
                    ipAddress = IPAddress.Parse(m_hostname);
                }
                catch (Exception)
                {
                    Console.WriteLine("Address is not a IP");
                }
            }

            if (ipAddress != null)
            {
                IPEndPoint remoteEP = new IPEndPoint(ipAddress, m_port);
                m_socket = new Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp);
                Statistics.Reconnections++;
                m_socket.ReceiveTimeout = 5000;
                FaultError = ChannelFaults.NONE;
                return m_socket.BeginConnect(remoteEP, callback, state);
            }
            else
            {
                PerformConnectionCompleted(false, ChannelFaults.CHANNEL_NOT_AVAILABLE);
                return null;
            }
        }
    }
    #endregion
}
