/*
 * Remote 0-10 V analog output preset with an 80 mA bus current. It overrides GetRS485Buffers with
 * the same 10-byte layout as MR_DAC but a different fixed address in bytes 3 to 5.
 */
using LorleLor.Serialization;
using System;


namespace PLCSketch
{

    [FileVersion("CFG_V01")]
    public class MR_DAC4_010V : MR_DAC
    {



        public MR_DAC4_010V()
        {
            Remote = true;
            Name = "MR-DAC4-010V";
            Remark = "Scheda remota - 4 uscite analogiche 0-10V";

            BusCurrentmA = 80;
        }

        public MR_DAC4_010V(PLC plc)
            : base(plc)
        {
            Remote = true;
            Name = "MR-DAC4-010V";
            Remark = "Scheda remota - 4 uscite analogiche 0-10V";

            BusCurrentmA = 80;
        }

        /// <summary>
        /// Same frame as MR_DAC except for the first address; the rest of the base behaviour is
        /// unchanged.
        /// </summary>
        public override byte[] GetRS485Buffers(ref int messages, ref IOPointer address)
        {
            byte[] buffer = new byte[10];
            byte[] passo;

            buffer[0] = 2;
            buffer[1] = (byte)this.RemoteSlot;
            buffer[2] = 0x67;

            // The low three bytes of 0xFF0300 in little-endian order are 0x00, 0x03 and 0xFF; the
            // top byte is dropped.
            passo = BitConverter.GetBytes(0xFF0300); //Primo O/P 

            buffer[3] = passo[0];
            buffer[4] = passo[1];
            buffer[5] = passo[2];
            buffer[6] = 8;  //Reg 

            // The output pointer is read before it is advanced by 8 for four channels, so the
            // frame carries this board's start address.
            passo = BitConverter.GetBytes(address.AOAddress); //Secondo O/P
            address.AOAddress += 8;
            address.AOCount += 4;

            buffer[7] = passo[0];
            buffer[8] = passo[1];
            buffer[9] = passo[2];

            messages++;
            return buffer;
        }

    }
}
