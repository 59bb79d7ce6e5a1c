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
    public class MLIO22MIX : IO22MIX
    {
        public MLIO22MIX()
        {
            Name = "ML-IO22MIX";
            Remark = "2+2 I/O Digitali 2+2 I/O Analogici";
            Remote = false;
            Internal = false;
            Image = "IMG_PLC_IO22";

            SlotMask = (int)SlotType.I2C | 0x10;
            ReadMessage = true;
            WriteMessage = true;

            BusCurrentmA = 80; 
        }

        public MLIO22MIX(PLC plc):base(plc)
        {
            Name = "ML-IO22MIX";
            Remark = "2+2 I/O Digitali 2+2 I/O Analogici";
            Remote = false;
            Internal = false;
            SlotMask = (int)SlotType.I2C | 0x10;

            ReadMessage = true;
            WriteMessage = true;

            BusCurrentmA = 80;
            Image = "IMG_PLC_IO22";

            AddADC(ADCSetting.ADCChannelType.INPUT_010V);
            AddADC(ADCSetting.ADCChannelType.INPUT_010V);

            AddDAC();
            AddDAC();

            AddDI();
            AddDI();

            AddDO();
            AddDO();

            (ADCs[0] as ADC).SensorID = 0;
            (ADCs[1] as ADC).SensorID = 0;

            (ADCs[0] as ADC).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
            (ADCs[1] as ADC).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
        }

        public override byte[] GetI2CBuffers(ref int messages, ref IOPointer address)
        {
            int j = 0;
            byte[] tmp = new byte[4];
            // Two 11-byte messages: a combined DI/AI read at offset 0 and a combined DO/AO write
            // at offset 11, each carrying two base addresses.
            byte[] i2cBuffers = new byte[22];

            //Tx - Message
            i2cBuffers[j] = 0x0A;//Type
            i2cBuffers[j + 1] = (byte)(0x1 | (Slot << 1));//Slot

            //Tx - Len
            i2cBuffers[j + 2] = 0x41;//Address size (4 digital | 16 Analog inputs)

            //Tx - DI - AI get data
            tmp = BitConverter.GetBytes(address.DIAddress);
            i2cBuffers[j + 3] = tmp[0];
            i2cBuffers[j + 4] = tmp[1];
            i2cBuffers[j + 5] = tmp[2];

            tmp = BitConverter.GetBytes(address.AIAddress);
            i2cBuffers[j + 6] = tmp[0];
            i2cBuffers[j + 7] = tmp[1];
            i2cBuffers[j + 8] = tmp[2];

            //update logic addresses
            address.DIAddress++;
            // Two inputs share one byte, so DI moves by 1 while the count grows by 2; two AIs take
            // 4 bytes.
            address.DICount += 2;
            address.AIAddress += 4;
            address.AICount += 2;

            i2cBuffers[j + 9] = 0x00;//Configurazione nuova, 01 v2 nuova, 0 e null non leggono auto
            i2cBuffers[j + 10] = 0x00;//Configurazione nuova, 01 v2 nuova, 0 e null non leggono auto
            j += 11;

            //Tx - Message
            i2cBuffers[j] = 0x0003;//Type
            i2cBuffers[j + 1] = (byte)(0x0 | (Slot << 1));//Slot

            //Tx - Len
            i2cBuffers[j + 2] = 0x41;//Address Size (4 DO | 1 AO)

            //Tx - DO - AO get Data
            tmp = BitConverter.GetBytes(address.DOAddress);
            i2cBuffers[j + 3] = tmp[0];
            i2cBuffers[j + 4] = tmp[1];
            i2cBuffers[j + 5] = tmp[2];
            address.DOAddress++;
            address.DOCount += 2;

            tmp = BitConverter.GetBytes(address.AOAddress);
            i2cBuffers[j + 6] = tmp[0];
            i2cBuffers[j + 7] = tmp[1];
            i2cBuffers[j + 8] = tmp[2];
            // Byte 9 of the write message is set to 0x01; this board calls no Fill*Mode method, so
            // bytes 9..10 hold their final values here.
            i2cBuffers[j + 9] = 0x01;//Configurazione nuova, 01 v2 nuova, 0 e null non leggono auto
            i2cBuffers[j + 10] = 0x00;//Configurazione nuova, 01 v2 nuova, 0 e null non leggono auto
            // AO pointer moves by 4 for two 2-byte outputs, after its old address is copied into
            // bytes 6..8.
            address.AOAddress += 4;
            address.AOCount += 2;
            j += 11;

            messages += 2;

            return i2cBuffers;
        }
    }//endof class
}//namespace
