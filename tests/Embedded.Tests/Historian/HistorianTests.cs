using System;
using System.IO;
using System.ServiceModel;
using System.Text;
using System.Threading;
using SelriVo.Historian;
using SelriVo.Historian.HistorianServiceClient;
using SelriVo.IO.Drivers;
using Stubs.Device;
using Xunit;
using Client = SelriVo.Historian.HistorianServiceClient.HistorianServiceClient;
using P = SelriVo.IO.Drivers.Protocols.Protocols;

namespace Embedded.Tests.Historian
{
    /// <summary>
    /// The Historian started as its console start does (Init on a folder holding Historian.xml),
    /// polling the device stand-in: registers 400001 = 1234, 400002 counting 10 to 109 every 200 ms, 400003-4 a
    /// 32-bit counter 66036. Init runs once per process, so the tests share it.
    /// </summary>
    public class HistorianFixture : IDisposable
    {
        public readonly string Url;
        public readonly StringBuilder Log = new StringBuilder();
        public FBHistorianDiagnostic Diagnostic;
        readonly Device m_device = new Device("ABCD");
        readonly IOEngine m_engine = new IOEngine();
        readonly TextWriter m_console = Console.Out;
        volatile bool m_stop;
        readonly Thread m_cycler;

        class Tee : TextWriter
        {
            readonly TextWriter m_out; readonly StringBuilder m_log;
            public Tee(TextWriter o, StringBuilder log) { m_out = o; m_log = log; }
            public override Encoding Encoding { get { return m_out.Encoding; } }
            public override void Write(char value) { lock (m_log) m_log.Append(value); m_out.Write(value); }
        }

        public HistorianFixture()
        {
            int devport = Protocols.ChannelTests.FreePort();
            Url = "http://localhost:" + Protocols.ChannelTests.FreePort() + "/Selrivo.Historian";
            m_device.ListenTcp(devport);
            IOChannel writer = m_engine.CreateIOChannel("localhost", devport);
            writer.Connect();
            IOChannel.IOChannelComunicationErrors err;
            writer.Write(P.MODBUS_TCP, 1, 400001, new byte[] { 0xD2, 0x04, 10, 0, 0xF4, 0x01, 1, 0 }, out err);
            m_cycler = new Thread(() =>
            {
                for (int i = 0; !m_stop; i++)
                {
                    writer.Write(P.MODBUS_TCP, 1, 400002, new byte[] { (byte)(10 + i % 100), 0 }, out err);
                    Thread.Sleep(200);
                }
            });
            m_cycler.Start();

            HistorianConfiguration c = new HistorianConfiguration() { ListenServiceEndPoint = Url };
            c.Channels.Add(new TCPChannelConfiguration() { Name = "CH0", Address = "localhost", Port = devport, ProtocolsParameters = "" });
            HistorianDataTable t = new HistorianDataTable()
            {
                Name = "T1", SampleTime = 1, SampleAvgTime = 3, ServiceEndPoint = Url, DBName = "127.0.0.1,1"
            };
            t.ComunicationTask.Tasks.Add(new HistorianTask() { TaskRead = "CH0,MODBUS_TCP,1,400001,6" });
            t.HistorianMetacolumns.Add(new HistorianMCSingleValue() { VCoordinates = "READTASK,0,0,UINT16", Formula = "Me/10" });
            t.HistorianMetacolumns.Add(new HistorianMCAvgMinMax() { VCoordinates = "READTASK,0,2,UINT16", Formula = "" });
            t.HistorianMetacolumns.Add(new HistorianMCEnergyCounter() { VCoordinates = "READTASK,0,4,UINT32", Formula = "" });
            c.HistorianDataTables.Add(t);
            string dir = Path.Combine(Path.GetTempPath(), "hist" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            HistorianConfiguration.Save(dir + "/Historian.xml", c);

            HistorianLibrary.DiagnosticChanged += (s, e) => Diagnostic = e;
            Console.SetOut(new Tee(m_console, Log));
            Assert.True(HistorianLibrary.Init(new[] { dir }, false, true, null));
        }

        public Client NewClient()
        {
            return new Client(new BasicHttpBinding(), new EndpointAddress(Url));
        }

        public void Dispose()
        {
            m_stop = true;
            m_cycler.Join();
            HistorianLibrary.Exit();
            Console.SetOut(m_console);
            m_engine.Dispose();
            m_device.Stop();
        }
    }

    public class HistorianTests : IClassFixture<HistorianFixture>
    {
        readonly HistorianFixture m_h;

        public HistorianTests(HistorianFixture h)
        {
            m_h = h;
        }

        [Fact]
        public void Poller_TurnsDeviceRegistersIntoSamples_ServedOverWcf()
        {
            Client client = m_h.NewClient();
            SampleCache s = null;
            DateTime until = DateTime.Now.AddSeconds(30);
            // Columns: C1 Avg,Q; C2 Avg,Min,Max,Q; C3 Counter,Price,Q. Min and Max come from the
            // reads within the interval, so they differ while the register counts.
            while (DateTime.Now < until && (s == null || !(s.V[3] < s.V[4])))
            {
                SampleCache got;
                if (client.Pop("TASK_1", new DBDiagnostic(), out got) == SelriVo.Historian.HistorianServiceClient.HistorianServiceResult.SuccessDataExists)
                    s = got;
                else
                    Thread.Sleep(500);
            }
            Assert.NotNull(s);
            Assert.Equal(9, s.V.Length);
            Assert.Equal(123.4, s.V[0], 6);
            Assert.Equal(100, s.V[1]);
            Assert.True(s.V[3] < s.V[4], "min " + s.V[3] + " max " + s.V[4]);
            Assert.InRange(s.V[2], s.V[3], s.V[4]);
            Assert.InRange(s.V[3], 10, 109);
            Assert.InRange(s.V[4], 10, 109);
            Assert.Equal(66036, s.V[6]);
            Assert.Equal(0.25, s.V[7]);
            Assert.Equal(0, (s.TimeStamp.Ticks / TimeSpan.TicksPerSecond) % 3);
        }

        [Fact]
        public void Pop_ReportsDiagnostics_AndFailsForAnUnknownTask()
        {
            Client client = m_h.NewClient();
            SampleCache got;
            Assert.NotEqual(SelriVo.Historian.HistorianServiceClient.HistorianServiceResult.Failed,
                client.Pop("TASK_1", new DBDiagnostic() { DBSize = 77, DBMaxSamples = 1000 }, out got));
            FBHistorianDiagnostic d = m_h.Diagnostic;
            Assert.Equal(77, d.DBdiagnostic.DBSize);
            Assert.True(d.ServicePops > 0 && d.GoodComunications > 0 && d.BadComunications == 0);
            Assert.Equal(SelriVo.Historian.HistorianServiceClient.HistorianServiceResult.Failed, client.Pop("TASK_9", new DBDiagnostic(), out got));
        }

        [Fact]
        public void DBEngine_RunsUpToTheConnectionAndReportsItsFailure()
        {
            DateTime until = DateTime.Now.AddSeconds(10);
            while (DateTime.Now < until && !m_h.Log.ToString().Contains("Database 127.0.0.1,1 connect failed"))
                Thread.Sleep(200);
            Assert.Contains("Historian T1, Database 127.0.0.1,1 connect failed", m_h.Log.ToString());
        }
    }
}
