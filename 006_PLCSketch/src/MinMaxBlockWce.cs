/*
 * Defines the shared minimum/maximum block, whose constructor sets its own help pages over the
 * base ones. CreateForLibrary builds Int16 pins and starts in signed 16-bit MIN mode. Setting Type
 * to a MAX member later switches the image to IMG_MAX through the base setter.
 */
using System;
using LorleLor.Serialization;
using System.Collections;
using RalroVio.Controls;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class MinMaxBlockWce : Math2ArgsBlockWce    
    {

        public MinMaxBlockWce()
            : base()
        {
            this.Help1 = "intro_minmax.htm";
            this.Help2 = "configuration_math2args.htm";
            this.Help3 = "";
        }

        public static MinMaxBlockWce CreateForLibrary()
        {
            MinMaxBlockWce block = new MinMaxBlockWce();

            block.Pins = new ArrayList();
            block.Pins.Clear();
            block.Pins.Add(new Pin("A", Pin.Types.Int16, false, 0, 0));
            block.Pins.Add(new Pin("B", Pin.Types.Int16, false, 1, 0));
            block.Pins.Add(new Pin("Y", Pin.Types.Int16, true, 1, 3));

            block.BlockShape = Drawable.BlockShapes.TwoInFourOut;

            block.Name = "MM?";
            // Besides retyping the pins, this member makes the setter set TimeToRun to 167 and the
            // image to IMG_MIN, so the next line only repeats the image.
            block.Type = Math2ArgsBlockWce.Types.MIN_16sx16s_16s;
            block.ImageResource = "IMG_MIN";
            block.Identifier = 101;

            return block;
        }
    }
}
