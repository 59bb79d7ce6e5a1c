using System;
using System.Text;
using LorleLor.Serialization;

namespace PLCSketch
{
    /// <summary>
    /// Scheda remota MR-OUT8
    /// </summary>
    [FileVersion("CFG_V01")]
    public class MROUT8 : DOBoard
    {
        /// <summary>
        /// Costruttore di default - non usare.
        /// </summary>
        /// <exception cref="CustomApplicationException">Lanciata se il riferimento alla scheda è nullo</exception>
        public MROUT8() :
            base()
        {
            Name = "MR-OUT8";
            Remark = "Scheda remota - 8 Output Digitali";
            Image = "IMG_PLC_OUT8";
            BusCurrentmA = 70;
            // Remote is set here as well, so a card built without a PLC is still treated as
            // remote.
            Remote = true;
        }
        /// <summary>
        /// Crea una scheda remota MR-OUT8.
        /// </summary>
        /// <param name="plc">PLC alla quale appartiene la scheda</param>
        /// <exception cref="CustomApplicationException">Lanciata se il riferimento alla scheda è nullo</exception>
        public MROUT8(PLC plc) :
            base(plc)
        {
            Name = "MR-OUT8";
            Remark = "Scheda remota - 8 Output Digitali";
            Image = "IMG_PLC_OUT8";
            Remote = true;
            Internal = false;
            BusCurrentmA = 70;
            // Eight channels, which matches the DOCount += 8 in GetRS485Buffers.
            AddDO(); AddDO(); AddDO(); AddDO();
            AddDO(); AddDO(); AddDO(); AddDO();
        }
        public override byte[] GetRS485Buffers(ref int messages, ref IOPointer address)
        {
            // The RS485 write message has 14 bytes, with the virtual address in bytes 7-9.
            byte[] buf = new byte[14];
            byte[] temp = new byte[4];

            buf[0] = 2; //DataLen
            buf[1] = (byte)(RemoteSlot);
            buf[2] = 103; //F103
            // Only the lowest three bytes of this constant are sent, lowest first.
            temp = BitConverter.GetBytes(0x00FF0100);

            buf[3] = temp[0];
            buf[4] = temp[1];
            buf[5] = temp[2];

            buf[6] = 1; //Dati WDATA

            // The address is read before the increment further down, so the message carries this
            // card's start word.
            temp = BitConverter.GetBytes(address.DOAddress);
            buf[7] = temp[0]; //Parola iniziale output locale
            buf[8] = temp[1]; //Parola iniziale output locale
            buf[9] = temp[2]; //Parola iniziale output locale

            buf[10] = 0; //Parola iniziale output bus
            buf[11] = 0; //Parola iniziale output bus
            buf[12] = 0; //Parola iniziale output bus
            buf[13] = 0; //Indica una scheda locale

            FillUpdateWMode(ref buf, 0);

            // The increment comes after FillUpdateWMode, so the next card starts one word later.
            address.DOAddress++; //Incremento indirizzo virtuale
            address.DOCount += 8; //Incremento numero di uscite virtuali

            messages++;

            return buf;
        }
    }
}
