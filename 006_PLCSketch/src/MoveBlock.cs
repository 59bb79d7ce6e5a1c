/*
 * Defines the Move block and its library prototype. CreateForLibrary adds X and Y as BYTE_8U and
 * sets Type MOVE_8u_8u. For that type the PromoterBlock setter keeps both pins BYTE_8U, writes 0
 * (256 & 0xFF) to configuration byte 8 and sets TimeToRun to 52.
 */
using System;
using System.Collections;
using System.Drawing.Design;
using RalroVio.Controls;
using LorleLor.Serialization;
namespace PLCSketch

{
   public class MoveBlock : PromoterBlock

   {
      public MoveBlock()
      {
         Help1 = "intro_move.htm";
         Help2 = "configuration_move.htm";
         Help3 = "";
      }

      public static MoveBlock CreateForLibrary()
      {
         MoveBlock db = new MoveBlock();

         db.Pins = new ArrayList();
         db.Pins.Clear();

         db.Pins.Add(new Pin("X", Pin.Types.BYTE_8U, false, 1, 0));
         db.Pins.Add(new Pin("Y", Pin.Types.BYTE_8U, true, 1, 2));

         db.BlockShape = Drawable.BlockShapes.Shape1;
         db.Name = "Move?";

         db.Type = PromoterBlock.Types.MOVE_8u_8u;
         db.ImageResource = "IMG_MOVE";
         db.Identifier = 101; //Identificar da Primitiva

         return db;
      }
   }
}
