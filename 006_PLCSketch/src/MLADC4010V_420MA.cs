using LorleLor.Serialization;

namespace PLCSketch
{
    /// <summary>
    /// Rappresenta una scheda di input analogico 2N e 2V
    /// </summary>
    [FileVersion("CFG_V01")]
    public class MLADC4010V_420MA : ADC4Board
    {
        /// <summary>
        /// Costruttore di default - non usare.
        /// </summary>
        /// <exception cref="CustomApplicationException">Lanciata se il riferimento alla scheda è nullo</exception>
        public MLADC4010V_420MA() :
            base()
        {
            // The default constructor adds no channels, so it must not reach code that indexes
            // ADCs.
            Name = "ML-ADC4-010V-420MA";
            Remark = "2 ingressi analogici isolati 0-10V e 2 4-20mA";
            Image = "IMG_PLC_ADC4";
            BusCurrentmA = 75;
        }
        /// <summary>
        /// Crea una scheda MLADC4010V_420MA
        /// </summary>
        /// <param name="plc">PLC alla quale appartiene la scheda</param>
        /// <exception cref="CustomApplicationException">Lanciata se il riferimento alla scheda è nullo</exception>
        public MLADC4010V_420MA(PLC plc) :
            base(plc)
        {
            // The base constructor has already added four channels, so ADCs[0..3] exist. Channels
            // 0-1 take 0-10V and channels 2-3 take 4-20mA.
            Name = "ML-ADC4-010V-420MA";
            Remark = "2 ingressi analogici isolati 0-10V e 2 4-20mA";
            Image = "IMG_PLC_ADC4";
            BusCurrentmA = 75;
            Remote = false;
            Internal = false;
            ((ADC)ADCs[0]).SensorID = 0;
            ((ADC)ADCs[1]).SensorID = 0;
            ((ADC)ADCs[2]).SensorID = (int)ADCSetting.ADCUMInternalID.mA;
            ((ADC)ADCs[3]).SensorID = (int)ADCSetting.ADCUMInternalID.mA;

            ((ADC)ADCs[0]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
            ((ADC)ADCs[1]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
            ((ADC)ADCs[2]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_420mA;
            ((ADC)ADCs[3]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_420mA;
        }
    }
}
