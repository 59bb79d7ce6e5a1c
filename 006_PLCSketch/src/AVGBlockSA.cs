/*
 * Defines a Math2ArgsBlockSA subclass whose constructor sets its help pages, and whose static
 * CreateForLibrary returns a configured library instance of type AVG_16sx16s_16s.
 */
using System;
using System.Windows.Forms;
using LorleLor.Serialization;
using RalroVio.Controls;
using PLCSketch.UI;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class AVGBlockSA : Math2ArgsBlockSA
    {
        public AVGBlockSA()
        {
            Help1 = "intro_averageSA.htm";
            Help2 = "configuration_math2argsSA.htm";
            Help3 = "";
        }

        public static AVGBlockSA CreateForLibrary()
        {
            // A new ArrayList replaces any pin list the constructor left, so the instance has
            // exactly pins A, B and Y in that order; A and B are placed at 0,0 and 1,0 and Y at
            // 1,3.
            var myBlock = new AVGBlockSA {Pins = new System.Collections.ArrayList()};
            myBlock.Pins.Clear();
            myBlock.Pins.Add(new Pin("A", Pin.Types.INT, false, 0, 0));
            myBlock.Pins.Add(new Pin("B", Pin.Types.INT, false, 1, 0));
            myBlock.Pins.Add(new Pin("Y", Pin.Types.INT, true, 1, 3));
            myBlock.BlockShape = RalroVio.Controls.Drawable.BlockShapes.OBLONG;
            myBlock.Name = "AVG?";
            myBlock.Type = Math2ArgsBlockSA.Types.AVG_16sx16s_16s;
            myBlock.ImageResource = "IMG_AVG";
            myBlock.Identifier = 101;
            return myBlock;
        }
    }
}
