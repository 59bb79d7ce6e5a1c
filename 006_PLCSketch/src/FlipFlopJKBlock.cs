/*
 * Defines the JK flip-flop, the only one whose J and K pins each fill their own slot when the base
 * class writes the 37-byte buffer. The constructor allocates that buffer, and CreateForLibrary
 * builds seven pins.
 */
using System.Collections;
using LorleLor.Serialization;
using RalroVio.Controls;
using SelriVo.IO;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class FlipFlopJKBlock : FlipFlopBlock
    {
        public FlipFlopJKBlock()
        {
            // Sized by the inherited CONFIG_BUFFER, which the base analysis relies on for offsets
            // up to 36.
            PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];
            PrimitiveModule.ISC = 24;
        }

        /// <summary>
        /// Create an instance for the Library
        /// Pins type: Bit
        /// IN:  J, CK, K, CL, PR
        /// OUT: Q, Q'
        /// </summary>
        /// <returns>An object of the type FlipFlopJKBlock</returns>
        public static FlipFlopJKBlock CreateForLibrary()
        {
            var ret = new FlipFlopJKBlock();
            ret.Pins = new ArrayList();
            ret.Pins.Clear();
            // The base analysis fetches pins by these exact names, so renaming one breaks its
            // lookup.
            ret.Pins.Add(new Pin("J", Pin.Types.Bit, false, 0, 0)); // 0
            ret.Pins.Add(new Pin("CK", Pin.Types.Bit, false, 1, 0, Pin.PinType.SILK)); // 1
            ret.Pins.Add(new Pin("K", Pin.Types.Bit, false, 2, 0)); // 2
            ret.Pins.Add(new Pin("Q", Pin.Types.Bit, true, 0, 2)); // 3
            ret.Pins.Add(new Pin("/Q", Pin.Types.Bit, true, 2, 2, Pin.PinType.BACKLASH)); // 4
            ret.Pins.Add(new Pin("PR", Pin.Types.Bit, false, 0, 1)); // 5
            ret.Pins.Add(new Pin("CL", Pin.Types.Bit, false, 2, 1)); // 6
            // Hidden PR and CL are tied to the dummy false address by the base analysis.
            ret.GetPin("CL").Hide = true;
            ret.GetPin("PR").Hide = true;
            ret.BlockShape = Drawable.BlockShapes.Square;
            ret.Name = "FF?";
            ret.ImageResource = "";
            // Identifier 126 is shared with the D and T flip-flops.
            ret.Identifier = 126;
            return ret;
        }
    }
}
