/*
 * Builds the library prototype of the move block with BIT_8 pins X and Y. MOVE_8u_8u is 0x100, so
 * configuration byte 8 gets 0x00, the pins stay BIT_8 and TimeToRun becomes 52.
 */
using System;
using System.Collections;
using RalroVio.Controls;
namespace PLCSketch
{
	public class MoveBlockSA:PromoterBlockSA
	{
		public MoveBlockSA()
		{
			Help1 = "intro_move.htm";
			Help2 = "configuration_move.htm";
			Help3 = "";
		}
		
		public static MoveBlockSA CreateForLibrary()
		{
			MoveBlockSA m= new MoveBlockSA();
			m.Pins = new ArrayList();
			m.Pins.Clear();

			m.Pins.Add(new Pin ("X",Pin.Types.BIT_8,false,1,0,Pin.PinType.BasicPin));
			m.Pins.Add(new Pin ("Y",Pin.Types.BIT_8,true,1,2,Pin.PinType.BasicPin));
			m.BlockShape = Drawable.BlockShapes.RECTANGLE;
			m.Name="Move?";
			m.Type = PromoterBlockSA.Types.MOVE_8u_8u;
			m.ImageResource="IMG_MOVE";
			m.Identifier=101;
			return m;
		}
	}
}
