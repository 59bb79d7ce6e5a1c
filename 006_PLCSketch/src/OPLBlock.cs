/*
 * Defines the OPL block, a Math2ArgsBlock with byte-wide operands, and its library prototype.
 * CreateForLibrary adds A, B and Y as BYTE_8U and E and EO as INT_8U, then types the block
 * AND_8ux8u_8u with identifier 100. Only EO is freed from needing a connection, and neither E nor
 * EO is hidden.
 */
using System;
using System.Collections;
using System.Drawing.Design;
using RalroVio.Controls;
using LorleLor.Serialization;
namespace PLCSketch

{
   [FileVersion("CFG_V01")]

   public class OPLBlock : Math2ArgsBlock

   {
      public OPLBlock()
      {
         Help1 = "intro_bitbit.htm";
         Help2 = "configuration_math2args.htm";
         Help3 = "";
      }

      public static OPLBlock CreateForLibrary()
      {
         OPLBlock db = new OPLBlock();

         db.Pins = new ArrayList();
         db.Pins.Clear();

         db.Pins.Add(new Pin("A", Pin.Types.BYTE_8U, false, 0, 0));
         db.Pins.Add(new Pin("B", Pin.Types.BYTE_8U, false, 1, 0));
         db.Pins.Add(new Pin("E", Pin.Types.INT_8U, false, 3, 0));
         db.Pins.Add(new Pin("EO", Pin.Types.INT_8U, true, 3, 3));
         db.Pins.Add(new Pin("Y", Pin.Types.BYTE_8U, true, 1, 3));

         db.BlockShape = Drawable.BlockShapes.Shape6;
         db.Name = "OPL?";

         db.Type = Math2ArgsBlock.Types.AND_8ux8u_8u;
         db.ImageResource = "IMG_OPL";
         db.Identifier = 100; //Identificar da Primitiva

         db.GetPin("EO").HaveToConnect = false;

         return db;
      }
   }
}
