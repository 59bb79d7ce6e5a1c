/*
 * Defines the averaging block of the two-argument math family. The constructor keeps the base
 * setup but swaps in averaging help pages. CreateForLibrary builds a library instance with Int16
 * pins A, B and Y and the signed 16-bit AVG type.
 */
using System;
using LorleLor.Serialization;
using System.Collections;
using RalroVio.Controls;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class AVGBlockWce : Math2ArgsBlockWce    
    {

        public AVGBlockWce()
            : base()
        {
            // Runs after the base constructor, so these pages replace the ones it set.
            this.Help1 = "intro_average.htm";
            this.Help2 = "configuration_math2args.htm";
            this.Help3 = "";
        }

        public static AVGBlockWce CreateForLibrary()
        {
            AVGBlockWce block = new AVGBlockWce();

            block.Pins = new ArrayList();
            block.Pins.Clear();
            block.Pins.Add(new Pin("A", Pin.Types.Int16, false, 0, 0));
            block.Pins.Add(new Pin("B", Pin.Types.Int16, false, 1, 0));
            block.Pins.Add(new Pin("Y", Pin.Types.Int16, true, 1, 3));

            block.BlockShape = Drawable.BlockShapes.TwoInFourOut;

            block.Name = "AVG?";
            // Set after the pins are added, because the Type setter finds A, B and Y by name to
            // retype them.
            block.Type = Math2ArgsBlockWce.Types.AVG_16sx16s_16s;
            block.ImageResource = "IMG_AVG";
            block.Identifier = 101;

            return block;
        }
    }
}
