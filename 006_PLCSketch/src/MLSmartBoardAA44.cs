/*
 * Defines the base analog board with four inputs and four outputs. Its wired constructor sets the
 * fixed board properties, a 26-byte output configuration buffer and the status filters.
 * GetDDCXI2CBuffers packs two 16-byte bus messages for the board's slot and bumps the caller's
 * message counter once for each. Subclasses run this constructor first and add channels
 * afterwards, so any value they assign later replaces the one set here.
 */
using System;
using LorleLor.Serialization;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class MLSmartBoardAA44 : SmartBoard
    {
        //----------------------------------------------------------------------
        public MLSmartBoardAA44()
        {
            // The parameterless constructor sizes AIBuffer at 130 bytes, while the wired one below
            // uses 126. It adds no channels and leaves AOFarmBuffer alone.
            AIBuffer = new byte[130];
            Image = "IMG_PLC_AA44";
            BoardID = 6;
        }

        //----------------------------------------------------------------------
        public MLSmartBoardAA44(PLC plc, bool slaveboard)
            : base(plc, slaveboard)
        {
            Name = "ML-AA44";
            Remark = "4 ingressi Analogici 0-10V 4 Uscite Anlogiche";
            Remote = false;
			Internal = false;
            SlotMask = 0;
            ReadMessage = true;
            WriteMessage = true;
            BusCurrentmA = 80;
            BoardID = 6;
            Image = "IMG_PLC_AA44";

            AIBuffer = new byte[126];
            AIFarmBuffer = null;

            int offsetfarm = 17;
            // The buffer is 26 bytes: the settings start at offset 17 and take seven bytes (17 to
            // 23). Bytes 0 to 16, 24 and 25 are never written and stay zero.
            AOFarmBuffer = new byte[offsetfarm + 7 + 2]; 

                //--- DELAY
                AOFarmBuffer[offsetfarm] = 232; //03E8
                AOFarmBuffer[offsetfarm + 1] = 3;
                AOFarmBuffer[offsetfarm + 2] = 20;
                AOFarmBuffer[offsetfarm + 3] = 0;                

                    //--- WATCHDOG
                    AOFarmBuffer[offsetfarm + 4] = 10;
                    // The watchdog pair 10, 0 reads as 10, low byte first.
                    AOFarmBuffer[offsetfarm + 5] = 0;

                //--- Solo Abilitazione scrittura                
                AOFarmBuffer[offsetfarm + 6] = 1;
                                       	                
            FsI2C_Filter = 0;
			// As binary literals, 10100000 is 160 (bits 7 and 5) and 000000110000011 is 387 (bits
			// 0, 1, 7 and 8).
			AllFsGeneralFilter = Convert.ToByte("10100000", 2);
            AllFsDataBufOK_Filter = Convert.ToUInt16("000000110000011", 2);
            // Runs only after every field above is set. No channel exists yet at this point;
            // MLSmartBoardS8844 calls it again once it has added its channels.
            FillBuffersSpecialized();
        }
        //----------------------------------------------------------------------
        public override byte[] GetDDCXI2CBuffers(ref int messages, ref IOPointerWce address)
        {
            // Each message fills one 16-byte slot starting at indexMsg. Byte 0 holds flags, byte 6
            // the slot, byte 7 the command, bytes 9 to 12 an address and byte 13 a count. Bytes 1
            // to 5 and 8 stay zero.
            int indexMsg = 0;
            // The buffer has room for sixteen 16-byte messages, but only the first two slots are
            // written.
            byte[] returnbuffer = new byte[16 * 16];

            byte[] bufferAO = new byte[4];

            //////////            
            //--- AO MESS ---
            //////////

            returnbuffer[indexMsg + 0] = 0x00;
            // Only the first message sets bit 1 (0x02) of byte 0. The second ORs in 0x00 << 1,
            // which is 0, so its byte 0 stays zero.
            returnbuffer[indexMsg + 0] |= 0x02;
            returnbuffer[indexMsg + 1] = 0x00;
            returnbuffer[indexMsg + 2] = 0x00;
            returnbuffer[indexMsg + 3] = 0x00;
            returnbuffer[indexMsg + 6] = (byte)this.Slot;

            returnbuffer[indexMsg + 7] = (byte)InBoardDDCX_Command.WRITE_AO;

            returnbuffer[indexMsg + 8] = 0x00;

            // Only the first four bytes of BitConverter's result are copied. They are in host byte
            // order, so on a little-endian machine the low byte lands in byte 9.
            bufferAO = System.BitConverter.GetBytes(address.DOAddress);

            returnbuffer[indexMsg + 9] = bufferAO[0];
            returnbuffer[indexMsg + 10] = bufferAO[1];
            returnbuffer[indexMsg + 11] = bufferAO[2];
            returnbuffer[indexMsg + 12] = bufferAO[3];

            returnbuffer[indexMsg + 13] = 1;
            returnbuffer[indexMsg + 14] = (byte)InBoardAOPT_Command.INIT;
            // Byte 14 carries the INIT code and is also passed to ReadAndUpdateDOBitCount on the
            // address pointer. The value that call returns fills byte 15.
            returnbuffer[indexMsg + 15] = address.ReadAndUpdateDOBitCount(returnbuffer[indexMsg + 14]);

            // FillPriorityMode runs only once all fixed bytes of this slot are written, with
            // indexMsg still pointing at the slot. Then the counter goes up and indexMsg moves 16
            // bytes to the next slot.
            FillPriorityMode(ref returnbuffer, indexMsg);
            messages++;
            indexMsg += 16;

            //////////            
            //--- AI MESS ---
            //////////           
            returnbuffer[indexMsg + 0] = 0x00;
            returnbuffer[indexMsg + 0] |= 0x00 << 1;
            returnbuffer[indexMsg + 1] = 0x00;
            returnbuffer[indexMsg + 2] = 0x00;
            returnbuffer[indexMsg + 3] = 0x00;
            returnbuffer[indexMsg + 6] = (byte)this.Slot;

            returnbuffer[indexMsg + 7] = (byte)InBoardDDCX_Command.WRITE_AO;

            returnbuffer[indexMsg + 8] = 0x00;

            // The second message targets AOAddress with count 8 and zero in bytes 14 and 15. The
            // first message targets DOAddress with count 1.
            bufferAO = System.BitConverter.GetBytes(address.AOAddress);

            returnbuffer[indexMsg + 9] = bufferAO[0];
            returnbuffer[indexMsg + 10] = bufferAO[1];
            returnbuffer[indexMsg + 11] = bufferAO[2];
            returnbuffer[indexMsg + 12] = bufferAO[3];

            returnbuffer[indexMsg + 13] = 8;
            returnbuffer[indexMsg + 14] = 0;
            returnbuffer[indexMsg + 15] = 0;

            FillPriorityMode(ref returnbuffer, indexMsg);
            // indexMsg is not advanced after the last message. Each call raises messages by 2, and
            // the 256-byte length of the array does not show how many slots hold data.
            messages++;

            return returnbuffer;
        }
        //----------------------------------------------------------------------
    }
}
