/*
 * Preset of the four-input ADC board for 0-10 kOhm resistive inputs with a 55 mA bus current.
 */
using LorleLor.Serialization;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class ML_ADC4_R10000 : ML_ADC4
    {


        public ML_ADC4_R10000()
        {
            Name = "ML-ADC4-R10000";
            Remark = "4 ingressi analogici isolati 0-10 kOhm";

            Image = "IMG_PLC_ADC4";
            BusCurrentmA = 55;

        }

        /// <summary>
        /// Depends on base(plc) having created the four channels indexed below. Each gets SensorID
        /// 22 and the R10000 hardware type, which replaces the 0-10 V type set by AddADC.
        /// </summary>
        public ML_ADC4_R10000(PLC plc)
            : base(plc)
        {
            Name = "ML-ADC4-R10000";
            Remark = "4 ingressi analogici isolati 0-10 kOhm";

            Image = "IMG_PLC_ADC4";

            BusCurrentmA = 55;

            ((ADC)ADCs[0]).SensorID = 22;
            ((ADC)ADCs[1]).SensorID = 22;
            ((ADC)ADCs[2]).SensorID = 22;
            ((ADC)ADCs[3]).SensorID = 22;

            ((ADC)ADCs[0]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R10000;
            ((ADC)ADCs[1]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R10000;
            ((ADC)ADCs[2]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R10000;
            ((ADC)ADCs[3]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R10000;

        }

    }
}
