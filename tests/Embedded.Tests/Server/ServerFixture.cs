using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.ServiceModel;
using System.Threading;
using System.Collections.Concurrent;
using Scada.Server;
using Scada.Server.Configurations;
using Scada.Server.NameSpace;

namespace Embedded.Tests.Server
{
    /// <summary>
    /// Starts a copy of "SelriVo Server.exe" beside a copy of its sample files (as a user starts it),
    /// on a free loopback port, and connects clients through the server's own contract.
    /// </summary>
    public class ServerFixture : IDisposable
    {
        public readonly string DataPath = Path.Combine(Path.GetTempPath(), "selrivo-" + Guid.NewGuid().ToString("N"));
        public readonly string Address, ConfigurationAddress, AgentAddress;
        /// <summary>Port of the Modbus TCP slave gateway (ModbusSlave.xml).</summary>
        public readonly int ModbusPort = FreePort();
        /// <summary>The device stand-in behind channel CH1.</summary>
        public readonly Stubs.Device.Device Device = new Stubs.Device.Device("ABCD");
        /// <summary>The mail server the alarm notifications go to.</summary>
        public readonly Stubs.Smtp.SmtpServer Smtp = new Stubs.Smtp.SmtpServer(0);
        readonly Process m_process;
        readonly StringWriter m_output = new StringWriter();

        public ServerFixture()
        {
            string bin = Path.GetDirectoryName(typeof(ServiceResult).Assembly.Location);
            Directory.CreateDirectory(DataPath + "/Xaml");
            foreach (string f in Directory.GetFiles(bin, "*.dll").Where(f => Path.GetFileName(f).StartsWith("System.") || Path.GetFileName(f) == "LorleLor.dll")
                .Concat(new[] { Path.Combine(bin, "SelriVo Server.exe") }))
                File.Copy(f, Path.Combine(DataPath, Path.GetFileName(f)));
            foreach (string f in new[] { "Plants.xml", "Users.xml", "Services.xml", "Channels.xml", "Namespace.xml", "Configuration.xml", "Alarms.xml", "silvereyedb.mdb", "Xaml/Home.xaml", "Script.cs", "ModbusSlave.xml", "SelriVo Server.exe.config", "DataLogger.xml" })
                File.Copy(Path.Combine(bin, f), Path.Combine(DataPath, f));
            Address = "net.tcp://localhost:" + FreePort() + "/SelriVo.Server";
            int devicePort = FreePort();
            Device.ListenTcp(devicePort);
            File.WriteAllText(DataPath + "/Alarms.xml", File.ReadAllText(DataPath + "/Alarms.xml").Replace("<smtpPort>2525</smtpPort>", "<smtpPort>" + Smtp.Port + "</smtpPort>")
                .Replace("<PollingTime>20000</PollingTime>", "<PollingTime>500</PollingTime>"));
            AgentAddress = "http://localhost:" + FreePort() + "/SelriVo.Agent";
            File.WriteAllText(DataPath + "/SelriVo Server.exe.config", File.ReadAllText(DataPath + "/SelriVo Server.exe.config").Replace("http://localhost:9999/SelriVo.Agent", AgentAddress));
            File.WriteAllText(DataPath + "/ModbusSlave.xml", File.ReadAllText(DataPath + "/ModbusSlave.xml").Replace("<ListenPort>5502</ListenPort>", "<ListenPort>" + ModbusPort + "</ListenPort>"));
            File.WriteAllText(DataPath + "/Channels.xml", File.ReadAllText(DataPath + "/Channels.xml").Replace("<Port>5020</Port>", "<Port>" + devicePort + "</Port>"));
            ServerConfiguration configuration = ServerConfiguration.Load(DataPath + "/Services.xml");
            configuration.WebEndPoint = Address;
            configuration.ConfigurationEndPoint = ConfigurationAddress = "http://localhost:" + FreePort() + "/SelriVo.ConfigurationServer";
            ServerConfiguration.Save(DataPath + "/Services.xml", configuration);
            // The licence of every user: the limits the code gives BASICS, with one client per plant.
            LicenseList licenses = new LicenseList();
            licenses.Licenses.Add(new LicenseDescriptor { Name = "BASICS", MaxClients = 1 });
            LicenseList.Save(DataPath + "/Licenses.xml", licenses);

            var started = new ManualResetEventSlim();
            m_process = Process.Start(new ProcessStartInfo("mono", "\"" + Path.Combine(DataPath, "SelriVo Server.exe") + "\"")
            { UseShellExecute = false, RedirectStandardInput = true, RedirectStandardOutput = true });
            m_process.OutputDataReceived += (s, e) => { lock (m_output) m_output.WriteLine(e.Data); if (e.Data != null && e.Data.Contains("Service host started")) started.Set(); };
            m_process.BeginOutputReadLine();
            if (!started.Wait(60000)) throw new Exception("server did not start: " + Output);
        }

        static int FreePort()
        {
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            int port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            return port;
        }

        public string Output { get { lock (m_output) return m_output.ToString(); } }

        public Client Connect()
        {
            return new Client(Address);
        }

        public void Dispose()
        {
            m_process.StandardInput.WriteLine("quit");
            if (!m_process.WaitForExit(20000)) m_process.Kill();
            Device.Stop();
            Smtp.Stop();
            Directory.Delete(DataPath, true);
        }
    }

    /// <summary>A client session and the data changes its callback receives.</summary>
    public class Client : IScadaServicesCallbacks, IDisposable
    {
        public readonly IScadaServices Service;
        public readonly BlockingCollection<DataValue> DataChanges = new BlockingCollection<DataValue>();
        readonly DuplexChannelFactory<IScadaServices> m_factory;

        public Client(string address)
        {
            m_factory = new DuplexChannelFactory<IScadaServices>(new InstanceContext(this), new NetTcpBinding(SecurityMode.None), address);
            Service = m_factory.CreateChannel();
        }

        public IAsyncResult BeginDataChanged(int groupHandle, int[] clientHandles, DataValue[] values, AsyncCallback callback, object state)
        {
            foreach (DataValue v in values) DataChanges.Add(v);
            var done = new System.Threading.Tasks.TaskCompletionSource<bool>(state);
            done.SetResult(true);
            callback?.Invoke(done.Task);
            return done.Task;
        }

        public void EndDataChanged(IAsyncResult result) { }

        public void Dispose()
        {
            try { Service.CloseSession(); m_factory.Close(); } catch { m_factory.Abort(); }
        }
    }
}
