using System;
using System.Collections.Generic;
using System.Linq;
using Scada.Server;
using Scada.Server.FileSystem;
using Scada.Server.NameSpace;
using Scada.Server.Security;
using SelriVo.IO.OPCNet;
using Xunit;

namespace Embedded.Tests.Server
{
    /// <summary>The jobs of the started server, each through a client of its contract.</summary>
    public class ServerJobsTests : IClassFixture<ServerFixture>
    {
        readonly ServerFixture m_server;

        public ServerJobsTests(ServerFixture server) { m_server = server; }

        Client Login(string user = "admin", string password = "admin", bool openPlant = true)
        {
            Client c = m_server.Connect();
            Assert.Equal(ServiceResult.Success, c.Service.CreateSession("test", "Test client", 60));
            UserDescriptor u; LicenseDescriptor l;
            Assert.Equal(ServiceResult.Success, c.Service.Login(user, password, User.SecurityCategories.Guest, out u, out l));
            if (openPlant) Assert.Equal(ServiceResult.Success, c.Service.OpenPlant("Demo", false, out var pc, out var xap));
            return c;
        }

        static ServiceResult TryLogin(Client c, string user, string password)
        {
            UserDescriptor u; LicenseDescriptor l;
            return c.Service.Login(user, password, User.SecurityCategories.Guest, out u, out l);
        }

        [Fact]
        public void SessionIsCreatedRefreshedAndClosed()
        {
            using (Client c = m_server.Connect())
            {
                Assert.Equal(ServiceResult.Success, c.Service.CreateSession("test", "Test client", 60));
                Assert.Equal(ServiceResult.Success, c.Service.RefreshSession());
                Assert.Equal(ServiceResult.Success, c.Service.CloseSession());
                Assert.Equal(ServiceResult.Failed, c.Service.RefreshSession());
            }
        }

        [Fact]
        public void LoginChecksUsersXmlAndLogoutEndsIt()
        {
            using (Client c = m_server.Connect())
            {
                c.Service.CreateSession("test", "Test client", 60);
                Assert.NotEqual(ServiceResult.Success, TryLogin(c, "admin", "wrong"));
                UserDescriptor u; LicenseDescriptor l;
                Assert.Equal(ServiceResult.Success, c.Service.Login("ADMIN", "admin", User.SecurityCategories.Guest, out u, out l));
                Assert.Equal("Administrator", u.Name);
                Assert.Equal(1, l.MaxClients);
                Assert.Equal(ServiceResult.Success, c.Service.Logout());
                List<PlantDescriptor> plants;
                Assert.Equal(ServiceResult.UnhautorizedUser, c.Service.BrowsePlants(out plants));
            }
        }

        [Fact]
        public void LoginCopyOfAUserKeepsItsID()
        {
            // CheckAuthentication hands the session a clone of the user of Users.xml.
            User user = new User("Operator", "oper", "oper1", User.SecurityCategories.Maintainer) { ID = 3 };
            Assert.Equal(3, ((User)user.Clone()).ID);
        }

        [Fact]
        public void UserCallsBeforeLoginAreRefused()
        {
            using (Client c = m_server.Connect())
            {
                c.Service.CreateSession("test", "Test client", 60);
                List<UserDescriptor> users;
                Assert.Equal(ServiceResult.UnhautorizedUser, c.Service.LoadUsersConfiguration(out users, "Demo"));
                Assert.Equal(ServiceResult.Failed, c.Service.DeleteUser("admin"));
                Assert.Equal(ServiceResult.Failed, c.Service.ChangeCredential("admin", "admin", "admin", "secret1"));
                string output;
                Assert.Equal(ServiceResult.UnhautorizedUser, c.Service.ExecuteCommand("ver server", out output));
            }
        }

