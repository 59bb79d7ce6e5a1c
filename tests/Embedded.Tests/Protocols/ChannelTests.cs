using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.IO.Ports;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using SelriVo.IO.Drivers;
using Stubs.Device;
using Xunit;
using P = SelriVo.IO.Drivers.Protocols.Protocols;
using E = SelriVo.IO.Drivers.IOChannel.IOChannelComunicationErrors;

namespace Embedded.Tests.Protocols
{
    /// <summary>Channels of each kind read and write the device stand-in through each protocol.</summary>
    public class ChannelTests : IDisposable
    {
        readonly IOEngine m_engine = new IOEngine();
        readonly Device m_device = new Device("ABCD");

        public void Dispose()
        {
            m_device.Stop();
            m_engine.Dispose();
        }

        internal static int FreePort()
        {
            TcpListener l = new TcpListener(IPAddress.Loopback, 0);
            l.Start();
            int port = ((IPEndPoint)l.LocalEndpoint).Port;
            l.Stop();
            return port;
        }

        static bool IsModbus(P p) { return p == P.MODBUS_RTU || p == P.MODBUS_TCP; }

        /// <summary>Per protocol: a block write read back, a bit write, coils or a multi-range read (where the protocol has them).</summary>
        static void RoundTrip(IOChannel ch, params P[] protocols)
        {
            foreach (P p in protocols)
            {
                E err;
                byte[] read;
                int address = IsModbus(p) ? 400011 : 0x1000;
                byte[] data = { 0x11, 0x22, 0x33, (byte)p };
                Assert.True(ch.Write(p, 1, address, data, out err), p + " write: " + err);
                Assert.True(ch.Read(p, 1, address, IsModbus(p) ? 2 : 4, out read, out err), p + " read: " + err);
                Assert.Equal(data, read);
                if (p != P.MODULO_DRIVER)
                {
                    Assert.True(ch.WriteBit(p, 1, address, 2, true, out err), p + " bit: " + err);
                    Assert.True(ch.Read(p, 1, address, 1, out read, out err), p + " read bit: " + err);
                    Assert.Equal(0x15, read[0]);
                }
                if (IsModbus(p))
                {
                    Assert.True(ch.Write(p, 1, 21, new byte[] { 1, 0, 1 }, out err), p + " coils: " + err);
                    Assert.True(ch.Read(p, 1, 100021, 3, out read, out err), p + " inputs: " + err);
                    Assert.Equal(new byte[] { 1, 0, 1 }, read);
                }
                else if (p != P.MODULO_DRIVER)
                {
                    Assert.True(ch.Read(p, 1, new[] { 0x1001, 0x0000 }, new[] { 2, 4 }, out read, out err), p + " multi: " + err);
                    Assert.True(BitConverter.ToString(read) == "22-33-41-42-43-44", p + " multi: " + BitConverter.ToString(read));
                }
            }
        }

