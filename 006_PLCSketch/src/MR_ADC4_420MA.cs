/*
 * Remote ADC board preset for 4-20 mA inputs; the bus current keeps its inherited value.
 */
using LorleLor.Serialization;


namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class MR_ADC4_420MA : MR_ADC4
    {




        public MR_ADC4_420MA()
        {
            Remote = true;
            Name = "MR-ADC4-420MA";
            Remark = "Scheda remota - 4 ingressi analogici isolati 4-20mA";

        }

        /// <summary>
        /// MR_ADC4 has already added four 0-10 V channels; this replaces only their SensorID, with
        /// 60, and their CompatibleHardwareType, with 4-20 mA.
        /// </summary>
        public MR_ADC4_420MA(PLC plc)
            : base(plc)
        {
            Remote = true;
            Name = "MR-ADC4-420MA";
            Remark = "Scheda remota - 4 ingressi analogici isolati 4-20mA";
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