        [Fact]
        public void OwnCredentialsAreChanged()
        {
            using (Client admin = Login())
            using (Client c = m_server.Connect())
            {
                admin.Service.CreateUser(new UserDescriptor2 { Name = "Keeper", UserName = "keeper", Password = "keeper1", CanChangeCredential = true, Plants = new[] { "Demo" } });
                c.Service.CreateSession("test", "Test client", 60);
                Assert.Equal(ServiceResult.Success, TryLogin(c, "keeper", "keeper1"));
                Assert.Equal(ServiceResult.BadFormat, c.Service.ChangeCredential("keeper", "keeper1", "keeper", "short"));
                Assert.Equal(ServiceResult.Success, c.Service.ChangeCredential("keeper", "keeper1", "keeper2", "secret22"));
                using (Client other = m_server.Connect())
                {
                    other.Service.CreateSession("test", "Test client", 60);
                    Assert.NotEqual(ServiceResult.Success, TryLogin(other, "keeper", "keeper1"));
                    Assert.Equal(ServiceResult.Success, TryLogin(other, "keeper2", "secret22"));
                }
                admin.Service.DeleteUser("keeper2");
            }
        }

        [Fact]
        public void UsersAreAdministered()
        {
            using (Client c = Login())
            {
                var oper = new UserDescriptor2 { Name = "Operator", UserName = "oper", Password = "oper123", Level = User.SecurityCategories.Maintainer, Plants = new[] { "Demo" } };
                Assert.Equal(ServiceResult.Success, c.Service.CreateUser(oper));
                List<UserDescriptor> users;
                Assert.Equal(ServiceResult.Success, c.Service.LoadUsersConfiguration(out users, "Demo"));
                oper.ID = users.Single(u => u.UserName == "oper").ID;
                oper.Name = "Night operator";
                Assert.Equal(ServiceResult.Success, c.Service.UpdateUser(oper));
                Assert.Equal(ServiceResult.Success, c.Service.ResetUserPassword("oper", "temp123"));
                using (Client o = m_server.Connect())
                {
                    o.Service.CreateSession("test", "Test client", 60);
                    Assert.Equal(ServiceResult.Success, TryLogin(o, "oper", "temp123"));
                }
                Assert.Equal(ServiceResult.Success, c.Service.DeleteUser("oper"));
                Assert.Equal(ServiceResult.UserNotExists, c.Service.DeleteUser("oper"));
            }
        }

        [Fact]
        public void PlantsAreBrowsedOpenedAndClosedWithinTheLicence()
        {
            using (Client a = Login())
            using (Client b = Login())
            using (Client c = Login(openPlant: false))
            {
                List<PlantDescriptor> plants;
                Assert.Equal(ServiceResult.Success, c.Service.BrowsePlants(out plants));
                Assert.Equal("Demo", plants.Single().ApplicationName);
                // Two clients hold the plant and the licence allows one more than MaxClients = 1.
                Assert.Equal(ServiceResult.LicenseLimit, c.Service.OpenPlant("Demo", false, out var pc, out var xap));
                Assert.Equal(ServiceResult.Success, a.Service.ClosePlant());
                Assert.Equal(ServiceResult.Success, c.Service.OpenPlant("Demo", false, out pc, out xap));
                Assert.NotNull(pc);
            }
        }

        [Fact]
        public void GroupReceivesDataChangesAndTagIsWritten()
        {
            using (Client c = Login())
            {
                bool[] results; int group; int[] handles; ItemAttributes[] attributes;
                var items = new[] { new ItemDescriptor { Path = "CH1:Temperature", ClientHandle = 7 } };
                Assert.Equal(ServiceResult.Success, c.Service.CreateGroup("", 1, 200, true, items, out results, out group, out handles, out attributes));
                Assert.True(results[0]);
                DataValue v;
                do Assert.True(c.DataChanges.TryTake(out v, 20000)); while (v.Quality != (short)Quality.Good);

                items[0].ServerHandle = handles[0];
                items[0].Value = 25.5;
                OPCNetWriteResult[] written;
                Assert.Equal(ServiceResult.Success, c.Service.Write("", group, items, out written));
                Assert.Equal(OPCNetWriteResult.Success, written[0]);
                do Assert.True(c.DataChanges.TryTake(out v, 20000)); while (Convert.ToDouble(v.Value) != 25.5);
            }
        }

