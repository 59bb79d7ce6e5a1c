using System;
using System.Text;
using LorleLor.Serialization;

namespace PLCSketch
{
    /// <summary>
    /// Scheda ML-OUT8
    /// </summary>
    [FileVersion("CFG_V01")]
    public class MLOUT8 : DOBoard
    {
        /// <summary>
        /// Costruttore di default - non usare.
        /// </summary>
        /// <exception cref="CustomApplicationException">Lanciata se il riferimento alla scheda è nullo</exception>
        public MLOUT8() :
            base()
        {
            Name = "ML-OUT8";
            Remark = "8 Output Digitali";
            Image = "IMG_PLC_OUT8";
            BusCurrentmA = 70;
        }
        /// <summary>
        /// Crea una scheda ML-OUT8.
        /// </summary>
        /// <param name="plc">PLC alla quale appartiene la scheda</param>
        /// <exception cref="CustomApplicationException">Lanciata se il riferimento alla scheda è nullo</exception>
        public MLOUT8(PLC plc) :
            base(plc)
        {
            Name = "ML-OUT8";
            Remark = "8 Output Digitali";
            Image = "IMG_PLC_OUT8";
            Remote = false;
            Internal = false;
            BusCurrentmA = 70;
            // Eight channels, which matches the DOCount += 8 in GetI2CBuffers.
            AddDO(); AddDO(); AddDO(); AddDO();
            AddDO(); AddDO(); AddDO(); AddDO();
        }
        public override byte[] GetI2CBuffers(ref int messages, ref IOPointer address)
        {
            // Same 11-byte layout as the input cards, with write data in place of read data.
            byte[] buf = new byte[11];
            byte[] temp = new byte[4];
            buf[0] = 1; //DataLen
            // Write messages use the even code Slot * 2, so slot 3 gives 6. The odd code belongs
            // to the read message of the same slot.
            buf[1] = (byte)((0) + Slot * 2); //Configurazione WordMask
            buf[2] = 1; //Dati WDATA

            // Only the three lowest bytes of the address are sent, lowest first.
            temp = BitConverter.GetBytes(address.DOAddress);
            buf[3] = temp[0]; //Parola iniziale output locale
            buf[4] = temp[1]; //Parola iniziale output locale
            buf[5] = temp[2]; //Parola iniziale output locale
            // One virtual word holds all eight outputs, so the address moves by 1 and the output
            // count by 8.
            address.DOAddress++; //Incremento indirizzo virtuale
            address.DOCount += 8; //Incremento numero di uscite virtuali

            buf[6] = 0; //Parola iniziale input bus
            buf[7] = 0; //Parola iniziale input bus
            buf[8] = 0; //Parola iniziale input bus
            // Output cards put 1 here, while the input cards put 0.
            buf[9] = 1; //Indica una scheda locale
            buf[10] = 0; //Parola iniziale output remoto

            FillUpdateWMode(ref buf, 0);

            messages++;

            return buf;
        }
    }
}
