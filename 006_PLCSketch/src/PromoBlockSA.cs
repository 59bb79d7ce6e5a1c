/*
 * Builds the library prototype of the cast block. Assigning PROMOTE_8s_16s writes 0x30 to
 * configuration byte 8, retypes X to INT_8 and Y to INT_16, and sets TimeToRun to 73.
 */
using System;
using System.Collections;
using RalroVio.Controls;
namespace PLCSketch
{
	public class PromoBlockSA:PromoterBlockSA
	{
		public PromoBlockSA()
		{	
		}
		
		public static PromoBlockSA CreateForLibrary()
		{
			PromoBlockSA m= new PromoBlockSA();
			m.Pins = new ArrayList();
			m.Pins.Clear();

			m.Pins.Add(new Pin ("X",Pin.Types.BIT_8,false,1,0,Pin.PinType.BasicPin));
			m.Pins.Add(new Pin ("Y",Pin.Types.BIT_8,true,1,2,Pin.PinType.BasicPin));
			m.BlockShape = Drawable.BlockShapes.RECTANGLE;
			m.Name="Cast?";
			m.Type = PromoterBlockSA.Types.PROMOTE_8s_16s;
			m.ImageResource="IMG_PROMO";
			m.Identifier=101;
			return m;
		}
	}
}
