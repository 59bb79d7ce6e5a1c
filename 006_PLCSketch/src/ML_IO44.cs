/*
 * Local board with four digital inputs and four digital outputs. GetI2CBuffers returns two 10-byte
 * records back to back in one 20-byte array, the input record first and the output record second,
 * and counts them as two messages.
 */
using LorleLor.Serialization;
using System;

namespace PLCSketch
{

    [FileVersion("CFG_V01")]
    public class ML_IO44 : MLBoard
    {


        public ML_IO44()
        {
            Name = "ML-IO44";
            Remark = "4 Input Digitali 4 Uscite Digitali";

            Image = "IMG_PLC_IO44";

        }

        public ML_IO44(PLC plc)
            : base(plc)
        {
            Name = "ML-IO44";
            Remark = "4 Input Digitali 4 Uscite Digitali";
            Remote = false;
            Internal = false;
            Image = "IMG_PLC_IO44";
            // Inputs are added before outputs, the same order as the two records in GetI2CBuffers.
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
            // Bytes 0 to 9 form the input record and bytes 10 to 19 the output record, each in the
            // same layout as the single-record boards.
            byte[] buffer = new byte[20];
            byte[] passo;

            buffer[0] = 32;
            buffer[1] = (byte)(1 | (this.Slot << 1)); //Address
            buffer[2] = 2;

            passo = BitConverter.GetBytes(address.DIAddress);

            buffer[3] = passo[0]; //Address
            buffer[4] = passo[1]; //Address
            buffer[5] = passo[2]; //Address

            // Four inputs still take a whole address unit, so the address moves by 1 while the
            // count grows by only 4.
            address.DIAddress++;
            address.DICount += 4;

            buffer[6] = 0; //Reg
            buffer[7] = 0; //Reg
            buffer[8] = 0; //Reg
            buffer[9] = 0; //Reg

            buffer[10] = 32;
            // The same slot value as the input record, but with the low bit cleared; e.g. slot 3
            // gives 7 above and 6 here.
            buffer[11] = (byte)(0 | (this.Slot << 1)); //Address
            buffer[12] = 2;

            passo = BitConverter.GetBytes(address.DOAddress);

            buffer[13] = passo[0]; //Address
            buffer[14] = passo[1]; //Address
            buffer[15] = passo[2]; //Address

            address.DOAddress++;
            address.DOCount += 4;

            buffer[16] = 0; //Reg
            buffer[17] = 0; //Reg
            buffer[18] = 0; //Reg
            buffer[19] = 0; //Reg

            // Two records were produced, so messages grows by 2.
            messages += 2;
            return buffer;
        }

    }
}
