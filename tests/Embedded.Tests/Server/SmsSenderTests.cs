using System.Linq;
using System.Net;
using System.Net.Sockets;
using Scada.Server.Alarms;
using Xunit;

namespace Embedded.Tests.Server
{
    public class SmsSenderTests
    {
        [Fact]
        public void SmsIsPostedToTheApiWithTheKeysOfTheLogin()
        {
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            int port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            var api = new Stubs.SmsApi.SmsApi(port);
            try
            {
                SMSSender.BASEURL = api.BaseUrl;
                string error;
                Assert.True(SMSSender.Send(new SMSMessage { Number = "3331234567", Body = "Pump running", Subject = "Pump alarm" }, out error));
                Stubs.SmsApi.SmsApi.Request sent = api.Requests.Single();
                Assert.Equal("USERKEY", sent.UserKey);
                Assert.Equal("SESSIONKEY", sent.SessionKey);
                Assert.Contains("\"recipient\":[\"3331234567\"]", sent.Body);
                Assert.Contains("Pump running", sent.Body);
            }
            finally { api.Stop(); }
        }
    }
}
