/*
 * Remote four-channel analog input board reached over RS485 through RemoteSlot. The PLC
 * constructor loads a default configuration like the local ADC board's, but with a different byte
 * 0 and no checksum step, and then adds four 0-10 V channels. GetRS485Buffers describes one
 * transfer from a fixed board address to the next analog input block.
 */
using LorleLor.Serialization;
using PLCSketch;
using System;


namespace PLCSketch
{

    [FileVersion("CFG_V01")]
    public class MR_ADC4 : MLADCBoard
    {


        /// <summary>
        /// Sets only the display data and the Remote flag; no channels or configuration values are
        /// set here.
        /// </summary>
        public MR_ADC4()
        {
            Name = "MR_ADC4";
            Remark = "";
            Image = "IMG_PLC_RADC4";
            Remote = true;
        }

        public MR_ADC4(PLC plc)
            : base(plc)
        {
            // The checksum slot at index 32 stays zero here until CalcChecksum runs, for example
            // through EnableCorrect.
            Array.Clear(this.ConfigurationBuffer, 0, this.ConfigurationBuffer.Length);

            this.ConfigurationBuffer[0] = 102;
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

            Name = "MR_ADC4";
            Remark = "";
            Remote = true;
            Internal = false;
            Image = "IMG_PLC_RADC4";

            AddADC(ADCSetting.ADCChannelType.INPUT_010V);
            AddADC(ADCSetting.ADCChannelType.INPUT_010V);
            AddADC(ADCSetting.ADCChannelType.INPUT_010V);
            AddADC(ADCSetting.ADCChannelType.INPUT_010V);
        }

        public override byte[] GetRS485Buffers(ref int messages, ref IOPointer address)
        {
            // Only bytes 0 to 9 are written; bytes 10 to 13 stay zero.
            byte[] buffer = new byte[14];
            byte[] passo;

            buffer[0] = 8;
            buffer[1] = (byte)this.RemoteSlot;
            buffer[2] = 0x65;

            // The literal 48 equals MLADCBoard's default ADCAddress but does not read that field,
            // so changing ADCAddress leaves this frame unchanged.
            passo = BitConverter.GetBytes(48); //metto il primo pacchetto di dati che trova l'indirizzo fisico dei parametri 
            buffer[3] = passo[0];
            buffer[4] = passo[1];
            buffer[5] = passo[2]; //terzo elemento del passo
            buffer[6] = 8; //Reg 

            // The bytes are taken before the increments below, so the frame carries this board's
            // start address; e.g. an AIAddress of 40 is sent and 48 is left for the next board.
            passo = BitConverter.GetBytes(address.AIAddress); //indirizzo dell'ingresso da mandare allo slave
            address.AIAddress += 8; //il numero di ingresso cresce ad ogni ciclo di 8
            address.AICount += 4; //di 4 alla fine 

            buffer[7] = passo[0];
            buffer[8] = passo[1];
            buffer[9] = passo[2];

            messages++;
            return buffer;
        }

    }
}
