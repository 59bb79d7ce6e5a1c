using System;
using System.Text;
using PLCSketch.UI;
using LorleLor.Serialization;

namespace PLCSketch
{
    /// <summary>
    /// Scheda remota MR-IN8
    /// </summary>
    [FileVersion("CFG_V01")]
    public class MRIN8 : DIBoard
    {
        /// <summary>
        /// Costruttore di default - non usare.
        /// </summary>
        /// <exception cref="CustomApplicationException">Lanciata se il riferimento alla scheda è nullo</exception>
        public MRIN8() :
            base()
        {
            // Remote is set here as well, so a card built without a PLC is still treated as
            // remote.
            Name = "MR-IN8";
            Remark = "Scheda remota - 8 Input Digitali";
            Image = "IMG_PLC_IN8";
            Remote = true;
            BusCurrentmA = 25;
        }
        /// <summary>
        /// Crea una scheda remota MR-IN8.
        /// </summary>
        /// <param name="plc">PLC alla quale appartiene la scheda</param>
        /// <exception cref="CustomApplicationException">Lanciata se il riferimento alla scheda è nullo</exception>
        public MRIN8(PLC plc) :
            base(plc)
        {
            Name = "MR-IN8";
            Remark = "Scheda remota - 8 Input Digitali";
            Image = "IMG_PLC_IN8";
            Remote = true;
            Internal = false;
            BusCurrentmA = 25;
            // Eight channels, which matches the DICount += 8 in GetRS485Buffers.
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
        public override byte[] GetRS485Buffers(ref int messages, ref IOPointer address)
        {
            // The RS485 message has 14 bytes. It has three more header bytes than the I2C form, so
            // the address moves to bytes 7-9.
            byte[] buf = new byte[14];
            byte[] temp = new byte[4];

            buf[0] = 8; //DataLen
            // On RS485 the card is addressed by RemoteSlot as it stands, with no Slot * 2 code.
            buf[1] = (byte)(RemoteSlot);  //Configurazione WordMask
            buf[2] = 101; //F101
            // Only the lowest three bytes of this constant are sent, lowest first.
            temp = BitConverter.GetBytes(0x00FF0000);

            buf[3] = temp[0];
            buf[4] = temp[1]; 
            buf[5] = temp[2]; 

            buf[6] = 1; //Dati RDATA

            // The bytes are taken before the increment, so the message carries this card's start
            // address and the next card gets the following word.
            temp = BitConverter.GetBytes(address.DIAddress);
            address.DIAddress++; //Incremento indirizzo virtuale
            address.DICount += 8; //Incremento numero di ingressi virtuali

            buf[7] = temp[0]; //Parola iniziale input locale
            buf[8] = temp[1]; //Parola iniziale input locale
            buf[9] = temp[2]; //Parola iniziale input locale

            buf[10] = 0; //Parola iniziale output bus
            buf[11] = 0; //Parola iniziale output bus
            buf[12] = 0; //Parola iniziale output bus
            buf[13] = 0; //Indica una scheda locale

            FillUpdateRMode(ref buf, 0);

            messages++;

            return buf;
        }
    }
}
