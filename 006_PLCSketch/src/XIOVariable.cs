using System.IO;

using LorleLor.Serialization;

namespace PLCSketch
{
    /// <summary>
    /// Class che memorizza i canali di I/O di tipo common per Zeus con ID
    /// </summary>
    [FileVersion("CFG_V01")]
    public class XIOVariable : IOVariable
    {
        public XIOVariable()
        {
            MemoryType = MemoryTypes.IO;
        }

        /// <summary>
        /// The deep copy goes through serialization, so only serialized members are copied.
        /// </summary>
        public override object Clone()
        {
            MemoryStream ls_Stream = new MemoryStream();
            BinarySerializer ls_Bin = new BinarySerializer();
            ls_Bin.Serialize(ls_Stream, this);
            ls_Stream.Position = 0;

            object lo_Obj = ls_Bin.Deserialize(ls_Stream);

            return (XIOVariable)lo_Obj;
        }

    }

}
