using LorleLor;
using System;
using LorleLor.Serialization;
using LorleLor.Protocols;
using System.Xml.Serialization;
using System.Windows.Forms;
using System.Drawing;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class MLDAC43P : MxDAC3P
    {
        public MLDAC43P()
        {
            Name            = "ML-DAC4-3P";
            Remark          = "4 Uscite analogiche 3 punti";
            Image           = "IMG_PLC_DAC4_3P";
            BusCurrentmA    = 70; 
        }
        public MLDAC43P(PLC plc):base(plc)
        {
            Name            = "ML-DAC4-3P";
            Remark          = "4 Uscite analogiche 3 punti";
            Image           = "IMG_PLC_DAC4_3P";
            Remote          = false;
            Internal        = false;
            BusCurrentmA    = 70;

            // Four analog channels are added here, matching the 8-byte AO block reserved in
            // GetI2CBuffers.
            AddDAC();
            AddDAC();
            AddDAC();
            AddDAC();
        }

        public override byte[] GetI2CBuffers(ref int messages, ref IOPointer address)
        {
            // Single 11-byte write message; the I2C format has no function code or remote address,
            // unlike the 14-byte RS485 one.
            byte[] i2cBuffers = new byte[11];
            byte[] tmp = new byte[4];

            //Tx - Message
            i2cBuffers[0] = 0x1;//Type
            // Bit 0 of the slot byte is 0 for a write to the board; the slot sits in the upper
            // bits, e.g. slot 3 gives 0x06.
            i2cBuffers[1] = (byte)(0x0 | (Slot << 1));//Slot

            //Tx - Len
            i2cBuffers[2] = 8;

            //Tx - AO Base address
            tmp = BitConverter.GetBytes(address.AOAddress);
            i2cBuffers[3] = tmp[0];
            i2cBuffers[4] = tmp[1];
            i2cBuffers[5] = tmp[2];
            // The pointer is advanced after its old value is copied, so the next board starts 8
            // bytes further on.
            address.AOAddress +=  8;
            address.AOCount += 4;

            i2cBuffers[6] = 0x00;//Configurazione nuova, 01 v2 nuova, 0 e null non leggono auto

            i2cBuffers[7] = 0x00;//Configurazione nuova, 01 v2 nuova, 0 e null non leggono auto

            i2cBuffers[8] = 0x00;//Configurazione nuova, 01 v2 nuova, 0 e null non leggono auto
            // Byte 9 is 0x01 here while the other tail bytes stay 0; FillUpdateWMode is called
            // only after these are set.
            i2cBuffers[9] = 0x01;//Configurazione nuova, 01 v2 nuova, 0 e null non leggono auto
            i2cBuffers[10] = 0;//Configurazione nuova, 01 v2 nuova, 0 e null non leggono auto

            FillUpdateWMode(ref i2cBuffers, 0);

            messages++;

            return i2cBuffers;
        }
    }//endof class
}//namespace
