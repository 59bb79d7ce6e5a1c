/*
 * Defines the Change block and its library prototype. CreateForLibrary first gives X and Y the
 * BYTE_8U type. The later assignment of Type CHANGE_16s_16s runs the PromoterBlock setter, which
 * retypes both pins to WORD_16S and sets TimeToRun to 107. FillPinsbyHMI treats this class as an
 * X-to-Y copy.
 */
using System;
using System.Collections;
using System.Drawing.Design;
using RalroVio.Controls;
using LorleLor.Serialization;
namespace PLCSketch

{
   public class ChangeBlock : PromoterBlock

   {
      public ChangeBlock()
      {
         Help1 = "intro_changesign.htm";
         Help2 = "configuration_changesign.htm";
         Help3 = "";
      }

      public static ChangeBlock CreateForLibrary()
      {
         ChangeBlock db = new ChangeBlock();

         db.Pins = new ArrayList();
         db.Pins.Clear();

         db.Pins.Add(new Pin("X", Pin.Types.BYTE_8U, false, 1, 0));
         db.Pins.Add(new Pin("Y", Pin.Types.BYTE_8U, true, 1, 2));

         db.BlockShape = Drawable.BlockShapes.Shape1;
         db.Name = "Change?";

         db.Type = PromoterBlock.Types.CHANGE_16s_16s;
         db.ImageResource = "IMG_CHANGE";
         db.Identifier = 101; //Identificar da Primitiva

         return db;
      }
   }
}
