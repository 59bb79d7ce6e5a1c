/*
 * Holds one I/O engine and the single channel opened from it, and exposes the reads, writes, flash
 * erases, EEPROM and register transfers that the program runs on PLCs and boards over serial, UDP
 * or TCP links. Open or OpenOnOtherSerial builds the channel from the matching App settings and
 * sets m_isopen. The PLC memory reads and writes check that flag before touching the link, while
 * the board EEPROM, register and erase calls go straight to the channel. Every channel call is
 * made under the shared m_syncro lock. Write-type calls turn a failed channel result into an
 * IOException through ConvertIOError; read-type calls return false instead. Chunked flash writes
 * and register exchanges staged through CPU RAM are built from these locked primitives and take
 * the lock once per step, while a separate proxy path routes memory access through a BoardProtocol
 * after ProxyOpen.
 */
#region

using System;
using System.Collections.Generic;
using System.Windows.Forms;
using LorleLor.IO;
using PLCSketch.UI;
using SelriVo.IO.Drivers;
using SelriVo.IO.Drivers.Protocols;
using DriverErrors = LorleLor.IO.DriverErrors;

#endregion

namespace PLCSketch
{
    /// <summary>
    /// Unless a method names a protocol itself, the protocol and protocol parameters for each call
    /// come from App.CurrentProject, looked up by the one-byte device code.
    /// </summary>
    public class Channel
    {
        /// <summary>
        /// Chooses which branch of Open builds the channel and which App settings
        /// ChannelDescription and ToString read; TCPIPReverseConnection waits for the device to
        /// connect through a dialog instead of dialing out.
        /// </summary>
        public enum ConnectionTypes
        {
            SerialConnection,
            UDPConnection,
            TCPIPConnection,
            TCPIPReverseConnection
        }

        /// <summary>
        /// Link speed the user picks in UIChannelsSettings, one for all links (None = as fast as
        /// the device answers).
        /// </summary>
        public enum ChannelSpeeds
        {
            None,
            Fast,
            Normal,
            Slow
        }

        /// <summary>
        /// Static, so one value is shared by every Channel instance rather than held per link.
        /// </summary>
        public static ChannelSpeeds ChannelSpeed = ChannelSpeeds.None;

        /// <summary>
        /// Set by ProxyOpen and cleared by ProxyClose; while it is null, ProxyReadMemory and
        /// ProxyWriteMemory return false without touching the link.
        /// </summary>
        private BoardProtocol m_proxyprotocol;
        /// <summary>
        /// Created in the constructor and disposed in Exit; every channel comes from it, and Close
        /// hands the channel back through RemoveChannel.
        /// </summary>
        private IOEngine m_ioengine;
        /// <summary>
        /// The last channel created. Close disconnects it but keeps the reference, so
        /// ChannelDescription still returns a description after closing.
        /// </summary>
        private IOChannel m_channel;
        /// <summary>
        /// Recorded when a channel is opened; Close reads it to decide whether the listener of a
        /// reverse connection must be stopped too.
        /// </summary>
        private ConnectionTypes m_typeofconnection;
        /// <summary>
        /// True only after Connect succeeded or the reverse-connect dialog returned OK. While it is
        /// true, Open and OpenOnOtherSerial return at once without rebuilding the channel.
        /// </summary>
        private bool m_isopen;
        private string m_port;
        public String Port { get { return m_port; } }
        public bool IsOpen
        {
            get { return m_isopen; }
        }

        /// <summary>
        /// One lock object for all channel operations, so requests made through these methods from
        /// different threads do not interleave within a single call.
        /// </summary>
        private object m_syncro = new object();

        public Channel()
        {
            m_port = "";
            // The engine exists from construction, so Open can be called straight away; no channel
            // exists until Open runs.
            m_ioengine = new IOEngine();    
        }

        /// <summary>
        /// Returns an empty string until a channel has been created. Otherwise the text is built
        /// from the current App settings for the type last opened, not read back from the channel,
        /// so it follows settings changed after opening.
        /// </summary>
        public string ChannelDescription()
        {
            if (m_channel != null)
            {
                switch (m_typeofconnection)
                {
                    case ConnectionTypes.TCPIPConnection:
                        return String.Format("Canale TCP {0}:{1}", App.TcpIpChannelSettings.Address, App.TcpIpChannelSettings.Port);
                    case ConnectionTypes.TCPIPReverseConnection:
                        return String.Format("Canale TCP {0}:{1}", App.TcpIpReverseChannelSettings.Address, App.TcpIpReverseChannelSettings.ListenPort);
                    case ConnectionTypes.UDPConnection:
                        return "Canale UDP";
                    case ConnectionTypes.SerialConnection:
                        return String.Format("Canale su Porta {0}", App.SerialChannelSettings.PortName);
                    default:
                        return m_channel.Name;
                }
            }
            else
            {
                return "";
            }
        }




        /// <summary>
        /// An overload taking a connection type, not an override of Object.ToString; it describes a
        /// type from the App settings whether or not a channel is open, and gives an empty string
        /// when the needed settings object is null.
        /// </summary>
        public string ToString(ConnectionTypes connectiontype)
        {
            switch (connectiontype)
            {
                case ConnectionTypes.TCPIPConnection:
                    if (App.TcpIpChannelSettings != null)
                    {
                        return String.Format("TCP {0}:{1}", App.TcpIpChannelSettings.Address, App.TcpIpChannelSettings.Port);
                    }
                    else
                    {
                        return "";
                    }

                case ConnectionTypes.TCPIPReverseConnection:
                    if (App.TcpIpReverseChannelSettings != null)
                    {
                        return String.Format("TCP {0}:{1}", App.TcpIpReverseChannelSettings.Address, App.TcpIpReverseChannelSettings.ListenPort);
                    }
                    else
                    {
                        return "";
                    }


                case ConnectionTypes.UDPConnection:
                    if (App.TcpIpChannelSettings != null)
                    {
                        return "UDP";
                    }
                    else
                    {
                        return "";
                    }

                case ConnectionTypes.SerialConnection:
                    if (App.SerialChannelSettings != null)
                    {
                        return App.SerialChannelSettings.PortName;
                    }
                    else
                    {
                        return "";
                    }

            }

            return "";
        }

        /// <summary>
        /// Disconnects the channel and disposes the engine. It neither takes m_syncro nor clears
        /// m_isopen, and nothing in this class creates a new engine afterwards, so this ends the
        /// instance's use.
        /// </summary>
        internal void Exit()
        {

            if (m_channel != null)
            {
                m_channel.Disconnect();
            }
            if (m_ioengine != null)
            {
                m_ioengine.Dispose();
            }
        }

