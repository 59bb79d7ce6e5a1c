/*
 * 0-10 V version of the S8844 board. It keeps the channels the base created and adds none of its
 * own. It sets name and remark, and gives ADCs 0 to 3 sensor ID 0, five samples and INPUT_010V
 * compatibility.
 */
using LorleLor.Serialization;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class MLSmartBoardS8844_010V : MLSmartBoardS8844
    {
        //----------------------------------------------------------------------
        public MLSmartBoardS8844_010V()
        {     
        }

        //----------------------------------------------------------------------
        public MLSmartBoardS8844_010V(PLC plc, bool slaveboard)
            : base(plc, slaveboard)
        {
            // Name and Remark repeat the values the base constructor already set.
            Name = "ML-S8844_010V";
            Remark = "8+8 I/O Digitali 4 ingressi Analogici 0-10V 4 Uscite Analogiche";

            ((ADC)ADCs[0]).SensorID = 0;
            ((ADC)ADCs[0]).Samples = 5;
            ((ADC)ADCs[1]).SensorID = 0;
            ((ADC)ADCs[1]).Samples = 5;
            ((ADC)ADCs[2]).SensorID = 0;
            ((ADC)ADCs[2]).Samples = 5;
            ((ADC)ADCs[3]).SensorID = 0;
            ((ADC)ADCs[3]).Samples = 5;

            ((ADC)ADCs[0]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
            ((ADC)ADCs[1]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
            ((ADC)ADCs[2]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
            ((ADC)ADCs[3]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
        }
    }
}
