/*
 * Defines a bitwise block whose library template uses unsigned 8-bit pins and starts on AND.
 */
using System;
using LorleLor.Serialization;
using RalroVio.Controls;
using static RalroVio.Controls.Drawable;

namespace PLCSketch
{
	[FileVersion("CFG_V01")]
	public class OPLBlockC : Math2ArgsBlockC
	{
		public OPLBlockC()
			: base()
		{
			Help1 = "intro_bitbitSA.htm";
			Help2 = "configuration_math2argsSA.htm";
			
			Help3 = "";
		}
		public static OPLBlockC CreateForLibrary()
		{
			OPLBlockC SA = new OPLBlockC();
			SA.Pins = new System.Collections.ArrayList();
			SA.Pins.Clear();
			SA.Pins.Add(new Pin("A", Pin.Types.T_08U, false, 0, 0));
			SA.Pins.Add(new Pin("B", Pin.Types.T_08U, false, 1, 0));
			SA.Pins.Add(new Pin("Y", Pin.Types.T_08U, true, 1,3));
			SA.BlockShape=BlockShapes.Vertical_Bar;
			SA.Name="OPL?";
			// AND_8ux8u_8u is 0x117; the setter stores only its low byte, 0x17, in configuration
			// byte 0, keeps the pins 8-bit unsigned and sets TimeToRun to 130.
			SA.Type = Math2ArgsBlockC.Types.AND_8ux8u_8u;
			SA.ImageResource = "IMG_OPL";
			SA.Identifier = 100;
			return SA;
		}
	}
}