        [Fact]
        public void SerialChannel_ReadsAndWritesEachMemoryThroughEachSerialProtocol()
        {
            string dir = Path.Combine(Path.GetTempPath(), "pty" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            Process socat = Process.Start(new ProcessStartInfo("socat", $"pty,raw,echo=0,link={dir}/a pty,raw,echo=0,link={dir}/b") { UseShellExecute = false });
            try
            {
                for (int i = 0; i < 50 && !(File.Exists(dir + "/a") && File.Exists(dir + "/b")); i++) Thread.Sleep(100);
                m_device.OpenSerial(dir + "/b");
                IOChannel ch = m_engine.CreateIOChannel(dir + "/a", 9600, 8, Parity.None, StopBits.One, 1000, 1000);
                Assert.True(ch.Connect());
                RoundTrip(ch, P.MODBUS_RTU, P.EZ80_MODBUS, P.EZ80_MODBUS_PLUS, P.SELRIVO_SERIAL, P.MODULO_DRIVER);

                E err;
                byte[] read, data = { 9, 8, 7, 6, 5 };
                Assert.True(ch.WriteConstantMemory(P.MODULO_DRIVER, 1, 0x7FFF0010, data, out err), "eeprom: " + err);
                Assert.True(ch.ReadConstantMemory(P.MODULO_DRIVER, 1, 0x7FFF0010, 5, out read, out err), "eeprom read: " + err);
                Assert.Equal(data, read);
                Assert.True(ch.WriteRegister(P.MODULO_DRIVER, 1, 7, 2, data, out err), "register: " + err);
                Assert.True(ch.ReadRegister(P.MODULO_DRIVER, 1, 7, 2, 5, out read, out err), "register read: " + err);
                Assert.Equal(data, read);
                byte[] page = new byte[100];
                page[99] = 0x42;
                Assert.True(ch.WriteConstantMemory(P.SELRIVO_SERIAL_FLASH, 1, 0xF9C0, page, out err), "flash: " + err);
                Assert.True(ch.ReadConstantMemory(P.SELRIVO_SERIAL_FLASH, 1, 0xF9C0, 100, out read, out err), "flash read: " + err);
                Assert.Equal(page, read);
                ch.Disconnect();
            }
            finally
            {
                socat.Kill();
                socat.WaitForExit();
            }
        }

        [Fact]
        public void TcpChannel_ReadsAndWritesThroughEachProtocol()
        {
            int port = FreePort();
            m_device.ListenTcp(port);
            IOChannel ch = m_engine.CreateIOChannel("localhost", port);
            Assert.True(ch.Connect());
            RoundTrip(ch, P.MODBUS_TCP, P.SELRIVO_OVERIP, P.MODBUS_RTU, P.EZ80_MODBUS, P.EZ80_MODBUS_PLUS, P.SELRIVO_SERIAL, P.MODULO_DRIVER);
        }

        [Fact]
        public void ReverseTcpChannel_IsMatchedByItsIDThenReadsAndWrites()
        {
            int port = FreePort();
            List<byte[]> idrequests = new List<byte[]> { IOChannel.CreateProtocolRequest(P.EZ80_MODBUS, 1, 0, 4) };
            m_engine.StartListener("localhost", port, false, idrequests);
            IOChannel other = m_engine.CreateIOChannel("localhost", port, IOChannel.CreateProtocolResponse(P.EZ80_MODBUS, 1, "WXYZ"));
            IOChannel ch = m_engine.CreateIOChannel("localhost", port, IOChannel.CreateProtocolResponse(P.EZ80_MODBUS, 1, "ABCD"));
            m_device.Connect("127.0.0.1", port);
            for (int i = 0; i < 100 && !ch.Connected; i++) Thread.Sleep(100);
            Assert.True(ch.Connected);
            Assert.False(other.Connected);
            RoundTrip(ch, P.EZ80_MODBUS, P.MODBUS_TCP, P.SELRIVO_OVERIP);
            m_engine.StopListener();
        }

        [Fact]
        public void UdpChannel_ReadsAndWritesThroughEachProtocol()
        {
            int port = FreePort();
            m_device.ListenUdp(port);
            IOChannel ch = m_engine.CreateIOChannel("127.0.0.1", port, new string[0]);
            ch.Connect();
            RoundTrip(ch, P.MODBUS_TCP, P.SELRIVO_OVERIP, P.MODBUS_RTU, P.EZ80_MODBUS_PLUS);
        }

        [Fact]
        public void VirtualChannel_ReadsBackWhatIsWrittenThroughEachProtocol()
        {
            IOVirtualChannel ch = m_engine.CreateIOVirtualChannel("SIM", false, "");
            ch.SetVirtualMemory(new VirtualMemory(1024));
            AutoResetEvent done = new AutoResetEvent(false);
            byte[] read = null;
            ch.WriteAsyncCompleted += (s, e) => done.Set();
            ch.ReadAsyncCompleted += (s, e) => { read = e.Data; done.Set(); };
            ch.ConnectAsync();
            foreach (P p in new[] { P.MODBUS_RTU, P.MODBUS_TCP, P.EZ80_MODBUS, P.EZ80_MODBUS_PLUS, P.SELRIVO_SERIAL, P.SELRIVO_OVERIP, P.MODULO_DRIVER })
            {
                int id;
                byte[] data = { 5, 6, (byte)p };
                Assert.True(ch.WriteAsync(p, 1, 100, data, out id));
                Assert.True(done.WaitOne(5000));
                Assert.True(ch.ReadAsync(p, 1, 100, 3, out id));
                Assert.True(done.WaitOne(5000));
                Assert.Equal(data, read);
            }
            ch.Disconnect();
        }

        [Fact]
        public void VirtualChannel_ConnectCompletedReachesEveryHandler()
        {
            IOVirtualChannel ch = m_engine.CreateIOVirtualChannel("SIM", false, "");
            CountdownEvent done = new CountdownEvent(2);
            ch.ConnectAsyncCompleted += (s, e) => done.Signal();
            ch.ConnectAsyncCompleted += (s, e) => done.Signal();
            try
            {
                ch.ConnectAsync();
                Assert.True(done.Wait(5000));
            }
            finally
            {
                ch.Disconnect();
            }
        }

        [Fact]
        public void VirtualChannel_ServesReadsAfterASynchronousConnect()
        {
            IOVirtualChannel ch = m_engine.CreateIOVirtualChannel("SIM", false, "");
            VirtualMemory memory = new VirtualMemory(1024);
            memory.Write(100, new byte[] { 7, 8, 9 });
            ch.SetVirtualMemory(memory);
            AutoResetEvent done = new AutoResetEvent(false);
            byte[] read = null;
            ch.ReadAsyncCompleted += (s, e) => { read = e.Data; done.Set(); };
            Assert.True(ch.Connect());
            try
            {
                int id;
                Assert.True(ch.ReadAsync(P.MODBUS_TCP, 1, 100, 3, out id));
                Assert.True(done.WaitOne(5000));
                Assert.Equal(new byte[] { 7, 8, 9 }, read);
            }
            finally
            {
                ch.Disconnect();
            }
        }
    }
}
