using LorleLor.Serialization;

namespace PLCSketch
{
    /// <summary>
    /// Rappresenta una scheda di input analogico 2N e 2V
    /// </summary>
    [FileVersion("CFG_V01")]
    public class MRADC4010V_420MA : ADC4Board
    {
        /// <summary>
        /// Costruttore di default - non usare.
        /// </summary>
        /// <exception cref="CustomApplicationException">Lanciata se il riferimento alla scheda è nullo</exception>
        public MRADC4010V_420MA() :
            base()
        {
            Name = "MR-ADC4-010V-420MA";
            Remark = "Scheda remota - 2 ingressi analogici isolati 0-10V e 2 4-20mA";
            Image = "IMG_PLC_ADC4";
            // Remote is set here as well, so a card built without a PLC is still remote.
            Remote = true;
            BusCurrentmA = 75;
        }
        /// <summary>
        /// Crea una scheda MRADC4010V_420MA
        /// </summary>
        /// <param name="plc">PLC alla quale appartiene la scheda</param>
        /// <exception cref="CustomApplicationException">Lanciata se il riferimento alla scheda è nullo</exception>
        public MRADC4010V_420MA(PLC plc) :
            base(plc)
        {
            // The four channels come from the base constructor: 0-1 take 0-10V and 2-3 take
            // 4-20mA. The card is remote.
            Name = "MR-ADC4-010V-420MA";
            Remark = "Scheda remota - 2 ingressi analogici isolati 0-10V e 2 4-20mA";
            Image = "IMG_PLC_ADC4";
            BusCurrentmA = 75;
            Remote = true;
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
