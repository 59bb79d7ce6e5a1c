/*
 * Describes a remote board with four digital inputs and four digital outputs, and builds its RS485
 * traffic as two 14-byte messages in one 28-byte array. The first message, at offset 0, is type
 * 0x08 with function 0x65 and device address 0xFF0000; it targets the current DI pointer and is
 * finished by FillUpdateRMode. The second, at offset 14, is type 0x02 with function 0x67 and
 * device address 0xFF0100; it targets the DO pointer and is finished by FillUpdateWMode. Each
 * message moves its pointer by one byte for four points.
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
    public class MRIO44 : BoardBase
    {
        /// <summary>
        /// Only the constructor that takes a PLC adds the four inputs and four outputs; this one
        /// sets only the descriptive fields.
        /// </summary>
        public MRIO44()
        {
            Name = "MR-IO44";
            Remark = "Scheda remota - 4 Input Digitali 4 Uscite Digitali";
            Remote = true;
            Internal = false;
            Image = "IMG_PLC_IO44";

            SlotMask = (int)SlotType.I2C;
            ReadMessage = true;
            WriteMessage = true;
        }

        public MRIO44(PLC plc):base(plc)
        {
            SlotMask            = (int)SlotType.I2C;
            Name                = "MR-IO44";
            Remark              = "Scheda remota - 4 Input Digitali 4 Uscite Digitali";
            Remote              = true;
            Internal            = false;
            ReadMessage         = true;
            WriteMessage        = true;
            Image               = "IMG_PLC_IO44";

            AddDI();
            AddDI();
            AddDI();
            AddDI();

            AddDO();
            AddDO();
            AddDO();
            AddDO();
        }

        public override byte[] GetRS485Buffers(ref int messages, ref IOPointer address)
        {
            byte[] rs485Buffers = new byte[28];
            byte[] tmp = new byte[4];

            //Tx - Message
            rs485Buffers[0] = 0x08;//Type
            rs485Buffers[1] = (byte)RemoteSlot;//Slot

            rs485Buffers[2] = 0x65;

            //Rx - Address
            tmp = BitConverter.GetBytes(0xFF0000);
            rs485Buffers[3] = tmp[0];
            rs485Buffers[4] = tmp[1];
            rs485Buffers[5] = tmp[2];

            //Tx - Len
            rs485Buffers[6] = 0x01;

            //Tx - AO Base address
            tmp = BitConverter.GetBytes(address.DIAddress);
            // The DI address was already copied into tmp, so this increment does not change what
            // bytes 7 to 9 receive. With DIAddress 5, this message uses 5 and the next board
            // starts at 6, while DICount grows by 4.
            address.DIAddress++;
            address.DICount += 4;

            rs485Buffers[7] = tmp[0];
            rs485Buffers[8] = tmp[1];
            rs485Buffers[9] = tmp[2];
            rs485Buffers[10] = 0x00;
            rs485Buffers[11] = 0x00;
            rs485Buffers[12] = 0x00;
            rs485Buffers[13]= 0x00;//Configurazione nuova, 01 v2 nuova, 0 e null non leggono auto

            // The read fields are completed before the second message is written at offset 14, so
            // the two blocks do not overlap.
            FillUpdateRMode(ref rs485Buffers, 0);

            messages++;

            //DO
            rs485Buffers[14] = 0x02;//Type
            rs485Buffers[15] = (byte)RemoteSlot;//Slot

            rs485Buffers[16] = 0x67;

            //Rx - Address
            tmp = BitConverter.GetBytes(0xFF0100);
            rs485Buffers[17] = tmp[0];
            rs485Buffers[18] = tmp[1];
            rs485Buffers[19] = tmp[2];

            //TX - Len
            rs485Buffers[20] = 0x01;

            //Tx - AO Base address
            tmp = BitConverter.GetBytes(address.DOAddress);
            rs485Buffers[21] = tmp[0];
            rs485Buffers[22] = tmp[1];
            rs485Buffers[23] = tmp[2];
            rs485Buffers[24] = 0x00;
            rs485Buffers[25] = 0x00;
            rs485Buffers[26] = 0x00;
            rs485Buffers[27] = 0x00;//Configurazione nuova, 01 v2 nuova, 0 e null non leggono auto

            // The offset of 14 makes FillUpdateWMode work on the second block and leaves the read
            // message at offset 0 unchanged.
            FillUpdateWMode(ref rs485Buffers, 14);
            address.DOAddress++;
            address.DOCount += 4;

            // The message count rises by two over the whole method, one for each 14-byte block.
            messages++;

            return rs485Buffers;
        }
    }//endof class
}//namespace
