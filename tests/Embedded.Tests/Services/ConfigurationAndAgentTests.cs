using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using PLCSketch.AgentService;
using PLCSketch.ConfigurationService;
using Scada.Server.NameSpace;
using Xunit;

namespace Embedded.Tests.Services
{
    /// <summary>The upload of a plant by the designer's configuration service, and the agent, on the started server.</summary>
    public class ConfigurationAndAgentTests : IClassFixture<ServicesFixture>
    {
        readonly ServicesFixture m_server;

        public ConfigurationAndAgentTests(ServicesFixture server) { m_server = server; }

        static MemoryStream Text(string s) { return new MemoryStream(Encoding.UTF8.GetBytes(s)); }

        [Fact]
        public void PlantIsUploadedAndReloaded()
        {
            var config = m_server.Open<IConfigurationServices>(m_server.Configuration.ConfigurationEndPoint);
            Assert.Equal(global::PLCSketch.ConfigurationService.ServiceResult.UnknownUser, config.Login("admin", "wrong"));
            Assert.Equal(global::PLCSketch.ConfigurationService.ServiceResult.Success, config.Login("admin", "admin"));
            GetPlantSlotsResponse slots = config.GetPlantSlots(new GetPlantSlotsRequest());
            global::PLCSketch.ConfigurationService.PlantSlotDescriptor slot = slots.slots.Single(s => s.PlantID == "Demo");
            Assert.Equal(global::PLCSketch.ConfigurationService.ServiceResult.UnhautorizedUser, config.UploadOPC(Text("")));
            slot.Name = "Uploaded plant";
            Assert.Equal(global::PLCSketch.ConfigurationService.ServiceResult.Success, config.SetPlantSlot(slot));
            Assert.Equal(global::PLCSketch.ConfigurationService.ServiceResult.Success, config.DisconnectClients());
            var plant = SelriVo.IO.OPCNet.Namespace.OPCNetNamespace.Load(m_server.DataPath + "/Namespace.xml");
            plant.Items.Add(new SelriVo.IO.OPCNet.Namespace.OPCNetAnalogElement { ItemID = "CH1:Level", Protocol = SelriVo.IO.Drivers.Protocols.Protocols.MODBUS_TCP, Address = 400021.ToString("X6"), NativeDataType = SelriVo.IO.OPCNet.OPCNetTypeCode.Int16 });
            var file = new MemoryStream();
            SelriVo.IO.OPCNet.Namespace.OPCNetNamespace.Save(file, plant);
            file.Position = 0;
            Assert.Equal(global::PLCSketch.ConfigurationService.ServiceResult.Success, config.UploadOPC(file));
            Assert.Equal(global::PLCSketch.ConfigurationService.ServiceResult.Success, config.UploadTrends(Text(File.ReadAllText(m_server.DataPath + "/DataLogger.xml").Replace("<Name>Temperatures</Name>", "<Name>Level</Name>").Replace("CH1:Temperature", "CH1:Level"))));
            var user = new global::PLCSketch.ConfigurationService.UserDescriptor { Name = "Uploaded", UserName = "uploaded", Password = "uploaded1", Level = UserSecurityCategories.Supervisor };
            Assert.Equal(global::PLCSketch.ConfigurationService.ServiceResult.Success, config.UploadUser(user));
            Assert.Equal(global::PLCSketch.ConfigurationService.ServiceResult.Duplicated, config.UploadUser(user));
            Assert.Equal(global::PLCSketch.ConfigurationService.ServiceResult.Success, config.ReloadPlant());
            Assert.Equal("SelriVo Server", config.GetServerName(new GetServerNameRequest()).servername);
            Assert.Equal(global::PLCSketch.ConfigurationService.ServiceResult.Success, config.Logout());

            using (var c = m_server.Login("uploaded", "uploaded1"))
            {
                List<PlantDescriptor> plants;
                c.Service.BrowsePlants(out plants);
                Assert.Equal("Uploaded plant", plants.Single().Name);
                bool[] results; int group; int[] handles; Scada.Server.NameSpace.ItemAttributes[] attributes;
                c.Service.CreateGroup("", 1, 200, true, new[] { new Scada.Server.NameSpace.ItemDescriptor { Path = "CH1:Level", ClientHandle = 1 } }, out results, out group, out handles, out attributes);
                Assert.True(results[0]);
                List<OPCNetElementDescriptor> items; List<TrendDescriptor> trends; int id;
                c.Service.BrowseDataLogger(1, out items, out trends, out id);
                Assert.Equal("Level", trends.Single().Name);
            }
        }

        [Fact]
        public void ScriptUpdateWithTooFewValuesKeepsTheTrendSample()
        {
            var config = m_server.Open<IConfigurationServices>(m_server.Configuration.ConfigurationEndPoint);
            config.Login("admin", "admin");
            config.SetPlantSlot(config.GetPlantSlots(new GetPlantSlotsRequest()).slots.Single(s => s.PlantID == "Demo"));
            config.UploadTrends(File.OpenRead(Path.GetDirectoryName(typeof(Scada.Server.ServiceResult).Assembly.Location) + "/DataLogger.xml"));
            config.UploadScript(Text("namespace SelriVo.Framework { public class SelriVoScript { public void Main(Context c) {"
                + " var q = new[] { SelriVo.IO.OPCNet.Quality.Good }; var t = new System.DateTime(2001, 1, 1);"
                + " for (int i = 0; i < 100 && !c.Trends.UpdateValues(\"Temperatures\", t, new double[] { 101.25 }, q); i++) System.Threading.Thread.Sleep(100);"
                + " c.Trends.UpdateValues(\"Temperatures\", t, new double[0], new SelriVo.IO.OPCNet.Quality[0]);"
                + " c.Trends.UpdateValues(\"Temperatures\", t.AddDays(1), new double[] { 202.25 }, q); } } }"));
            Assert.Equal(global::PLCSketch.ConfigurationService.ServiceResult.Success, config.ReloadPlant());
            config.Logout();
            using (var c = m_server.Login())
            {
                string json = "";
                for (int i = 0; i < 100 && json != "1"; i++, System.Threading.Thread.Sleep(200))
                    c.Service.QueryDB("Temperatures", "sqlquery", "SELECT COUNT(*) FROM <TableName> WHERE V0 = 202.25", "scalar", "", out json);
                c.Service.QueryDB("Temperatures", "sqlquery", "SELECT COUNT(*) FROM <TableName> WHERE V0 = 101.25", "scalar", "", out json);
                Assert.Equal("1", json);
            }
        }

        [Fact]
        public void AgentReportsDiagnosticsAndRestartsTheService()
        {
            var agent = m_server.Open<IAgentWebService>(m_server.Configuration.AgentEndPoint);
            global::PLCSketch.AgentService.ServerDiagnostic d = agent.GetHMIDiagnostic().Single();
            Assert.Equal("SelriVo Server", d.ServerName);
            Assert.True(d.ServerRunning);
            Assert.Contains(d.ChannelStatus, c => c.ChannelName == "CH1");
            Assert.Equal(AgentServiceResult.ServiceNotInstalled, agent.StopAndRestartHMIService("other"));
            Assert.Equal(AgentServiceResult.Success, agent.StopAndRestartHMIService("SelriVo Server"));
            Assert.Equal(1, agent.GetHMIDiagnostic().Single().Restarts);
            using (var c = m_server.Login())
                Assert.Equal(Scada.Server.ServiceResult.Success, c.Service.RefreshSession());
        }
    }
}
