/*
 * Defines the Invert block and its library prototype with pins X and Y. Assigning Type
 * INVERT_16s_16s last makes the PromoterBlock setter retype both pins from BYTE_8U to WORD_16S and
 * set TimeToRun to 107. FillPinsbyHMI handles this class as a block that copies pin data from X to
 * Y.
 */
using System;
using System.Collections;
using System.Drawing.Design;
using RalroVio.Controls;
using LorleLor.Serialization;
namespace PLCSketch

{
   public class InvertBlock : PromoterBlock

   {
      public InvertBlock()
      {
         Help1 = "intro_bitbit.htm";
         Help2 = "configuration_math2args.htm";
         Help3 = "";
      }

      public static InvertBlock CreateForLibrary()
      {
         InvertBlock db = new InvertBlock();

         db.Pins = new ArrayList();
         db.Pins.Clear();

         db.Pins.Add(new Pin("X", Pin.Types.BYTE_8U, false, 1, 0));
         db.Pins.Add(new Pin("Y", Pin.Types.BYTE_8U, true, 1, 2));

         db.BlockShape = Drawable.BlockShapes.Shape1;
         db.Name = "Invert?";

         db.Type = PromoterBlock.Types.INVERT_16s_16s;
         db.ImageResource = "IMG_INVERT";
         db.Identifier = 101; //Identificar da Primitiva

         return db;
      }
   }
}
