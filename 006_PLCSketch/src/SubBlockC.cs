/*
 * Defines the subtractor block and a library template with three signed 16-bit pins, which are
 * added before the operation is set.
 */
using System;
using LorleLor.Serialization;
using RalroVio.Controls;
using static RalroVio.Controls.Drawable;

namespace PLCSketch
{
	[FileVersion("CFG_V01")]
	public class SubBlockC : Math2ArgsBlockC
	{
		public SubBlockC()
			: base()
		{
		}
		public static SubBlockC CreateForLibrary()
		{
			SubBlockC SA = new SubBlockC();
			SA.Pins = new System.Collections.ArrayList();
			SA.Pins.Clear();
			SA.Pins.Add(new Pin("A", Pin.Types.T_16S, false, 0, 0));
			SA.Pins.Add(new Pin("B", Pin.Types.T_16S, false, 1, 0));
			SA.Pins.Add(new Pin("Y", Pin.Types.T_16S, true, 1,3));
			SA.BlockShape=BlockShapes.Vertical_Bar;
			SA.Name="Sub?";
			// SUB_16sx16s_16s gives configuration byte 0x41 and TimeToRun 170, the same cost as
			// addition.
			SA.Type = Math2ArgsBlockC.Types.SUB_16sx16s_16s;
			SA.ImageResource = "IMG_SUB";
			SA.Identifier = 101;
			return SA;
		}
	}
}
