using LorleLor.Serialization;

namespace PLCSketch
{
    /// <summary>
    /// Summary description for SharedMemoryVariable.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class SharedMemoryVariable : MemoryVariable
    {
        /// <summary>
        /// Costruttore
        /// </summary>
        public SharedMemoryVariable()
        {
        }

        /// <summary>
        /// Indica se la fonte sono le definizioni in configurazione o un area condivisa
        /// 0 = Area Condivisa, 1 = Definizione diretta dallo schema
        /// </summary>
        [BinSerializable(200)]
        public byte Source;
    }
}
