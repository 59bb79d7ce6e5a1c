/*
 * Remote ADC board preset for 0-10000 Ohm resistive inputs with a 55 mA bus current.
 */
using LorleLor.Serialization;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class MR_ADC4_R10000 : MR_ADC4
    {



        public MR_ADC4_R10000()
        {
            Remote = true;
            Name = "MR-ADC4-R10000";
            Remark = "Scheda remota - 4 ingressi analogici isolati 0-10000 Ohm";
            BusCurrentmA = 55;
        }

        /// <summary>
        /// Depends on MR_ADC4 having created four channels. Each gets SensorID 22 and the R10000
        /// hardware type, replacing the 0-10 V type that AddADC gave it.
        /// </summary>
        public MR_ADC4_R10000(PLC plc)
            : base(plc)
        {
            Remote = true;
            Name = "MR-ADC4-R10000";
            Remark = "Scheda remota - 4 ingressi analogici isolati 0-10000 Ohm";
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
