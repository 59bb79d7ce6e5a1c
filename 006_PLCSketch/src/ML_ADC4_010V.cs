/*
 * Preset of the four-input ADC board for 0-10 V use, setting its name, image and 75 mA bus
 * current.
 */
using LorleLor.Serialization;

namespace PLCSketch
{

    [FileVersion("CFG_V01")]
    public class ML_ADC4_010V : ML_ADC4
    {


        public ML_ADC4_010V()
        {
            Name = "ML-ADC4-010V";
            Remark = "4 ingressi analogici isolati 0-10V";

            Image = "IMG_PLC_ADC4";
            BusCurrentmA = 75;

        }

        /// <summary>
        /// base(plc) has already added four channels, so ADCs[0] to ADCs[3] exist; each gets
        /// SensorID 0 and 0-10 V as its compatible hardware type. The parameterless constructor
        /// adds no channels, so ADCs must not be indexed there.
        /// </summary>
        public ML_ADC4_010V(PLC plc)
            : base(plc)
        {
            Name = "ML-ADC4-010V";
            Remark = "4 ingressi analogici isolati 0-10V";

            Image = "IMG_PLC_ADC4";
            BusCurrentmA = 75;

            ((ADC)ADCs[0]).SensorID = 0;
            ((ADC)ADCs[1]).SensorID = 0;
            ((ADC)ADCs[2]).SensorID = 0;
            ((ADC)ADCs[3]).SensorID = 0;

            ((ADC)ADCs[0]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
            ((ADC)ADCs[1]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
            ((ADC)ADCs[2]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
            ((ADC)ADCs[3]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;

        }
    }
}
