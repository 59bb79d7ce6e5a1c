/*
 * Builds the library prototype of the change-sign block. The pins start as BIT_8, but assigning
 * CHANGE_16s_16s afterwards retypes both to INT_16, writes 0x31 to configuration byte 8 and sets
 * TimeToRun to 107.
 */
using System;
using System.Collections;
using RalroVio.Controls;
namespace PLCSketch
{
	public class ChangeBlockSA:PromoterBlockSA
	{
		public ChangeBlockSA()
		{
			Help1 = "intro_changesign.htm";
			Help2 = "configuration_changesign.htm";
			Help3 = "";
		}
		
		public static ChangeBlockSA CreateForLibrary()
		{
			ChangeBlockSA m= new ChangeBlockSA();
			m.Pins = new ArrayList();
			m.Pins.Clear();

			m.Pins.Add(new Pin ("X",Pin.Types.BIT_8,false,1,0,Pin.PinType.BasicPin));
			m.Pins.Add(new Pin ("Y",Pin.Types.BIT_8,true,1,2,Pin.PinType.BasicPin));
			m.BlockShape = Drawable.BlockShapes.RECTANGLE;
			m.Name="Change?";
			m.Type = PromoterBlockSA.Types.CHANGE_16s_16s;
			m.ImageResource="IMG_CHANGE";
			m.Identifier=101;
			
			return m;
		}
	}
}
