using System;
using System.Text;
using LorleLor.Serialization;

namespace PLCSketch
{
    /// <summary>
    /// Scheda ML-DAC4-010V
    /// </summary>
    [FileVersion("CFG_V01")]
    public class MLDAC4010V : DACBoard
    {
        /// <summary>
        /// Costruttore di default - non usare.
        /// </summary>
        /// <exception cref="CustomApplicationException">Lanciata se il riferimento alla scheda è nullo</exception>
        public MLDAC4010V() :
            base()
        {
            Name = "ML-DAC4-010V";
            Remark = "4 Uscite analogiche 0-10V";
            Image = "IMG_PLC_DAC4";
            BusCurrentmA = 80;
        }
        /// <summary>
        /// Crea una scheda ML-DAC4-010V
        /// </summary>
        /// <param name="plc">PLC alla quale appartiene la scheda</param>
        /// <exception cref="CustomApplicationException">Lanciata se il riferimento alla scheda è nullo</exception>
        public MLDAC4010V(PLC plc) :
            base(plc)
        {
            Name = "ML-DAC4-010V";
            Remark = "4 Uscite analogiche 0-10V";
            Image = "IMG_PLC_DAC4";
            Remote = false;
            Internal = false;
            BusCurrentmA = 80;
            // Four channels, which matches the AOCount += 4 in GetI2CBuffers.
            AddDAC(); AddDAC(); AddDAC(); AddDAC();
        }
        public override byte[] GetI2CBuffers(ref int messages, ref IOPointer address)
        {
            // Same 11-byte layout as the other local cards.
            byte[] buf = new byte[11];
            byte[] temp = new byte[4];
            buf[0] = 1; //DataLen
            // Even write code: slot 3 gives 6.
            buf[1] = (byte)((0) + Slot * 2); //Configurazione WordMask
            buf[2] = 8; //Dati WAOUT

            // Only the three lowest bytes of the address are sent, lowest first.
            temp = BitConverter.GetBytes(address.AOAddress);
            buf[3] = temp[0]; //Parola iniziale output locale
            buf[4] = temp[1]; //Parola iniziale output locale
            buf[5] = temp[2]; //Parola iniziale output locale

            // As with the analog inputs, four channels take 8 address units while the count grows
            // by 4.
            address.AOAddress += 8; //Incremento indirizzo virtuale
            address.AOCount += 4; //Incremento numero di uscite virtuali

            buf[6] = 0; //Parola iniziale input bus
            buf[7] = 0; //Parola iniziale input bus
            buf[8] = 0; //Parola iniziale input bus
            // Output cards put 1 here.
            buf[9] = 1; //Indica una scheda locale
            buf[10] = 0; //Parola iniziale output remoto

            FillUpdateWMode(ref buf, 0);

            messages++;

            return buf;
        }
    }
}
