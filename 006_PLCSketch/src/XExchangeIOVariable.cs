using System.IO;

using LorleLor.Serialization;

namespace PLCSketch
{
    /// <summary>
    /// Class che memorizza i canali di I/O di tipo eXchange senze id
    /// </summary>
    [FileVersion("CFG_V01")]
    public class XExchangeIOVariable : IOVariable
    {
        /// <summary>
        /// Costruttore
        /// </summary>
        public XExchangeIOVariable()
        {
            MemoryType = MemoryTypes.IO;
            // Each new instance takes the next ID from a shared counter starting at 50000;
            // deserialized copies keep the stored ID.
            ID = m_xiocounter++;
            Protected = false;
        }

        public override object Clone()
        {
            MemoryStream ls_Stream = new MemoryStream();
            BinarySerializer ls_Bin = new BinarySerializer();
            ls_Bin.Serialize(ls_Stream, this);
            ls_Stream.Position = 0;

            XExchangeIOVariable lo_Variable = (XExchangeIOVariable)ls_Bin.Deserialize(ls_Stream);

            // Il protected resetta
            lo_Variable.Protected = false;

            return lo_Variable;
        }

        /// <summary>
        /// Indice per la ricerca dei canali eXchange 
        /// </summary>
        private static int m_xiocounter = 50000;

    }
}
