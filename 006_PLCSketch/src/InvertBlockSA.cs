/*
 * Builds the library prototype of the invert block. INVERT_16s_16s is 0x221, so only its low byte
 * 0x21 reaches configuration byte 8; the setter also retypes the BIT_8 pins to INT_16 and sets
 * TimeToRun to 107.
 */
using System;
using System.Collections;
using RalroVio.Controls;
namespace PLCSketch
{
	public class InvertBlockSA:PromoterBlockSA
	{
		public InvertBlockSA()
		{
			Help1 = "intro_bitbit.htm";
			Help2 = "configuration_math2args.htm";
			Help3 = "";
		}


		public static InvertBlockSA CreateForLibrary()
		{
			InvertBlockSA m= new InvertBlockSA();
			m.Pins = new ArrayList();
			m.Pins.Clear();

			m.Pins.Add(new Pin ("X",Pin.Types.BIT_8,false,1,0,Pin.PinType.BasicPin));
			m.Pins.Add(new Pin ("Y",Pin.Types.BIT_8,true,1,2,Pin.PinType.BasicPin));
			m.BlockShape = Drawable.BlockShapes.RECTANGLE;
			m.Name="Invert?";
			m.Type = PromoterBlockSA.Types.INVERT_16s_16s;
			m.ImageResource="IMG_INVERT";
			m.Identifier=101;
			
			return m;
		}
	}
}
