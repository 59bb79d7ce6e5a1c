/*
 * Defines the MinMax block, a Math2ArgsBlock, and the factory for its library prototype.
 * CreateForLibrary adds pins A, B, E, EO and Y, and the prototype starts as the MIN_16sx16s_16s
 * variant. Any other variant has to be chosen afterwards by assigning Type.
 */
using System;
using System.Collections;
using System.Drawing.Design;
using RalroVio.Controls;
using LorleLor.Serialization;
namespace PLCSketch

{
   [FileVersion("CFG_V01")]

   public class MinMaxBlock : Math2ArgsBlock

   {
      public MinMaxBlock()
      {
         Help1 = "intro_minmax.htm";
         Help2 = "configuration_math2args.htm";
         Help3 = "";
      }

      public static MinMaxBlock CreateForLibrary()
      {
         MinMaxBlock db = new MinMaxBlock();

         db.Pins = new ArrayList();
         db.Pins.Clear();

         db.Pins.Add(new Pin("A", Pin.Types.WORD_16S, false, 0, 0));
         db.Pins.Add(new Pin("B", Pin.Types.WORD_16S, false, 1, 0));
         db.Pins.Add(new Pin("E", Pin.Types.INT_8U, false, 3, 0));
         db.Pins.Add(new Pin("EO", Pin.Types.INT_8U, true, 3, 3));
         db.Pins.Add(new Pin("Y", Pin.Types.WORD_16S, true, 1, 3));

         db.BlockShape = Drawable.BlockShapes.Shape6;
         db.Name = "MM?";

         db.Type = Math2ArgsBlock.Types.MIN_16sx16s_16s;
         db.ImageResource = "IMG_MIN";
         db.Identifier = 101; //Identificar da Primitiva

         // This runs after the pins are added, because GetPin finds them by name. EO need not be
         // connected, and E and EO are hidden, which is the same setup as DivBlock.
         db.GetPin("EO").HaveToConnect = false;
         db.GetPin("E").Hide = true;
         db.GetPin("EO").Hide = true;

         return db;
      }
   }
}
