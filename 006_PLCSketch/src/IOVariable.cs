/*
 * An I/O channel variable that marks itself as IO memory and clones through a serializer round
 * trip, returning the copy typed as IOVariable.
 */
using System.IO;

using LorleLor.Serialization;

namespace PLCSketch
{
    /// <summary>
    /// Class che memorizza i canali di I/O senza id definito
    /// </summary>
    [FileVersion("CFG_V01")]
    public class IOVariable : Variable
    {
        public IOVariable()
        {
            MemoryType = MemoryTypes.IO;
        }

        public override object Clone()
        {
            MemoryStream ls_Stream = new MemoryStream();
            BinarySerializer ls_Bin = new BinarySerializer();
            ls_Bin.Serialize(ls_Stream, this);
            // Rewind so Deserialize reads from the start of what Serialize just wrote.
            ls_Stream.Position = 0;

            object lo_Obj = ls_Bin.Deserialize(ls_Stream);
            
            return (IOVariable)lo_Obj;
        }

    }

}
