using LorleLor.Serialization;

namespace PLCSketch
{
    /// <summary>
    /// Rappresenta una generica scheda di output analogici
    /// </summary>
    [FileVersion("CFG_V01")]
    public class DACBoard : BoardBase
    {
        /// <summary>
        /// Costruttore di default - non usare.
        /// </summary>
        /// <exception cref="CustomApplicationException">Lanciata se il riferimento alla scheda è nullo</exception>
        public DACBoard() :
            base()
        {
            SlotMask = 0x10;
            ReadMessage = false;
            // Analog output cards are only written by the controller.
            WriteMessage = true;

            // This later assignment replaces the 0x10 above, so analog output cards end with
            // SlotMask 0x30.
            SlotMask = 0x30;
            TargetDACTuneLen = 18;
        }
        /// <summary>
        /// Costruttore completo.
        /// </summary>
        /// <param name="plc">PLC alla quale appartiene la scheda</param>
        /// <exception cref="CustomApplicationException">Lanciata se il riferimento alla scheda è nullo</exception>
        public DACBoard(PLC plc) :
            base(plc)
        {
            SlotMask = 0x10;
            ReadMessage = false;
            WriteMessage = true;

            SlotMask = 0x30;
            // As in the default constructor, SlotMask ends at 0x30 and the tune length is 18.
            TargetDACTuneLen = 18;
        }
    }
}
