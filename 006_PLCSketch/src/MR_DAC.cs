/*
 * Remote four-channel analog output board. Unlike the ADC boards, it allocates its own 33-byte
 * configuration buffer, since MLBoard does not, and fills it with the same default pattern but its
 * own byte 0, then adds four DAC channels. GetRS485Buffers builds a 10-byte frame that pairs a
 * fixed board address with the next analog output block; the two presets that derive from it
 * replace the fixed address.
 */
using LorleLor.Serialization;
using PLCSketch;
using System;


namespace PLCSketch
{

    [FileVersion("CFG_V01")]
    public class MR_DAC : MLBoard
    {


        public MR_DAC()
        {
            // Allocated in both constructors, so CalcChecksum has an index 32 to write to.
            ConfigurationBuffer = new byte[33];

            Name = "MR-DAC";
            Remark = "";

            Image = "IMG_PLC_RDAC4";
            this.CFGAddress = 0;
            Remote = true;
        }

        public MR_DAC(PLC plc)
            : base(plc)
        {
            this.ConfigurationBuffer = new byte[33];

            // Bytes 12 to 31 and the checksum at index 32 remain zero, since no checksum is
            // computed here.
            Array.Clear(this.ConfigurationBuffer, 0, this.ConfigurationBuffer.Length);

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
            Name = "MR-DAC";
            Remark = "";
            Remote = true;
            Internal = false;

            Image = "IMG_PLC_RDAC4";

            AddDAC();
            AddDAC();
            AddDAC();
            AddDAC();
        }

        public override byte[] GetRS485Buffers(ref int messages, ref IOPointer address)
        {
            byte[] buffer = new byte[10];
            byte[] passo;

            buffer[0] = 2;
            buffer[1] = (byte)this.RemoteSlot;
            buffer[2] = 0x67;

            // On a little-endian host bytes 3 to 5 become 32,0,0, followed by 8 in byte 6.
            passo = BitConverter.GetBytes(32); //Pri data package address

            buffer[3] = passo[0];
            buffer[4] = passo[1];
            buffer[5] = passo[2];
            buffer[6] = 8;  //Reg 

            // Read before the pointer advances; four channels take 8 address units, so the next
            // board starts 8 higher.
            passo = BitConverter.GetBytes(address.AOAddress); //Seco data package address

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
