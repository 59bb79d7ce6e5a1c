/*
 * Drives a serial port as a channel and has the same connect, send and receive flow as the other
 * channel types. Connecting opens the port on a new thread, then signals an IOAsyncResult and
 * calls the saved callback. Sending and receiving run SerialPort.Write and Read through delegate
 * BeginInvoke. EndSend returns the length recorded when the send started. Faults go into
 * FaultError, which Connected checks before the port state. ModemChannel builds on this: it dials
 * with AT commands while connecting, keeps its own connected flag, checks carrier detect now and
 * then while sending, and overrides the disconnection thread to stop a dial in progress.
 */
using System;
using System.IO.Ports;

namespace SelriVo.IO.Drivers
{
    public class SerialChannel : Channel
    {
        /// <summary>
        /// Fault states take priority: after a host disconnect or an unavailable port, this reports
        /// false even if the port is still open.
        /// </summary>
        public override bool Connected
        {
            get
            {
                // Check Channel Errors.....
                if (FaultError == ChannelFaults.CHANNEL_DISCONNECTED_BYHOST)
                    return false;
                if (FaultError == ChannelFaults.CHANNEL_NOT_AVAILABLE)
                    return false;
                // Check if Connected
                return (m_port != null) && m_port.IsOpen;
            }
        }

        /// <summary>
        /// Saved by BeginConnect; the connection thread calls this callback once opening finishes,
        /// whether it worked or not.
        /// </summary>
        protected AsyncCallback m_connectcallback;
        protected object m_connectstate;

        protected AsyncCallback m_disconnectcallback;
        protected object m_disconnectstate;

        protected SerialPort m_port;

        /// <summary>
        /// The port name is lower-cased, so names that differ only in letter case give the same ID.
        /// </summary>
        internal override string UniqueID
        {
            get
            {
                return m_port.PortName.ToLower();
            }
        }

        /// <summary>
        /// Length of the last send, recorded in BeginSend. The write delegate returns nothing, so
        /// EndSend reports this value instead.
        /// </summary>
        int m_datasent;

        private delegate void WriteDelegate(byte[] buffer, int offset, int count);         //Write External Thread

        WriteDelegate m_writecaller;

        private delegate int ReadDelegate(byte[] buffer, int offset, int count);              //Delegate and external thread to read from com port
        ReadDelegate m_readcaller;

        /// <summary>
        /// Uses the same blacklist and timeout defaults as the other channel types. The read and
        /// write delegates are bound to this port's own Read and Write, so BeginInvoke runs the
        /// blocking calls away from the caller's thread.
        /// </summary>
        internal SerialChannel(string portName, int baudRate, int dataBits, System.IO.Ports.Parity parity, System.IO.Ports.StopBits stopBits, int readTimeout, int writeTimeout)
        {
            //Set common things
            BlackListMode = true;
            BlackListTryAgain = 20 * 1000;          //Let 20 seconds to retry
            BlackListResponses = 2;             //Enter in blacklist...          
            SpeedRatio = 1;
            ReceiveTimeout = 4000;              //By default wait 4 seconds for a answer

            TimeoutResponses = 1;   //By default enter blacklist at the first timeout

            m_port = new SerialPort(portName, baudRate, parity, dataBits, stopBits);
            m_port.ReadTimeout = readTimeout;
            m_port.WriteTimeout = writeTimeout;
            m_port.Handshake = Handshake.None;
            // DiscardNull keeps its default, false: Mono's SerialPort throws on setting it.
            m_port.ReadBufferSize = 4096;
            m_port.WriteBufferSize = 4096;
            m_port.RtsEnable = false;
            m_port.DtrEnable = false;
            m_writecaller = new WriteDelegate(m_port.Write);
            m_readcaller = new ReadDelegate(m_port.Read);            
        }

		/// <summary>
		/// Returns false only when no port object exists; the constructor always creates one.
		/// </summary>
		public bool SetTimeouts(int readTimeout, int writeTimeout) 
		{
			if(m_port!=null) {
				m_port.ReadTimeout = readTimeout;
				m_port.WriteTimeout = writeTimeout;
				return true;
			}
			return false;
		}

        public override string ToString()
        {
            if (m_port != null)
                return m_port.PortName + "," + m_port.BaudRate.ToString() + "," + m_port.DataBits.ToString() + "," + m_port.Parity.ToString() + "," + m_port.StopBits.ToString() + (Connected ? " Connected" : " Disconneted");
            else
                return "";
        }

