/*
 * Preset of the four-output board for three-point outputs, setting its name, remark and 45 mA bus
 * current; channels and framing come from ML_DAC4.
 */
using LorleLor.Serialization;

namespace PLCSketch
{

    [FileVersion("CFG_V01")]
    public class ML_DAC4_3P : ML_DAC4
    {


        public ML_DAC4_3P()
        {
            Name = "ML-DAC4-3P";
            Remark = "4 Uscite analogiche 3 punti";

            BusCurrentmA = 45;
        }

        public ML_DAC4_3P(PLC plc)
            : base(plc)
        {
            Name = "ML-DAC4-3P";
            Remark = "4 Uscite analogiche 3 punti";

            BusCurrentmA = 45;
        }

    }
}