        /// <summary>
        /// Same as the serial branch of Open, but the caller supplies the port name; baud rate,
        /// framing, timeouts and protocol parameters still come from App.SerialChannelSettings.
        /// </summary>
        public bool OpenOnOtherSerial(String portname)
        {
            lock (m_syncro)
            {
               
                if (m_isopen == false)
                {
                    m_typeofconnection = ConnectionTypes.SerialConnection;
                    m_channel = m_ioengine.CreateIOChannel(
            portname
            , App.SerialChannelSettings.BaudRate
            , App.SerialChannelSettings.DataBits
            , App.SerialChannelSettings.Parity
            , App.SerialChannelSettings.StopBits
            , App.SerialChannelSettings.ReadTimeout
            , App.SerialChannelSettings.WriteTimeout
            ); 

                    m_channel.Channel.SpeedRatio = App.SerialChannelSettings.SpeedRatio;
                    m_channel.Channel.ReceiveTimeout = App.SerialChannelSettings.ReceiveTimeout;
                    // Timeout responses are zeroed and blacklist mode switched off on every new
                    // channel, whatever the settings hold; the reverse TCP branch of Open sets two
                    // timeout responses instead.
                    m_channel.Channel.TimeoutResponses = 0;
                    m_channel.Channel.BlackListTryAgain = App.SerialChannelSettings.BlackListTryAgain;
                    m_channel.Channel.BlackListResponses = App.SerialChannelSettings.BlackListResponses;
                    m_channel.Channel.BlackListMode = false;
                    m_channel.Channel.ProtocolsParameters = App.SerialChannelSettings.ProtocolsParameters;
                    // Connect's result becomes the open flag, so a failed connect leaves the
                    // channel object in m_channel with IsOpen false, and the next call tries
                    // again.
                    m_isopen = m_channel.Connect();
                }

                return m_isopen;
            } //end lock
            
        }

        /// <summary>
        /// Builds the channel for the chosen type under the lock. If a channel is already open it
        /// returns true at once, and the requested type is ignored and not recorded.
        /// </summary>
        public bool Open(ConnectionTypes typeofconnection)
        {
            lock (m_syncro)
            {

                if (m_isopen == false)
                {
                    m_typeofconnection = typeofconnection;
                    switch (m_typeofconnection)
                    {
                        case ConnectionTypes.SerialConnection:
                            m_channel = m_ioengine.CreateIOChannel(

                                App.SerialChannelSettings.PortName
                                , App.SerialChannelSettings.BaudRate
                                , App.SerialChannelSettings.DataBits
                                , App.SerialChannelSettings.Parity
                                , App.SerialChannelSettings.StopBits
                                , App.SerialChannelSettings.ReadTimeout
                                , App.SerialChannelSettings.WriteTimeout

                                );

                            m_channel.Channel.SpeedRatio = App.SerialChannelSettings.SpeedRatio;
                            m_channel.Channel.ReceiveTimeout = App.SerialChannelSettings.ReceiveTimeout;
                            m_channel.Channel.TimeoutResponses = 0;
                            m_channel.Channel.BlackListTryAgain = App.SerialChannelSettings.BlackListTryAgain;
                            m_channel.Channel.BlackListResponses = App.SerialChannelSettings.BlackListResponses;
                            m_channel.Channel.BlackListMode = false;
                            m_channel.Channel.ProtocolsParameters = App.SerialChannelSettings.ProtocolsParameters;



                            break;

                        case ConnectionTypes.UDPConnection:
                            // One entry per PLC of the current project: the code in two hex
                            // digits, then IP address and port, separated by colons, so a PLC with
                            // code 10 starts its entry with 0A. An empty project gives an empty
                            // array.
                            List<String> addr = new List<string>();
                            foreach (PLC plc in App.CurrentProject.PLCs)
                            {
                                addr.Add(string.Format("{0:X2}:{1}:{2}", plc.Code, plc.IPAddress, plc.Port));
                            }
                            // The local end is localhost port 900, and the remote ends are the
                            // entries built above.
                            m_channel = m_ioengine.CreateIOChannel("localhost", 900, addr.ToArray());
                            m_channel.Channel.SpeedRatio = App.UDPChannelSettings.SpeedRatio;
                            m_channel.Channel.ReceiveTimeout = App.UDPChannelSettings.ReceiveTimeout;
                            m_channel.Channel.TimeoutResponses = 0;
                            m_channel.Channel.BlackListTryAgain = App.UDPChannelSettings.BlackListTryAgain;
                            m_channel.Channel.BlackListResponses = App.UDPChannelSettings.BlackListResponses;
                            m_channel.Channel.BlackListMode = false;
                            m_channel.Channel.ProtocolsParameters = App.UDPChannelSettings.ProtocolsParameters;
                            break;

                        case ConnectionTypes.TCPIPConnection:
                            m_channel = m_ioengine.CreateIOChannel(App.TcpIpChannelSettings.Address, App.TcpIpChannelSettings.Port);
                            m_channel.Channel.SpeedRatio = App.TcpIpChannelSettings.SpeedRatio;
                            m_channel.Channel.ReceiveTimeout = App.TcpIpChannelSettings.ReceiveTimeout;
                            m_channel.Channel.TimeoutResponses = 0;
                            m_channel.Channel.BlackListTryAgain = App.TcpIpChannelSettings.BlackListTryAgain;
                            m_channel.Channel.BlackListResponses = App.TcpIpChannelSettings.BlackListResponses;
                            m_channel.Channel.BlackListMode = false;
                            m_channel.Channel.ProtocolsParameters = App.TcpIpChannelSettings.ProtocolsParameters;
                            break;

                        case ConnectionTypes.TCPIPReverseConnection:
                            // The dialog has to run on the UI thread, so this lambda is marshalled
                            // there through Invoke; the dialog fills m_channel through its out
                            // parameter and reports the outcome in the ReturnFromAction object.
                            System.Action<ReturnFromAction> execute = a =>
                            {
                                UIWaitForConnect wait = new UIWaitForConnect(m_ioengine, out m_channel);
                                if (wait.ShowDialog() == DialogResult.OK)
                                {
                                    // Speed ratio is fixed at 1 with two timeout responses, while
                                    // timeout, blacklist and protocol values are taken from the
                                    // TCP client settings rather than the reverse settings.
                                    m_channel.Channel.SpeedRatio = 1;
                                    m_channel.Channel.ReceiveTimeout = App.TcpIpChannelSettings.ReceiveTimeout;
                                    m_channel.Channel.TimeoutResponses = 2;
                                    m_channel.Channel.BlackListTryAgain = App.TcpIpChannelSettings.BlackListTryAgain;
                                    m_channel.Channel.BlackListResponses = App.TcpIpChannelSettings.BlackListResponses;
                                    m_channel.Channel.BlackListMode = false;
                                    m_channel.Channel.ProtocolsParameters = App.TcpIpChannelSettings.ProtocolsParameters;
                                    a.ChannelOpen = true;

                                }
                                else
                                {
                                    a.ChannelOpen = false;
                                }
                            };

                            ReturnFromAction act = new ReturnFromAction();
                            // Invoke blocks until the dialog closes, and m_syncro stays held
                            // meanwhile, so every other channel call waits until the user answers.
                            App.MainForm.Invoke(execute, new object[] { act });
                            m_isopen = act.ChannelOpen;
                            // Returns before the shared Connect call below: for a reverse
                            // connection the dialog's OK result alone marks the channel open.
                            return act.ChannelOpen;
                    }
                    // Reached after the serial, UDP and direct TCP branches, which only build and
                    // configure the channel; the link is opened here.
                    m_isopen = m_channel.Connect();
                }

                return m_isopen;

            } //end lock

        }

