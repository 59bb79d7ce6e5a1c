using System.Collections;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using global::PLCSketch;
using RalroVio.Controls;
using Embedded.Tests.PLCSketchProject;
using Xunit;

namespace Embedded.Tests.PLCSketchBlocks
{
    public partial class MainWindowJobsTests
    {
        // The compensator of the HVAC library on the sheet (below the other jobs' blocks): a variable
        // wired to each input with the Connect tool, clicked at the middle of the pin (its enable E
        // stands on row 3), then PLC > Compile.
        [Fact]
        public void WiresACompensatorsEnableAndCompilesIt()
        {
            Sheet();
            string name = null;
            string output = Sketch.Run(() =>
            {
                CompensatorBlock compensator = Put(CompensatorBlock.CreateForLibrary(), 540, 450);
                var bar = Sketch.Field<ToolBar>(Sketch.Form, "tlbProgram");
                Sketch.Form.GetType().GetMethod("tlbProgram_ButtonClick", Any).Invoke(Sketch.Form, new object[] { bar, new ToolBarButtonClickEventArgs(Sketch.Field<ToolBarButton>(Sketch.Form, "tlbConnect")) });
                int y = 414;
                foreach (Pin input in compensator.Pins.Cast<Pin>().Where(p => !p.Output))
                {
                    PLC plc = Sketch.Form.CurrentPLC;
                    var memory = new MemoryVariable { Name = "C" + input.Text, Type = input.Type, ID = plc.GetNewVariableID() };
                    plc.Variables.Add(memory);
                    VariableBlock variable = Put(new VariableBlock(memory.Name, new ArrayList { new Pin("Y", input.Type, true, 0, 999, Pin.PinType.Input) }), 360, y += 36);
                    variable.VariableID = memory.ID;
                    variable.Local = false;
                    foreach (Pin pin in new[] { (Pin)variable.Pins[0], input })
                    {
                        Rectangle r = pin.Rectangle;
                        var middle = new Point(r.X + r.Width / 2, r.Y + r.Height / 2);
                        Mouse("MouseMove", middle);
                        Mouse("MouseDown", middle);
                    }
                }
                name = compensator.Name;
                App.OutputWindow.Text = "";
                Sketch.Click("m_mnuPLCCompile_Click");
                return App.OutputWindow.Text;
            });
            Assert.Contains("Program analyze connections", output);
            Assert.False(output.Split('\n').Any(l => l.Contains("unconnected") && l.Contains(name)), output);
        }
    }
}
