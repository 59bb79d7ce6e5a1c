using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.ServiceModel;
using System.Threading;
using Scada.Server;
using Scada.Server.Configurations;
using Scada.Server.NameSpace;
using Embedded.Tests.Server;

namespace Embedded.Tests.Services
{
    /// <summary>
    /// Starts a copy of "SelriVo Server.exe" beside a copy of its sample files, every endpoint on a free loopback port, with the
    /// device stand-in behind channel CH1, and waits until the agent endpoint, the last one opened, is up.
    /// </summary>
    public class ServicesFixture : IDisposable
    {
        public readonly string DataPath = Path.Combine(Path.GetTempPath(), "selrivo-" + Guid.NewGuid().ToString("N"));
        public readonly ServerConfiguration Configuration;
        public readonly Stubs.Device.Device Device = new Stubs.Device.Device("ABCD");
        public readonly int ModbusPort = FreePort();
        readonly Process m_process;
        readonly StringWriter m_output = new StringWriter();

        public ServicesFixture() : this(FreePort()) { }

        /// <summary>The agent on the given port (006's UIExportWeb asks for it at the server's host, port 9999).</summary>
        protected ServicesFixture(int agentPort)
        {
            string bin = Path.GetDirectoryName(typeof(ServiceResult).Assembly.Location);
            Directory.CreateDirectory(DataPath);
            foreach (string f in Directory.GetFiles(bin, "*.dll").Where(f => Path.GetFileName(f).StartsWith("System.") || Path.GetFileName(f) == "LorleLor.dll")
                .Concat(new[] { Path.Combine(bin, "SelriVo Server.exe") }))
                File.Copy(f, Path.Combine(DataPath, Path.GetFileName(f)));
            foreach (string f in new[] { "Plants.xml", "Users.xml", "Services.xml", "Channels.xml", "Namespace.xml", "Configuration.xml", "Alarms.xml", "silvereyedb.mdb", "Xaml/Home.xaml", "Developer Slots/Slots.xml", "ModbusSlave.xml", "DataLogger.xml", "datalogger.mdb", "Script.cs" })
                if (File.Exists(Path.Combine(bin, f)))
                {
                    Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(DataPath, f)));
                    File.Copy(Path.Combine(bin, f), Path.Combine(DataPath, f));
                }
            int devicePort = FreePort();
            Device.ListenTcp(devicePort);
            File.WriteAllText(DataPath + "/Channels.xml", File.ReadAllText(DataPath + "/Channels.xml").Replace("<Port>5020</Port>", "<Port>" + devicePort + "</Port>"));
            if (File.Exists(DataPath + "/ModbusSlave.xml"))
                File.WriteAllText(DataPath + "/ModbusSlave.xml", File.ReadAllText(DataPath + "/ModbusSlave.xml").Replace("<ListenPort>5502</ListenPort>", "<ListenPort>" + ModbusPort + "</ListenPort>"));
            Configuration = ServerConfiguration.Load(DataPath + "/Services.xml");
            Configuration.WebEndPoint = "net.tcp://localhost:" + FreePort() + "/SelriVo.Server";
            Configuration.ConfigurationEndPoint = "http://localhost:" + FreePort() + "/SelriVo.ConfigurationServer";
            Configuration.AgentEndPoint = "http://localhost:" + agentPort + "/SelriVo.Agent";
            ServerConfiguration.Save(DataPath + "/Services.xml", Configuration);
            LicenseList licenses = new LicenseList();
            licenses.Licenses.Add(new LicenseDescriptor { Name = "BASICS", MaxClients = 5 });
            LicenseList.Save(DataPath + "/Licenses.xml", licenses);

            var started = new ManualResetEventSlim();
            m_process = Process.Start(new ProcessStartInfo("mono", "\"" + Path.Combine(DataPath, "SelriVo Server.exe") + "\"")
            { UseShellExecute = false, RedirectStandardInput = true, RedirectStandardOutput = true });
            m_process.OutputDataReceived += (s, e) => { lock (m_output) m_output.WriteLine(e.Data); if (e.Data != null && e.Data.Contains(Configuration.AgentEndPoint)) started.Set(); };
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

        /// <summary>A client of the contract over the binding its 006 client uses.</summary>
        public T Open<T>(string address)
        {
            var binding = new BasicHttpBinding { MaxReceivedMessageSize = 10000000, MaxBufferSize = 10000000, TransferMode = TransferMode.Streamed };
            return new ChannelFactory<T>(binding, new EndpointAddress(address)).CreateChannel();
        }

        /// <summary>A logged-in ScadaServices client that has opened the Demo plant.</summary>
        public Client Login(string user = "admin", string password = "admin")
        {
            Client c = new Client(Configuration.WebEndPoint);
            c.Service.CreateSession("test", "Test client", 60);
            UserDescriptor u; LicenseDescriptor l;
            if (c.Service.Login(user, password, Scada.Server.Security.User.SecurityCategories.Guest, out u, out l) != ServiceResult.Success) throw new Exception("login failed");
            c.Service.OpenPlant("Demo", false, out var pc, out var xap);
            return c;
        }

        public void Dispose()
        {
            m_process.StandardInput.WriteLine("quit");
            if (!m_process.WaitForExit(20000)) m_process.Kill();
            Device.Stop();
            Directory.Delete(DataPath, true);
        }
    }
}