        /// <summary>
        /// With no channel ever created it only clears the open flag. For a reverse connection the
        /// listener is also stopped before disconnecting, and the channel is then removed from the
        /// engine.
        /// </summary>
        public void Close()
        {
            lock (m_syncro)
            {

                if (m_channel != null)
                {
                    if (m_typeofconnection == ConnectionTypes.TCPIPReverseConnection)
                    {
                        m_ioengine.StopListener();
                    }
                    m_channel.Disconnect();
                    m_ioengine.RemoveChannel(m_channel);
                }
                m_isopen = false;

            } //end lock
   
        }

        /// <summary>
        /// Maps channel error codes to the driver codes carried by IOException. A checksum mismatch
        /// is reported as NoValidDataRead, and any code not listed falls to GenericalError.
        /// </summary>
        private DriverErrors ConvertIOError(IOChannel.IOChannelComunicationErrors code)
        {
            switch (code)
            {
                case IOChannel.IOChannelComunicationErrors.CheckSumMismatch:
                    return DriverErrors.NoValidDataRead;
                case IOChannel.IOChannelComunicationErrors.DataMismatch:
                    return DriverErrors.DataMismatch;
                case IOChannel.IOChannelComunicationErrors.DualFatalError:
                    return DriverErrors.NotHandledError;
                case IOChannel.IOChannelComunicationErrors.GeneralProtocolError:
                    return DriverErrors.ProtocolError;
                case IOChannel.IOChannelComunicationErrors.None:
                    return DriverErrors.Ok;
                case IOChannel.IOChannelComunicationErrors.WClosed:   
                    return DriverErrors.WCLOSED;
                default:
                    return DriverErrors.GenericalError;
            }
        }
        

        /// <summary>
        /// A liveness probe reading one byte at 0x100 with the PLC's own protocol; true means the
        /// device answered, the byte read is discarded, and a closed channel gives false without
        /// touching the link.
        /// </summary>
        public bool Ping(byte code)
        {
            lock (m_syncro)
            {
                if (m_isopen)
                {
                    IOChannel.IOChannelComunicationErrors error = IOChannel.IOChannelComunicationErrors.None;
                    byte[] buffer;
                    return m_channel.Read(App.CurrentProject.GetPlcProtocol(code),code, 0x100, 1, out buffer, out error);
                }
                else
                {
                    return false;
                }
            } //end lock
            
        }

        /// <summary>
        /// Reads with the PLC's protocol and protocol parameters into a temporary array, then
        /// copies into the caller's buffer only if it is large enough. A smaller buffer is left
        /// untouched though the method still returns true; with an 8-byte buffer and 4 bytes
        /// returned, only the first 4 change.
        /// </summary>
        public bool ReadMemory(byte code, int address, int bytes, ref byte[] buffer)
        {

            lock (m_syncro)
            {
                if (m_isopen)
                {
                    IOChannel.IOChannelComunicationErrors error = IOChannel.IOChannelComunicationErrors.None;
                    byte[] localbuffer;
                    bool read = m_channel.Read(App.CurrentProject.GetPlcProtocol(code),code, address, bytes,App.CurrentProject.GetPlcProtocolParameters(code), out localbuffer, out error);
                    if (read == true && localbuffer != null && buffer.Length >= localbuffer.Length)
                    {
                        Array.Copy(localbuffer, buffer, localbuffer.Length);
                    }
                    return read;
                }
                else
                {
                    return false;
                }
            } //end lock

        }

        /// <summary>
        /// Like ReadMemory, but reads constant memory with a protocol chosen by the caller and
        /// without protocol parameters.
        /// </summary>
        public bool ReadFlash(Protocols protocol, byte code, int address, int bytes, ref byte[] buffer)
        {

            lock (m_syncro)
            {
                if (m_isopen)
                {
                    IOChannel.IOChannelComunicationErrors error = IOChannel.IOChannelComunicationErrors.None;
                    byte[] localbuffer;
                    bool read = m_channel.ReadConstantMemory(protocol, code, address, bytes, out localbuffer, out error);
                    if (read == true && localbuffer != null && buffer.Length >= localbuffer.Length)
                    {
                        Array.Copy(localbuffer, buffer, localbuffer.Length);
                    }
                    return read;
                }
                else
                {
                    return false;
                }
            } //end lock

        }

        /// <summary>
        /// The caller chooses the protocol, and an empty parameter string is passed in place of the
        /// PLC's protocol parameters.
        /// </summary>
        public bool Read(Protocols protocol, byte code, int address, int ndata, ref byte[] buffer)
        {

            lock (m_syncro)
            {
                if (m_isopen)
                {
                    IOChannel.IOChannelComunicationErrors error = IOChannel.IOChannelComunicationErrors.None;
                    byte[] localbuffer = null;
                    bool read = m_channel.Read(protocol, code, address, ndata,"", out localbuffer, out error);
                    if (read == true && buffer.Length >= localbuffer.Length)
                    {
                        Array.Copy(localbuffer, buffer, localbuffer.Length);
                    }
                    return read;

                }
                else
                {
                    return false;
                }
            } //end lock

        }

        /// <summary>
        /// Writes with the PLC's protocol and parameters. A failed write and a closed channel both
        /// throw IOException, the latter with the code mapped from WClosed, so callers learn of
        /// failure only through exceptions.
        /// </summary>
        public void WriteRam(byte code, int address, byte[] buffer)
        {
            lock (m_syncro)
            {
                if (m_isopen)
                {
                    IOChannel.IOChannelComunicationErrors error =  IOChannel.IOChannelComunicationErrors.None;
                    if (m_channel.Write(App.CurrentProject.GetPlcProtocol(code), code, address, buffer,
                        App.CurrentProject.GetPlcProtocolParameters(code), out error) == false)
                    {
                        throw new IOException(ConvertIOError(error));
                    }
                }
                else
                {
                    throw new IOException(ConvertIOError(IOChannel.IOChannelComunicationErrors.WClosed));  
                }
            } //end lock
        }

