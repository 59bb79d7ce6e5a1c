/*
 * Defines the adder block and a library template with three signed 16-bit pins; the base class
 * derives the configuration, pin types and timing from the operation.
 */
using System;
using LorleLor.Serialization;
using RalroVio.Controls;
using static RalroVio.Controls.Drawable;

namespace PLCSketch
{
	[FileVersion("CFG_V01")]
	public class AddBlockC : Math2ArgsBlockC
	{
		public AddBlockC()
			: base()
		{
		}
		public static AddBlockC CreateForLibrary()
		{
			AddBlockC SA = new AddBlockC();
			SA.Pins = new System.Collections.ArrayList();
			SA.Pins.Clear();
			SA.Pins.Add(new Pin("A", Pin.Types.T_16S, false, 0, 0));
			SA.Pins.Add(new Pin("B", Pin.Types.T_16S, false, 1, 0));
			SA.Pins.Add(new Pin("Y", Pin.Types.T_16S, true, 1,3));
			SA.BlockShape=BlockShapes.Vertical_Bar;
			SA.Name="Adder?";
			// ADD_16sx16s_16s is 0x40, so configuration byte 0 becomes 0x40 and TimeToRun becomes
			// 170.
			SA.Type = Math2ArgsBlockC.Types.ADD_16sx16s_16s;
			SA.ImageResource = "IMG_ADD";
			SA.Identifier = 121;
			return SA;
		}
	}
}
