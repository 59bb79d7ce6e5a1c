/*
 * Describes the remote four-channel three-point output board, which takes its alignment and TC
 * settings from MxDAC3P, and builds its RS485 write message. The 14-byte message holds type 0x2,
 * the remote slot, function 0x67, the fixed address 0xFF0100, a length of 8 and then the current
 * AO pointer. FillUpdateWMode fills the mode fields from offset 0, and the pointer then advances
 * past the four outputs.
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
    public class MRDAC43P : MxDAC3P
    {
        /// <summary>
        /// Runs after MxDAC3P's constructor, so the remote name, remark and 80 mA current here
        /// replace the values that constructor set.
        /// </summary>
        public MRDAC43P()
        {
            Name            = "MR-DAC4-3P";
            Remark          = "Scheda remota - 4 Uscite analogiche 3 punti";
            Image           = "IMG_PLC_DAC4_3P";
            BusCurrentmA    = 80;
            Remote          = true;
        }
        public MRDAC43P(PLC plc):base(plc)
        {
            Name            = "MR-DAC4-3P";
            Remark          = "Scheda remota - 4 Uscite analogiche 3 punti";
            Image           = "IMG_PLC_DAC4_3P";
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
            tmp = BitConverter.GetBytes(0xFF0100);
            rs485Buffers[3] = tmp[0];
            rs485Buffers[4] = tmp[1];
            rs485Buffers[5] = tmp[2];

            //Tx - Len
            rs485Buffers[6] = 8;

            //Tx - AO Base address
            tmp = BitConverter.GetBytes(address.AOAddress);
            rs485Buffers[7] = tmp[0];
            rs485Buffers[8] = tmp[1];
            rs485Buffers[9] = tmp[2];
            // Bytes 10 to 13 are zeroed explicitly before FillUpdateWMode runs; a new array
            // already holds these values.
            rs485Buffers[10] = 0x00;
            rs485Buffers[11] = 0x00;
            rs485Buffers[12] = 0x00;
            rs485Buffers[13]= 0;

            FillUpdateWMode(ref rs485Buffers, 0);

            // Four outputs take 8 bytes. An AOAddress of 0x20 is written into this message and
            // leaves as 0x28, and AOCount rises by 4.
            address.AOAddress +=  8;
            address.AOCount += 4;

            messages++;

            return rs485Buffers;
        }
    }//endof class
}//namespace
