using System.Collections.Generic;
using SelriVo.IO.Drivers.Slave;
using Scada.Server.Configuration;
using SelriVo.IO.OPCNet;
using SelriVo.IO.Drivers;
using SelriVo.IO.Drivers.Protocols;
using System.Net.Sockets;
using System.Diagnostics;

namespace Scada.Server.Services
{
    /// <summary>
    /// Modbus slave service allow to export opc data through modbus protocol, for more details see SelriVo slave driver modbus
    /// </summary>
    internal class ModbusSlaveService
    {
        List<IOSlaveEngineContainer> m_slaveengines;

        internal ModbusSlaveService()
        {
            m_slaveengines = new List<IOSlaveEngineContainer>();
        }

        /// <summary>
        /// Allocate modbus slaves connection model is the n multipoint 1 master listen, service dispatch data using OPC protocol.
        /// </summary>
        internal ModbusSlaveService(ModbusSlaveServiceConfiguration config, OPCNetServer server)
        {
            // One engine is created per configured slave, and each one starts listening inside
            // this constructor.
            m_slaveengines = new List<IOSlaveEngineContainer>();
            foreach (ModbusSlaveConfiguration mscfg in config.Slaves)
            {
                IOSlaveEngineContainer engineContainer = new IOSlaveEngineContainer();
                IOSlaveEngine engine = new IOSlaveEngine();
                engineContainer.Engine = engine;
                // GetChannel may return null. Requests on an engine without a channel are never
                // completed by this service.
                engineContainer.Channel = server.GetChannel(mscfg.DefaultChannel);
                engineContainer.ProtocolConversion = mscfg.ProtocolConversion;
                m_slaveengines.Add(engineContainer);
                engine.MessageTimeout = mscfg.MessageTimeout;
                engine.MaxMasters = mscfg.MaxMasters;
                // Masters speak Modbus TCP to the gateway, except with RTU-to-TCP conversion.
                engine.Protocol = mscfg.ProtocolConversion == ModbusSlaveConfiguration.ProtocolConversions.RTUTOTCP ? Protocols.ModbusRTU : Protocols.ModbusTCP;
                engine.ClientConnected += new IOSlaveEngine.ClientConnectedDelegate(engine_ClientConnected);
                engine.ClientDisconnected += new IOSlaveEngine.ClientDisconnectedDelegate(engine_ClientDisconnected);
                engine.ProtocolRequest += new IOSlaveEngine.ProtocolRequestDelegate(engine_ProtocolRequest);
                // Handlers are attached before StartListener so that the first connections and
                // requests are already handled.
                engine.StartListener(mscfg.Address, mscfg.ListenPort);
            }
        }

        /// <summary>
        /// Close slaves services, kill associated threads
        /// </summary>
        public void Close()
        {
            lock (this)
            {
                foreach (IOSlaveEngineContainer ec in m_slaveengines)
                {
                    ec.Engine.Close();
                }
            }
        }

        /// <summary>
        /// Reads requested data, send modbus, requested OPC, convert OPC
        /// </summary>
        void engine_ProtocolRequest(object sender, IOSlaveEngine.ProtocolRequestEventArgs e)
        {
            IOSlaveEngineContainer engine = null;
            // This uses the same lock as Close to find the container whose engine raised the
            // request.
            lock (this)
            {
                foreach (IOSlaveEngineContainer ec in m_slaveengines)
                {
                    if (ec.Engine == sender)
                    {
                        engine = ec;
                        break;
                    }
                }
            }
            if (engine != null)
            {
                // Requests addressed to node 250 are neither read nor completed here.
                if (e.Request.Node != 250)
                {
                    if (engine.Channel != null)
                    {
                        byte[] data = null;
                        IOChannel.IOChannelComunicationErrors error = IOChannel.IOChannelComunicationErrors.NoErrors;

                        // Exceptions from Read are reported to the master as InvalidRequest.
                        bool readFailed = false;
                        try
                        {
                            // With None, the request's own protocol is used. TCPTORTU reads with
                            // ModbusRTU and RTUTOTCP reads with ModbusTCP. Any other value
                            // performs no read.
                            if (engine.ProtocolConversion == ModbusSlaveConfiguration.ProtocolConversions.None)
                            {
                                /* Native connection */
                                engine.Channel.Read(e.Request.Protocol, (int)e.Request.Node, (int)e.Request.Address, (int)e.Request.Len, out data, out error);
                            }
                            else if (engine.ProtocolConversion == ModbusSlaveConfiguration.ProtocolConversions.TCPTORTU)
                            {
                                /* TCP TO RTU conversions */
                                engine.Channel.Read(Protocols.ModbusRTU, (int)e.Request.Node, (int)e.Request.Address, (int)e.Request.Len, out data, out error);
                            }
                            else if (engine.ProtocolConversion == ModbusSlaveConfiguration.ProtocolConversions.RTUTOTCP)
                            {
                                /* RTU TO TCP Conversions */
                                engine.Channel.Read(Protocols.ModbusTCP, (int)e.Request.Node, (int)e.Request.Address, (int)e.Request.Len, out data, out error);
                            }
                        }
                        catch
                        {
                            readFailed = true;
                            data = null;
                        }
                        e.Request.Data = data;
                        ProtocolMessage.MessageErrors errormsg;
                        // InvalidAddress is passed through as is. Every other channel error is
                        // reported to the master as InvalidRequest.
                        if (readFailed)
                        {
                            errormsg = ProtocolMessage.MessageErrors.InvalidRequest;
                        }
                        else if (error == IOChannel.IOChannelComunicationErrors.NoErrors)
                        {
                            errormsg = ProtocolMessage.MessageErrors.NoErrors;
                        }
                        else if (error == IOChannel.IOChannelComunicationErrors.InvalidAddress)
                        {
                            errormsg = ProtocolMessage.MessageErrors.InvalidAddress;
                        }
                        else
                        {
                            errormsg = ProtocolMessage.MessageErrors.InvalidRequest;
                        }
                        engine.Engine.RequestCompleted(e.Request, errormsg);
                    }
                }
            }
        }

        /// <summary>
        /// Trace events on master disconnected on windows log using the Program.WindowsLog logger
        /// </summary>
        void engine_ClientDisconnected(object sender, IOSlaveEngine.ClientDisconnectedEventArgs e)
        {
            // The remote endpoint is read from the socket at disconnect time to name the master.
            Program.WindowsLog.WriteEntry(string.Format("Master {0} has disconnected.", e.Socket.RemoteEndPoint.ToString()), EventLogEntryType.Information);
        }

        /// <summary>
        /// Trace events on master connected on windows log using the Program.WindowsLog logger
        /// </summary>
        void engine_ClientConnected(object sender, IOSlaveEngine.ClientConnectedEventArgs e)
        {
            Program.WindowsLog.WriteEntry(string.Format("Master {0} has connected.", e.Socket.RemoteEndPoint.ToString()), EventLogEntryType.Information);
        }
    }


    /// <summary>
    /// Utility class to allocate internal slaves resources
    /// </summary>
    internal class IOSlaveEngineContainer
    {
        // Engine modbus response handler
        internal IOSlaveEngine Engine;
        // OPC Channel associated 
        internal IOChannel Channel;
        // Conversion protocol TCP2RTU CONVERSION
        internal ModbusSlaveConfiguration.ProtocolConversions ProtocolConversion;
    }
}