        /// <summary>
        /// Differs from WriteRam only by passing an empty parameter string instead of the PLC's
        /// protocol parameters; WriteRegisterSSByCPUAtomic uses it for the payload block.
        /// </summary>
        public void WriteRamNoSlice(byte code, int address, byte[] buffer)
        {
            lock (m_syncro)
            {
                if (m_isopen)
                {
                    IOChannel.IOChannelComunicationErrors error = IOChannel.IOChannelComunicationErrors.None;
                    if (m_channel.Write(App.CurrentProject.GetPlcProtocol(code), code, address, buffer,
                        "", out error) == false)
                    {
                        throw new IOException(ConvertIOError(error));
                    }
                }
                else
                {
                    throw new IOException(ConvertIOError(IOChannel.IOChannelComunicationErrors.WClosed));
                }
            } //end lock
        }

        /// <summary>
        /// Sets the given bit when status is true and clears it when false, through the channel's
        /// WriteBit, with the same closed-channel and failure handling as WriteRam.
        /// </summary>
        public void SRBitMemory(byte code, int address, byte bit, bool status)
        {
            lock (m_syncro)
            {
                if (m_isopen)
                {
                    IOChannel.IOChannelComunicationErrors error = IOChannel.IOChannelComunicationErrors.None;
                    if (m_channel.WriteBit(App.CurrentProject.GetPlcProtocol(code), code, address, bit, status, out error) == false)
                    {
                        throw new IOException(ConvertIOError(error));
                    }
                }
                else
                {
                    throw new IOException(ConvertIOError(IOChannel.IOChannelComunicationErrors.WClosed));
                }
            } //end lock
        }

        /// <summary>
        /// Looks up the PLC's protocol and forwards to the overload that takes it.
        /// </summary>
        public void WriteFlash(byte code, int address, byte[] buffer)
        {
            WriteFlash(App.CurrentProject.GetPlcProtocol(code), code, address, buffer);
        }

        /// <summary>
        /// Looks up the PLC's protocol and forwards to the overload that takes it.
        /// </summary>
        public void WriteFlashExtended(byte code, int address, byte[] buffer)
        {
            WriteFlashExtended(App.CurrentProject.GetPlcProtocol(code), code, address, buffer);
        }

        /// <summary>
        /// In PLC RAM mode the data is first written with the plain Write, before the open check;
        /// the constant-memory write then follows in both modes. The whole buffer goes in a single
        /// call, where WriteFlash splits it into 64-byte pieces.
        /// </summary>
        public void WriteFlashExtended(Protocols protocol, byte code, int address, byte[] buffer)
        {
            IOChannel.IOChannelComunicationErrors error = IOChannel.IOChannelComunicationErrors.None;

            lock (m_syncro)
            {
                if (App.PLCRamMode)
                {
                    bool ramtry = m_channel.Write(protocol, code, address, buffer, out error);
                    if (ramtry == false)
                    {
                        throw new IOException(ConvertIOError(error));
                    }
                }

                if (m_isopen)
                {

                    bool result;
                    result = m_channel.WriteConstantMemory(protocol, code, address, buffer, out error);

                    if (result == false)
                    {
                        throw new IOException(ConvertIOError(error));
                    }
                }
                else
                {
                    throw new IOException(ConvertIOError(IOChannel.IOChannelComunicationErrors.WClosed));
                }
            } //end lock

        }


        /// <summary>
        /// Same RAM-mode pre-write as WriteFlashExtended, followed by the constant-memory write;
        /// failures at any step throw IOException.
        /// </summary>
        public void WriteFlash(Protocols protocol, byte code, int address, byte[] buffer)
        {
            IOChannel.IOChannelComunicationErrors error = IOChannel.IOChannelComunicationErrors.None;

            lock (m_syncro)
            {
                if (App.PLCRamMode == true)
                {
                    bool ramtry = m_channel.Write(protocol, code, address, buffer, out error);
                    if (ramtry == false)
                    {
                        throw new IOException(ConvertIOError(error));
                    }
                }

                if (m_isopen)
                {

                    bool result;
                    // Payloads over 64 bytes go out in 64-byte chunks at rising addresses; the
                    // last chunk holds what is left.
                    if (buffer.Length > 64)
                    {
                        int startlocaladdress = 0;
                        while (startlocaladdress < buffer.Length)
                        {
                            // For a 150-byte buffer this yields pieces of 64, 64 and 22 bytes,
                            // written at address, address+64 and address+128.
                            int lengthdatatowrite = Math.Min(64, buffer.Length - startlocaladdress);
                            byte[] localbuffer = new byte[lengthdatatowrite];
                            Array.Copy(buffer, startlocaladdress, localbuffer, 0, lengthdatatowrite);
                            result = m_channel.WriteConstantMemory(protocol, code, address + startlocaladdress, localbuffer, out error);
                            if (result == false)
                            {
                                throw new IOException(ConvertIOError(error));
                            }
                            else if (protocol != Protocols.P8000Universal)
                            {
                                // A 50 ms pause follows each successful piece except under
                                // P8000Universal; the first failing piece throws, leaving the
                                // pieces before it already written.
                                System.Threading.Thread.Sleep(50);
                            }
                            startlocaladdress = startlocaladdress + lengthdatatowrite;
                        }
                    }
                    else
                    {
                        // Buffers of 64 bytes or fewer go out in one call with no pause between
                        // pieces.
                        result = m_channel.WriteConstantMemory(protocol, code, address, buffer, out error);

                        if (result == false)
                        {
                            throw new IOException(ConvertIOError(error));
                        }
                    }
                }
                else
                {
                    throw new IOException(ConvertIOError(IOChannel.IOChannelComunicationErrors.WClosed));
                }
            } //end lock
            // A further 150 ms wait after the lock is released, reached only when every write
            // succeeded; other threads can use the channel during it.
            System.Threading.Thread.Sleep(150);
        }



        /// <summary>
        /// Does nothing in PLC RAM mode. Otherwise erases one page per channel call, taking the
        /// lock per page so other requests can run between pages, and waits 50 ms after each page;
        /// it does not check m_isopen.
        /// </summary>
        public void EraseFlash(byte code, int minpage, int numpages)
        {
            if (App.PLCRamMode == true) // non faccio il flash 
            {
                return;
            }

            

            byte[] readbackbuffer;

            IOChannel.IOChannelComunicationErrors error = IOChannel.IOChannelComunicationErrors.None;
            for (int i = 0; i < numpages; i++)
            {
                lock (m_syncro)
                {
                    // A failed erase is not fatal by itself: after 50 ms the page is read back and
                    // accepted if every byte is 0xFF.
                    bool result = m_channel.EraseConstantMemory(App.CurrentProject.GetPlcProtocol(code), code, minpage + i, 1, out error);
                    if (result == false)
                    {
                       System.Threading.Thread.Sleep(50);
                       // Page n is read back at byte address n*1024, so with minpage 2 the second
                       // page is checked over 3072 to 4095.
                       result = m_channel.Read(App.CurrentProject.GetPlcProtocol(code),code, (minpage + i) * 1024, 1024, out readbackbuffer, out error);
                       if (result == false)
                       {
                           throw new IOException(ConvertIOError(error));
                       }
                       else
                       {
                           for (int j = 0; j < 1024; j++)
                           {
                               if (readbackbuffer[j] != 255)
                               {
                                   // Any byte other than 0xFF means the page still holds data,
                                   // reported as ErrorInFlashProtection.
                                   throw new IOException(DriverErrors.ErrorInFlashProtection);
                               }
                           }
                       }



                    }
                }
                System.Threading.Thread.Sleep(50);
            }
        }