        public override string GetChannelDescription()
        {
            if (m_port != null)
                return m_port.PortName;
            else
                return "";
        }

        /// <summary>
        /// Returns the IOAsyncResult at once. The port is opened on a dedicated thread, which
        /// receives the same result object so it can signal completion.
        /// </summary>
        public override IAsyncResult BeginConnect(AsyncCallback callback, object state)
        {
            IOAsyncResult ior = new IOAsyncResult(state);

            m_connectcallback = callback;
            m_connectstate = state;

            System.Threading.Thread connectcaller = new System.Threading.Thread(ConnectionThread);
            connectcaller.Start(ior);

            return ior;
        }

        /// <summary>
        /// On success it stamps ConnectionStart, counts a reconnection and clears the fault. Any
        /// exception from Open marks the channel as not available. The finally block sets the wait
        /// handle before calling the callback, so a callback that checks IsCompleted sees true.
        /// </summary>
        protected virtual void ConnectionThread(object ar)
        {            
            //Create new external thread to connect
            try
            {
                m_port.Open();
				Statistics.ConnectionStart = DateTime.Now;
				Statistics.Reconnections++;
                FaultError = ChannelFaults.NONE;
            }
            catch
            {                
				FaultError = ChannelFaults.CHANNEL_NOT_AVAILABLE;                
			}
            finally
            {
                (ar as IOAsyncResult).SignalCompletion();
                if (m_connectcallback != null)
                    m_connectcallback(ar as IOAsyncResult);
            }
        }

        /// <summary>
        /// Returns null without sending when the channel is not connected. Both port buffers are
        /// emptied first, so the next read does not see leftover bytes. The pause depends on speed:
        /// NONE yields with Sleep(0), FAST pauses 10+10 ms, MEDIUM 10+30 ms, and any other speed
        /// 10+150 ms. For example, MEDIUM blocks the caller for about 40 ms. Any exception marks
        /// the host as disconnected and returns null.
        /// </summary>
        public override IAsyncResult BeginSend(byte[] buffer, int len, AsyncCallback callback, object objectstate)
        {
            IAsyncResult connResult = null;
            try
            {
				if(Connected) {
                    Statistics.TotalDataSent+=len;
					m_datasent = len;
					m_port.DiscardInBuffer();
					m_port.DiscardOutBuffer();
					if(ChannelSpeed!=ChannelSpeeds.NONE)
						System.Threading.Thread.Sleep(10);
					connResult = m_writecaller.BeginInvoke(buffer, 0, len, callback, objectstate);
					if(ChannelSpeed==ChannelSpeeds.NONE)
						System.Threading.Thread.Sleep(0);
					else if(ChannelSpeed==ChannelSpeeds.FAST) {
						System.Threading.Thread.Sleep(10);
					}
					else if(ChannelSpeed==ChannelSpeeds.MEDIUM) {
						System.Threading.Thread.Sleep(30);
					} else {
						System.Threading.Thread.Sleep(150);
					}
				}
            }
            catch (Exception)
            {
                FaultError = ChannelFaults.CHANNEL_DISCONNECTED_BYHOST;
            }           
            return connResult;        
        }

        /// <summary>
        /// Starts a Read of up to len bytes at offset 0 on another thread; that read blocks for up
        /// to the port's ReadTimeout.
        /// </summary>
        public override IAsyncResult BeginReceive(byte[] buffer, int len, AsyncCallback callback, object objectstate)
        {            
            IAsyncResult connResult = null;
            try
            {
				if(Connected) {
					AlreadyReceiving = false;
					connResult = m_readcaller.BeginInvoke(buffer, 0, len, callback, objectstate);
					System.Threading.Thread.Sleep(5);
				}
            }
            catch (Exception)
            {
                FaultError = ChannelFaults.CHANNEL_DISCONNECTED_BYHOST;
            }           
            return connResult;       
        }

        /// <summary>
        /// Does not wait for the write and ignores res; it just returns the length stored by
        /// BeginSend.
        /// </summary>
        public override int EndSend(IAsyncResult res)
        {            
            return m_datasent;
        }

