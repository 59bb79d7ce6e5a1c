/*
 * Defines the ABS block and the factory for its library prototype. CreateForLibrary adds pins X
 * and Y and then assigns Type ABS_16s_16s. That assignment runs the PromoterBlock setter, which
 * keeps both pins WORD_16S and sets TimeToRun to 101.
 */
using System;
using System.Collections;
using System.Drawing.Design;
using RalroVio.Controls;
using LorleLor.Serialization;
namespace PLCSketch
{
    public class ABSBlock : PromoterBlock
    {
        public ABSBlock()
        {
            Help1 = "intro_abs.htm";
            Help2 = "configuration_abs.htm";
            Help3 = "";
        }

        public static ABSBlock CreateForLibrary()
        {
            ABSBlock db = new ABSBlock();

            db.Pins = new ArrayList();
            db.Pins.Clear();

            db.Pins.Add(new Pin("X", Pin.Types.WORD_16S, false, 1, 0));
            db.Pins.Add(new Pin("Y", Pin.Types.WORD_16S, true, 1, 2));

            db.BlockShape = Drawable.BlockShapes.Shape1;
            db.Name = "ABS?";

            db.Type = PromoterBlock.Types.ABS_16s_16s;
            db.ImageResource = "IMG_ABS";
            db.Identifier = 200; //Identificar da Primitiva

            return db;
        }
    }
}
