using LorleLor.Serialization;

namespace PLCSketch
{
    /// <summary>
    /// Rappresenta un generico modulo di output digitali.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class DOBoard : BoardBase
    {
        /// <summary>
        /// Costruttore di default - non usare.
        /// </summary>
        /// <exception cref="CustomApplicationException">Lanciata se il riferimento alla scheda è nullo</exception>
        public DOBoard() :
            base()
        {
            // Digital output cards are only written by the controller, so only the write message
            // is enabled.
            SlotMask = 0x10;
            ReadMessage = false;
            WriteMessage = true;
        }
        /// <summary>
        /// Costruttore completo.
        /// </summary>
        /// <param name="plc">PLC alla quale appartiene la scheda</param>
        /// <exception cref="CustomApplicationException">Lanciata se il riferimento alla scheda è nullo</exception>
        public DOBoard(PLC plc) :
            base(plc)
        {
            // Same values as the default constructor, so both ways of building the card match.
            SlotMask = 0x10;
            ReadMessage = false;
            WriteMessage = true;
        }
    }
}
