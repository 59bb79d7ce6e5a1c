/*
 * Defines the unsigned 16-bit modulo block. CreateForLibrary creates UInt16 pins, selects
 * MODULE_16u_16u and reuses the divider image.
 */
using System;
using LorleLor.Serialization;
using System.Collections;
using RalroVio.Controls;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class ModuleBlockWce : Math2ArgsBlockWce
    {
        public ModuleBlockWce()
            : base()
        {

        }

        public static ModuleBlockWce CreateForLibrary()
        {
            ModuleBlockWce block = new ModuleBlockWce();

            block.Pins = new ArrayList();
            block.Pins.Clear();
            block.Pins.Add(new Pin("A", Pin.Types.UInt16, false, 0, 0));
            block.Pins.Add(new Pin("B", Pin.Types.UInt16, false, 1, 0));
            block.Pins.Add(new Pin("Y", Pin.Types.UInt16, true, 1, 3));

            block.BlockShape = Drawable.BlockShapes.TwoInFourOut;

            block.Name = "Modul?";
            // This member has no case in either switch of the Type setter, so the UInt16 types
            // come only from the pins above and TimeToRun is not touched; code 0x03A still goes to
            // the buffer.
            block.Type = Math2ArgsBlockWce.Types.MODULE_16u_16u;
            block.ImageResource = "IMG_DIV";
            block.Identifier = 5;

            return block;
        }

    }
}
