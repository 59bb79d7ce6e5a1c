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
            Assert.Equal(PLCSketch.ConfigurationService.ServiceResult.UnknownUser, config.Login("admin", "wrong"));
            Assert.Equal(PLCSketch.ConfigurationService.ServiceResult.Success, config.Login("admin", "admin"));
            GetPlantSlotsResponse slots = config.GetPlantSlots(new GetPlantSlotsRequest());
            PLCSketch.ConfigurationService.PlantSlotDescriptor slot = slots.slots.Single(s => s.PlantID == "Demo");
            Assert.Equal(PLCSketch.ConfigurationService.ServiceResult.UnhautorizedUser, config.UploadOPC(Text("")));
            slot.Name = "Uploaded plant";
            Assert.Equal(PLCSketch.ConfigurationService.ServiceResult.Success, config.SetPlantSlot(slot));
            Assert.Equal(PLCSketch.ConfigurationService.ServiceResult.Success, config.DisconnectClients());
            Assert.Equal(PLCSketch.ConfigurationService.ServiceResult.Success, config.UploadOPC(Text(File.ReadAllText(m_server.DataPath + "/Namespace.xml"))));
            Assert.Equal(PLCSketch.ConfigurationService.ServiceResult.Success, config.UploadScript(Text("// uploaded")));
            var user = new PLCSketch.ConfigurationService.UserDescriptor { Name = "Uploaded", UserName = "uploaded", Password = "uploaded1", Level = UserSecurityCategories.Supervisor };
            Assert.Equal(PLCSketch.ConfigurationService.ServiceResult.Success, config.UploadUser(user));
            Assert.Equal(PLCSketch.ConfigurationService.ServiceResult.Duplicated, config.UploadUser(user));
            Assert.Equal(PLCSketch.ConfigurationService.ServiceResult.Success, config.ReloadPlant());
            Assert.Equal("// uploaded", File.ReadAllText(m_server.DataPath + "/Script.cs"));
            Assert.Equal("SelriVo Server", config.GetServerName(new GetServerNameRequest()).servername);
            Assert.Equal(PLCSketch.ConfigurationService.ServiceResult.Success, config.Logout());

            using (var c = m_server.Login("uploaded", "uploaded1"))
            {
                List<PlantDescriptor> plants;
                c.Service.BrowsePlants(out plants);
                Assert.Equal("Uploaded plant", plants.Single().Name);
            }
        }

        [Fact]
        public void AgentReportsDiagnosticsAndRestartsTheService()
        {
            var agent = m_server.Open<IAgentWebService>(m_server.Configuration.AgentEndPoint);
            PLCSketch.AgentService.ServerDiagnostic d = agent.GetHMIDiagnostic().Single();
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
