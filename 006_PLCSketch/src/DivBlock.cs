/*
 * Defines the Div block, a Math2ArgsBlock, and its library prototype with pins A, B, E, EO and Y
 * typed DIV_16sx16s_16s. Unlike the AVG block, its constructor sets no help page names.
 */
using System;
using System.Collections;
using System.Drawing.Design;
using RalroVio.Controls;
using LorleLor.Serialization;
namespace PLCSketch

{
   [FileVersion("CFG_V01")]

   public class DivBlock : Math2ArgsBlock

   {
      public DivBlock() { }

      public static DivBlock CreateForLibrary()
      {
         DivBlock db = new DivBlock();

         db.Pins = new ArrayList();
         db.Pins.Clear();

         db.Pins.Add(new Pin("A", Pin.Types.WORD_16S, false, 0, 0));
         db.Pins.Add(new Pin("B", Pin.Types.WORD_16S, false, 1, 0));
         db.Pins.Add(new Pin("E", Pin.Types.INT_8U, false, 3, 0));
         db.Pins.Add(new Pin("EO", Pin.Types.INT_8U, true, 3, 3));
         db.Pins.Add(new Pin("Y", Pin.Types.WORD_16S, true, 1, 3));

         db.BlockShape = Drawable.BlockShapes.Shape6;
         db.Name = "Div?";

         db.Type = Math2ArgsBlock.Types.DIV_16sx16s_16s;
         db.ImageResource = "IMG_DIV";
         db.Identifier = 101; //Identificar da Primitiva

         // These steps need the pins to exist first. EO is freed from needing a connection, and E
         // and EO are hidden, so only A, B and Y stay unhidden.
         db.GetPin("EO").HaveToConnect = false;
         db.GetPin("E").Hide = true;
         db.GetPin("EO").Hide = true;

         return db;
      }

   }
}
