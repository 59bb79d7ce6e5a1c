/*
 * Resistance-input version of the analog board. It replaces two input buffers chosen by the base,
 * then adds four INPUT_R1700 inputs with sensor ID 24 and five samples, plus four outputs.
 */
using LorleLor.Serialization;

namespace PLCSketch
{
    [LorleLor.Serialization.FileVersion("CFG_V01")]
    public class MLSmartBoardAA44_R1700 : MLSmartBoardAA44
    {
        //----------------------------------------------------------------------
        public MLSmartBoardAA44_R1700()
        {
            // AIFarmBuffer here is 19 bytes (16 + 3).
            AIBuffer = new byte[130];
            AIFarmBuffer = new byte[16 + 3];     
        }

        //----------------------------------------------------------------------
        public MLSmartBoardAA44_R1700(PLC plc, bool slaveboard)
            : base(plc, slaveboard)
        {
            // These lines run after the base constructor, so they replace its 126-byte AIBuffer
            // with 130 bytes and its null AIFarmBuffer with 19 bytes. The base's
            // FillBuffersSpecialized call had already run with the old buffers.
            AIBuffer = new byte[130];
            AIFarmBuffer = new byte[16 + 3];

            // Among the properties below, only Name and Remark differ from the values the base
            // set.
            Name = "ML-AA44-R1700";
            Remark = "4 ingressi Analogici 0-1700 Ohm 4 Uscite Anlogiche";
            Remote = false;
			Internal = false;
            SlotMask = 0;
            ReadMessage = true;
            WriteMessage = true;
            BusCurrentmA = 80;
            BoardID = 6;
            Image = "IMG_PLC_AA44";

            // Each input is created as INPUT_R1700, the same type set as compatible below. The
            // casts that follow rely on these four being ADCs[0] to ADCs[3].
            AddADC(ADCSetting.ADCChannelType.INPUT_R1700);
            AddADC(ADCSetting.ADCChannelType.INPUT_R1700);
            AddADC(ADCSetting.ADCChannelType.INPUT_R1700);
            AddADC(ADCSetting.ADCChannelType.INPUT_R1700);
            AddDAC();
            AddDAC();
            AddDAC();
            AddDAC();

            ((ADC)ADCs[0]).SensorID = 24;
            ((ADC)ADCs[0]).Samples = 5;
            ((ADC)ADCs[1]).SensorID = 24;
            ((ADC)ADCs[1]).Samples = 5;
            ((ADC)ADCs[2]).SensorID = 24;
            ((ADC)ADCs[2]).Samples = 5;
            ((ADC)ADCs[3]).SensorID = 24;
            ((ADC)ADCs[3]).Samples = 5;

            ((ADC)ADCs[0]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
            ((ADC)ADCs[1]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
            ((ADC)ADCs[2]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
            ((ADC)ADCs[3]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
        }
        //----------------------------------------------------------------------
    }
}
