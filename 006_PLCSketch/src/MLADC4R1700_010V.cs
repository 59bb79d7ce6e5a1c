using LorleLor.Serialization;

namespace PLCSketch
{
    /// <summary>
    /// Rappresenta una scheda di input analogico da 2 Ohm e 2 V
    /// </summary>
    [FileVersion("CFG_V01")]
    public class MLADC4R1700_010V : ADC4Board
    {
        /// <summary>
        /// Costruttore di default - non usare.
        /// </summary>
        /// <exception cref="CustomApplicationException">Lanciata se il riferimento alla scheda è nullo</exception>
        public MLADC4R1700_010V() :
            base()
        {
            // The default constructor sets only the descriptive fields.
            Name = "ML-ADC4-R1700-010V";
            Remark = "2 ingressi analogici isolati 0-1700 Ohm e 2 0-10V";
            Image = "IMG_PLC_ADC4";
            BusCurrentmA = 75;
        }
        /// <summary>
        /// Crea una scheda MLADC4R1700_010V
        /// </summary>
        /// <param name="plc">PLC alla quale appartiene la scheda</param>
        /// <exception cref="CustomApplicationException">Lanciata se il riferimento alla scheda è nullo</exception>
        public MLADC4R1700_010V(PLC plc) :
            base(plc)
        {
            // Channels 0-1 take resistance up to 1700 Ohm and channels 2-3 take 0-10V. The four
            // channels come from the base constructor.
            Name = "ML-ADC4-R1700-010V";
            Remark = "2 ingressi analogici isolati 0-1700 Ohm e 2 0-10V";
            Image = "IMG_PLC_ADC4";
            BusCurrentmA = 75;
            Remote = false;
            Internal = false;
            ((ADC)ADCs[0]).SensorID = (int)ADCSetting.ADCUMInternalID.R1700;
            ((ADC)ADCs[1]).SensorID = (int)ADCSetting.ADCUMInternalID.R1700;
            ((ADC)ADCs[2]).SensorID = (int)ADCSetting.ADCUMInternalID.V;
            ((ADC)ADCs[3]).SensorID = (int)ADCSetting.ADCUMInternalID.V;

            ((ADC)ADCs[0]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
            ((ADC)ADCs[1]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
            ((ADC)ADCs[2]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
            ((ADC)ADCs[3]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
        }
    }
}
