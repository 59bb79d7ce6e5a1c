using System.Linq;
using System.Text.RegularExpressions;
using System.Xml.Linq;
using SelriVo.Designer;
using Xunit;

namespace Embedded.Tests.Designer
{
    public class XamlCreatorTests
    {
        // A PLC value node gets XamlCreator's XAML under 006's type name, filled in two steps
        // (unit, format and limits when the node is made, PLC.DiagnosticHMI.cs; the OPC path when it is dropped on a
        // page, MainForm.plcmenu) and the synoptic editor loads it: a display bound to the tag.
        [Fact]
        public void HmiValueNodeGivesADisplayBoundToTheDroppedTag()
        {
            string node = string.Format(XamlCreator.GetParametrizedXaml(XamlCreator.ObjType.Value, "Boiler temp"), "{0}", "C", "0.0", 0, 120);
            string dropped = string.Format(node, "PLC_01H[T1]");

            XElement icon = XElement.Parse("<p xmlns:sei=\"i\" xmlns:ser=\"r\">" + dropped + "</p>").Elements().Single();
            Assert.Equal("Boiler temp", (string)icon.Attribute("Description"));
            XElement binding = icon.Element(XName.Get("TextDisplay.Text", "i")).Elements().Single();
            Assert.Equal(XName.Get("SENumericBinding", "r"), binding.Name);
            Assert.Equal("PLC_01H[T1]", (string)binding.Attribute("ItemID"));
            Assert.Equal("C", (string)binding.Attribute("UM"));
            Assert.Equal("0.0", (string)binding.Attribute("Format"));
            Assert.Equal("120", (string)binding.Attribute("MaxValue"));
        }

        // Each 006 node type fills its template with as many values as the node gives, when made
        // (Variable.cs, DDCWce.cs, POnOffBlockWce.cs) and when dropped (MainForm.plcmenu: the path, or
        // ten for a PID): the template must ask for no more, and the dropped icon binds the tag.
        [Theory]
        [InlineData(XamlCreator.ObjType.TextBoxW, 3, 1)]
        [InlineData(XamlCreator.ObjType.TextBoxR, 0, 1)]
        [InlineData(XamlCreator.ObjType.STRING, 0, 1)]
        [InlineData(XamlCreator.ObjType.PONOFFSA, 9, 1)]
        [InlineData(XamlCreator.ObjType.HMI_PID_DATA, 0, 10)]
        public void HmiNodeTemplatesTakeTheValuesTheNodeGives(XamlCreator.ObjType type, int made, int dropped)
        {
            string xaml = XamlCreator.GetParametrizedXaml(type, "Node");
            if (made > 0)
                xaml = string.Format(xaml, new object[] { "{0}" }.Concat(Enumerable.Repeat((object)"1", made - 1)).ToArray());
            xaml = string.Format(xaml, new object[] { "PLC_01H[T1]" }.Concat(Enumerable.Repeat((object)"1", dropped - 1)).ToArray());

            xaml = Regex.Replace(xaml, "<DEFIMG>.*?</DEFIMG>", "\"\""); // as the editor does for a missing image

            XElement icon = XElement.Parse("<p xmlns:sei=\"i\" xmlns:ser=\"r\">" + xaml + "</p>").Elements().Single();
            Assert.Contains(icon.Descendants(), e => (string)e.Attribute("ItemID") == "PLC_01H[T1]");
        }

        // 006's setpoint nodes (AnalogicaSetpoint, floateditparameter, EditTextBoxW) are dropped to write
        // their tag: the bound display takes input, as the unbound one of the same type does.
        [Fact]
        public void SetpointDisplayTakesInput()
        {
            string xaml = string.Format(XamlCreator.GetParametrizedXaml(XamlCreator.ObjType.EditTextBoxW, "Setpoint"), "PLC_01H[S1]", "C", "0.0", 0, 120);

            XElement icon = XElement.Parse("<p xmlns:sei=\"i\" xmlns:ser=\"r\">" + xaml + "</p>").Elements().Single();
            Assert.Equal("False", (string)icon.Attribute("IsReadOnly"));
        }
    }
}
