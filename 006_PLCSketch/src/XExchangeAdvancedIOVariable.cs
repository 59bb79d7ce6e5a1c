using System;
using System.IO;

using LorleLor.Serialization;

namespace PLCSketch
{
    /// <summary>
    /// Class che memorizza i canali di I/O di tipo eXchange senze id
    /// </summary>
    [FileVersion("CFG_V01")]
    public class XExchangeAdvancedIOVariable : XExchangeIOVariable
    {
        /// <summary>
        /// Costruttore
        /// </summary>
        public XExchangeAdvancedIOVariable()
        {
            // Setting Type here is not needed; the base constructors have already assigned the ID
            // and cleared Protected.
            Reservedstr1 = "";
            Reservedstr2 = "";
        }

        /// <summary>
        /// Nome interno uguale per: BACNET
        /// </summary>
        [BinSerializable(2000)]
        public string Reservedstr2;

        [BinSerializable(2001)]
        public string Reservedstr1;
		
		[BinSerializable(2002)]
		public Int32 Reserved1;

		[BinSerializable(2003)]
		public Int32 Reserved2;

        [BinSerializable(2004)]
        public bool Reservedbool1;

        /// <summary>
        /// Numero dello slave nel caso di gateway di campo Modbus
        /// </summary>
        [BinSerializable(2005)]
        public int SlaveNumber;

        /// <summary>
        /// This serializes first and then clears Protected on the copy, not
        /// on the source.
        /// </summary>
        public override object Clone()
        {
            MemoryStream ls_Stream = new MemoryStream();
            BinarySerializer ls_Bin = new BinarySerializer();
            ls_Bin.Serialize(ls_Stream, this);
            ls_Stream.Position = 0;

            XExchangeAdvancedIOVariable lo_Variable = (XExchangeAdvancedIOVariable)ls_Bin.Deserialize(ls_Stream);

            // Il protected resetta
            lo_Variable.Protected = false;

            return lo_Variable;
        }

    }
}
