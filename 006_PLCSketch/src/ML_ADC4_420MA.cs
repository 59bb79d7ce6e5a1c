/*
 * Preset of the four-input ADC board for 4-20 mA use; the bus current keeps its inherited value.
 */
using LorleLor.Serialization;

namespace PLCSketch
{

    [FileVersion("CFG_V01")]
    public class ML_ADC4_420MA : ML_ADC4
    {


        public ML_ADC4_420MA()
        {
            Name = "ML-ADC4-420MA";
            Remark = "4 ingressi analogici isolati 4-20mA";

            Image = "IMG_PLC_ADC4";
        }

        /// <summary>
        /// ML_ADC4 creates the channels as 0-10 V; after the base constructor finishes, only their
        /// SensorID (60) and CompatibleHardwareType are overwritten here.
        /// </summary>
        public ML_ADC4_420MA(PLC plc)
            : base(plc)
        {

            Name = "ML-ADC4-420MA";
            Remark = "4 ingressi analogici isolati 4-20mA";

            Image = "IMG_PLC_ADC4";
            ((ADC)ADCs[0]).SensorID = 60;
            ((ADC)ADCs[1]).SensorID = 60;
            ((ADC)ADCs[2]).SensorID = 60;
            ((ADC)ADCs[3]).SensorID = 60;

            ((ADC)ADCs[0]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_420mA;
            ((ADC)ADCs[1]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_420mA;
            ((ADC)ADCs[2]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_420mA;
            ((ADC)ADCs[3]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_420mA;

        }

    }
}
