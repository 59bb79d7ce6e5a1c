/*
 * Local four-channel analog input board. The PLC constructor loads a default configuration, stamps
 * its checksum and creates four 0-10 V channels for subclasses to retune. GetI2CBuffers emits one
 * 10-byte I2C record that claims the next analog input block.
 */
using LorleLor.Serialization;
using System;

namespace PLCSketch
{

    [FileVersion("CFG_V01")]
    public class ML_ADC4 : MLADCBoard
    {



        /// <summary>
        /// Leaves the buffer as the zeroed array from MLADCBoard and adds no channels.
        /// </summary>
        public ML_ADC4()
        {
        }

        public ML_ADC4(PLC plc)
            : base(plc)
        {
            Array.Clear(this.ConfigurationBuffer, 0, this.ConfigurationBuffer.Length);

            this.ConfigurationBuffer[0] = 38;
            this.ConfigurationBuffer[1] = 5;
            this.ConfigurationBuffer[2] = 63;
            this.ConfigurationBuffer[3] = 2;
            this.ConfigurationBuffer[4] = 9;
            this.ConfigurationBuffer[5] = 9;
            this.ConfigurationBuffer[6] = 0;
            this.ConfigurationBuffer[7] = 0;
            this.ConfigurationBuffer[8] = 0;
            this.ConfigurationBuffer[9] = 0;
            this.ConfigurationBuffer[10] = 32;
            this.ConfigurationBuffer[11] = 0;


            // Bytes 12 to 31 stay zero from Array.Clear, and the checksum covers them as well.
            this.CalcChecksum();

            Name = "";
            Remark = "";
            Remote = false;
            Internal = false;

            Image = "IMG_PLC_ADC4";

            AddADC(ADCSetting.ADCChannelType.INPUT_010V);
            AddADC(ADCSetting.ADCChannelType.INPUT_010V);
            AddADC(ADCSetting.ADCChannelType.INPUT_010V);
            AddADC(ADCSetting.ADCChannelType.INPUT_010V);
        }

        public override byte[] GetI2CBuffers(ref int messages, ref IOPointer address)
        {
            byte[] buffer = new byte[10];
            byte[] passo;

            buffer[0] = 96;
            // Slot shifted left with the low bit set; e.g. slot 3 gives 7. A slot above 127 loses
            // its top bit in the byte cast.
            buffer[1] = (byte)(1 | (this.Slot << 1)); //Address
            buffer[2] = 9;

            // Only the low three bytes of the address are sent, taken before it is advanced; e.g.
            // an AIAddress of 16 sends 16,0,0 on a little-endian host and leaves 24 for the next
            // board.
            passo = BitConverter.GetBytes(address.AIAddress);

            buffer[3] = passo[0]; //Address
            buffer[4] = passo[1]; //Address
            buffer[5] = passo[2]; //Address

            // Four channels take 8 address units, and the updated pointer reaches the caller
            // through ref.
            address.AIAddress += 8;
            address.AICount += 4;

            buffer[6] = 0;  //Reg
            buffer[7] = 0;  //Reg
            buffer[8] = 0;  //Reg
            buffer[9] = 0;  //Reg

            // Tells the caller that one record was added.
            messages++;
            return buffer;
        }

    }
}
