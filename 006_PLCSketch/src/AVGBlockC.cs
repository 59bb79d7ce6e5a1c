/*
 * Defines the averaging block, whose library factory adds pins A, B and Y before choosing the
 * operation, because the base Type setter retypes those pins by name.
 */
using System;
using LorleLor.Serialization;
using RalroVio.Controls;
using static RalroVio.Controls.Drawable;

namespace PLCSketch
{
	[FileVersion("CFG_V01")]
	public class AVGBlockC : Math2ArgsBlockC
	{
		public AVGBlockC()
			: base()
		{
			// Replaces the base help page; Help2 and Help3 repeat the base values.
			Help1 = "intro_averageSA.htm";
			Help2 = "configuration_math2argsSA.htm";
			
			Help3 = "";
		}
		public static AVGBlockC CreateForLibrary()
		{
			AVGBlockC SA = new AVGBlockC();
			SA.Pins = new System.Collections.ArrayList();
			SA.Pins.Clear();
			SA.Pins.Add(new Pin("A", Pin.Types.T_16S, false, 0, 0));
			SA.Pins.Add(new Pin("B", Pin.Types.T_16S, false, 1, 0));
			SA.Pins.Add(new Pin("Y", Pin.Types.T_16S, true, 1,3));
			SA.BlockShape=BlockShapes.Vertical_Bar;
			SA.Name="AVG?";
			SA.Type = Math2ArgsBlockC.Types.AVG_16sx16s_16s;
			SA.ImageResource = "IMG_AVG";
			SA.Identifier = 101;
			return SA;
		}
	}
}
