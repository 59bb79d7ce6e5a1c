using global::PLCSketch;
using Embedded.Tests.PLCSketchProject;
using Xunit;

namespace Embedded.Tests.PLCSketchDevice
{
    public partial class DeviceJobsTests
    {
        // The PID's setpoints in the controller (Bp and Ti 100, Ymax and Windup 100 %: FF-FF); its
        // setpoint dialog, opened in debug, shows them, and OK with nothing touched writes the same
        // Windup back (bytes 12-13 of the block's setpoints).
        [Fact]
        public void PidSetpointOkLeavesAnUntouchedWindup()
        {
            var pid = PIDBlock.CreateForLibrary();
            byte[] setpoints = { 0, 0, 100, 0, 100, 0, 0, 0, 0, 0, 0xFF, 0xFF, 0xFF, 0xFF, 0, 0 };
            Sketch.Run(() => { App.Channel.Open(App.ConnectionType); App.Channel.WriteRam(plc.Code, pid.SetpointAddress, setpoints); App.Channel.Close(); });
            EditSetpoints(pid, 500, Sketch.Ok);
            Assert.Equal(new byte[] { 0xFF, 0xFF }, Memory(pid.SetpointAddress + 12, 2));
        }
    }
}