        /// <summary>
        /// EndInvoke rethrows whatever Read threw, for example a TimeoutException when no byte
        /// arrived within ReadTimeout. In that case the action being processed is forced to time
        /// out, and 0 is returned.
        /// </summary>
        public override int EndReceive(IAsyncResult res)
        {            
            try
            {
				AlreadyReceiving = false;
				return m_readcaller.EndInvoke(res);
            }
            catch
            {
				AlreadyReceiving = false;
                if (ProcessingAction != null)
                    ProcessingAction.ForceTimeout = true;
                return 0;
            }
        }

        //Desconecta del equipo...
        private delegate void DisconnectionThreadDelegate(Object state);

        /// <summary>
        /// Runs the virtual DisconnectionThread through a delegate, so ModemChannel's override is
        /// used for modems. The delegate's own machinery calls the callback when it finishes.
        /// </summary>
        public override IAsyncResult BeginDisconnect(AsyncCallback callback, object state)
        {
            // Create the delegate.
            DisconnectionThreadDelegate disconnectcaller = new DisconnectionThreadDelegate(DisconnectionThread);

            m_disconnectcallback = callback;
            m_disconnectstate = state;

            return disconnectcaller.BeginInvoke(state, callback, null);
        }

        /// <summary>
        /// The fault is cleared before Close. Only an IOException is caught here; any other
        /// exception comes back through the delegate's EndInvoke.
        /// </summary>
        protected virtual void DisconnectionThread(object state)
        {            
            try
            {
                FaultError = ChannelFaults.NONE;
                m_port.Close();
            }
            catch (System.IO.IOException)
            {
                FaultError = ChannelFaults.CHANNEL_NOT_AVAILABLE;
            }            
        }
    }

    public class ModemChannel : SerialChannel
    {        
        #region Constructors

        /// <summary>
        /// Reflects only the dial result: set when CONNECT is seen and cleared on disconnect.
        /// Unlike the base, it does not look at FaultError or whether the port is open.
        /// </summary>
        public override bool Connected
        {
            get
            {
                return m_connected;
            }
        }

        public override string ToString()
        {
            if (m_port != null)
                return m_number + "," + base.ToString();
            else
                return "";
        }

        string m_number;
        string m_modemSettings;

        internal ModemChannel(string number, string modemSettings, string portName, int baudRate, int dataBits, System.IO.Ports.Parity parity, System.IO.Ports.StopBits stopBits, int readTimeout, int writeTimeout)
            : base(portName, baudRate, dataBits, parity, stopBits, readTimeout, writeTimeout)
        {           
            m_connected = false;
            m_number = number;
            m_modemSettings = modemSettings;
        }        

        #endregion Constructors

        #region Connection Methods

        /// <summary>
        /// Shared between the dial loop on the connection thread and DisconnectionThread; clearing
        /// it ends the loop.
        /// </summary>
        bool m_connected;
        bool m_waitingdialconnection;

		/// <summary>
		/// Counts every send. On the 51st call it checks carrier detect. If the carrier is gone, it
		/// marks the host as disconnected and returns null without sending, and leaves the counter
		/// as it is, so the next call checks again. Otherwise the counter goes back to 0: calls
		/// 1-50 pass straight through, and the 51st is checked.
		/// </summary>
		public override IAsyncResult BeginSend(byte[] buffer, int len, AsyncCallback callback, object objectstate)
        {
            m_callsbeforeconnectiontest++;

            if (m_callsbeforeconnectiontest > 50)            
            {
				int oldReadtimeout = m_port.ReadTimeout;
                if (!m_port.CDHolding)
                {
                    FaultError = ChannelFaults.CHANNEL_DISCONNECTED_BYHOST;
                    return null;
                }
				m_port.ReadTimeout = oldReadtimeout;
                m_callsbeforeconnectiontest = 0;
            }

            return base.BeginSend(buffer, len, callback, objectstate);
        }

        int m_callsbeforeconnectiontest;

