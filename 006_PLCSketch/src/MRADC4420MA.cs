using LorleLor.Serialization;

namespace PLCSketch
{
    /// <summary>
    /// Rappresenta una scheda di input analogico a 4 canali 420mA
    /// </summary>
    [FileVersion("CFG_V01")]
    public class MRADC4420MA : ADC4Board
    {
        /// <summary>
        /// Costruttore di default - non usare.
        /// </summary>
        /// <exception cref="CustomApplicationException">Lanciata se il riferimento alla scheda è nullo</exception>
        public MRADC4420MA() :
            base()
        {
            Name = "MR-ADC4-420MA";
            Remark = "Scheda remota - 4 ingressi analogici isolati 4-20mA";
            Image = "IMG_PLC_ADC4";
            // Remote is set here as well, so a card built without a PLC is still remote.
            Remote = true;
            BusCurrentmA = 75;
        }
        /// <summary>
        /// Crea una scheda MRADC4420MA
        /// </summary>
        /// <param name="plc">PLC alla quale appartiene la scheda</param>
        /// <exception cref="CustomApplicationException">Lanciata se il riferimento alla scheda è nullo</exception>
        public MRADC4420MA(PLC plc) :
            base(plc)
        {
            // All four channels are set to mA and 4-20mA hardware. The card is remote.
            Name = "MR-ADC4-420MA";
            Remark = "Scheda remota - 4 ingressi analogici isolati 4-20mA";
            Image = "IMG_PLC_ADC4";
            BusCurrentmA = 75;
            Remote = true;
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
