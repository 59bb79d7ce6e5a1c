using LorleLor.Serialization;

namespace PLCSketch
{
    /// <summary>
    /// Rappresenta una scheda di input analogico a 4 canali - 0-10V.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class MLADC4010V : ADC4Board
    {
        /// <summary>
        /// Costruttore di default - non usare.
        /// </summary>
        /// <exception cref="CustomApplicationException">Lanciata se il riferimento alla scheda è nullo</exception>
        public MLADC4010V() :
            base()
        {
            // The default constructor sets only the descriptive fields and adds no channels.
            Name = "ML-ADC4-010V";
            Remark = "4 ingressi analogici isolati 0-10V";
            Image = "IMG_PLC_ADC4";
            BusCurrentmA = 75;
        }
        /// <summary>
        /// Crea una scheda MLADC4010V
        /// </summary>
        /// <param name="plc">PLC alla quale appartiene la scheda</param>
        /// <exception cref="CustomApplicationException">Lanciata se il riferimento alla scheda è nullo</exception>
        public MLADC4010V(PLC plc) :
            base(plc)
        {
            // All four channels from the base constructor are set to volts and 0-10V hardware.
            Name = "ML-ADC4-010V";
            Remark = "4 ingressi analogici isolati 0-10V";
            Image = "IMG_PLC_ADC4";
            BusCurrentmA = 75;
            Remote = false;
            Internal = false;
            ((ADC)ADCs[0]).SensorID = (int)ADCSetting.ADCUMInternalID.V;
            ((ADC)ADCs[1]).SensorID = (int)ADCSetting.ADCUMInternalID.V;
            ((ADC)ADCs[2]).SensorID = (int)ADCSetting.ADCUMInternalID.V;
            ((ADC)ADCs[3]).SensorID = (int)ADCSetting.ADCUMInternalID.V;

            ((ADC)ADCs[0]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
            ((ADC)ADCs[1]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
            ((ADC)ADCs[2]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
            ((ADC)ADCs[3]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
        }
    }
}
