using System;
using System.Text;
using PLCSketch.UI;
using LorleLor.Serialization;

namespace PLCSketch
{
    /// <summary>
    /// Scheda ML-IN8
    /// </summary>
    [FileVersion("CFG_V01")]
    public class MLIN8 : DIBoard
    {
        /// <summary>
        /// Costruttore di default - non usare.
        /// </summary>
        /// <exception cref="CustomApplicationException">Lanciata se il riferimento alla scheda è nullo</exception>
        public MLIN8() :
            base()
        {
            // The default constructor sets only the descriptive fields and adds no channels.
            Name = "ML-IN8";
            Remark = "8 Input Digitali";
            Image = "IMG_PLC_IN8";
            BusCurrentmA = 25;
        }
        /// <summary>
        /// Crea una scheda ML-IN8.
        /// </summary>
        /// <param name="plc">PLC alla quale appartiene la scheda</param>
        /// <exception cref="CustomApplicationException">Lanciata se il riferimento alla scheda è nullo</exception>
        public MLIN8(PLC plc) :
            base(plc)
        {
            // Name, Remark and BusCurrentmA are the same as in the default constructor, so both
            // ways of building the card describe it the same way.
            Name = "ML-IN8";
            Remark = "8 Input Digitali";
            Image = "IMG_PLC_IN8";
            Remote = false;
            Internal = false;
            BusCurrentmA = 25;
            // Eight AddDI calls make eight channels, which matches the DICount += 8 in
            // GetI2CBuffers.
            AddDI(); AddDI(); AddDI(); AddDI();
            AddDI(); AddDI(); AddDI(); AddDI();
        }
        /// <summary>
        /// Mostra la finestra di dialogo per le proprietà della scheda
        /// </summary>
        internal override void ShowDialog()
        {
            UIDIBoardProperties frm = new UIDIBoardProperties(this.PLC, this);
            frm.ShowDialog();
        }
        public override byte[] GetI2CBuffers(ref int messages, ref IOPointer address)
        {
            // The I2C message has 11 bytes: a length, the slot code, the data type, a 3-byte
            // virtual address and five bus or remote fields.
            byte[] buf = new byte[11]; 
            byte[] temp = new byte[4];
            buf[0] = 8; //DataLen
            // Read messages use the odd code Slot * 2 + 1, so slot 3 gives 7. The cast to byte
            // wraps any result above 255.
            buf[1] = (byte)((1) + Slot * 2); //Configurazione WordMask
            buf[2] = 1; //Dati RDATA
            // BitConverter returns the bytes lowest first. Only the three lowest are sent, so an
            // address above 0xFFFFFF loses its top byte.
            temp = BitConverter.GetBytes(address.DIAddress);

            buf[3] = temp[0]; //Parola iniziale input locale
            buf[4] = temp[1]; //Parola iniziale input locale
            buf[5] = temp[2]; //Parola iniziale input locale
            // One virtual word holds all eight inputs, so the address moves by 1 while the input
            // count moves by 8.
            address.DIAddress++; //Incremento indirizzo virtuale

            address.DICount += 8; //Incremento numero di ingressi virtuali

            buf[6] = 0; //Parola iniziale input bus
            buf[7] = 0; //Parola iniziale input bus
            buf[8] = 0; //Parola iniziale input bus
            buf[9] = 0; //Indica una scheda locale
            buf[10] = 0; //Parola iniziale input remoto

            // The bytes must be filled before this call, because the call receives the buffer as
            // it stands.
            FillUpdateRMode(ref buf, 0);

            messages++;

            return buf;
        }
    }
}
