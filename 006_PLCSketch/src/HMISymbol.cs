/*
 * Declares a serializable node type whose constructor sets NodeType to GROUP.
 */
using LorleLor.Serialization;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class HMISymbol : HMINode
    {
        public HMISymbol()
        {
            NodeType = NodeTypes.GROUP;
        }
    }
}
