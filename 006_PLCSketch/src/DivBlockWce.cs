/*
 * Defines the division block with the base setup unchanged. CreateForLibrary creates Int16 pins A,
 * B and Y and selects signed 16-bit division. It is not in FillPinsbyHMI's class list, so no
 * qualifier propagation runs for it.
 */
using System;
using LorleLor.Serialization;
using System.Collections;
using RalroVio.Controls;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class DivBlockWce : Math2ArgsBlockWce    
    {
		
        public DivBlockWce() :
            base()
        {
            
        }

        public static DivBlockWce CreateForLibrary()
        {
            DivBlockWce block = new DivBlockWce();

            block.Pins = new ArrayList();
            block.Pins.Clear();
            block.Pins.Add(new Pin("A", Pin.Types.Int16, false, 0, 0));
            block.Pins.Add(new Pin("B", Pin.Types.Int16, false, 1, 0));
            block.Pins.Add(new Pin("Y", Pin.Types.Int16, true, 1, 3));

            block.BlockShape = Drawable.BlockShapes.TwoInFourOut;

            block.Name = "Div?";
            // Needs the pins added above, because the setter retypes A, B and Y and writes code
            // 0x043 into the configuration buffer.
            block.Type = Math2ArgsBlockWce.Types.DIV_16sx16s_16s;
            block.ImageResource = "IMG_DIV";
            block.Identifier = 101;

            return block;
        }

    }
}