        /// <summary>
        /// Uses the fixed P1000 protocol to read one byte at address 0 and does not check m_isopen;
        /// any exception, including one raised when no channel exists, becomes false.
        /// </summary>
        public bool PingBoard(byte code)
        {
            lock (m_syncro)
            {
                try
                {
                    byte[] buffer;
                    IOChannel.IOChannelComunicationErrors error = IOChannel.IOChannelComunicationErrors.None;
                    return m_channel.Read(Protocols.P1000, code, 0, 1, out buffer, out error);
                }
                catch (Exception)
                {
                    return false;
                }
            } //end lock
        }

        /// <summary>
        /// Keeps only the low 16 bits of the address and ORs in 0x7FFF0000 before the SelriVo
        /// constant-memory write, so address 0x12345 is sent as 0x7FFF2345. It does not check
        /// m_isopen.
        /// </summary>
        public void WriteBoardEEPROM(byte code, UInt32 address, byte[] buffer)
        {
            lock (m_syncro)
            {
                IOChannel.IOChannelComunicationErrors error = IOChannel.IOChannelComunicationErrors.None;

                address = address & 0xFFFF;
                if (m_channel.WriteConstantMemory(Protocols.SelriVo, code, (int)address | 0x7FFF0000, buffer, out error) == false)
                {
                    throw new IOException(ConvertIOError(error));
                }

                // After 200 ms the same range is read back and compared byte by byte; a mismatch
                // throws a plain Exception, not an IOException, so handlers catching only
                // IOException let it pass.
                System.Threading.Thread.Sleep(200);

                byte[] readback;
                if (m_channel.ReadConstantMemory(Protocols.SelriVo, code, (int)address | 0x7FFF0000, buffer.Length, out readback, out error) == false)
                {
                    throw new IOException(ConvertIOError(error));
                }
                else
                {
                    for (int i = 0; i < buffer.Length; i++)
                    {
                        if (buffer[i] != readback[i])
                        {
                            throw new Exception();
                        }
                    }
                }
            } //end lock
        }

        /// <summary>
        /// Same write, wait and verify as WriteBoardEEPROM, but the masked address is ORed with
        /// 0x80 &lt;&lt; 24, which sets the sign bit of the int: 0x1234 is sent as 0x80001234, a
        /// negative value.
        /// </summary>
        public void WriteBoardMappedEEPROM(byte code, UInt32 address, byte[] buffer)
        {
            lock (m_syncro)
            {
                IOChannel.IOChannelComunicationErrors error = IOChannel.IOChannelComunicationErrors.None;

                address = address & 0xFFFF;
                if (m_channel.WriteConstantMemory(Protocols.SelriVo, code, (int)address | (0x80 << 24), buffer, out error) == false)
                {
                    throw new IOException(ConvertIOError(error));
                }

                System.Threading.Thread.Sleep(200);

                byte[] readback;
                if (m_channel.ReadConstantMemory(Protocols.SelriVo, code, (int)address | (0x80 << 24), buffer.Length, out readback, out error) == false)
                {
                    throw new IOException(ConvertIOError(error));
                }
                else
                {
                    for (int i = 0; i < buffer.Length; i++)
                    {
                        if (buffer[i] != readback[i])
                        {
                            throw new Exception();
                        }
                    }
                }
            } //end lock
        }

        /// <summary>
        /// With eeprom true the channel's register read gets register and offset separately. With
        /// false, the values are packed into one address with 0xFF in bits 16-23, offset in bits
        /// 8-15 and register below, so register 5 at offset 2 reads at 0xFF0205. The copy-back
        /// follows ReadMemory's size rule.
        /// </summary>
        public bool ReadRegister(byte code, int register, int offset, int bytes, ref byte[] buffer, bool eeprom = true)
        {
            lock (m_syncro)
            {
                if (m_isopen)
                {
                    IOChannel.IOChannelComunicationErrors error = IOChannel.IOChannelComunicationErrors.None;
                    byte[] localbuffer;
                    bool read = false;
                    
                    if (eeprom)
                    {
                        read = m_channel.ReadRegister(App.CurrentProject.GetPlcProtocol(code), code, register, offset,  bytes, out localbuffer, out error);
                    }
                    else
                    {
                        read = m_channel.Read(App.CurrentProject.GetPlcProtocol(code), code, register | (0xff << 16) | (offset << 8), bytes, out localbuffer, out error);
                    }

                    if (read == true && localbuffer != null && buffer.Length >= localbuffer.Length)
                    {
                        Array.Copy(localbuffer, buffer, localbuffer.Length);
                    }
                    return read;
                }
                else
                {
                    return false;
                }
            } //end lock
        }

        /// <summary>
        /// Requests under 32 bytes become one ReadRegister at offset 0. Larger ones loop once per
        /// 32 requested bytes, so 70 bytes give three reads, each result copied into the caller's
        /// buffer at the next 32-byte step; the first failed read returns false.
        /// </summary>
        public bool ReadRegisterSS(byte code, int register, int bytes, ref byte[] buffer,bool eeprom = true)
        {
            if (bytes < 32)
            {
                return ReadRegister(code, register, 0, bytes, ref buffer, eeprom);
            }
            int startaddressbuffer = 0;
            for (int i = 0; i < bytes; i += 32)
            {
                byte[] localbuffer = new byte[Math.Min(32, buffer.Length - startaddressbuffer)];

                if (ReadRegister(code, register, 0, bytes, ref localbuffer,eeprom) == false)
                {
                    return false;
                }
                Array.Copy(localbuffer, 0, buffer, startaddressbuffer, localbuffer.Length);
                startaddressbuffer += 32;
            }
            return true;
        }


