/*
 * Defines the multiplication block with the base setup unchanged. CreateForLibrary builds Int16
 * pins A, B and Y and picks signed 16-bit multiply. Like the divider, it is outside
 * FillPinsbyHMI's propagation list.
 */
using System;
using LorleLor.Serialization;
using System.Collections;
using RalroVio.Controls;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class MulBlockWce : Math2ArgsBlockWce    
    {
        public MulBlockWce()
            : base()
        {
            
        }
        
        public static MulBlockWce CreateForLibrary()
        {
            MulBlockWce block = new MulBlockWce();

            block.Pins = new ArrayList();
            block.Pins.Clear();
            block.Pins.Add(new Pin("A", Pin.Types.Int16, false, 0, 0));
            block.Pins.Add(new Pin("B", Pin.Types.Int16, false, 1, 0));
            block.Pins.Add(new Pin("Y", Pin.Types.Int16, true, 1, 3));

            block.BlockShape = Drawable.BlockShapes.TwoInFourOut;

            block.Name = "Mul?";
            // Set after the pins, because the setter retypes them by name and writes code 0x042 to
            // the buffer.
            block.Type = Math2ArgsBlockWce.Types.MUL_16sx16s_16s;
            block.ImageResource = "IMG_MUL";
            block.Identifier = 101;

            return block;
        }
    }
}
