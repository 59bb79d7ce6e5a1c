using LorleLor.Serialization;

namespace PLCSketch
{
    /// <summary>
    /// Rappresenta una scheda di input analogico a 4 canali 420mA
    /// </summary>
    [FileVersion("CFG_V01")]
    public class MLADC4420MA : ADC4Board
    {
        /// <summary>
        /// Costruttore di default - non usare.
        /// </summary>
        /// <exception cref="CustomApplicationException">Lanciata se il riferimento alla scheda è nullo</exception>
        public MLADC4420MA() :
            base()
        {
            // The default constructor sets only the descriptive fields and adds no channels.
            Name = "ML-ADC4-420MA";
            Remark = "4 ingressi analogici isolati 4-20mA";
            Image = "IMG_PLC_ADC4";
            BusCurrentmA = 75;
        }
        /// <summary>
        /// Crea una scheda MLADC4420MA
        /// </summary>
        /// <param name="plc">PLC alla quale appartiene la scheda</param>
        /// <exception cref="CustomApplicationException">Lanciata se il riferimento alla scheda è nullo</exception>
        public MLADC4420MA(PLC plc) :
            base(plc)
        {
            // All four channels from the base constructor are set to mA and 4-20mA hardware.
            Name = "ML-ADC4-420MA";
            Remark = "4 ingressi analogici isolati 4-20mA";
            Image = "IMG_PLC_ADC4";
            BusCurrentmA = 75;
            Remote = false;
            Internal = false;
            ((ADC)ADCs[0]).SensorID = (int)ADCSetting.ADCUMInternalID.mA;
            ((ADC)ADCs[1]).SensorID = (int)ADCSetting.ADCUMInternalID.mA;
            ((ADC)ADCs[2]).SensorID = (int)ADCSetting.ADCUMInternalID.mA;
            ((ADC)ADCs[3]).SensorID = (int)ADCSetting.ADCUMInternalID.mA;

            ((ADC)ADCs[0]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_420mA;
            ((ADC)ADCs[1]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_420mA;
            ((ADC)ADCs[2]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_420mA;
            ((ADC)ADCs[3]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_420mA;
        }
    }
}