        /// <summary>
        /// Runs a fixed setup sequence of RAM writes and bit changes on the CPU in the order shown,
        /// then reads back the eight bytes at 0xFF000F. Any failure is rethrown as a plain
        /// Exception carrying no driver error code.
        /// </summary>
        public void PrepareDDCCompactForBypass(byte cpucode)
        {
            try
            {
                WriteRam(cpucode, 0xFF0011, new byte[] { 0x5f}); //Number of In, Out 
                SRBitMemory(cpucode, 0xFF000B, 1, false); //TEST
                WriteRam(cpucode, 0xFF000F, new byte[] { 0, 0, 0, 0, 0, 0, 0, 0}); //Reset buffer
                WriteRam(cpucode, 0xFF001B, new byte[] { 2 }); //Filtro
                SRBitMemory(cpucode, 0xFF000B, 3, true); // Enable bit3 com

                byte[] test = new byte[8];
                ReadMemory(cpucode, 0xFF000F, 8, ref test);

            }
            catch
            {
                throw new Exception();
            }
        }


        /// <summary>
        /// Splits the buffer into 32-byte pieces and sends each through WriteRegisterSSByCPU with
        /// its byte position as offset, so 70 bytes go as 32 at offset 0, 32 at 32 and 6 at 64.
        /// </summary>
        public void WriteRegisterSSByCPULong(byte cpucode, byte boardcode, uint regaddress,uint offset, byte[] buffer)
        {
            uint localrecord = 32;
            uint localoffset = 0;
            while (localoffset < buffer.Length)
            {
                int length = (int)Math.Min(localrecord, buffer.Length - localoffset);
                byte[] localbuffer = new byte[length];
                Array.Copy(buffer, localoffset, localbuffer, 0, length);
                WriteRegisterSSByCPU(cpucode, boardcode, regaddress, localoffset, localbuffer);
                localoffset += localrecord;
            }
        }

        /// <summary>
        /// Buffers of up to 46 bytes go out in one atomic exchange; longer ones are sent in
        /// successive pieces of up to 46 bytes, each with its own offset.
        /// </summary>
        public void WriteRegisterSSByCPU(byte cpucode, byte boardcode, uint regaddress,uint offset ,byte[] buffer)
        {
            try
            {
                
                uint localrecord = 46;
                if (buffer.Length <= localrecord)
                {
                    WriteRegisterSSByCPUAtomic(cpucode, boardcode, regaddress, offset, buffer);
                }
                else
                {
                    uint localoffset = offset;
                    uint localaddress = 0;
                    byte[] localbuffer;
                    while (localaddress < buffer.Length)
                    {
                        localbuffer = new byte[Math.Min(localrecord, buffer.Length - localoffset)];
                        Array.Copy(buffer, localoffset, localbuffer, 0, localbuffer.Length);
                        WriteRegisterSSByCPUAtomic(cpucode, boardcode, regaddress, localoffset, localbuffer);
                        localoffset += localrecord;
                        localaddress += localrecord;
                    }
                }
            }
            catch (Exception err)
            {
                throw err;
            }
        }

        /// <summary>
        /// One write exchange staged through CPU RAM: clear the eight answer bytes, place the
        /// command block, place the payload, trigger, then read the answer. It takes no lock of its
        /// own, so calls from other threads can fall between these steps.
        /// </summary>
        public void WriteRegisterSSByCPUAtomic(byte cpucode, byte boardcode,uint regaddress,uint offset ,byte[] buffer)
        {
            //azzeramento presente di flag operativi
            //Azzeramento buffer dati
            WriteRam(cpucode, 0xFF000F, new byte[]{0x00,0x00,0x00,0x00,0x00,0x00,0x00,0x00});

            //Predisposizione indirizzi
            // Indirizzo boardcompleto
            // Indirizzo registro
            // Indirizzo offset
            // Tipo registro scrittura
            // Lunghezza dello scambio
            // Dati scambiati
            byte[] command = new byte[]{(byte)((boardcode<<1) | 0x0),(byte)(regaddress & 0xff),(byte)(offset & 0xff),0x10,(byte)buffer.Length,0x11,0,0,0,0,0,0,0,0,0};
            // The 15-byte block holds the board code shifted left with bit 0 clear (board 3 gives
            // 0x06), the register and offset low bytes, 0x10, the payload length as a byte, 0x11
            // and zero padding. Written at 0xFF000D it reaches 0xFF001B, overlapping the eight
            // bytes just cleared.
            WriteRam(cpucode, 0xFF000D, command);

            //Indirizzo cpu del buffer per lo scambio
            //Scrittura del buffer per lo scambio
            WriteRamNoSlice(cpucode, 0xFF1110,buffer);

            //Lancio del comando
            WriteRam(cpucode, 0xFF010F, new byte[] { 0x26 , 0x80});
            
            byte[] answer = new byte[8];
            // The outcome is judged from the third answer byte: for any board other than 0 it must
            // be 0xC2, or write_error is thrown; board 0 is never checked.
            ReadMemory(cpucode, 0xFF000F, 8, ref answer);
            if (boardcode != 0x00 && answer[2] != 0xc2)
            {
                throw new IOException((DriverErrors)ExceptionFlatter.DriverErrors.write_error);
            }
        }

