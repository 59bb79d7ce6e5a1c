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
    public class MLIO44 : BoardBase
    {
        public MLIO44()
        {
            Name = "ML-IO44";
            Remark = "4 Input Digitali 4 Uscite Digitali";
            Remote = false;
            Internal = false;
            Image = "IMG_PLC_IO44";

            // Restricts placement to I2C slots.
            SlotMask = (int)SlotType.I2C;
            ReadMessage = true;
            WriteMessage = true;
        }

        public MLIO44(PLC plc):base(plc)
        {
            Name = "ML-IO44";
            Remark = "4 Input Digitali 4 Uscite Digitali";
            Remote = false;
            Internal = false;
            SlotMask = (int)SlotType.I2C;

            ReadMessage = true;
            WriteMessage = true;

            Image = "IMG_PLC_IO44";

            AddDI();
            AddDI();
            AddDI();
            AddDI();

            AddDO();
            AddDO();
            AddDO();
            AddDO();
        }

        public override byte[] GetI2CBuffers(ref int messages, ref IOPointer address)
        {
            // Two 11-byte messages back to back: a read for the inputs at offset 0 and a write for
            // the outputs at offset 11.
            byte[] i2cBuffers = new byte[22];
            byte[] tmp = new byte[4];

            //Tx - Message
            i2cBuffers[0] = 0x8;//Type
            // Bit 0 set marks the read direction; the output message below clears it.
            i2cBuffers[1] = (byte)(0x1 | (Slot << 1));//Slot

            //Tx - Len
            i2cBuffers[2] = 0x1;

            //Tx - AO Base address
            tmp = BitConverter.GetBytes(address.DIAddress);
            i2cBuffers[3] = tmp[0];
            i2cBuffers[4] = tmp[1];
            i2cBuffers[5] = tmp[2];
            // Four inputs fit in one byte, so the DI address moves by 1 while the DI count grows
            // by 4.
            address.DIAddress++;
            address.DICount += 4;

            i2cBuffers[6] = 0x00;//Configurazione nuova, 01 v2 nuova, 0 e null non leggono auto
            i2cBuffers[7] = 0x00;//Configurazione nuova, 01 v2 nuova, 0 e null non leggono auto
            i2cBuffers[8] = 0x00;//Configurazione nuova, 01 v2 nuova, 0 e null non leggono auto
            i2cBuffers[9] = 0x00;//Configurazione nuova, 01 v2 nuova, 0 e null non leggono auto
            i2cBuffers[10] = 0x00;//Configurazione nuova, 01 v2 nuova, 0 e null non leggono auto

            // Read mode is filled at offset 0 and write mode at offset 11, one per message.
            FillUpdateRMode(ref i2cBuffers, 0);

            //Tx - Message
            i2cBuffers[11] = 0x1;//Type
            i2cBuffers[12] = (byte)(0x0 | (Slot << 1));//Slot

            //Tx - Len
            i2cBuffers[13] = 0x1;

            //Tx - AO Base address
            tmp = BitConverter.GetBytes(address.DOAddress);
            i2cBuffers[14] = tmp[0];
            i2cBuffers[15] = tmp[1];
            i2cBuffers[16] = tmp[2];
            address.DOAddress++;
            address.DOCount += 4;

            i2cBuffers[17] = 0x00;//Configurazione nuova, 01 v2 nuova, 0 e null non leggono auto
            i2cBuffers[18] = 0x00;//Configurazione nuova, 01 v2 nuova, 0 e null non leggono auto
            i2cBuffers[19] = 0x00;//Configurazione nuova, 01 v2 nuova, 0 e null non leggono auto

            i2cBuffers[20] = 0x01;//Configurazione nuova, 01 v2 nuova, 0 e null non leggono auto
            i2cBuffers[21] = 0x00;//Configurazione nuova, 01 v2 nuova, 0 e null non leggono auto

            FillUpdateWMode(ref i2cBuffers, 11);

            // Two messages are built, so the counter moves by 2.
            messages += 2;

            return i2cBuffers;
        }
    }//endof class
}//namespace
