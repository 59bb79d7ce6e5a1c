/*
 * Extends HMI with an OperatorPanel and a FUNCTION default organization. Clone copies the object
 * by writing it to a MemoryStream with BinarySerializer, rewinding and reading it back, then
 * running CompleteDeserializeRecursive on the copy's Root.
 */
using LorleLor.Serialization;
using System.IO;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class HMIExtended : HMI
    {
        [BinSerializable(100)] 
        public OperatorPanel Panel;
        public HMIExtended()
        {
            Panel = new OperatorPanel();
            Organization = HMI.Organizations.FUNCTION;
        }

        public override object Clone()
        {
            MemoryStream ms = new MemoryStream();
            BinarySerializer bs = new BinarySerializer();
            bs.Serialize(ms, this);
            ms.Position = 0;
            HMIExtended nHMI = (HMIExtended)bs.Deserialize(ms);
            CompleteDeserializeRecursive(nHMI.Root);
            ms.Close();
            return nHMI;
        }

    }
}
