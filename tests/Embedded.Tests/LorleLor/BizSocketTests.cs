using System.Net;
using System.Net.Sockets;
using global::LorleLor.Network;
using Xunit;

namespace Embedded.Tests.LorleLor
{
    public class BizSocketTests
    {
        [Fact]
        public void ServerAcceptsAClientAndExchangesData()
        {
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            int port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            var server = new BizSocket("127.0.0.1", port);
            server.SocketReceive += e => e.Socket.SendData(new[] { (byte)(e.ReceivedBuffer[0] + 1) });
            server.StartListen();
            try
            {
                using (var client = new TcpClient("127.0.0.1", port))
                {
                    var stream = client.GetStream();
                    stream.ReadTimeout = 5000;
                    stream.Write(new byte[] { 41 }, 0, 1);
                    Assert.Equal(42, stream.ReadByte());
                }
                // A server that stops listens again when it is started anew.
                server.Stop();
                server.StartListen();
                using (var client = new TcpClient("127.0.0.1", port))
                {
                    var stream = client.GetStream();
                    stream.ReadTimeout = 5000;
                    stream.Write(new byte[] { 1 }, 0, 1);
                    Assert.Equal(2, stream.ReadByte());
                }
            }
            finally
            {
                server.Stop();
            }
        }
    }
}
