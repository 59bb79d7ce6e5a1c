/*
 * Local four-channel analog output board. The PLC constructor adds four DAC channels.
 * GetI2CBuffers writes one 10-byte I2C record for them, taking the next analog output address and
 * advancing the shared pointer.
 */
using PLCSketch;
using LorleLor.Serialization;
using System;
namespace PLCSketch
{

    [FileVersion("CFG_V01")]
    public class ML_DAC4 : MLBoard
    {


        public ML_DAC4()
        {
            Name = "ML_DAC4";
            Remark = "4 Uscite analogiche";
            Remote = false;
            Internal = false;

            Image = "IMG_PLC_DAC4";

        }

        public ML_DAC4(PLC plc)
            : base(plc)
        {
            Name = "ML_DAC4";
            Remark = "4 Uscite analogiche";
            Remote = false;
            Internal = false;

            Image = "IMG_PLC_DAC4";

            AddDAC();
            AddDAC();
            AddDAC();
            AddDAC();
        }

        public override byte[] GetI2CBuffers(ref int messages, ref IOPointer address)
        {
            byte[] buffer = new byte[10];
            byte[] passo;

            buffer[0] = 32;
            // The low bit is cleared here, while the input boards set it; e.g. slot 2 gives 4.
            buffer[1] = (byte)(0 | (this.Slot << 1)); //Address
            buffer[2] = 9;

            // Sends the low three bytes of the start address, read before the pointer moves. The
            // output address then advances by 8 for four channels, the same step the ADC boards
            // use.
            passo = BitConverter.GetBytes(address.AOAddress);

            buffer[3] = passo[0]; //Address
            buffer[4] = passo[1]; //Address
            buffer[5] = passo[2]; //Address

            address.AOAddress += 8;
            address.AOCount += 4;

            buffer[6] = 0; //Reg
            buffer[7] = 0; //Reg
            buffer[8] = 0; //Reg
            buffer[9] = 0; //Reg

            messages++;
            return buffer;
        }

    }
}
