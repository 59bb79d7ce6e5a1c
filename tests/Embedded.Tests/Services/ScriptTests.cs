using System;
using System.IO;
using Scada.Server;
using Scada.Server.NameSpace;
using SelriVo.IO.OPCNet;
using Xunit;

namespace Embedded.Tests.Services
{
    /// <summary>The plant script (Script.cs beside the server files), compiled and started when the server boots.</summary>
    public class ScriptTests : IDisposable
    {
        const string Script = @"using System; using System.Threading; using SelriVo.IO.OPCNet;
namespace SelriVo.Framework {
    public class SelriVoScript {
        public void Main(Context context) {
            while (true) {
                OPCNetReadResult r = OPCNetReadResult.Success; object v; Quality q;
                if (context.Channels.Read(""CH1:Temperature"", OPCNetTypeCode.Double, ref r, out v, out q) && q == Quality.Good)
                    context.VirtualMemory.Write(0, (short)(Convert.ToDouble(v) * 2));
                Thread.Sleep(100);
            }
        }
    }
}";
        readonly ServicesFixture m_server = new ServicesFixture(dataPath => File.WriteAllText(dataPath + "/Script.cs", Script));

        public void Dispose() { m_server.Dispose(); }

        [Fact]
        public void ScriptReadsATagAndWritesTheVirtualMemory()
        {
            Assert.Contains("Script compiled successfully", m_server.Output);
            using (var c = m_server.Login())
            {
                bool[] results; int group; int[] handles; ItemAttributes[] attributes;
                var items = new[] { new ItemDescriptor { Path = "CH1:Temperature", ClientHandle = 1 }, new ItemDescriptor { Path = "CH0:Counter", ClientHandle = 2 } };
                Assert.Equal(ServiceResult.Success, c.Service.CreateGroup("", 1, 200, true, items, out results, out group, out handles, out attributes));
                items[0].ServerHandle = handles[0];
                items[0].Value = 21.5;
                OPCNetWriteResult[] written;
                Assert.Equal(ServiceResult.Success, c.Service.Write("", group, new[] { items[0] }, out written));
                DataValue v;
                do Assert.True(c.DataChanges.TryTake(out v, 20000)); while (Convert.ToDouble(v.Value) != 43);
            }
        }
    }
}
