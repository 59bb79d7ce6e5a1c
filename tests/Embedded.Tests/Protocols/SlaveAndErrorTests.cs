using System;
using System.Net.Sockets;
using System.Reflection;
using System.Threading;
using SelriVo.IO.Drivers;
using SelriVo.IO.Drivers.Protocols;
using SelriVo.IO.Drivers.Slave;
using SelriVo.IO.OPCNet;
using SelriVo.IO.OPCNet.Namespace;
using Stubs.Device;
using Xunit;
using P = SelriVo.IO.Drivers.Protocols.Protocols;
using E = SelriVo.IO.Drivers.IOChannel.IOChannelComunicationErrors;

namespace Embedded.Tests.Protocols
{
    public class SlaveAndErrorTests : IDisposable
    {
        readonly IOEngine m_engine = new IOEngine();

        public void Dispose()
        {
            m_engine.Dispose();
        }

        // A Modbus slave on a free port whose registers hold their own number; a request beyond
        // register 100 completes with the error given.
        static IOSlaveEngine RegisterSlave(out int port, ProtocolMessage.MessageErrors beyond)
        {
            port = ChannelTests.FreePort();
            IOSlaveEngine slave = new IOSlaveEngine();
            slave.Protocol = P.MODBUS_TCP;
            slave.ProtocolRequest += (s, e) =>
            {
                e.Request.Data = new byte[e.Request.Len * 2];
                for (int i = 0; i < e.Request.Len; i++) e.Request.Data[2 * i] = (byte)(e.Request.Address % 100000 + i);
                slave.RequestCompleted(e.Request, e.Request.Address > 400100 ? beyond : ProtocolMessage.MessageErrors.NONE);
            };
            slave.StartListener("localhost", port);
            return slave;
        }

        [Fact]
        public void SlaveEngine_AnswersAModbusMaster()
        {
            int port;
            IOSlaveEngine slave = RegisterSlave(out port, ProtocolMessage.MessageErrors.ILLEGAL_DATA_ADDRESS);
            try
            {
                IOChannel master = m_engine.CreateIOChannel("localhost", port);
                Assert.True(master.Connect());
                byte[] data;
                E err;
                Assert.True(master.Read(P.MODBUS_TCP, 1, 400010, 3, out data, out err), err.ToString());
                Assert.Equal(new byte[] { 10, 0, 11, 0, 12, 0 }, data);
                Assert.False(master.Read(P.MODBUS_TCP, 1, 400200, 1, out data, out err));
                Assert.Equal(E.PROTOCOL_ERROR, err);
            }
            finally
            {
                slave.Dispose();
            }
        }

        [Fact]
        public void SlaveEngine_RaisesTheNextRequestAfterOneCompletedWithAnErrorThatSendsNoResponse()
        {
            // BAD_FORMAT sends no response.
            int port;
            IOSlaveEngine slave = RegisterSlave(out port, ProtocolMessage.MessageErrors.BAD_FORMAT);
            try
            {
                IOChannel master = m_engine.CreateIOChannel("localhost", port);
                Assert.True(master.Connect());
                byte[] data;
                E err;
                Assert.False(master.Read(P.MODBUS_TCP, 1, 400200, 1, out data, out err));
                Assert.True(master.Read(P.MODBUS_TCP, 1, 400010, 3, out data, out err), err.ToString());
                Assert.Equal(new byte[] { 10, 0, 11, 0, 12, 0 }, data);
            }
            finally
            {
                slave.Dispose();
            }
        }

        [Fact]
        public void SlaveEngine_AcceptsAgainAfterRefusingAMasterOverMaxMasters()
        {
            int port = ChannelTests.FreePort();
            IOSlaveEngine slave = new IOSlaveEngine();
            slave.StartListener("localhost", port);
            try
            {
                TcpClient first = new TcpClient("localhost", port), second = new TcpClient("localhost", port);
                Thread.Sleep(300);
                first.Close();
                Thread.Sleep(300);
                int connected = 0;
                slave.ClientConnected += (s, e) => connected++;
                TcpClient third = new TcpClient("localhost", port);
                for (int i = 0; i < 30 && connected == 0; i++) Thread.Sleep(100);
                Assert.Equal(1, connected);
                second.Close();
                third.Close();
            }
            finally
            {
                slave.Close();
            }
        }