        /// <summary>
        /// Opens the port and sends ATE0 to turn echo off, then sends the optional settings string,
        /// then dials. Each step must succeed before the next one; a failed step records its own
        /// modem fault. The finally block restores the caller's ReadTimeout, signals the result,
        /// then calls the callback.
        /// </summary>
        protected override void ConnectionThread(object ar)
        {
			int oldReadtimeout = m_port.ReadTimeout;
			try
            {
                FaultError = ChannelFaults.NONE;
                m_port.Open();						
                // Drops any text already buffered, so it cannot come before the ATE0 reply.
                m_port.ReadExisting();                
                m_port.ReadTimeout = 5000;
                string modemconf = m_modemSettings;
                // EndsWith accepts text before the final OK, such as the echoed command.
                if (ReadModemResponseTo("ATE0").EndsWith("OK"))
                {
                    // An empty settings string skips this step. Otherwise the trimmed, upper-cased
                    // reply must be exactly OK.
                    if ((modemconf == "") || (ReadModemResponseTo(modemconf) == "OK"))
                    {                        
						//Try to connect
						m_port.WriteLine("ATD" + m_number + Environment.NewLine);
   					    m_waitingdialconnection = true;
					    string cmd = "";
					    // The dial loop gives up 60 seconds after the dial command is written.
					    DateTime dialend = DateTime.Now.AddSeconds(60);
						// Waits until the reply text contains CONNECT, NO CARRIER, BUSY, NO DIALTONE, NO ANSWER or ERROR,
						// until 60 s pass without one, or until DisconnectionThread clears the flag. Text accumulates in cmd
						// because a reply can arrive in pieces.
						while (m_waitingdialconnection)
						{
							try 
							{
								cmd += m_port.ReadExisting().Trim(new char[] { '\n', '\r' });                                
								// The keywords are tested on all text received so far, in this
								// order, so CONNECT wins if it appears. Every failure except BUSY
								// is reported as no carrier.
								if (cmd.ToUpper().Contains("CONNECT")) { m_waitingdialconnection = false; m_connected = true; }
								else if (cmd.ToUpper().Contains("NO CARRIER")) { m_waitingdialconnection = false; FaultError = ChannelFaults.CHANNEL_MODEM_NOCARRIER; }
								else if (cmd.ToUpper().Contains("BUSY")) { m_waitingdialconnection = false; FaultError = ChannelFaults.CHANNEL_MODEM_BUSY; }
								else if (cmd.ToUpper().Contains("NO DIALTONE") || cmd.ToUpper().Contains("NO ANSWER") || cmd.ToUpper().Contains("ERROR")) { m_waitingdialconnection = false; FaultError = ChannelFaults.CHANNEL_MODEM_NOCARRIER; }
								else if (DateTime.Now > dialend) { m_waitingdialconnection = false; FaultError = ChannelFaults.CHANNEL_MODEM_NOCARRIER; }
							}
							catch (System.TimeoutException) { }
						}
                    }
                    else
                        FaultError = ChannelFaults.CHANNEL_MODEM_BAD_SETTINGS;
                }
                else
                    FaultError = ChannelFaults.CHANNEL_MODEM_NOT_AVAILABLE;
            }
            catch (Exception)
            {                
				// Any exception, including one from Open, replaces the more specific modem fault
				// with not available.
				FaultError = ChannelFaults.CHANNEL_NOT_AVAILABLE;
			}
            finally
			{
				m_port.ReadTimeout = oldReadtimeout;
				(ar as IOAsyncResult).SignalCompletion();
                if (m_connectcallback != null)
                    m_connectcallback(ar as IOAsyncResult);
            }
        }

        /// <summary>
        /// Waits a fixed second and then takes whatever is buffered, since ReadExisting does not
        /// block. A reply slower than one second comes back partial or empty. The result is trimmed
        /// of CR and LF at both ends and upper-cased.
        /// </summary>
        private string ReadModemResponseTo(String atcommand)
        {            
            m_port.WriteLine(atcommand + Environment.NewLine);            
            System.Threading.Thread.Sleep(1000);
            return m_port.ReadExisting().Trim(new char[] { '\n', '\r' }).ToUpper();
        }

        /// <summary>
        /// Overrides the base method, so SerialChannel.BeginDisconnect runs this method for a
        /// modem channel.
        /// </summary>
        protected override void DisconnectionThread(object state)
        {
            try
            {
                // The dial flag is cleared before anything else, so a dial loop running on the
                // connection thread stops on its next pass.
                m_waitingdialconnection = false;
                m_connected = false;
                FaultError = ChannelFaults.NONE;
                m_port.Close();
            }
            catch (System.IO.IOException)
            {               
                FaultError = ChannelFaults.CHANNEL_NOT_AVAILABLE;                
            }
        }

        #endregion Connection Methods
    }
}
