using LorleLor.Serialization;

namespace PLCSketch
{
    /// <summary>
    /// Rappresenta una scheda di input analogico a 4 canali 1700ohm.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class MRADC4R1700 : ADC4Board
    {
        /// <summary>
        /// Costruttore di default - non usare.
        /// </summary>
        /// <exception cref="CustomApplicationException">Lanciata se il riferimento alla scheda è nullo</exception>
        public MRADC4R1700() :
            base()
        {
            Name = "MR-ADC4-R1700";
            Remark = "Scheda remota - 4 ingressi analogici isolati 0-1700 Ohm";
            Image = "IMG_PLC_ADC4";
            // Remote is set here as well, so a card built without a PLC is still remote.
            Remote = true;
            BusCurrentmA = 55;
        }
        /// <summary>
        /// Crea una scheda MRADC4R1700
        /// </summary>
        /// <param name="plc">PLC alla quale appartiene la scheda</param>
        /// <exception cref="CustomApplicationException">Lanciata se il riferimento alla scheda è nullo</exception>
        public MRADC4R1700(PLC plc) :
            base(plc)
        {
            // All four channels are set to 1700 Ohm. The card is remote and draws 55 mA.
            Name = "MR-ADC4-R1700";
            Remark = "Scheda remota - 4 ingressi analogici isolati 0-1700 Ohm";
            Image = "IMG_PLC_ADC4";
            BusCurrentmA = 55;
            Remote = true;
            Internal = false;
            ((ADC)ADCs[0]).SensorID = (int)ADCSetting.ADCUMInternalID.R1700;
            ((ADC)ADCs[1]).SensorID = (int)ADCSetting.ADCUMInternalID.R1700;
            ((ADC)ADCs[2]).SensorID = (int)ADCSetting.ADCUMInternalID.R1700;
            ((ADC)ADCs[3]).SensorID = (int)ADCSetting.ADCUMInternalID.R1700;

            ((ADC)ADCs[0]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
            ((ADC)ADCs[1]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
            ((ADC)ADCs[2]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
            ((ADC)ADCs[3]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
        }
    }
}
