/*
 * Local eight-input digital board. The PLC constructor creates eight digital inputs. GetI2CBuffers
 * emits one 10-byte record that covers all eight as a single address unit.
 */
using LorleLor.Serialization;
using System;

namespace PLCSketch
{

    [FileVersion("CFG_V01")]
    public class ML_IN8 : MLBoard
    {


        /// <summary>
        /// Without a PLC no inputs are created, and Remote keeps its base value.
        /// </summary>
        public ML_IN8()
        {
            Name = "ML-IN8";
            Remark = "8 Input Digitali";

            Image = "IMG_PLC_IN8";
            BusCurrentmA = 25;

        }

        public ML_IN8(PLC plc)
            : base(plc)
        {
            Name = "ML-IN8";
            Remark = "8 Input Digitali";

            Image = "IMG_PLC_IN8";
            Remote = false;
            Internal = false;
            BusCurrentmA = 25;
            AddDI();
            AddDI();
            AddDI();
            AddDI();
            AddDI();
            AddDI();
            AddDI();
            AddDI();
        }

        public override byte[] GetI2CBuffers(ref int messages, ref IOPointer address)
        {
            byte[] buffer = new byte[10];
            byte[] passo;

            buffer[0] = 32;
            // Input boards set the low bit after the shifted slot; e.g. slot 1 gives 3.
            buffer[1] = (byte)(1 | (this.Slot << 1)); //Address
            buffer[2] = 2;

            passo = BitConverter.GetBytes(address.DIAddress);

            buffer[3] = passo[0]; //Address
            buffer[4] = passo[1]; //Address
            buffer[5] = passo[2]; //Address

            // One address unit holds all eight inputs, so the address moves by 1 while the count
            // grows by 8; e.g. a DIAddress of 5 is sent and 6 is left for the next board.
            address.DIAddress++;
            address.DICount += 8;

            buffer[6] = 0; //Reg
            buffer[7] = 0; //Reg
            buffer[8] = 0; //Reg
            buffer[9] = 0; //Reg

            messages++;
            return buffer;
        }

    }
}