        [Fact]
        public void WrittenBufferIsLoggedWithItsBytesApart()
        {
            using (Client c = Login())
            {
                bool[] results; int group; int[] handles; ItemAttributes[] attributes;
                var items = new[] { new ItemDescriptor { Path = "CH0:Temperature10", ClientHandle = 1, Description = "Recipe block" } };
                c.Service.CreateGroup("", 1, 200, true, items, out results, out group, out handles, out attributes);
                items[0].ServerHandle = handles[0];
                items[0].Value = Enumerable.Range(0, 12).Select(i => (byte)i).ToArray();
                OPCNetWriteResult[] written;
                Assert.Equal(ServiceResult.Success, c.Service.Write("", group, items, out written));
                List<EventLogEntryDescriptor> events;
                Assert.Equal(ServiceResult.Success, c.Service.GetEventsLog(true, out events));
                Assert.EndsWith("new value [00,01,02,03,04,05,06,07,08,09]", events.First(e => e.Description.StartsWith("Write Recipe block")).Notes);
            }
        }

        static bool Wait(Func<bool> condition)
        {
            for (DateTime end = DateTime.Now.AddSeconds(60); DateTime.Now < end; System.Threading.Thread.Sleep(200))
                if (condition()) return true;
            return false;
        }

        static AlarmDescriptor Alarm(Client c, Func<AlarmDescriptor, bool> condition)
        {
            AlarmDescriptor found = null;
            Assert.True(Wait(() =>
            {
                List<AlarmDescriptor> alarms;
                c.Service.GetAlarms(out alarms);
                return (found = alarms.FirstOrDefault(a => a.Tag == "CH1:Pump" && condition(a))) != null;
            }));
            return found;
        }

        [Fact]
        public void AlarmIsDetectedMailedListedAcknowledgedResetAndLogged()
        {
            using (Client c = Login())
            {
                bool[] results; int group; int[] handles; ItemAttributes[] attributes;
                var items = new[] { new ItemDescriptor { Path = "CH1:Pump", ClientHandle = 1 } };
                c.Service.CreateGroup("", 1, 200, true, items, out results, out group, out handles, out attributes);
                items[0].ServerHandle = handles[0];
                items[0].Value = true;
                OPCNetWriteResult[] written;
                c.Service.Write("", group, items, out written);

                AlarmDescriptor alarm = Alarm(c, a => a.State && !a.Acquired);
                Assert.True(Wait(() => { lock (m_server.Smtp.Messages) return m_server.Smtp.Messages.Any(m => m.To.Contains("maintenance@plant.example")); }));
                Assert.Equal(ServiceResult.Success, c.Service.AcquireAlarms(new List<AlarmDescriptor> { alarm }));
                Alarm(c, a => a.Acquired);
                bool[] reset;
                Assert.Equal(ServiceResult.Success, c.Service.ResetAlarms(new List<AlarmDescriptor> { alarm }, out reset));
                Assert.True(reset[0]);
                Alarm(c, a => !a.State);

                List<AlarmLogEntryDescriptor> log;
                Assert.True(Wait(() => c.Service.GetAlarmLog("CH1:Pump", out log) == ServiceResult.Success && log.Count == 4));
                c.Service.GetAlarmLog("CH1:Pump", out log);
                var operations = log.Select(e => (Scada.Server.Logs.Logs.AlarmOperations)e.Operation).ToArray();
                Assert.Equal(new[] { Scada.Server.Logs.Logs.AlarmOperations.ResetAlarmByCommand, Scada.Server.Logs.Logs.AlarmOperations.ResettingAlarm,
                    Scada.Server.Logs.Logs.AlarmOperations.AcquireAlarm, Scada.Server.Logs.Logs.AlarmOperations.SetAlarm }, operations);
                Assert.Equal(ServiceResult.Success, c.Service.GetAlarmsLog(out log));
                Assert.Equal(4, log.Count(e => e.Tag == "CH1:Pump"));
                List<EventLogEntryDescriptor> events;
                Assert.Equal(ServiceResult.Success, c.Service.GetEventsLog(true, out events));
                Assert.Contains(events, e => e.Description == "Login");
            }
        }

