/*
 * Remote eight-input digital board. Like MR_DAC, it allocates and fills its own 33-byte
 * configuration buffer, with the same byte 0 as MR_DAC, and adds eight digital inputs.
 * GetRS485Buffers returns a frame that holds a fixed first address and the next digital input
 * unit.
 */
using LorleLor.Serialization;
using PLCSketch;
using System;

namespace PLCSketch
{

    [FileVersion("CFG_V01")]
    public class MR_IN8 : MLBoard
    {
        public MR_IN8()
        {
            // MLBoard leaves ConfigurationBuffer unset, so both constructors create it.
            ConfigurationBuffer = new byte[33];

            Name = "MR-IN8";
            Remark = "8 Ingressi Digitali";

            Image = "IMG_PLC_IN8";
            this.CFGAddress = 0;
            Remote = true;
            BusCurrentmA = 25;
        }

        public MR_IN8(PLC plc)
            : base(plc)
        {
            this.ConfigurationBuffer = new byte[33];

            Array.Clear(this.ConfigurationBuffer, 0, this.ConfigurationBuffer.Length);

            // No checksum is computed, so index 32 stays zero until CalcChecksum runs.
            this.ConfigurationBuffer[0] = 118;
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

            this.CFGAddress = 0;
            Name = "MR-IN8";
            Remark = "8 Ingressi Digitali";

            Image = "IMG_PLC_IN8";
            Remote = true;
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

        public override byte[] GetRS485Buffers(ref int messages, ref IOPointer address)
        {
            // Only bytes 0 to 9 are filled; bytes 10 to 19 stay zero.
            byte[] buffer = new byte[20];
            byte[] passo;

            buffer[0] = 8;
            buffer[1] = (byte)this.RemoteSlot;
            buffer[2] = 0x65;

            // The low three bytes in little-endian order are 0x00, 0x00 and 0xFF. Byte 6 then
            // holds a register count of 1, not the 8 used by the analog boards.
            passo = BitConverter.GetBytes(0xFF0000); //Primo O/P 

            buffer[3] = passo[0];
            buffer[4] = passo[1];
            buffer[5] = passo[2];
            buffer[6] = 1;  //Reg 

            // One address unit covers all eight inputs; e.g. a DIAddress of 3 is sent, then the
            // pointer moves to 4 while DICount grows by 8.
            passo = BitConverter.GetBytes(address.DIAddress); //Secondo O/P 

            address.DIAddress++;
            address.DICount += 8;

            buffer[7] = passo[0];
            buffer[8] = passo[1];
            buffer[9] = passo[2];

            messages++;
            return buffer;
        }
    }
}
