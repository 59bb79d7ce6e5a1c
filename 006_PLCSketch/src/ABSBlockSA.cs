/*
 * Builds the library prototype of the ABS block with pins X and Y. Assigning ABS_16s_16s writes
 * 0x32 to configuration byte 8, sets both pins to INT_16 and sets TimeToRun to 101.
 */
using System;
using System.Collections;
using RalroVio.Controls;
namespace PLCSketch
{
	public class ABSBlockSA:PromoterBlockSA
	{
		public ABSBlockSA()
		{
			Help1 = "intro_abs.htm";
			Help2 = "configuration_abs.htm";
			Help3 = "";
		}

		public static ABSBlockSA CreateForLibrary()
		{
			ABSBlockSA m= new ABSBlockSA();
			m.Pins = new ArrayList();
			m.Pins.Clear();

			m.Pins.Add(new Pin ("X",Pin.Types.INT_16,false,1,0,Pin.PinType.BasicPin));
			m.Pins.Add(new Pin ("Y",Pin.Types.INT_16,true,1,2,Pin.PinType.BasicPin));
			m.BlockShape = Drawable.BlockShapes.RECTANGLE;
			m.Name="ABS?";
			m.Type = PromoterBlockSA.Types.ABS_16s_16s;
			m.ImageResource="IMG_ABS";
			m.Identifier=200;
			return m;
		}
	}
}
