/*
 * Local eight-output digital board. The PLC constructor creates eight digital outputs.
 * GetI2CBuffers emits one 10-byte record that takes the next digital output address unit for all
 * eight.
 */
using LorleLor.Serialization;
using System;

namespace PLCSketch
{

    [FileVersion("CFG_V01")]
    public class ML_OUT8 : MLBoard
    {


        public ML_OUT8()
        {
            Name = "ML-OUT8";
            Remark = "8 Output Digitali";

            Image = "IMG_PLC_OUT8";
            BusCurrentmA = 70;
        }

        public ML_OUT8(PLC plc)
            : base(plc)
        {
            Name = "ML-OUT8";
            Remark = "8 Output Digitali";
            Image = "IMG_PLC_OUT8";
            Remote = false;
            Internal = false;

            BusCurrentmA = 70;

            AddDO();
            AddDO();
            AddDO();
            AddDO();
            AddDO();
            AddDO();
            AddDO();
            AddDO();
        }

        public override byte[] GetI2CBuffers(ref int messages, ref IOPointer address)
        {
            byte[] buffer = new byte[10];
            byte[] passo;

            buffer[0] = 32;
            // Output boards leave the low bit clear; e.g. slot 4 gives 8.
            buffer[1] = (byte)(0 | (this.Slot << 1)); //Address
            buffer[2] = 2;

            // Sends the low three bytes of the current DOAddress. Afterwards the address moves by
            // 1 and the count by 8, so the next board gets the following unit.
            passo = BitConverter.GetBytes(address.DOAddress);

            buffer[3] = passo[0]; //Address
            buffer[4] = passo[1]; //Address
            buffer[5] = passo[2]; //Address

            address.DOAddress++;
            address.DOCount += 8;

            buffer[6] = 0; //Reg
            buffer[7] = 0; //Reg
            buffer[8] = 0; //Reg
            buffer[9] = 0; //Reg

            messages++;
            return buffer;
        }

    }
}
