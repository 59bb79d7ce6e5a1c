/*
 * Defines the Promo block, named Cast?, and its library prototype. Assigning Type PROMOTE_8s_16s
 * after the pins exist makes the PromoterBlock setter retype X to BYTE_8S and Y to WORD_16S and
 * set TimeToRun to 73. FillPinsbyHMI does no copying for this class.
 */
using System;
using System.Collections;
using System.Drawing.Design;
using RalroVio.Controls;
using LorleLor.Serialization;
namespace PLCSketch

{
   public class PromoBlock : PromoterBlock

   {
      public PromoBlock() { }

      public static PromoBlock CreateForLibrary()
      {
         PromoBlock db = new PromoBlock();

         db.Pins = new ArrayList();
         db.Pins.Clear();

         db.Pins.Add(new Pin("X", Pin.Types.BYTE_8U, false, 1, 0));
         db.Pins.Add(new Pin("Y", Pin.Types.BYTE_8U, true, 1, 2));

         db.BlockShape = Drawable.BlockShapes.Shape1;
         db.Name = "Cast?";

         db.Type = PromoterBlock.Types.PROMOTE_8s_16s;
         db.ImageResource = "IMG_PROMO";
         db.Identifier = 101; //Identificar da Primitiva

         return db;
      }

   }
}
