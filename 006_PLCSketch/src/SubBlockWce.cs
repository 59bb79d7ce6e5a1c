/*
 * Defines the subtraction block with the base setup unchanged. CreateForLibrary builds Int16 pins
 * A, B and Y and selects signed 16-bit subtraction. FillPinsbyHMI includes this class in qualifier
 * propagation.
 */
using System;
using LorleLor.Serialization;
using System.Collections;
using RalroVio.Controls;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class SubBlockWce : Math2ArgsBlockWce    
    {

        public SubBlockWce()
            : base()
        {
            
        }
        public static SubBlockWce CreateForLibrary()
        {
            SubBlockWce block = new SubBlockWce();

            block.Pins = new ArrayList();
            block.Pins.Clear();
            block.Pins.Add(new Pin("A", Pin.Types.Int16, false, 0, 0));
            block.Pins.Add(new Pin("B", Pin.Types.Int16, false, 1, 0));
            block.Pins.Add(new Pin("Y", Pin.Types.Int16, true, 1, 3));

            block.BlockShape = Drawable.BlockShapes.TwoInFourOut;

            block.Name = "Sub?";
            // Follows the pin list, since the setter looks up A, B and Y; it writes code 0x041
            // into bytes 0x14 and 0x15.
            block.Type = Math2ArgsBlockWce.Types.SUB_16sx16s_16s;
            block.ImageResource = "IMG_SUB";
            block.Identifier = 101;

            return block;
        }
        
    }
}