        [Fact]
        public void PlantScriptReadsATagIntoTheVirtualChannel()
        {
            using (Client c = Login())
            {
                bool[] results; int group; int[] handles; ItemAttributes[] attributes;
                var items = new[] { new ItemDescriptor { Path = "CH1:Temperature", ClientHandle = 1 }, new ItemDescriptor { Path = "CH0:Temperature10", ClientHandle = 2 } };
                c.Service.CreateGroup("", 1, 200, true, items, out results, out group, out handles, out attributes);
                var write = new[] { new ItemDescriptor { Path = "CH1:Temperature", ServerHandle = handles[0], Value = 21.5 } };
                OPCNetWriteResult[] written;
                c.Service.Write("", group, write, out written);
                DataValue v;
                do Assert.True(c.DataChanges.TryTake(out v, 20000), m_server.Output); while (!(v.Value is short && (short)v.Value == 215));
            }
        }

        [Fact]
        public void VirtualChannelGroupIsSwitchedOffAndOn()
        {
            using (Client c = Login())
            {
                bool[] results; int group; int[] handles; ItemAttributes[] attributes;
                var items = new[] { new ItemDescriptor { Path = "CH1:Temperature", ClientHandle = 1 }, new ItemDescriptor { Path = "CH0:Temperature10", ClientHandle = 2 } };
                c.Service.CreateGroup("", 1, 200, true, items, out results, out group, out handles, out attributes);
                Assert.Equal(ServiceResult.Success, c.Service.SetGroups(new[] { "" }, new[] { group }, new[] { false }, new[] { 200 }, out results));
                Assert.Equal(ServiceResult.Success, c.Service.SetGroups(new[] { "" }, new[] { group }, new[] { true }, new[] { 200 }, out results));
                var write = new[] { new ItemDescriptor { Path = "CH1:Temperature", ServerHandle = handles[0], Value = 23.5 } };
                OPCNetWriteResult[] written;
                c.Service.Write("", group, write, out written);
                DataValue v;
                do Assert.True(c.DataChanges.TryTake(out v, 20000), m_server.Output); while (!(v.Value is short && (short)v.Value == 235));
            }
        }

        [Fact]
        public void ModbusMasterReadsTheChannelThroughTheSlaveGateway()
        {
            m_server.Device.Nodes.Add(1);
            using (Client c = Login())
            {
                bool[] results; int group; int[] handles; ItemAttributes[] attributes;
                var items = new[] { new ItemDescriptor { Path = "CH1:Temperature", ClientHandle = 1, Value = 12.3 } };
                c.Service.CreateGroup("", 1, 200, true, items, out results, out group, out handles, out attributes);
                items[0].ServerHandle = handles[0];
                OPCNetWriteResult[] written;
                Assert.Equal(ServiceResult.Success, c.Service.Write("", group, items, out written));
            }
            using (var master = new System.Net.Sockets.TcpClient("localhost", m_server.ModbusPort))
            {
                // Read holding register 400011 (PDU address 10) of node 1: transaction 7, one register.
                byte[] request = { 0, 7, 0, 0, 0, 6, 1, 3, 0, 10, 0, 1 };
                master.GetStream().Write(request, 0, request.Length);
                byte[] reply = new byte[11];
                int n = 0;
                master.ReceiveTimeout = 10000;
                while (n < reply.Length) n += master.GetStream().Read(reply, n, reply.Length - n);
                Assert.Equal(new byte[] { 0, 7, 0, 0, 0, 5, 1, 3, 2 }, reply.Take(9).ToArray());
                Assert.Equal(123, reply[9] << 8 | reply[10]);
            }
        }

