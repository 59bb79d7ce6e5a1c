/*
 * A channel for a socket that is accepted elsewhere and handed in through SetSocket; it never
 * connects on its own. Its key includes the optional ID bytes, so several clients on one listener
 * stay apart. Marking the host as disconnected closes and drops the socket.
 */
using System;
using System.Net.Sockets;

namespace SelriVo.IO.Drivers
{
    public class TCPClientChannel : TCPChannel
    {
		string m_IPListener;
        int m_portListener;
        byte[] m_IDMatchResponse;

        /// <summary>
        /// Setting CHANNEL_DISCONNECTED_BYHOST closes the socket and nulls it, so Connected stays
        /// false until SetSocket runs again; errors from Close are ignored.
        /// </summary>
        public override ChannelFaults FaultError
        {
            get
            {
                return base.FaultError;
            }
            protected set
            {
                base.FaultError = value;
                if (value == ChannelFaults.CHANNEL_DISCONNECTED_BYHOST)
                {
                    try
                    {
                        m_socket.Close();
                    }
                    catch
                    {
                    }
                    finally
                    {
                        m_socket = null;
                    }
                }
            }
        }

        internal override string UniqueID
        {
            get
            {
                return GetUniqueID(m_IPListener, m_portListener, m_IDMatchResponse);
            }
        }

		internal TCPClientChannel(string IPListener, int portListener, byte[] IDmatchresponse)
        {
            //Set common things
            BlackListMode = true;
            BlackListTryAgain = 20 * 1000;          //Let 20 seconds to retry
            BlackListResponses = 2;             //Enter in blacklist...          
            SpeedRatio = 1;
            ReceiveTimeout = 4000;              //By default wait 4 seconds for a answer
            TimeoutResponses = 1;   //By default enter blacklist at the first timeout

            m_IPListener = IPListener;
            m_portListener = portListener;            
            m_IDMatchResponse = IDmatchresponse;
        }
        /// <summary>
        /// The socket is stored before the fault is cleared, so the clear does not close this new
        /// socket.
        /// </summary>
        internal void SetSocket(Socket socket)
        {
            Statistics.ConnectionStart = DateTime.Now;
            m_socket = socket;
            FaultError = ChannelFaults.NONE;
            Statistics.Reconnections++;
        }

        /// <summary>
        /// Closes the socket but keeps the reference; the inherited Connected then reports false
        /// once the socket is no longer connected.
        /// </summary>
        internal void StopSocket()
        {
            if (m_socket != null)
            {                
                m_socket.Close();                
            }
        }
	}
}
