/*
 * MLA2O2 is the local A2O2 board with two digital outputs and two analog inputs. Both constructors
 * set its name, slot mask, message flags and bus current. Only the PLC constructor adds the two
 * 0-10V analog channels and the two outputs. GetI2CBuffers builds one 11-byte analog record and
 * one 11-byte digital record. Each record carries the IOPointer's current address, and the method
 * then advances the addresses and counts so the next board continues after this one.
 */
using System;
using RalroVio.Controls;

namespace PLCSketch
{
    [LorleLor.Serialization.FileVersion("CFG_V01")]
    public class MLA2O2 : A2O2
    {
        public MLA2O2()
        {
            this.Name = "ML-A2O2";
            this.Remark = "2 Output Digitali 2 Input Analogici";

            Remote = false;
            Internal = false;
            Image = "IMG_PLC_A2O2";

            SlotMask = 0x60;
            ReadMessage = true;
            WriteMessage = true;
            BusCurrentmA = 80;
        }
        
        public MLA2O2 (PLC plc) : base (plc)
        {
            this.Name = "ML-A2O2";
            this.Remark = "2 Output Digitali 2 Input Analogici";

            Remote = false;
            Internal = false;
            Image = "IMG_PLC_A2O2";

            SlotMask = 0x60;
            ReadMessage = true;
            WriteMessage = true;
            BusCurrentmA = 80;

            Image = "IMG_PLC_IO22";

            // The two ADCs are added first, so ADCs[0] and ADCs[1] exist for the casts below and
            // for the subclasses' PLC constructors.
            AddADC(ADCSetting.ADCChannelType.INPUT_010V);
            AddADC(ADCSetting.ADCChannelType.INPUT_010V);
            AddDO();
            AddDO();

            ((ADC)ADCs[0]).SensorID = 0;
            ((ADC)ADCs[1]).SensorID = 0;
            ((ADC)ADCs[0]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
            ((ADC)ADCs[1]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
        }
        
        /// <summary>
        /// Only 22 bytes are filled: record one at offset 0 and record two at offset 11. Example on
        /// a little-endian machine: with AIAddress 0x100 and DOAddress 0x20, bytes 3-5 become 00 01
        /// 00 and bytes 14-16 become 20 00 00. On return AIAddress is 0x104, DOAddress is 0x21 and
        /// messages has grown by 2.
        /// </summary>
        public override byte[] GetI2CBuffers(ref int messages, ref IOPointer address)
        {
                int index = 0;
                byte[] buf = new byte[22];
                byte[] tmp_buf = new byte[4];
                buf[index + 0] = 10;
                // The slot goes one bit to the left. Bit 0 is set in this analog record and left
                // clear in the digital record below.
                buf[index + 1] = (byte)(0x01 | (Slot << 1));
                buf[index + 2] = 0x08;
                tmp_buf = BitConverter.GetBytes(address.AIAddress);
                buf[index + 3] = tmp_buf[0];
                buf[index + 4] = tmp_buf[1];
                buf[index + 5] = tmp_buf[2];
                buf[index + 6] = 0x00;
                buf[index + 7] = 0x00;
                buf[index + 8] = 0x00;
                // The address is read into tmp_buf before this step, so the record holds this
                // board's start address. The two inputs take 4 address units.
                address.AIAddress += 4;
                address.AICount += 2;
                buf[index + 9] = 0x00;
                buf[index + 10] = 0x00;

                index += 11;

                buf[index + 0] = 0x01;
                buf[index + 1] = (byte)(0x00 | (Slot << 1));
                buf[index + 2] = 0x01;
                tmp_buf = BitConverter.GetBytes(address.DOAddress);
                buf[index + 3] = tmp_buf[0];
                buf[index + 4] = tmp_buf[1];
                buf[index + 5] = tmp_buf[2];
                // Both outputs share one address unit, while DOCount grows by two.
                address.DOAddress += 1;
                address.DOCount += 2;
                buf[index + 6] = 0x00;
                buf[index + 7] = 0x00;
                buf[index + 8] = 0x00;
                buf[index + 9] = 0x01;
                buf[index + 10] = 0x00;

                index += 11;

                messages += 2;

                return buf;
            }
    }
}
