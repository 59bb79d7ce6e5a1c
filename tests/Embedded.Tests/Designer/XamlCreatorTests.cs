using System.Linq;
using System.Xml.Linq;
using SelriVo.Designer;
using Xunit;

namespace Embedded.Tests.Designer
{
    public class XamlCreatorTests
    {
        // Job 13: a PLC value node gets XamlCreator's XAML under 006's type name, filled in two steps
        // (unit, format and limits when the node is made, PLC.5.cs; the OPC path when it is dropped on a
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
    }
}
