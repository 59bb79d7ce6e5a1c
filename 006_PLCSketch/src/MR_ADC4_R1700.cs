/*
 * Remote ADC board preset for 0-1700 Ohm resistive inputs; the bus current keeps its inherited
 * value.
 */
using LorleLor.Serialization;


namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class MR_ADC4_R1700 : MR_ADC4
    {



        public MR_ADC4_R1700()
        {
            Remote = true;
            Name = "MR-ADC4-R1700";
            Remark = "Scheda remota - 4 ingressi analogici isolati 0-1700 Ohm";

        }

        /// <summary>
        /// Depends on MR_ADC4 having created four channels. Each gets SensorID 23 and the R1700
        /// hardware type, replacing the 0-10 V type set by AddADC.
        /// </summary>
        public MR_ADC4_R1700(PLC plc)
            : base(plc)
        {
            Remote = true;
            Name = "MR-ADC4-R1700";
            Remark = "Scheda remota - 4 ingressi analogici isolati 0-1700 Ohm";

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
