/*
 * Defines the bitwise logic block, whose constructor points help at the bit-operation pages.
 * CreateForLibrary builds UInt8 pins A, B and Y and starts with the unsigned 8-bit AND.
 */
using System;
using LorleLor.Serialization;
using System.Collections;
using RalroVio.Controls;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class OPLBlockWce : Math2ArgsBlockWce
    {
		
        public OPLBlockWce()
            : base()
        {
            this.Help1 = "intro_bitbit.htm";
            this.Help2 = "configuration_math2args.htm";
            this.Help3 = "";            
        }

        public static OPLBlockWce CreateForLibrary()
        {
            OPLBlockWce block = new OPLBlockWce();

            block.Pins = new ArrayList();
            block.Pins.Clear();
            block.Pins.Add(new Pin("A", Pin.Types.UInt8, false, 0, 0));
            block.Pins.Add(new Pin("B", Pin.Types.UInt8, false, 1, 0));
            block.Pins.Add(new Pin("Y", Pin.Types.UInt8, true, 1, 3));

            block.BlockShape = Drawable.BlockShapes.TwoInFourOut;

            block.Name = "OPL?";
            // 0x1017 is masked to 0x017 for the buffer, while the 0x1000 prefix selects the
            // unsigned case that sets all three pins to UInt8.
            block.Type = Math2ArgsBlockWce.Types.AND_8ux8u_8u;
            block.ImageResource = "IMG_OPL";
            block.Identifier = 100;

            return block;
        }

    }
}
