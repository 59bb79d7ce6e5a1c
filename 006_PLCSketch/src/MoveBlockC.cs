/*
 * Declares five library blocks on PromoterBlockC that differ only in help pages, starting pins,
 * image, identifier and the Type they choose. Each CreateForLibrary adds an X input and a Y pin
 * before assigning Type, because the Type setter looks both pins up, writes the opcode into
 * configuration byte 0, retypes the pins and sets TimeToRun. The pin types given here can
 * therefore be replaced by the ones Type picks.
 */
using System;
using System.Collections;
using RalroVio.Controls;
using static RalroVio.Controls.Drawable;
using LorleLor;
using LorleLor.Serialization;
using PLCSketch.Properties;
using SelriVo.Runtime;
using SelriVo.Designer;


namespace PLCSketch
{
    public class MoveBlockC : PromoterBlockC
    {

        public MoveBlockC()
            : base()
        {
            Help1 = @"intro_move.htm";
            Help2 = @"configuration_move.htm";
            Help3 = @"";

        }


        /// <summary>
        /// MOVE_16u_16u keeps both pins INTU, writes 0x20 to byte 0 and sets TimeToRun to 64.
        /// </summary>
        public static MoveBlockC CreateForLibrary()
        {
            MoveBlockC block = new MoveBlockC();
            block.Pins = new ArrayList();
            block.Pins.Clear();
            block.Pins.Add(new Pin("X", Pin.Types.INTU, false, 1, 0));
            block.Pins.Add(new Pin("Y", Pin.Types.INTU, true, 1, 2));
            block.BlockShape = BlockShapes.Hexagon;
            block.Name = "Move?";


            block.Type = Types.MOVE_16u_16u;
            block.ImageResource = "IMG_MOVE";
            block.Identifier = 101;

            return block;
        }
    }

    public class PromoBlockC : PromoterBlockC
    {

        public PromoBlockC()
            : base()
        {

        }


        /// <summary>
        /// PROMOTE_8s_16s replaces the BYTE pin types, making X SINT and Y INT, writes 0x30 and
        /// sets TimeToRun to 73; the constructor sets no help pages.
        /// </summary>
        public static PromoBlockC CreateForLibrary()
        {
            PromoBlockC block = new PromoBlockC();
            block.Pins = new ArrayList();
            block.Pins.Clear();
            block.Pins.Add(new Pin("X", Pin.Types.BYTE, false, 1, 0));
            block.Pins.Add(new Pin("Y", Pin.Types.BYTE, true, 1, 2));
            block.BlockShape = BlockShapes.Hexagon;
            block.Name = "Cast?";

            block.Type = Types.PROMOTE_8s_16s;
            block.ImageResource = "IMG_PROMO";
            block.Identifier = 101;

            return block;
        }
    }





    public class ChangeBlockC : PromoterBlockC
    {

        public ChangeBlockC()
            : base()
        {
            Help1 = @"intro_changesign.htm";
            Help2 = @"configuration_changesign.htm";
            Help3 = @"";

        }


        /// <summary>
        /// CHANGE_16s_16s turns both BYTE pins into INT, writes 0x31 and sets TimeToRun to 107.
        /// </summary>
        public static ChangeBlockC CreateForLibrary()
        {
            ChangeBlockC block = new ChangeBlockC();
            block.Pins = new ArrayList();
            block.Pins.Clear();
            block.Pins.Add(new Pin("X", Pin.Types.BYTE, false, 1, 0));
            block.Pins.Add(new Pin("Y", Pin.Types.BYTE, true, 1, 2));
            block.BlockShape = BlockShapes.Hexagon;
            block.Name = "Change?";

            block.Type = Types.CHANGE_16s_16s;
            block.ImageResource = "IMG_CHANGE";
            block.Identifier = 101;

            return block;
        }
    }




    public class InvertBlockC : PromoterBlockC
    {

        public InvertBlockC()
            : base()
        {
            Help1 = @"intro_bitbit.htm";
            Help2 = @"configuration_math2args.htm";
            Help3 = @"";

        }


        /// <summary>
        /// INVERT_16s_16s likewise makes both pins INT, writes 0x21 and sets TimeToRun to 107.
        /// </summary>
        public static InvertBlockC CreateForLibrary()
        {
            InvertBlockC block = new InvertBlockC();
            block.Pins = new ArrayList();
            block.Pins.Clear();
            block.Pins.Add(new Pin("X", Pin.Types.BYTE, false, 1, 0));
            block.Pins.Add(new Pin("Y", Pin.Types.BYTE, true, 1, 2));
            block.BlockShape = BlockShapes.Hexagon;
            block.Name = "Invert?";


            block.Type = Types.INVERT_16s_16s;
            block.ImageResource = "IMG_INVERT";
            block.Identifier = 101;

            return block;
        }
    }





    public class ABSBlockC : PromoterBlockC
    {

        public ABSBlockC()
            : base()
        {
            Help1 = @"intro_abs.htm";
            Help2 = @"configuration_abs.htm";
            Help3 = @"";


        }

        /// <summary>
        /// ABS_16s_16s keeps both pins INT, writes 0x32 and sets TimeToRun to 101; the Identifier
        /// is 200 here, while the other four blocks use 101.
        /// </summary>
        public static ABSBlockC CreateForLibrary()
        {
            ABSBlockC block = new ABSBlockC();
            block.Pins = new ArrayList();
            block.Pins.Clear();
            block.Pins.Add(new Pin("X", Pin.Types.INT, false, 1, 0));
            block.Pins.Add(new Pin("Y", Pin.Types.INT, true, 1, 2));
            block.BlockShape = BlockShapes.Hexagon;
            block.Name = "ABS?";

            block.Type = Types.ABS_16s_16s;
            block.ImageResource = "IMG_ABS";
            block.Identifier = 200;

            return block;
        }
    }
}
