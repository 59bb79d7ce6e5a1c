/*
 * Defines the multiplier block and a library template with three signed 16-bit pins; base pin-type
 * propagation through FillPinsbyHMI skips this class.
 */
using System;
using LorleLor.Serialization;
using RalroVio.Controls;
using static RalroVio.Controls.Drawable;

namespace PLCSketch
{
	[FileVersion("CFG_V01")]
	public class MulBlockC : Math2ArgsBlockC
	{
		public MulBlockC()
			: base()
		{
		}
		public static MulBlockC CreateForLibrary()
		{
			MulBlockC SA = new MulBlockC();
			SA.Pins = new System.Collections.ArrayList();
			SA.Pins.Clear();
			SA.Pins.Add(new Pin("A", Pin.Types.T_16S, false, 0, 0));
			SA.Pins.Add(new Pin("B", Pin.Types.T_16S, false, 1, 0));
			SA.Pins.Add(new Pin("Y", Pin.Types.T_16S, true, 1,3));
			SA.BlockShape=BlockShapes.Vertical_Bar;
			SA.Name="Mul?";
			// MUL_16sx16s_16s gives configuration byte 0x42 and TimeToRun 215, against 205 for the
			// unsigned form.
			SA.Type = Math2ArgsBlockC.Types.MUL_16sx16s_16s;
			SA.ImageResource = "IMG_MUL";
			SA.Identifier = 101;
			return SA;
		}
	}
}
