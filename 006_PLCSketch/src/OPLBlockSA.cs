/*
 * Defines a Math2ArgsBlockSA subclass whose constructor sets its help pages, and whose static
 * CreateForLibrary returns a library instance of type AND_8ux8u_8u.
 */
using System;
using System.Windows.Forms;
using LorleLor.Serialization;
using RalroVio.Controls;
using PLCSketch.UI;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class OPLBlockSA : Math2ArgsBlockSA
    {
        public OPLBlockSA()
        {
            Help1 = "intro_bitbitSA.htm";
            Help2 = "configuration_math2argsSA.htm";
            Help3 = "";
        }

        public static OPLBlockSA CreateForLibrary()
        {
            // The pin list is replaced before pins A, B and Y are added, all of type
            // Pin.Types._INT_ rather than INT; the instance is named OPL? and has Identifier 100.
            var myBlock = new OPLBlockSA {Pins = new System.Collections.ArrayList()};
            myBlock.Pins.Clear();
            myBlock.Pins.Add(new Pin("A", Pin.Types._INT_, false, 0, 0));
            myBlock.Pins.Add(new Pin("B", Pin.Types._INT_, false, 1, 0));
            myBlock.Pins.Add(new Pin("Y", Pin.Types._INT_, true, 1, 3));
            myBlock.BlockShape = RalroVio.Controls.Drawable.BlockShapes.OBLONG;
            myBlock.Name = "OPL?";
            myBlock.Type = Math2ArgsBlockSA.Types.AND_8ux8u_8u;
            myBlock.ImageResource = "IMG_OPL";
            myBlock.Identifier = 100;
            return myBlock;
        }
    }
}
