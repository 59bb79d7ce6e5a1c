using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using Scada.Server;
using Scada.Server.NameSpace;
using Embedded.Tests.Server;
using Xunit;

namespace Embedded.Tests.Services
{
    /// <summary>The data logger samples the sample trend (CH1:Temperature each second) and the client browses and queries it.</summary>
    public class TrendTests : IClassFixture<ServicesFixture>
    {
        readonly ServicesFixture m_server;

        public TrendTests(ServicesFixture server) { m_server = server; }

        static TrendDescriptor Browse(Client c)
        {
            List<OPCNetElementDescriptor> items; List<TrendDescriptor> trends; int id;
            Assert.Equal(ServiceResult.Success, c.Service.BrowseDataLogger(1, out items, out trends, out id));
            return trends.Single(t => t.Name == "Temperature");
        }

        [Fact]
        public void TrendSamplesAndIsQueriedDownloadedModifiedAndDeleted()
        {
            using (var c = m_server.Login())
            {
                TrendDescriptor trend = null;
                for (int i = 0; i < 60 && (trend == null || trend.Points < 3); i++, Thread.Sleep(1000)) trend = Browse(c);
                Assert.True(trend.Points >= 3, "samples: " + trend.Points);
                Assert.Equal("CH1:Temperature", trend.Columns.Single().ItemID);
                using (var db = new Mono.Data.Sqlite.SqliteConnection("Data Source=" + m_server.DataPath + "/datalogger.mdb"))
                {
                    db.Open();
                    Assert.True(Convert.ToInt32(new Mono.Data.Sqlite.SqliteCommand("SELECT COUNT(*) FROM Demo_Temperature", db).ExecuteScalar()) >= 3, "samples stored in the file");
                }

                int records, serverID, id;
                var query = new QueryTrendDescriptor { StartDate = DateTime.Now.AddHours(-1), EndDate = DateTime.Now.AddHours(1), Aggregation = TrendAggregationType.None, QueryType = TrendQueryType.None };
                Assert.Equal(ServiceResult.Success, c.Service.QueryTrend(1, "Temperature", query, out records, out serverID, out id));
                Assert.True(records >= 3);
                bool end; byte[] data;
                Assert.Equal(ServiceResult.Success, c.Service.DownloadTrend(2, serverID, out end, out data, out id));
                Assert.NotEmpty(data);

                string json;
                Assert.Equal(ServiceResult.Success, c.Service.QueryDB("Temperature", "sqlquery", "SELECT COUNT(*) FROM <TableName>", "scalar", "", out json));
                Assert.True(int.Parse(json) >= 3);

                Assert.Equal(ServiceResult.Success, c.Service.ModifyTrend("Temperature", 2000, "Every two seconds", 1, 0, false, new[] { false }, new[] { "CH1:Temperature" }, new[] { 0.0 }, new[] { false }, new[] { true }));
                Assert.Equal("Every two seconds", Browse(c).Description);
                Assert.Equal(ServiceResult.Success, c.Service.DeleteTrend("Temperature"));
                Assert.True(Browse(c).Points <= 1);
            }
        }
    }
}