        [Fact]
        public void TrendSamplesAreBrowsedQueriedDownloadedModifiedAndDeleted()
        {
            using (Client c = Login())
            {
                var query = new QueryTrendDescriptor { StartDate = DateTime.Now.AddHours(-1), EndDate = DateTime.Now.AddHours(1) };
                int records = 0, id = -1, request;
                // The engine waits 20 s before its first sample.
                Assert.True(Wait(() => c.Service.QueryTrend(1, "Temperatures", query, out records, out id, out request) == ServiceResult.Success && records > 0));
                bool end; byte[] data;
                Assert.Equal(ServiceResult.Success, c.Service.DownloadTrend(2, id, out end, out data, out request));
                Assert.NotEmpty(data);
                string json;
                Assert.Equal(ServiceResult.Success, c.Service.QueryDB("Temperatures", "sqlquery", "SELECT COUNT(*) FROM <TableName>", "scalar", "", out json));
                Assert.True(int.Parse(json) >= records);

                Assert.Equal(ServiceResult.Success, c.Service.ModifyTrend("Temperatures", 2, "Temperature every 2 s", 0, -1, false,
                    new[] { false }, new[] { "CH1:Temperature" }, new[] { 0.0 }, new[] { false }, new[] { true }));
                List<OPCNetElementDescriptor> items; List<TrendDescriptor> trends;
                Assert.Equal(ServiceResult.Success, c.Service.BrowseDataLogger(3, out items, out trends, out request));
                Assert.Equal("Temperature every 2 s", trends.Single(t => t.Name == "Temperatures").Description);

                Assert.Equal(ServiceResult.Success, c.Service.DeleteTrend("Temperatures"));
                c.Service.QueryTrend(4, "Temperatures", query, out records, out id, out request);
                Assert.True(records < 3);
            }
        }

        [Fact]
        public void MaintenanceModeIsSetAndCleared()
        {
            using (Client c = Login())
            {
                bool maintenance;
                Assert.Equal(ServiceResult.Success, c.Service.SetMaintenance(600));
                c.Service.RefreshSessionWithStates(out maintenance);
                Assert.True(maintenance);
                Assert.Equal(ServiceResult.Success, c.Service.SetMaintenance(0));
                c.Service.RefreshSessionWithStates(out maintenance);
                Assert.False(maintenance);
            }
        }

        [Fact]
        public void AlarmsConfigurationIsLoadedAndSaved()
        {
            using (Client c = Login())
            {
                List<AlarmConfigDescriptor> alarms; List<RecipientDescriptor> recipients;
                Assert.Equal(ServiceResult.Success, c.Service.LoadAlarmsConfiguration(out alarms, out recipients));
                recipients.Add(new RecipientDescriptor { Name = "Maintenance", Email = "maintenance@plant.example" });
                Assert.Equal(ServiceResult.Success, c.Service.SaveAlarmsConfiguration(alarms, recipients));
                Assert.Equal(ServiceResult.Success, c.Service.LoadAlarmsConfiguration(out alarms, out recipients));
                Assert.Contains(recipients, r => r.Email == "maintenance@plant.example");
            }
        }

        [Fact]
        public void ChannelsReportStatusAndDiagnostics()
        {
            using (Client c = Login())
            {
                List<ChannelStatusDescriptor> channels; ServerDiagnostic diagnostic;
                Assert.Equal(ServiceResult.Success, c.Service.GetChannelsStatus(out channels));
                Assert.Equal(ServiceResult.Success, c.Service.GetDiagnotics(out diagnostic, out channels));
                Assert.NotNull(diagnostic);
                Assert.True(channels.Single(ch => ch.ChannelName == "CH1").Connected);
                Assert.Equal(ServiceResult.Success, c.Service.ResetChannelStatistics("CH1"));
            }
        }

