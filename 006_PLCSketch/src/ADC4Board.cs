using System;
using System.Text;
using LorleLor.Serialization;

namespace PLCSketch
{
    /// <summary>
    /// Rappresenta una scheda di input analogico a 4 canali.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class ADC4Board : ADCBoard
    {
        /// <summary>
        /// Costruttore di default - non usare.
        /// </summary>
        /// <exception cref="CustomApplicationException">Lanciata se il riferimento alla scheda è nullo</exception>
        public ADC4Board() :
            base()
        { }
        /// <summary>
        /// Costruttore completo.
        /// </summary>
        /// <param name="plc">PLC alla quale appartiene la scheda</param>
        /// <exception cref="CustomApplicationException">Lanciata se il riferimento alla scheda è nullo</exception>
        public ADC4Board(PLC plc) :
            base(plc)
        {

            // DDCWce controllers get extended channels. All other controllers get standard
            // channels, four of 0-10V in either case.
            if (plc is DDCWce)
            {
                AddADCExtended(ADCSetting.ADCChannelType.INPUT_010V);
                AddADCExtended(ADCSetting.ADCChannelType.INPUT_010V);
                AddADCExtended(ADCSetting.ADCChannelType.INPUT_010V);
                AddADCExtended(ADCSetting.ADCChannelType.INPUT_010V);
            }
            else
            {
                AddADC(ADCSetting.ADCChannelType.INPUT_010V);
                AddADC(ADCSetting.ADCChannelType.INPUT_010V);
                AddADC(ADCSetting.ADCChannelType.INPUT_010V);
                AddADC(ADCSetting.ADCChannelType.INPUT_010V);
            }
        }
        /// <summary>
        /// The I2C read message for four analog inputs.
        /// </summary>
        public override byte[] GetI2CBuffers(ref int messages, ref IOPointer address)
        {
            byte[] buf = new byte[11];
            byte[] temp = new byte[4];
            // The data length is 8, which is 8 * 1.
            buf[0] = 8 * 1; //DataLen
            // Odd read code: slot 2 gives 5.
            buf[1] = (byte)((1) + Slot * 2); //Configurazione WordMask
            buf[2] = 8; //Dati RAIN
            // The address bytes are taken before the address is advanced.
            temp = BitConverter.GetBytes(address.AIAddress);

            buf[3] = temp[0]; //Parola iniziale input locale
            buf[4] = temp[1]; //Parola iniziale input locale
            buf[5] = temp[2]; //Parola iniziale input locale

            // Four channels take 8 address units here, while the channel count grows by only 4.
            address.AIAddress += 8; //Incremento indirizzo virtuale
            address.AICount += 4 * 1; //Incremento numero di ingressi virtuali

            buf[6] = 0; //Parola iniziale input bus
            buf[7] = 0; //Parola iniziale input bus
            buf[8] = 0; //Parola iniziale input bus
            buf[9] = 0; //Indica una scheda locale
            buf[10] = 0; //Parola iniziale input remoto

            FillUpdateRMode(ref buf, 0);

            messages++;

            return buf;
        }
        /// <summary>
        /// The RS485 read message for four analog inputs. It gives the virtual space the same use
        /// as the I2C form.
        /// </summary>
        public override byte[] GetRS485Buffers(ref int messages, ref IOPointer address)
        {
            byte[] buf = new byte[14];
            byte[] temp = new byte[4];

            // The data length is 4 channels * 2 = 8.
            buf[0] = 4 * 2; //DataLen
            buf[1] = (byte)(RemoteSlot);  //Configurazione WordMask
            buf[2] = 101; //F101
            // Only the lowest three bytes of 0x30 are sent, so 0x30, 0, 0.
            temp = BitConverter.GetBytes(0x00000030);

            buf[3] = temp[0]; //Configurazione Word Mask
            buf[4] = temp[1]; //Configurazione Word Mask
            buf[5] = temp[2]; //Configurazione Word Mask

            buf[6] = 8; //Dati AIN

            // The start address is taken before the advance of 8.
            temp = BitConverter.GetBytes(address.AIAddress);

            address.AIAddress += 8; //Incremento indirizzo virtuale
            address.AICount += 4 * 1; //Incremento numero di ingressi virtuali

            buf[7] = temp[0]; //Parola iniziale input locale
            buf[8] = temp[1]; //Parola iniziale input locale
            buf[9] = temp[2]; //Parola iniziale input locale

            buf[10] = 0; //Parola iniziale output bus
            buf[11] = 0; //Parola iniziale output bus
            buf[12] = 0; //Parola iniziale output bus
            buf[13] = 0; //Indica una scheda locale

            // The bytes must be filled before this call, because the call receives the buffer as
            // it stands.
            FillUpdateRMode(ref buf, 0);

            messages++;

            return buf;
        }
    }
}
