/*
 * Combined board with eight digital inputs, eight digital outputs and the AA44 analog channels. It
 * reuses the AA44 constructor for buffers and the output configuration, then replaces the slot
 * mask and filters and adds every channel.
 */
using System;
using LorleLor.Serialization;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class MLSmartBoardS8844 : MLSmartBoardAA44
    {
        //----------------------------------------------------------------------
        public MLSmartBoardS8844()
        {
        }
 
        //----------------------------------------------------------------------
        public MLSmartBoardS8844(PLC plc, bool slaveboard)
            : base(plc, slaveboard)
        {
            Name = "ML-S8844_010V";
            Remark = "8+8 I/O Digitali 4 ingressi Analogici 0-10V 4 Uscite Analogiche";
            Remote = false;
			Internal = false;
            // 01100000 is 96 (bits 5 and 6).
            SlotMask = Convert.ToByte("01100000", 2);
            ReadMessage = true;
            WriteMessage = true;
            BusCurrentmA = 80;
            BoardID = 6;
            Image = "IMG_PLC_SOLO";

            // Creation order fixes the indices: ADCs 0 to 3 are INPUT_010V inputs, which the
            // subclasses retune by index.
            AddADC(ADCSetting.ADCChannelType.INPUT_010V);
            AddADC(ADCSetting.ADCChannelType.INPUT_010V);
            AddADC(ADCSetting.ADCChannelType.INPUT_010V);
            AddADC(ADCSetting.ADCChannelType.INPUT_010V);
            AddDAC();
            AddDAC();
            AddDAC();
            AddDAC();
            
            AddDI();
            AddDI();
            AddDI();
            AddDI();
            AddDI();
            AddDI();
            AddDI();
            AddDI();

            AddDO();
            AddDO();
            AddDO();
            AddDO();
            AddDO();
            AddDO();
            AddDO();
            AddDO();

            FsI2C_Filter = 0;
            // 10110000 is 176 (bits 7, 5 and 4), and 000000101111111 is 383 (bits 0 to 6 and 8).
            AllFsGeneralFilter = Convert.ToByte("10110000", 2);
            AllFsDataBufOK_Filter = Convert.ToUInt16("000000101111111", 2);
            // Runs again now that the channels and these filters are in place; the AA44
            // constructor's call ran before any channel existed.
            FillBuffersSpecialized();
        }
        //----------------------------------------------------------------------
    }
}
