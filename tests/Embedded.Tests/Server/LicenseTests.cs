using System;
using Scada.Server;
using Scada.Server.NameSpace;
using Scada.Server.Security;
using Xunit;

namespace Embedded.Tests.Server
{
    /// <summary>A server whose licence (Licenses.xml) ended yesterday.</summary>
    public class ExpiredLicenseFixture : ServerFixture
    {
        protected override LicenseDescriptor License()
        {
            return new LicenseDescriptor { Name = "BASICS", LicenseStartDate = DateTime.Now.AddYears(-1), LicenseEndDate = DateTime.Now.AddDays(-1) };
        }
    }

    public class LicenseTests : IClassFixture<ExpiredLicenseFixture>
    {
        readonly ServerFixture m_server;

        public LicenseTests(ExpiredLicenseFixture server) { m_server = server; }

        [Fact]
        public void LoginIsRefusedAfterTheLicenceEnds()
        {
            using (Client c = m_server.Connect())
            {
                c.Service.CreateSession("test", "Test client", 60);
                UserDescriptor u; LicenseDescriptor l;
                Assert.Equal(ServiceResult.LicenseLimit, c.Service.Login("admin", "admin", User.SecurityCategories.Guest, out u, out l));
            }
        }
    }
}
