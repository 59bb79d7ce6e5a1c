using LorleLor.Serialization;

namespace PLCSketch
{
    /// <summary>
    /// Rappresenta una scheda di input analogico a 4 canali - 0-10V.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class MRADC4010V : ADC4Board
    {
        /// <summary>
        /// Costruttore di default - non usare.
        /// </summary>
        /// <exception cref="CustomApplicationException">Lanciata se il riferimento alla scheda è nullo</exception>
        public MRADC4010V() :
            base()
        {
            Name = "MR-ADC4-010V";
            Remark = "Scheda remota - 4 ingressi analogici isolati 0-10V";
            Image = "IMG_PLC_ADC4";
            BusCurrentmA = 75;
            // Remote is set here as well, so a card built without a PLC is still remote.
            Remote = true;
        }
        /// <summary>
        /// Crea una scheda MRADC4010V
        /// </summary>
        /// <param name="plc">PLC alla quale appartiene la scheda</param>
        /// <exception cref="CustomApplicationException">Lanciata se il riferimento alla scheda è nullo</exception>
        public MRADC4010V(PLC plc) :
            base(plc)
        {
            // All four channels are set to volts and 0-10V hardware. The card is remote.
            Name = "MR-ADC4-010V";
            Remark = "Scheda remota - 4 ingressi analogici isolati 0-10V";
            Image = "IMG_PLC_ADC4";
            BusCurrentmA = 75;
            Remote = true;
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
