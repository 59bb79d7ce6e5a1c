/*
 * Defines a Math2ArgsBlockSA subclass whose constructor sets its help pages, and whose static
 * CreateForLibrary returns a library instance of type MIN_16sx16s_16s.
 */
using System;
using System.Windows.Forms;
using LorleLor.Serialization;
using RalroVio.Controls;
using PLCSketch.UI;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class MinMaxBlockSA : Math2ArgsBlockSA
    {
        public MinMaxBlockSA()
        {
            Help1 = "intro_minmaxSA.htm";
            Help2 = "configuration_math2argsSA.htm";
            Help3 = "";
        }

        public static MinMaxBlockSA CreateForLibrary()
        {
            // The pin list is replaced before the pins are added, so the instance has exactly A, B
            // and Y; its name is MM?, its image is IMG_MIN and its Identifier is 101.
            var myBlock = new MinMaxBlockSA {Pins = new System.Collections.ArrayList()};
            myBlock.Pins.Clear();
            myBlock.Pins.Add(new Pin("A", Pin.Types.INT, false, 0, 0));
            myBlock.Pins.Add(new Pin("B", Pin.Types.INT, false, 1, 0));
            myBlock.Pins.Add(new Pin("Y", Pin.Types.INT, true, 1, 3));
            myBlock.BlockShape = RalroVio.Controls.Drawable.BlockShapes.OBLONG;
            myBlock.Name = "MM?";
            myBlock.Type = Math2ArgsBlockSA.Types.MIN_16sx16s_16s;
            myBlock.ImageResource = "IMG_MIN";
            myBlock.Identifier = 101;
            return myBlock;
        }
    }
}
