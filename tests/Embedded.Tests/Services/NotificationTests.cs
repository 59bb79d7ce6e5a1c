using System.Collections.Generic;
using System.Linq;
using System.Threading;
using Scada.Server;
using Scada.Server.NameSpace;
using SelriVo.IO.OPCNet;
using Xunit;

namespace Embedded.Tests.Services
{
    /// <summary>An alarm that sets is sent by SMS through the SMS service, and the sending is in the event log.</summary>
    public class NotificationTests : IClassFixture<ServicesFixture>
    {
        readonly ServicesFixture m_server;

        public NotificationTests(ServicesFixture server) { m_server = server; }

        [Fact]
        public void AlarmIsSentBySms()
        {
            using (var c = m_server.Login())
            {
                bool[] results; int group; int[] handles; ItemAttributes[] attributes;
                var items = new[] { new ItemDescriptor { Path = "CH1:Pump", ClientHandle = 1 } };
                c.Service.CreateGroup("", 1, 200, true, items, out results, out group, out handles, out attributes);
                items[0].ServerHandle = handles[0];
                items[0].Value = true;
                OPCNetWriteResult[] written;
                c.Service.Write("", group, items, out written);

                Stubs.Sms.SmsServer.Request sms = null;
                for (int i = 0; i < 150 && sms == null; i++, Thread.Sleep(200))
                    lock (m_server.Sms.Requests) sms = m_server.Sms.Requests.FirstOrDefault();
                Assert.NotNull(sms);
                Assert.Contains("\"recipient\":[\"+390000000001\"]", sms.Body);
                Assert.Contains("Evento:Pump alarm", sms.Body.Replace("\\n", "\n"));
                List<EventLogEntryDescriptor> events = null;
                for (int i = 0; i < 50 && (events == null || !events.Any(e => e.Description.Contains("notified by SMS to Maintenance"))); i++, Thread.Sleep(200))
                    c.Service.GetEventsLog(true, out events);
                Assert.Contains(events, e => e.Description.Contains("notified by SMS to Maintenance"));
            }
        }
    }
}
