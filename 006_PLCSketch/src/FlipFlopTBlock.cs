/*
 * Defines the T flip-flop, whose T pin fills both the J and K slots with block type 0 when the
 * base class writes the buffer. The constructor allocates the 37-byte buffer, and CreateForLibrary
 * builds six pins.
 */
using System.Collections;
using LorleLor.Serialization;
using RalroVio.Controls;
using SelriVo.IO;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class FlipFlopTBlock : FlipFlopBlock
    {
        public FlipFlopTBlock()
        {
            // Must run before the base analysis, which writes offsets up to 36 of this buffer.
            PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];
            PrimitiveModule.ISC = 24;
        }

        /// <summary>
        /// Create an instance for the Library
        /// Pins type: Bit
        /// IN:  T, CK, CL, PR
        /// OUT: Q, Q'
        /// </summary>
        /// <returns>An object of the type FlipFlopTBlock</returns>
        public static FlipFlopTBlock CreateForLibrary()
        {
            var ret = new FlipFlopTBlock();
            ret.Pins = new ArrayList();
            ret.Pins.Clear();
            // Named "T" because the base analysis looks the pin up by that name.
            ret.Pins.Add(new Pin("T", Pin.Types.Bit, false, 0, 0)); // 0
            ret.Pins.Add(new Pin("CK", Pin.Types.Bit, false, 1, 0, Pin.PinType.SILK)); // 1
            ret.Pins.Add(new Pin("Q", Pin.Types.Bit, true, 0, 2)); // 2
            ret.Pins.Add(new Pin("/Q", Pin.Types.Bit, true, 2, 2, Pin.PinType.BACKLASH)); // 3
            ret.Pins.Add(new Pin("PR", Pin.Types.Bit, false, 0, 1)); // 4
            ret.Pins.Add(new Pin("CL", Pin.Types.Bit, false, 2, 1)); // 5
            // PR and CL start hidden, so the base analysis feeds them the dummy false address.
            ret.GetPin("CL").Hide = true;
            ret.GetPin("PR").Hide = true;
            ret.BlockShape = Drawable.BlockShapes.Square;
            ret.Name = "FF?";
            ret.ImageResource = "";
            // Identifier 126 is shared with the D and JK flip-flops.
            ret.Identifier = 126;
            return ret;
        }
    }
}
