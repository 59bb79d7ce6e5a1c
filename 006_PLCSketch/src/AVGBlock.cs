/*
 * Defines the AVG block, a Math2ArgsBlock, and the factory for its library prototype.
 * CreateForLibrary adds pins A, B, E, EO and Y, then sets the shape, the name, Type
 * AVG_16sx16s_16s, the image and the identifier.
 */
using System;
using System.Collections;
using System.Drawing.Design;
using RalroVio.Controls;
using LorleLor.Serialization;
namespace PLCSketch

{
   [FileVersion("CFG_V01")]

   public class AVGBlock : Math2ArgsBlock

   {
      public AVGBlock()
      {
         Help1 = "intro_average.htm";
         Help2 = "configuration_math2args.htm";
         Help3 = "";
      }

      public static AVGBlock CreateForLibrary()
      {
         AVGBlock db = new AVGBlock();

         db.Pins = new ArrayList();
         db.Pins.Clear();

         db.Pins.Add(new Pin("A", Pin.Types.WORD_16S, false, 0, 0));
         db.Pins.Add(new Pin("B", Pin.Types.WORD_16S, false, 1, 0));
         db.Pins.Add(new Pin("E", Pin.Types.INT_8U, false, 3, 0));
         db.Pins.Add(new Pin("EO", Pin.Types.INT_8U, true, 3, 3));
         db.Pins.Add(new Pin("Y", Pin.Types.WORD_16S, true, 1, 3));

         db.BlockShape = Drawable.BlockShapes.Shape6;
         db.Name = "AVG?";

         db.Type = Math2ArgsBlock.Types.AVG_16sx16s_16s;
         db.ImageResource = "IMG_AVG";
         db.Identifier = 101; //Identificar da Primitiva
         
         // This must come after the pins are added, because GetPin finds EO by name. EO is freed
         // from needing a connection, while E and EO both stay unhidden.
         db.GetPin("EO").HaveToConnect = false;

         return db;
      }
   }
}
