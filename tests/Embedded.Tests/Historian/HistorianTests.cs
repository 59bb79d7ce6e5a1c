using System;
using System.IO;
using System.ServiceModel;
using System.Threading;
using SelriVo.Historian;
using SelriVo.Historian.HistorianServiceClient;
using SelriVo.IO.Drivers;
using Stubs.Device;
using Xunit;
using Client = SelriVo.Historian.HistorianServiceClient.HistorianServiceClient;
using P = SelriVo.IO.Drivers.Protocols.Protocols;
using ServiceResult = SelriVo.Historian.HistorianServiceClient.HistorianServiceResult;

namespace Embedded.Tests.Historian
{
    /// <summary>
    /// The historian as its start runs it: a Historian.xml in a folder, HistorianLibrary.Init, Exit at the end.
    /// One table polls the device stand-in over Modbus TCP every second and closes a sample every 2 s.
    /// HistorianLibrary is static, so Init runs once for all the tests.
    /// </summary>
    public class HistorianFixture : IDisposable
    {
        public readonly Device Device = new Device("ABCD");
        public readonly IOEngine Engine = new IOEngine();
        public readonly IOChannel Writer;
        public readonly string Dir = Path.Combine(Path.GetTempPath(), "historian-" + Guid.NewGuid().ToString("N"));
        public readonly string EndPoint;
        public readonly StringWriter Log = new StringWriter();
        public readonly SampleCache First;
        readonly TextWriter m_out = Console.Out;

        public HistorianFixture()
        {
            int port = Protocols.ChannelTests.FreePort();
            Device.ListenTcp(port);
            Writer = Engine.CreateIOChannel("localhost", port);
            Writer.Connect();
            // Registers come low byte first through 010: INT16 -1234, UINT16 250, UINT32 100000 (high word first).
            Write(400001, 0x2E, 0xFB, 250, 0, 1, 0, 0xA0, 0x86);

            EndPoint = "http://localhost:" + Protocols.ChannelTests.FreePort() + "/Selrivo.Historian";
            HistorianDataTable t = new HistorianDataTable { SampleTime = 1, SampleAvgTime = 2, ServiceEndPoint = EndPoint, DBBackupEnabled = true, DBBackupPath = Dir };
            // Task 0 names node 0, so it is left out; the coordinates still read task 1.
            t.ComunicationTask.Tasks.Add(new HistorianTask { TaskRead = "CH0,MODBUS_TCP,0,400001,4" });
            t.ComunicationTask.Tasks.Add(new HistorianTask { TaskRead = "CH0,MODBUS_TCP,1,400001,4" });
            t.HistorianMetacolumns.Add(new HistorianMCSingleValue { VCoordinates = "READTASK,1,0,INT16", Formula = "Me/100" });
            t.HistorianMetacolumns.Add(new HistorianMCAvgMinMax { VCoordinates = "READTASK,1,2,UINT16" });
            t.HistorianMetacolumns.Add(new HistorianMCEnergyCounter { VCoordinates = "READTASK,1,4,UINT32nx" });
            HistorianConfiguration c = new HistorianConfiguration { ListenServiceEndPoint = EndPoint };
            c.HistorianDataTables.Add(t);
            c.Channels.Add(new TCPChannelConfiguration { Name = "CH0", Address = "localhost", Port = port, IDMatchResponse = "" });
            Directory.CreateDirectory(Dir);
            HistorianConfiguration.Save(Path.Combine(Dir, "Historian.xml"), c);

            Console.SetOut(TextWriter.Synchronized(Log));
            Assert.True(HistorianLibrary.Init(new[] { Dir }, false, true, null));
            First = Next(30);
        }

        public void Write(int address, params byte[] data)
        {
            IOChannel.IOChannelComunicationErrors err;
            Assert.True(Writer.Write(P.MODBUS_TCP, 1, address, data, out err), err.ToString());
        }

