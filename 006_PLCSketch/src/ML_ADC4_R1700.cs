/*
 * Preset of the four-input ADC board for 0-1700 Ohm resistive inputs with a 55 mA bus current.
 */
using LorleLor.Serialization;

namespace PLCSketch
{

    [FileVersion("CFG_V01")]
    public class ML_ADC4_R1700 : ML_ADC4
    {


        public ML_ADC4_R1700()
        {
            Name = "ML-ADC4-R1700";
            Remark = "4 ingressi analogici isolati 0-1700 Ohm";

            Image = "IMG_PLC_ADC4";
            BusCurrentmA = 55;

        }

        /// <summary>
        /// Depends on base(plc) having created the four channels indexed below. Each gets SensorID
        /// 23 and the R1700 hardware type, which replaces the 0-10 V type set by AddADC.
        /// </summary>
        public ML_ADC4_R1700(PLC plc)
            : base(plc)
        {
            Name = "ML-ADC4-R1700";
            Remark = "4 ingressi analogici isolati 0-1700 Ohm";

            Image = "IMG_PLC_ADC4";
            BusCurrentmA = 55;

            ((ADC)ADCs[0]).SensorID = 23;
            ((ADC)ADCs[1]).SensorID = 23;
            ((ADC)ADCs[2]).SensorID = 23;
            ((ADC)ADCs[3]).SensorID = 23;

            ((ADC)ADCs[0]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
            ((ADC)ADCs[1]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
            ((ADC)ADCs[2]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
            ((ADC)ADCs[3]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;

        }

    }
}
