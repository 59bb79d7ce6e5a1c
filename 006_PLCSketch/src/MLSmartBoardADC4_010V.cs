/*
 * Input-only board with four 0-10 V channels. The constructor sets the board identity, the input
 * buffers and the channels. GetDDCXI2CBuffers packs a single 16-byte message, aimed at the input
 * address, into a 64-byte array.
 */
using System;
using LorleLor.Serialization;

namespace PLCSketch
{
    [LorleLor.Serialization.FileVersion("CFG_V01")]
    public class MLSmartBoardADC4_010V : SmartBoard
    {
        //----------------------------------------------------------------------
        public MLSmartBoardADC4_010V()
        {            
        }

        //----------------------------------------------------------------------
        public MLSmartBoardADC4_010V(PLC plc, bool slaveboard)
            : base(plc, slaveboard)
        {
            Name = "ML-ADC4";
            Remark = "4 Ingressi Analogici 0-10V";
            Remote = false;
			Internal = false;
            // 96 is binary 01100000 (bits 5 and 6), the same mask MLSmartBoardS8844 builds from a
            // binary string. The R1700 version of this board uses 0.
            SlotMask = 96;
            ReadMessage = true;
            WriteMessage = true;
            BusCurrentmA = 80;
            BoardID = 8;
            Image = "IMG_PLC_ADC4";
                        
            // 130 bytes, like the R1700 boards, not the 126 used by the MLSmartBoardAA44
            // constructor.
            AIBuffer = new byte[130];
            AIFarmBuffer = new byte[16 + 3];

            // No Samples value is set here, unlike the AA44 boards, so each channel keeps whatever
            // AddADC gives it. The casts below rely on these being ADCs[0] to ADCs[3].
            AddADC(ADCSetting.ADCChannelType.INPUT_010V);
            AddADC(ADCSetting.ADCChannelType.INPUT_010V);
            AddADC(ADCSetting.ADCChannelType.INPUT_010V);
            AddADC(ADCSetting.ADCChannelType.INPUT_010V);

            ((ADC)ADCs[0]).SensorID = 0;
            ((ADC)ADCs[1]).SensorID = 0;
            ((ADC)ADCs[2]).SensorID = 0;
            ((ADC)ADCs[3]).SensorID = 0;

            ((ADC)ADCs[0]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
            ((ADC)ADCs[1]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
            ((ADC)ADCs[2]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
            ((ADC)ADCs[3]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
        }  

        //----------------------------------------------------------------------      
        public override byte[] GetDDCXI2CBuffers(ref int messages, ref IOPointerWce address)
        {
            int indexMsg = 0;
            // Only the first of the four 16-byte slots is filled; bytes 16 to 63 stay zero.
            byte[] returnbuffer = new byte[16 * 4];

            byte[] bufferAO = new byte[4];

            //////////            
            //--- AO MESS ---
            //////////

            returnbuffer[indexMsg + 0] = 0x00;
            // Bit 1 (0x02) of byte 0 is set, as in the first message of the AA44 board.
            returnbuffer[indexMsg + 0] |= 0x02;
            returnbuffer[indexMsg + 1] = 0x00;
            returnbuffer[indexMsg + 2] = 0x00;
            returnbuffer[indexMsg + 3] = 0x00;
            returnbuffer[indexMsg + 6] = (byte)this.Slot;

            returnbuffer[indexMsg + 7] = (byte)InBoardDDCX_Command.WRITE_AO;
            returnbuffer[indexMsg + 8] = 0x00;

            // The address comes from AIAddress. The first four BitConverter bytes, in host byte
            // order, fill bytes 9 to 12.
            bufferAO = System.BitConverter.GetBytes(address.AIAddress);

            returnbuffer[indexMsg + 9] = bufferAO[0];
            returnbuffer[indexMsg + 10] = bufferAO[1];
            returnbuffer[indexMsg + 11] = bufferAO[2];
            returnbuffer[indexMsg + 12] = bufferAO[3];

            // Count 8, with bytes 14 and 15 left zero.
            returnbuffer[indexMsg + 13] = 8;
            returnbuffer[indexMsg + 14] = 0;
            returnbuffer[indexMsg + 15] = 0;

            FillPriorityMode(ref returnbuffer, indexMsg);
            // messages rises by exactly one per call, matching the one filled slot.
            messages++;

            return returnbuffer;
        }
        //----------------------------------------------------------------------
    }
}
