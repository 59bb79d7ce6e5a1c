/*
 * Remote ADC board preset for 0-10 V inputs with a 75 mA bus current.
 */
using LorleLor.Serialization;


namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class MR_ADC4_010V : MR_ADC4
    {



        public MR_ADC4_010V()
        {
            Remote = true;
            Name = "MR-ADC4-010V";
            Remark = "Scheda remota - 4 ingressi analogici isolati 0-10V";

            BusCurrentmA = 75;
        }

        /// <summary>
        /// Remote is set again after the base constructors. The four channels created by MR_ADC4
        /// are indexed directly, and each gets SensorID 0 and the 0-10 V hardware type.
        /// </summary>
        public MR_ADC4_010V(PLC plc)
            : base(plc)
        {
            Remote = true;
            Name = "MR-ADC4-010V";
            Remark = "Scheda remota - 4 ingressi analogici isolati 0-10V";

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
