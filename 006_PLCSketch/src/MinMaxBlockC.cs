/*
 * Defines the min/max block and its library template, which starts on the signed 16-bit minimum
 * operation.
 */
using System;
using LorleLor.Serialization;
using RalroVio.Controls;
using static RalroVio.Controls.Drawable;

namespace PLCSketch
{
	[FileVersion("CFG_V01")]
	public class MinMaxBlockC : Math2ArgsBlockC
	{
		public MinMaxBlockC()
			: base()
		{
			Help1 = "intro_minmaxSA.htm";
			Help2 = "configuration_math2argsSA.htm";
			
			Help3 = "";
		}
		public static MinMaxBlockC CreateForLibrary()
		{
			MinMaxBlockC SA = new MinMaxBlockC();
			SA.Pins = new System.Collections.ArrayList();
			SA.Pins.Clear();
			SA.Pins.Add(new Pin("A", Pin.Types.T_16S, false, 0, 0));
			SA.Pins.Add(new Pin("B", Pin.Types.T_16S, false, 1, 0));
			SA.Pins.Add(new Pin("Y", Pin.Types.T_16S, true, 1,3));
			SA.BlockShape=BlockShapes.Vertical_Bar;
			SA.Name="MM?";
			// The Type setter needs pins A, B and Y to be added already; for MIN it also sets
			// ImageResource to IMG_MIN, which the next line assigns again.
			SA.Type = Math2ArgsBlockC.Types.MIN_16sx16s_16s;
			SA.ImageResource = "IMG_MIN";
			SA.Identifier = 101;
			return SA;
		}
	}
}
