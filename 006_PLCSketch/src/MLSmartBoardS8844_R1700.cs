/*
 * Resistance version of the S8844 board. It reuses the four analog inputs the base created and
 * gives them sensor ID 24, five samples and INPUT_R1700 compatibility.
 */
using LorleLor.Serialization;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class MLSmartBoardS8844_R1700 : MLSmartBoardS8844
    {
        //----------------------------------------------------------------------
        public MLSmartBoardS8844_R1700()
        {
            
        }

        //----------------------------------------------------------------------
        public MLSmartBoardS8844_R1700(PLC plc, bool slaveboard)
            : base(plc, slaveboard)
        {
            // The base constructor created these inputs as INPUT_010V; only the settings below
            // change, not the type each was created with.
            Name = "ML-S8844_R1700";
            Remark = "8+8 I/O Digitali 4 ingressi Analogici 0-1700 Ohm 4 Uscite Analogiche";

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
    }
}