        /// <summary>The next sample of the poller, taken as the service hands it out.</summary>
        public SampleCache Next(int seconds = 10)
        {
            SampleCache s = null;
            for (int i = 0; i < seconds * 10 && s == null; i++)
            {
                if (new HistorianService().Pop("TASK_1", new DBDiagnostic(), out s) != SelriVo.Historian.HistorianServiceResult.SuccessDataExists)
                    Thread.Sleep(100);
            }
            Assert.NotNull(s);
            return s;
        }

        public void Dispose()
        {
            HistorianLibrary.Exit();
            Console.SetOut(m_out);
            Engine.Dispose();
            Device.Stop();
            Directory.Delete(Dir, true);
        }
    }

    public class HistorianTests : IClassFixture<HistorianFixture>
    {
        readonly HistorianFixture m_f;

        public HistorianTests(HistorianFixture f) { m_f = f; }

        static void Equal(double[] expected, double[] actual)
        {
            Assert.Equal(expected.Length, actual.Length);
            for (int i = 0; i < expected.Length; i++) Assert.Equal(expected[i], actual[i], 6);
        }

        [Fact]
        public void Poller_TurnsDeviceRegistersIntoSingleValueAvgMinMaxAndEnergySamples()
        {
            // C1 Avg,Q (formula Me/100); C2 Avg,Min,Max,Q; C3 Counter,Price (CONSTVAL 0.25 by default),Q.
            Equal(new double[] { -12.34, 100, 250, 250, 250, 100, 100000, 0.25, 100 }, m_f.First.V);
            Assert.Equal(0, m_f.First.TimeStamp.Second % 2);
        }

        [Fact]
        public void AvgMinMax_TakesTheExtremesOfTheReadsOfItsInterval()
        {
            ManualResetEvent read = new ManualResetEvent(false);
            ulong reads = 0;
            HistorianLibrary.DiagnosticChangedEventHandler h = (s, e) => { if (e.GoodComunications != reads) { reads = e.GoodComunications; read.Set(); } };
            HistorianLibrary.DiagnosticChanged += h;
            try
            {
                while (new HistorianService().Pop("TASK_1", new DBDiagnostic(), out SampleCache old) == SelriVo.Historian.HistorianServiceResult.SuccessDataExists) { }
                // A new value after every read: the two reads of an interval see values 10 apart.
                for (int v = 100; v < 160; v += 10)
                {
                    read.Reset();
                    Assert.True(read.WaitOne(5000));
                    m_f.Write(400002, (byte)v, 0);
                }
            }
            finally { HistorianLibrary.DiagnosticChanged -= h; }
            bool spread = false;
            SampleCache s;
            while (new HistorianService().Pop("TASK_1", new DBDiagnostic(), out s) == SelriVo.Historian.HistorianServiceResult.SuccessDataExists)
            {
                Assert.True(s.V[3] <= s.V[2] && s.V[2] <= s.V[4]);
                spread |= s.V[4] - s.V[3] == 10 && s.V[2] == s.V[3] + 5;
            }
            Assert.True(spread);
        }

        [Fact]
        public void Service_AnswersPopOnLoopbackToHistorianServiceClient()
        {
            Client client = new Client(new BasicHttpBinding(), new EndpointAddress(m_f.EndPoint));
            SampleCache s = null;
            for (int i = 0; i < 50 && client.Pop("TASK_1", new DBDiagnostic(), out s) != ServiceResult.SuccessDataExists; i++)
                Thread.Sleep(200);
            Assert.NotNull(s);
            Equal(new double[] { -12.34, 100 }, new[] { s.V[0], s.V[1] });
            Assert.Equal(ServiceResult.Failed, client.Pop("TASK_9", new DBDiagnostic(), out s));
            client.Close();
        }