        [Fact]
        public void AdministratorCommandsRun()
        {
            using (Client c = Login())
            {
                string output;
                Assert.Equal(ServiceResult.Success, c.Service.ExecuteCommand("ver server", out output));
                Assert.Matches(@"^\d+\.\d+\.\d+\.\d+$", output);
                c.Service.ExecuteCommand("ping 127.0.0.1", out output);
                Assert.StartsWith("127.0.0.1:", output);
                c.Service.ExecuteCommand("listening localhost " + new Uri(m_server.Address).Port, out output);
                Assert.EndsWith("Client exists", output);
                // Node and address in upper-case hexadecimal.
                c.Service.ExecuteCommand("read CH1 MODBUS_TCP 0X01 400011 1", out output);
                Assert.StartsWith("400011 1:", output);
                c.Service.ExecuteCommand("read CH1 EZ80 0X01 0X0 4", out output);
                Assert.StartsWith("0X0 4:41-42-43-44", output);
                c.Service.ExecuteCommand("chlist", out output);
                Assert.Contains("CH1", output);
            }
        }

        [Fact]
        public void SchedulersAndClocksAreFoundInXaml()
        {
            using (Client c = Login())
            {
                List<string> groups; List<SchedulerEntityData> schedulers; List<ClockEntityData> clocks;
                Assert.Equal(ServiceResult.Success, c.Service.GetSchedulersAndTimeData(out groups, out schedulers, out clocks));
                Assert.Equal("Pump program", schedulers.Single().Description);
                Assert.Equal("CH0:Clock", clocks.Single().ItemID);
            }
        }

        [Fact]
        public void UserFilesAreSavedBrowsedAndDeleted()
        {
            using (Client c = Login())
            {
                List<FileDescriptor> files;
                var reports = new FileSystemFilter { idFilter = "reports" };
                Assert.Equal(ServiceResult.Success, c.Service.FileSystemBrowse("", reports, out files));
                Assert.Equal(ServiceResult.Success, c.Service.FileSystemCreateOrSave("", new FileDescriptor { Name = "Notes", idFilter = "reports", RawFile = "pump checked" }));
                Assert.Equal(ServiceResult.Success, c.Service.FileSystemBrowse("", reports, out files));
                Assert.Equal("pump checked", files.Single().RawFile);
                Assert.Equal(ServiceResult.Success, c.Service.FileSystemDelete("", files.Single().FileName));
                c.Service.FileSystemBrowse("", reports, out files);
                Assert.Empty(files);
            }
        }

        [Fact]
        public void HourlyIntegrationGivesOneRecordAnHour()
        {
            using (Client c = Login())
            {
                var query = new QueryTrendDescriptor { StartDate = DateTime.Now.AddMinutes(-10), EndDate = DateTime.Now.AddMinutes(10) };
                int records = 0, id = -1, request;
                Assert.True(Wait(() => c.Service.QueryTrend(1, "Temperatures", query, out records, out id, out request) == ServiceResult.Success && records > 2));
                query.Aggregation = TrendAggregationType.Integration_PerHour;
                Assert.Equal(ServiceResult.Success, c.Service.QueryTrend(2, "Temperatures", query, out records, out id, out request));
                bool end; byte[] data;
                Assert.Equal(ServiceResult.Success, c.Service.DownloadTrend(3, id, out end, out data, out request));
                // A record of the one-column trend takes 8 bytes of time and 9 of value and quality;
                // the 20 minutes queried lie in at most two hours.
                Assert.InRange(data.Length / 17, 1, 2);
            }
        }
    }
}
