/*
 * Input-only board with four 0-1700 ohm channels. It matches the 0-10 V ADC4 board except for the
 * channel type, sensor ID 24 and a SlotMask of 0, and it builds the same single-message buffer.
 */
using System;
using LorleLor.Serialization;

namespace PLCSketch
{
    [LorleLor.Serialization.FileVersion("CFG_V01")]
    public class MLSmartBoardADC4_R1700 : SmartBoard
    {
        //----------------------------------------------------------------------
        public MLSmartBoardADC4_R1700()
        {
        }

        //----------------------------------------------------------------------
        public MLSmartBoardADC4_R1700(PLC plc, bool slaveboard)
            : base(plc, slaveboard)
        {
            // The Name is the same ML-ADC4 as on the 0-10 V board; Remark and the channel type
            // tell the two apart.
            Name = "ML-ADC4";
            Remark = "4 Ingressi Analogici 0-1700 Ohm";
            Remote = false;
			Internal = false;
            // Slot mask 0, whereas the 0-10 V ADC4 board uses 96.
            SlotMask = 0;
            ReadMessage = true;
            WriteMessage = true;
            BusCurrentmA = 80;
            BoardID = 8;

            AIBuffer = new byte[130];
            AIFarmBuffer = new byte[16 + 3];
            Image = "IMG_PLC_ADC4";

            // The four ADCs take indices 0 to 3 in creation order, which the casts below rely on.
            // An element that is not an ADC would make a cast throw.
            AddADC(ADCSetting.ADCChannelType.INPUT_R1700);
            AddADC(ADCSetting.ADCChannelType.INPUT_R1700);
            AddADC(ADCSetting.ADCChannelType.INPUT_R1700);
            AddADC(ADCSetting.ADCChannelType.INPUT_R1700);

            ((ADC)ADCs[0]).SensorID = 24;
            ((ADC)ADCs[1]).SensorID = 24;
            ((ADC)ADCs[2]).SensorID = 24;
            ((ADC)ADCs[3]).SensorID = 24;

            ((ADC)ADCs[0]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
            ((ADC)ADCs[1]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
            ((ADC)ADCs[2]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
            ((ADC)ADCs[3]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
        }

        //----------------------------------------------------------------------      
        public override byte[] GetDDCXI2CBuffers(ref int messages, ref IOPointerWce address)
        {
            int indexMsg = 0;
            // 64 bytes means four 16-byte slots, of which only slot 0 is written.
            byte[] returnbuffer = new byte[16 * 4];

            byte[] bufferAO = new byte[4];

            //////////            
            //--- AO MESS ---
            //////////

            returnbuffer[indexMsg + 0] = 0x00;
            // Byte 0 ends up as 0x02, with only bit 1 set.
            returnbuffer[indexMsg + 0] |= 0x02;
            returnbuffer[indexMsg + 1] = 0x00;
            returnbuffer[indexMsg + 2] = 0x00;
            returnbuffer[indexMsg + 3] = 0x00;
            returnbuffer[indexMsg + 6] = (byte)this.Slot;

            returnbuffer[indexMsg + 7] = (byte)InBoardDDCX_Command.WRITE_AO;
            returnbuffer[indexMsg + 8] = 0x00;

            // The input address fills bytes 9 to 12 from the first four BitConverter bytes. On a
            // little-endian host, the low byte goes in byte 9.
            bufferAO = System.BitConverter.GetBytes(address.AIAddress);

            returnbuffer[indexMsg + 9] = bufferAO[0];
            returnbuffer[indexMsg + 10] = bufferAO[1];
            returnbuffer[indexMsg + 11] = bufferAO[2];
            returnbuffer[indexMsg + 12] = bufferAO[3];

            // Count 8; bytes 14 and 15 stay zero.
            returnbuffer[indexMsg + 13] = 8;
            returnbuffer[indexMsg + 14] = 0;
            returnbuffer[indexMsg + 15] = 0;

            // FillPriorityMode gets the finished slot at offset 0 before the counter goes up by
            // one.
            FillPriorityMode(ref returnbuffer, indexMsg);
            messages++;

            return returnbuffer;
        }
        //----------------------------------------------------------------------
    }
}