        [Fact]
        public void Diagnostics_ReportCommunicationQueueAndTheDatabaseStateOfThePop()
        {
            FBHistorianDiagnostic d = null;
            HistorianLibrary.DiagnosticChangedEventHandler h = (s, e) => { if (e.DBdiagnostic != null && e.DBdiagnostic.DBSize == 7) d = e; };
            HistorianLibrary.DiagnosticChanged += h;
            Client client = new Client(new BasicHttpBinding(), new EndpointAddress(m_f.EndPoint));
            client.Pop("TASK_1", new DBDiagnostic { DBSize = 7, DBMaxSamples = 70, AvgTime = 2 }, out SampleCache s);
            client.Close();
            HistorianLibrary.DiagnosticChanged -= h;
            Assert.NotNull(d);
            Assert.Equal(70, d.DBdiagnostic.DBMaxSamples);
            Assert.True(d.ServicePops > 0 && d.GoodComunications > 0 && d.BadComunications == 0);
            Assert.True(d.Tasks[0].GoodCalls > 0);
        }

        [Fact]
        public void DBEngine_NamesItsColumnsAndRunsUpToTheSqlServerConnectionAndSqlcmd()
        {
            HistorianDataTable t = HistorianLibrary.GentDataTableConfig("TASK_1");
            string[] names = new string[t.GetTotalColumns()];
            for (int i = 0; i < names.Length; i++) names[i] = t.GetColumnName(i);
            Assert.Equal("C1_Avg C1_Q C2_Avg C2_Min C2_Max C2_Q C3_Counter C3_Price C3_Q", string.Join(" ", names));
            string log = m_f.Log.ToString();
            Assert.Contains("Historian Historian1, Database SELRIVO-BMS\\SQLEXPRESS connect failed", log);
            Assert.Contains("Impossibile effettuare il backup DB sul file " + m_f.Dir + "\\Start Backup.bak", log);
        }

        [Fact]
        public void LoadOrCreate_WritesASampleWhoseTasksReadItsChannel()
        {
            string file = Path.Combine(m_f.Dir, "sample.xml");
            HistorianConfiguration.LoadOrCreate(file);
            HistorianConfiguration c = HistorianConfiguration.Load(file);
            Assert.All(c.HistorianDataTables[0].ComunicationTask.Tasks, k => Assert.StartsWith(c.Channels[0].Name + ",", k.TaskRead));
            Assert.All(c.HistorianDataTables[0].HistorianMetacolumns, m => Assert.StartsWith("READTASK,", m.VCoordinates));
        }

        /// <summary>One averaging interval of a metacolumn: a read of task 1, then the sample it closes.</summary>
        static double[] Interval(HistorianMC m, bool valid, params byte[] buffer)
        {
            System.Reflection.BindingFlags f = System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance;
            typeof(HistorianMC).GetMethod("FillColumns", f).Invoke(m, new object[] { 1, valid, buffer });
            typeof(HistorianMC).GetMethod("CalcColumn", f).Invoke(m, null);
            SampleCache s = new SampleCache { V = new double[m.GetTotalColumns()] };
            typeof(HistorianMC).GetMethod("FillSample", f).Invoke(m, new object[] { 0, s });
            return s.V;
        }

        [Fact]
        public void Metacolumn_StoresTheQualityReadFromTheDeviceAndZeroAfterABadRead()
        {
            HistorianMC m = new HistorianMCSingleValue { VCoordinates = "READTASK,1,2,UINT16", QCoordinates = "READTASK,1,4,UINT16" };
            m.Init();
            Assert.Equal(0, Interval(m, true, 0, 0, 250, 0, 0, 0, 0, 0)[1]);
            Assert.Equal(100, Interval(m, true, 0, 0, 250, 0, 1, 0, 0, 0)[1]);
            Assert.Equal(0, Interval(m, false)[1]);
        }

        [Fact]
        public void EnergyCounter_KeepsTheLastCounterThroughAnIntervalWithoutGoodReads()
        {
            HistorianMC m = new HistorianMCEnergyCounter { VCoordinates = "READTASK,1,2,UINT16" };
            m.Init();
            Assert.Equal(250, Interval(m, true, 0, 0, 250, 0, 0, 0, 0, 0)[0]);
            Assert.Equal(250, Interval(m, false)[0]);
        }
    }
}
