/*
 * Describes a remote board with four 0-10 V analog outputs and builds its one 14-byte RS485 write
 * message. GetRS485Buffers writes the type, the remote slot, function 0x67, the fixed device
 * address 0xFF0100 as three bytes and a length of 8. It then writes the low three bytes of the
 * shared AO pointer and lets FillUpdateWMode complete the fields from offset 0. Last, it advances
 * the pointer past this board and adds one to the message count.
 */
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
    public class MRDAC4010V : DACBoard 
    {
        public MRDAC4010V()
        {
            Name            = "MR-DAC4-010V";
            Remark          = "Scheda remota - 4 Uscite analogiche 0-10V";
            Image           = "IMG_PLC_DAC4";
            BusCurrentmA    = 80;
            Remote = true;
        }
        public MRDAC4010V(PLC plc):base(plc)
        {
            Name            = "MR-DAC4-010V";
            Remark          = "Scheda remota - 4 Uscite analogiche 0-10V";
            Image           = "IMG_PLC_DAC4";
            BusCurrentmA    = 80;
            Remote          = true;
            Internal        = false;

            AddDAC();
            AddDAC();
            AddDAC();
            AddDAC();
        }

        public override byte[] GetRS485Buffers(ref int messages, ref IOPointer address)
        {
            byte[] rs485Buffers = new byte[14];
            byte[] tmp = new byte[4];

            //Tx - Message
            rs485Buffers[0] = 0x2;//Type
            rs485Buffers[1] = (byte)RemoteSlot;//Slot

            rs485Buffers[2] = 0x67;//fc 103

            //Address
            tmp             = BitConverter.GetBytes(0xFF0100);
            rs485Buffers[3] = tmp[0];
            rs485Buffers[4] = tmp[1];
            rs485Buffers[5] = tmp[2];

            //Tx - Len
            rs485Buffers[6] = 8;

            //Tx - AO Base address
            tmp             = BitConverter.GetBytes(address.AOAddress);
            rs485Buffers[7] = tmp[0];
            rs485Buffers[8] = tmp[1];
            rs485Buffers[9] = tmp[2];

            // Bytes 10 to 13 are not set in this method, so they keep the zeros of the new array
            // unless FillUpdateWMode writes them.
            FillUpdateWMode(ref rs485Buffers, 0);

            // The pointer moves only after its old value was copied into bytes 7 to 9. For
            // example, an AOAddress of 0x10 goes out in this message and leaves as 0x18, and
            // AOCount goes from 0 to 4.
            address.AOAddress +=  8;
            address.AOCount += 4;

            messages++;

            return rs485Buffers;
        }
    }//endof class
}//namespace
