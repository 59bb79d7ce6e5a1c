/*
 * Defines the addition block, which adds nothing to the base setup. CreateForLibrary builds a
 * library instance with Int16 pins A, B and Y and the signed 16-bit add type. AddBlockWce is one
 * of the classes FillPinsbyHMI propagates qualifiers for.
 */
using System;
using LorleLor.Serialization;
using System.Collections;
using RalroVio.Controls;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class AddBlockWce : Math2ArgsBlockWce
    {
        public AddBlockWce()
            : base()
        {

        }

        public static AddBlockWce CreateForLibrary()
        {
            AddBlockWce block = new AddBlockWce();

            block.Pins = new ArrayList();
            block.Pins.Clear();
            block.Pins.Add(new Pin("A", Pin.Types.Int16, false, 0, 0));
            block.Pins.Add(new Pin("B", Pin.Types.Int16, false, 1, 0));
            block.Pins.Add(new Pin("Y", Pin.Types.Int16, true, 1, 3));

            block.BlockShape = Drawable.BlockShapes.TwoInFourOut;

            block.Name = "Adder?";
            // Comes after the pins exist, since the Type setter looks them up by name.
            block.Type = Math2ArgsBlockWce.Types.ADD_16sx16s_16s;
            block.ImageResource = "IMG_ADD";
            block.Identifier = 121;

            return block;
        }

    }
}
