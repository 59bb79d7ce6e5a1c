using System.IO;
using SelriVo.Serialization;
using Xunit;

namespace Embedded.Tests.Designer
{
    public class ConfigurationTests
    {
        // The designer's opc.xml goes through
        // XMLSerializer and comes back with the fields only 007's copy holds.
        [Fact]
        public void OpcConfigurationRoundTripsThroughXmlSerializer()
        {
            string file = Path.Combine(Path.GetTempPath(), "designer-opc-" + Path.GetRandomFileName() + ".xml");
            OPCConfiguration conf = new OPCConfiguration { PlantName = "Plant 7", PlantID = "WXYZ", DownloadWindowsPhone = false };
            conf.Items.Add(new OPCItemElement { ItemID = "PLC_01H[T1]", ItemType = NativeItemType.Digital, Driver = Drivers.DRIVER_MODBUSRTU, ProtocolFlags = 3, Formula = "Me*2", Max = 50, GroupNode = true });
            try
            {
                OPCConfiguration.Save(conf, file);
                OPCConfiguration back = OPCConfiguration.Load(file);

                Assert.Equal("Plant 7", back.PlantName);
                Assert.Equal("WXYZ", back.PlantID);
                Assert.False(back.DownloadWindowsPhone);
                OPCItemElement item = Assert.Single(back.Items);
                Assert.Equal("PLC_01H[T1]", item.ItemID);
                Assert.Equal(NativeItemType.Digital, item.ItemType);
                Assert.Equal(Drivers.DRIVER_MODBUSRTU, item.Driver);
                Assert.Equal(3, item.ProtocolFlags);
                Assert.Equal("Me*2", item.Formula);
                Assert.Equal(50, item.Max);
                Assert.False(item.GroupNode); // not tagged XMLSerialize
            }
            finally
            {
                File.Delete(file);
            }
        }

        // The number formats 006 exports to the HMI: with or without '#', anything else is "0".
        [Fact]
        public void HmiFormatMapsKnownFormatsAndFallsBackToInteger()
        {
            Assert.Equal("0.00", OPCItemElement.GetHMIFormat("{0:#0.00}"));
            Assert.Equal("0.0", OPCItemElement.GetHMIFormat("{0:0.0}"));
            Assert.Equal("0", OPCItemElement.GetHMIFormat("{0:N2}"));
            Assert.Equal("0", OPCItemElement.GetHMIFormat(null));
        }

        // A user without plants is written as an empty <Plants /> element; loading comes back with
        // the empty list and the members written after it.
        [Fact]
        public void UserWithoutPlantsIsLoadedBack()
        {
            string file = Path.Combine(Path.GetTempPath(), "designer-users-" + Path.GetRandomFileName() + ".xml");
            UserConfiguration conf = new UserConfiguration();
            conf.CreateDefaultUser();
            conf.Users[0].Plants.Clear();
            conf.Users[0].ClientTimeout = 30;
            try
            {
                UserConfiguration.Save(conf, file);
                var load = System.Threading.Tasks.Task.Run(() => UserConfiguration.Load(file));
                Assert.True(load.Wait(20000));
                User user = Assert.Single(load.Result.Users);
                Assert.Empty(user.Plants);
                Assert.Equal(30, user.ClientTimeout);
            }
            finally
            {
                File.Delete(file);
            }
        }
    }
}
