using System.Collections.Generic;
using System.Windows.Forms;
using PLCSketch;
using PLCSketch.UI;
using SelriVo.Historian;
using SelriVo.IO.Drivers;
using Xunit;

namespace Embedded.Tests.PLCSketch
{
    public class FormResourcesTests
    {
        // A form of 006 reads its resource set (PLCSketch.UI.UITaskProperties.resources: two image lists
        // whose images it names one by one) in InitializeComponent.
        [Fact]
        public void HistorianTaskDialogOpensWithItsResources()
        {
            var task = new HistorianTask { Description = "Boiler", TaskRead = "ch1,MODBUS_TCP,7,400010,5" };
            var channels = new List<ChannelConfiguration> { new TCPChannelConfiguration { Name = "ch1" } };
            using (var form = new UITaskProperties(task, channels))
            {
                form.Show();
                Application.DoEvents();
                Assert.True(form.Visible);
            }
        }

        // A block dialog reads its base's resource set (PLCSketch.UICodeBlockBase.resources: name,
        // remark and buttons) before its own; without it none of the ~90 block dialogs opens.
        [Fact]
        public void BlockDialogOpensOnItsBaseResources()
        {
            var block = new TimerBlock { Name = "T1" };
            using (var form = new UITimer(block, new FBDProgram()))
            {
                form.Show();
                Application.DoEvents();
                Assert.True(form.Visible);
            }
        }
    }
}
