/*
 * Defines the D flip-flop: its constructor allocates the 37-byte buffer and CreateForLibrary
 * builds six pins. The base class then writes D into the J slot and sets block type 1.
 */
using System.Collections;
using LorleLor.Serialization;
using RalroVio.Controls;
using SelriVo.IO;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class FlipFlopDBlock : FlipFlopBlock
    {
        public FlipFlopDBlock()
        {
            // The base analysis writes offsets up to 36, so this allocation must happen before it
            // runs.
            PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];
            PrimitiveModule.ISC = 24;
        }

        /// <summary>
        /// Create an instance for the Library
        /// Pins type: Bit
        /// IN:  D, CK, CL, PR
        /// OUT: Q, Q'
        /// </summary>
        /// <returns>An object of the type FlipFlopDBlock</returns>
        public static FlipFlopDBlock CreateForLibrary()
        {
            var ret = new FlipFlopDBlock();
            ret.Pins = new ArrayList();
            ret.Pins.Clear();
            ret.Pins.Add(new Pin("D", Pin.Types.Bit, false, 0, 0)); // 0
            ret.Pins.Add(new Pin("CK", Pin.Types.Bit, false, 1, 0, Pin.PinType.SILK)); // 1
            ret.Pins.Add(new Pin("Q", Pin.Types.Bit, true, 0, 2)); // 2
            ret.Pins.Add(new Pin("/Q", Pin.Types.Bit, true, 2, 2, Pin.PinType.BACKLASH)); // 3
            ret.Pins.Add(new Pin("PR", Pin.Types.Bit, false, 0, 1)); // 4
            ret.Pins.Add(new Pin("CL", Pin.Types.Bit, false, 2, 1)); // 5
            // PR and CL start hidden, so the base analysis ties them to the dummy false address
            // until they are shown.
            ret.GetPin("CL").Hide = true;
            ret.GetPin("PR").Hide = true;
            ret.BlockShape = Drawable.BlockShapes.Square;
            ret.Name = "FF?";
            ret.ImageResource = "";
            // Identifier 126 is shared with the JK and T flip-flops.
            ret.Identifier = 126;
            return ret;
        }
    }
}