        [Fact]
        public void SlaveEngine_AddsAMasterThatConnectsWhileAReceiveHoldsTheLockOnlyAfterIt()
        {
            // A receive callback walks and changes the masters under the engine's lock.
            int port = ChannelTests.FreePort(), connected = 0;
            IOSlaveEngine slave = new IOSlaveEngine();
            slave.ClientConnected += (s, e) => connected++;
            slave.StartListener("localhost", port);
            try
            {
                TcpClient master;
                lock (slave)
                {
                    master = new TcpClient("localhost", port);
                    Thread.Sleep(500);
                    Assert.Equal(0, connected);
                }
                for (int i = 0; i < 30 && connected == 0; i++) Thread.Sleep(100);
                Assert.Equal(1, connected);
                master.Close();
            }
            finally
            {
                slave.Close();
            }
        }

        [Fact]
        public void OPCNetServer_BuildsUdpChannelsThatFollowTheirRoutingTable()
        {
            int port = ChannelTests.FreePort(), routed = ChannelTests.FreePort();
            Device device = new Device("ABCD");
            device.Nodes.Add(2);
            device.ListenUdp(routed);
            OPCNetServer server = new OPCNetServer();
            try
            {
                UDPChannelConfiguration cfg = new UDPChannelConfiguration() { Name = "U", DefaultHost = "127.0.0.1", ListenPort = port };
                cfg.RoutingTable = new System.Collections.Generic.List<string> { "02,127.0.0.1:" + routed };
                server.AddChannel(cfg);
                IOChannel ch = server.GetChannel("U");
                Assert.True(ch.Connect());
                byte[] data;
                E err;
                Assert.True(ch.Read(P.SELRIVO_OVERIP, 2, 0, 4, out data, out err), err.ToString());
                Assert.Equal("ABCD", System.Text.Encoding.ASCII.GetString(data));
            }
            finally
            {
                server.Close();
                device.Stop();
            }
        }

        [Fact]
        public void DeviceErrors_ComeBackAsChannelErrors()
        {
            int port = ChannelTests.FreePort();
            Device device = new Device("ABCD") { CrcFaultNode = 3 };
            device.Nodes.Add(3);
            device.ListenTcp(port);
            try
            {
                IOChannel ch = m_engine.CreateIOChannel("localhost", port);
                Assert.True(ch.Connect());
                ch.Channel.ReceiveTimeout = 1000;
                byte[] data;
                E err;
                Assert.False(ch.Read(P.MODBUS_RTU, 9, 400001, 1, out data, out err));
                Assert.Equal(E.DEVICE_TIMEOUT_ERROR, err);
                Assert.False(ch.Read(P.EZ80_MODBUS, 3, 0, 4, out data, out err));
                Assert.Equal(E.BAD_CRC_ERROR, err);
                Assert.False(ch.Read(P.MODBUS_RTU, 1, 409999, 5, out data, out err));
                Assert.Equal(E.PROTOCOL_ERROR, err);
                Assert.False(ch.Read(P.MODBUS_RTU, 1, 0, 1, out data, out err));
                Assert.Equal(E.PROTOCOL_ERROR, err);
            }
            finally
            {
                device.Stop();
            }
        }

        [Fact]
        public void ByteWrittenToAModbusRegisterFillsTheRegister()
        {
            OPCNetAnalogElement el = new OPCNetAnalogElement { Protocol = P.MODBUS_TCP, Address = "061A8B", Formula = "", InvFormula = "", Min = 0, Max = 255 };
            el.NativeDataType = OPCNetTypeCode.Byte;
            object[] args = { el, (byte)7, OPCNetWriteResult.Failed };
            byte[] buffer = (byte[])typeof(OPCNetItem).GetMethod("GetItemBuffer", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, args);
            Assert.Equal(OPCNetWriteResult.Success, args[2]);
            Assert.Equal(new byte[] { 7, 0 }, buffer);
        }
    }
}
