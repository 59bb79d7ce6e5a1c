/*
 * Output-only board with four 0-10 V channels. The constructor sets the board identity, a 26-byte
 * output configuration buffer and four DAC channels. GetDDCXI2CBuffers packs one 16-byte message
 * aimed at the output address.
 */
using System;
using LorleLor.Serialization;

namespace PLCSketch
{
    [LorleLor.Serialization.FileVersion("CFG_V01")]
    public class MLSmartBoardDAC4_010V : SmartBoard
    {
        //----------------------------------------------------------------------
        public MLSmartBoardDAC4_010V()
        {
        }

        //----------------------------------------------------------------------
        public MLSmartBoardDAC4_010V(PLC plc, bool slaveboard)
            : base(plc, slaveboard)
        {
            Name = "ML-DAC4";
            Remark = "4 Uscite Analogiche 0-10V";
            Remote = false;
			Internal = false;
            SlotMask = 0;
            ReadMessage = true;
            WriteMessage = true;
            BusCurrentmA = 80;
            BoardID = 7;
            Image = "IMG_PLC_DAC4";

            int offsetfarm = 17;
            // Same layout as the AA44 board: the settings occupy bytes 17 to 23, and bytes 0 to
            // 16, 24 and 25 stay zero.
            AOFarmBuffer = new byte[offsetfarm + 7 + 2];

            //--- DELAY
            AOFarmBuffer[offsetfarm] = 232; //03E8
            // Together with the 232 before it, this 3 gives 232 + 3 × 256 = 1000, the 0x03E8 noted
            // above. The next pair, 20 and 0, reads as 20.
            AOFarmBuffer[offsetfarm + 1] = 3;
            AOFarmBuffer[offsetfarm + 2] = 20;
            AOFarmBuffer[offsetfarm + 3] = 0;

            //--- WATCHDOG
            AOFarmBuffer[offsetfarm + 4] = 10;
            // The watchdog pair 10, 0 reads as 10, low byte first.
            AOFarmBuffer[offsetfarm + 5] = 0;

            //--- Solo Abilitazione scrittura                
            AOFarmBuffer[offsetfarm + 6] = 1;

            // No ADCs are added, so this board has output channels only.
            AddDAC();
            AddDAC();
            AddDAC();
            AddDAC();
        }

        //----------------------------------------------------------------------   
        public override byte[] GetDDCXI2CBuffers(ref int messages, ref IOPointerWce address)
        {
            int indexMsg = 0;
            byte[] returnbuffer = new byte[16 * 4];

            byte[] bufferAO = new byte[4];

            //////////            
            //--- AO MESS ---
            //////////

            returnbuffer[indexMsg + 0] = 0x00;
            // ORing with 0x00 leaves byte 0 at zero, so bit 1 stays clear. The single message of
            // the ADC4 boards sets it.
            returnbuffer[indexMsg + 0] |= 0x00;
            returnbuffer[indexMsg + 1] = 0x00;
            returnbuffer[indexMsg + 2] = 0x00;
            returnbuffer[indexMsg + 3] = 0x00;
            returnbuffer[indexMsg + 6] = (byte)this.Slot;

            returnbuffer[indexMsg + 7] = (byte)InBoardDDCX_Command.WRITE_AO;

            returnbuffer[indexMsg + 8] = 0x00;

            // AOAddress, not AIAddress, fills bytes 9 to 12, from the first four bytes in host
            // order.
            bufferAO = System.BitConverter.GetBytes(address.AOAddress);

            returnbuffer[indexMsg + 9] = bufferAO[0];
            returnbuffer[indexMsg + 10] = bufferAO[1];
            returnbuffer[indexMsg + 11] = bufferAO[2];
            returnbuffer[indexMsg + 12] = bufferAO[3];

            returnbuffer[indexMsg + 13] = 8;
            returnbuffer[indexMsg + 14] = 0;
            returnbuffer[indexMsg + 15] = 0;

            FillPriorityMode(ref returnbuffer, indexMsg);
            // One message per call, so messages rises by one and slots 1 to 3 of the 64-byte array
            // stay zero.
            messages++;

            return returnbuffer;
        }

    }
}
