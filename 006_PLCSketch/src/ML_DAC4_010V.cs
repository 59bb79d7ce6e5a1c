/*
 * Preset of the four-output board for 0-10 V, setting its name, remark and 80 mA bus current;
 * channels and I2C framing come from ML_DAC4.
 */
using LorleLor.Serialization;

namespace PLCSketch
{

    [FileVersion("CFG_V01")]
    public class ML_DAC4_010V : ML_DAC4
    {


        public ML_DAC4_010V()
        {
            Name = "ML-DAC4-010V";
            Remark = "4 Uscite analogiche 0-10V";

            BusCurrentmA = 80;
        }

        public ML_DAC4_010V(PLC plc)
            : base(plc)
        {

            Name = "ML-DAC4-010V";
            Remark = "4 Uscite analogiche 0-10V";

            BusCurrentmA = 80;
        }

    }
}