        /// <summary>
        /// Three exchanges through the same RAM staging as the atomic write, each checked for 0xC2
        /// in the third answer byte unless the board code is 0. A failed check or any exception
        /// gives false; only after all three pass is the result read from 0xFF1110.
        /// </summary>
        public bool ReadRegisterSSByCPU(byte cpucode, byte boardcode,int regaddress,int offset, int bytes, ref byte[] buffer)
        {
            try
            {
                WriteRam(cpucode, 0xFF000F, new byte[] { 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00 });
                // First exchange: a six-byte request with the register low byte, the byte count,
                // the offset, 0xFF and two zeros, triggered with 0x26 0x80.
                WriteRam(cpucode, 0xFF000D, new byte[] { (byte)((boardcode<<1) | 0x0), 0x0f, 0x00, 0x10, 0x06, 0x11, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00 });
                WriteRam(cpucode, 0xFF1110, new byte[] { (byte)(regaddress & 0xff),(byte)(bytes & 0xff),(byte)offset, 0xff , 0x00, 0x00 });
                WriteRam(cpucode, 0xFF010F, new byte[] { 0x26, 0x80 });

                byte[] answer = new byte[8];
                ReadMemory(cpucode, 0xFF000F, 8, ref answer);
                if (boardcode != 0x00 && answer[2] != 0xc2)
                {
                    return false;
                }



                WriteRam(cpucode, 0xFF000F, new byte[] { 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00 });
                // Second exchange sends the single byte 0x5A; ReadRegisterSSByCPU2Step begins with
                // this same step.
                WriteRam(cpucode, 0xFF000D, new byte[] { (byte)((boardcode << 1) | 0x0), 0x10, 0x00, 0x10, 0x01, 0x11, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00 });
                WriteRam(cpucode, 0xFF1110, new byte[] { 0x5a});
                WriteRam(cpucode, 0xFF010F, new byte[] { 0x26, 0x80 });

                ReadMemory(cpucode, 0xFF000F, 8, ref answer);
                if (boardcode != 0x00 && answer[2] != 0xc2)
                {
                    return false;
                }

                WriteRam(cpucode, 0xFF000F, new byte[] { 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00 });
                // Third exchange sets bit 0 of the shifted board code (board 3 gives 0x07),
                // carries the requested byte count and is triggered with 0x22 0x80 instead of 0x26
                // 0x80.
                WriteRam(cpucode, 0xFF000D, new byte[] { (byte)((boardcode << 1) | 0x01), 0x00, 0x00, 0x10, (byte)bytes, 0x11, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00 });
                WriteRam(cpucode, 0xFF010F, new byte[] { 0x22, 0x80 });

                answer = new byte[8];
                ReadMemory(cpucode, 0xFF000F, 8, ref answer);
                if (boardcode != 0x00 && answer[2] != 0xc2)
                {
                    return false;
                }

                // The result is copied into the caller's buffer under ReadMemory's rule, so a
                // buffer shorter than the data stays unchanged.
                ReadMemory(cpucode, 0xFF1110, bytes, ref buffer);


                return true;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Runs only the second and third exchanges of ReadRegisterSSByCPU. Failed checks return
        /// false, but an exception is rethrown as a plain Exception instead of becoming false.
        /// </summary>
        public bool ReadRegisterSSByCPU2Step(byte cpucode, byte boardcode, int regaddress, int offset, int bytes, ref byte[] buffer)
        {
            try
            {
                byte[] answer = new byte[8];
                WriteRam(cpucode, 0xFF000F, new byte[] { 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00 });
                WriteRam(cpucode, 0xFF000D, new byte[] { (byte)((boardcode << 1) | 0x0), 0x10, 0x00, 0x10, 0x01, 0x11, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00 });
                WriteRam(cpucode, 0xFF1110, new byte[] { 0x5a });
                WriteRam(cpucode, 0xFF010F, new byte[] { 0x26, 0x80 });

                ReadMemory(cpucode, 0xFF000F, 8, ref answer);
                if (boardcode != 0x00 && answer[2] != 0xc2)
                {
                    return false;
                }

                WriteRam(cpucode, 0xFF000F, new byte[] { 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00 });
                WriteRam(cpucode, 0xFF000D, new byte[] { (byte)((boardcode << 1) | 0x01), 0x00, 0x00, 0x10, (byte)bytes, 0x11, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00 });
                WriteRam(cpucode, 0xFF010F, new byte[] { 0x22, 0x80 });

                answer = new byte[8];
                ReadMemory(cpucode, 0xFF000F, 8, ref answer);
                if (boardcode != 0x00 && answer[2] != 0xc2)
                {
                    return false;
                }

                ReadMemory(cpucode, 0xFF1110, bytes, ref buffer);
                return true;
            }
            catch
            {
                throw new Exception();
            }
        }

        /// <summary>
        /// Goes through App.Channel, not this instance. Under 32 bytes it makes one verified
        /// WriteRegister and pauses 1 s; otherwise it sends 32-byte pieces, each followed by 1 s,
        /// so 100 bytes take four pieces and at least four seconds.
        /// </summary>
        public void WriteRegisterSS(byte code, uint regaddress, byte[] buffer, bool eeprom = true)
        {
            if (buffer.Length < 32)
            {
                App.Channel.WriteRegister(code, regaddress, buffer, eeprom);
                System.Threading.Thread.Sleep(1000);
                return;
            }

            int localaddressinc, currentdatalength;
            int startregaddress = 0;
            int localregaddress = (int)regaddress;
            while (buffer.Length - startregaddress > 0)
            {
                currentdatalength = Math.Min(32, buffer.Length - startregaddress);
                // Subtraction binds before the shift, so the piece's byte position lands in bits
                // 16 and up; with regaddress 5 the second piece goes as 0x200005, which
                // WriteRegister splits into register 5 and offset 0x20.
                localaddressinc = localregaddress - (int)regaddress << 16;
                byte[] localbuffer = new byte[currentdatalength];
                Array.Copy(buffer, startregaddress, localbuffer, 0, currentdatalength);
                App.Channel.WriteRegister(code, (uint)localaddressinc | regaddress, localbuffer, eeprom);
                localregaddress += currentdatalength;
                startregaddress += currentdatalength;
                System.Threading.Thread.Sleep(1000);
            }
        }


        /// <summary>
        /// Same chunking with 64-byte pieces sent through WriteRegisterWithoutCheck, so no piece is
        /// read back; a buffer under 64 bytes goes through the verified WriteRegister with no pause
        /// after it.
        /// </summary>
        public void WriteRegisterSS64(byte code, uint regaddress, byte[] buffer, bool eeprom = true)
        {
            if (buffer.Length < 64)
            {
                App.Channel.WriteRegister(code, regaddress, buffer, eeprom);
                return;
            }

            int localaddressinc, currentdatalength;
            int startregaddress = 0;
            int localregaddress = (int)regaddress;
            while (buffer.Length - startregaddress > 0)
            {
                currentdatalength = Math.Min(64, buffer.Length - startregaddress);
                localaddressinc = localregaddress - (int)regaddress << 16;
                byte[] localbuffer = new byte[currentdatalength];
                Array.Copy(buffer, startregaddress, localbuffer, 0, currentdatalength);
                App.Channel.WriteRegisterWithoutCheck(code, (uint)localaddressinc | regaddress, localbuffer, eeprom);
                localregaddress += currentdatalength;
                startregaddress += currentdatalength;

                System.Threading.Thread.Sleep(1000);
            }
        }

        /// <summary>
        /// Splits the packed address: the low byte is the register and bits 16-23 the offset, while
        /// bits 8-15 and above 23 are dropped, so 0x200005 gives register 5 and offset 32. It does
        /// not check m_isopen.
        /// </summary>
        public void WriteRegister(byte code, uint address, byte[] buffer, bool eeprom = true)
        {
            lock (m_syncro)
            {
                IOChannel.IOChannelComunicationErrors error = IOChannel.IOChannelComunicationErrors.None;

                if (m_channel.WriteRegister(Protocols.SelriVo, code, ((int)address & 0xff), (((int)address & 0xffffff) >> 16),buffer,out error, true) == false)
                {
                    throw new IOException(ConvertIOError(error));
                }

                // After 200 ms the same register range is read back; any differing byte throws a
                // plain Exception rather than an IOException.
                System.Threading.Thread.Sleep(200);

                byte[] readback;
                if (m_channel.ReadRegister(Protocols.SelriVo, code, ((int)address & 0xff), (((int)address & 0xffffff) >> 16), buffer.Length, out readback, out error) == false)
                {
                    throw new IOException(ConvertIOError(error));
                }
                else
                {
                    for (int i = 0; i < buffer.Length; i++)
                    {
                        if (buffer[i] != readback[i])
                        {
                            throw new Exception();
                        }
                    }
                }
            } //end lock
        }

        /// <summary>
        /// The write half of WriteRegister, with the same address split but no pause and no
        /// read-back.
        /// </summary>
        public void WriteRegisterWithoutCheck(byte code, uint address, byte[] buffer, bool eeprom = true)
        {
            lock (m_syncro)
            {
                IOChannel.IOChannelComunicationErrors error = IOChannel.IOChannelComunicationErrors.None;

                if (m_channel.WriteRegister(Protocols.SelriVo, code, ((int)address & 0xff), (((int)address & 0xffffff) >> 16), buffer, out error, true) == false)
                {
                    throw new IOException(ConvertIOError(error));
                }
            } //end lock
        }

        /// <summary>
        /// Delegates to WriteBoardEEPROM, so the address is masked to 16 bits and ORed with
        /// 0x7FFF0000 before writing.
        /// </summary>
        public void WritePanelInternalEEPROM(byte code, UInt32 address, byte[] buffer)
        {
            WriteBoardEEPROM(code, address, buffer);
        }

        /// <summary>
        /// Unlike the board EEPROM writes, the address is sent as given, with no masking or high
        /// bits, with a 50 ms pause before the write and another before the verifying read-back.
        /// </summary>
        public void WritePanelExternalEEPROM(byte code, UInt32 address, byte[] buffer)
        {
            lock (m_syncro)
            {

                IOChannel.IOChannelComunicationErrors error = IOChannel.IOChannelComunicationErrors.None;

                System.Threading.Thread.Sleep(50);
                if (m_channel.WriteConstantMemory(Protocols.SelriVo, code, (int)address, buffer, out error) == false)
                {
                    throw new IOException(ConvertIOError(error));
                }

                System.Threading.Thread.Sleep(50);

                byte[] readback;
                if (m_channel.ReadConstantMemory(Protocols.SelriVo, code, (int)address, buffer.Length, out readback, out error) == false)
                {
                    throw new IOException(ConvertIOError(error));
                }
                else
                {
                    for (int i = 0; i < buffer.Length; i++)
                    {
                        if (buffer[i] != readback[i])
                        {
                            throw new Exception();
                        }
                    }
                }

            } //end lock
        }

        /// <summary>
        /// The ref buffer is passed to the channel as an out argument, so the caller's array is
        /// replaced by the channel's result rather than filled in place; a 5 ms pause follows every
        /// read.
        /// </summary>
        public bool ReadBoardEEPROM(byte code, UInt32 address, int bytes, ref byte[] buffer)
        {
            lock (m_syncro)
            {
                IOChannel.IOChannelComunicationErrors error = IOChannel.IOChannelComunicationErrors.None;
                bool read = m_channel.ReadConstantMemory(Protocols.SelriVo, code, (int)address | 0x7FFF0000, bytes, out buffer, out error);
                System.Threading.Thread.Sleep(5);
                return read;
            } //end lock

        }

        /// <summary>
        /// Like ReadBoardEEPROM but ORs in 0x80 &lt;&lt; 24, as WriteBoardMappedEEPROM does, and
        /// leaves the address unmasked.
        /// </summary>
        public bool ReadBoardMappedEEPROM(byte code, UInt32 address, int bytes, ref byte[] buffer)
        {
            lock (m_syncro)
            {
                IOChannel.IOChannelComunicationErrors error = IOChannel.IOChannelComunicationErrors.None;
                bool read = m_channel.ReadConstantMemory(Protocols.SelriVo, code, (int)address | (0x80 << 24), bytes, out buffer, out error);
                System.Threading.Thread.Sleep(5);
                return read;
            } //end lock

        }

        /// <summary>
        /// A plain SelriVo memory read with the same replacement of the caller's array and 5 ms
        /// pause.
        /// </summary>
        public bool ReadBoardMemory(byte code, int address, int bytes, ref byte[] buffer)
        {
            lock (m_syncro)
            {
                IOChannel.IOChannelComunicationErrors error = IOChannel.IOChannelComunicationErrors.None;
                bool read = m_channel.Read(Protocols.SelriVo, code, address, bytes, out buffer, out error);
                System.Threading.Thread.Sleep(5);
                return read;
            } //end lock

        }

        /// <summary>
        /// Returns the channel's result instead of throwing, unlike WriteRam, and always uses the
        /// SelriVo protocol rather than the PLC's.
        /// </summary>
        public bool WriteBoardRam(byte code, int address, byte[] buffer)
        {
            lock (m_syncro)
            {
                IOChannel.IOChannelComunicationErrors error = IOChannel.IOChannelComunicationErrors.None;
                return m_channel.Write(Protocols.SelriVo, code, address, buffer, out error);
            } //end lock
        }




        #region PROXY

        /// <summary>
        /// local selects I2CBoardProtocol, otherwise RS485BoardProtocol, both bound to the CPU
        /// code; the result of SetCPUAsProxy is returned and the protocol object is kept even when
        /// that result is false.
        /// </summary>
        public bool ProxyOpen(bool local, byte cpucode)
        {
            if (local == true)
            {
                m_proxyprotocol = new I2CBoardProtocol(cpucode);
            }
            else
            {
                m_proxyprotocol = new RS485BoardProtocol(cpucode);
            }
            return m_proxyprotocol.SetCPUAsProxy();
        }

        /// <summary>
        /// Requires a prior ProxyOpen, since m_proxyprotocol is used without a null check;
        /// afterwards proxy reads and writes return false until ProxyOpen runs again.
        /// </summary>
        public bool ProxyClose(bool local, byte cpucode)
        {
            bool reset;
            reset = m_proxyprotocol.ResetCPUAsProxy();
            m_proxyprotocol = null;
            return reset;
        }

        /// <summary>
        /// Returns false when no proxy is open; otherwise the BoardProtocol performs the transfer
        /// under m_syncro, so proxy transfers and direct channel calls run one at a time.
        /// </summary>
        public bool ProxyReadMemory(byte code, int address, int bytes, ref byte[] buffer, bool addressable)
        {
            if (m_proxyprotocol == null)
            {
                return false;
            }

            lock (m_syncro)
            {
                try
                {
                    return m_proxyprotocol.ReadMemory(code, address, bytes, ref buffer, addressable);
                }
                catch (Exception err)
                {
                    throw err;
                }
            } //end lock
        }


        /// <summary>
        /// Same guard and locking as ProxyReadMemory, with the transfer done by the BoardProtocol's
        /// WriteMemory.
        /// </summary>
        public bool ProxyWriteMemory(byte code, int address, int bytes, byte[] buffer, bool addressable)
        {
            if (m_proxyprotocol == null)
            {
                return false;
            }

            lock (m_syncro)
            {
                try
                {
                    return m_proxyprotocol.WriteMemory(code, address, bytes, buffer, addressable);
                }
                catch (Exception err)
                {
                    throw err;
                }
            } //end lock

        }





        #endregion



    }


}
