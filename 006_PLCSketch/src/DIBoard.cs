using LorleLor.Serialization;

namespace PLCSketch
{
    /// <summary>
    /// Rappresenta un generico modulo di input digitali.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class DIBoard : BoardBase
    {
        /// <summary>
        /// Costruttore di default - non usare.
        /// </summary>
        /// <exception cref="CustomApplicationException">Lanciata se il riferimento alla scheda è nullo</exception>
        public DIBoard() :
            base()
        {
            // Digital input cards are only read by the controller, so only the read message is
            // enabled for them.
            ReadMessage = true;
            WriteMessage = false;
        }
        /// <summary>
        /// Costruttore completo.
        /// </summary>
        /// <param name="plc">PLC alla quale appartiene la scheda</param>
        /// <exception cref="CustomApplicationException">Lanciata se il riferimento alla scheda è nullo</exception>
        public DIBoard(PLC plc) :
            base(plc)
        {
            // Same message direction as the default constructor, so a card built either way
            // produces the same messages.
            ReadMessage = true;
            WriteMessage = false;
        }
    }
}
