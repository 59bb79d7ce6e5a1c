/*
 * Defines a large mixed-I/O board on BeckhoffBoard. The PLC constructor builds 64 analog inputs,
 * each paired with an analog output, then 32 digital outputs and 32 digital inputs, all under the
 * Calc_0_65535 pre-calculation. The parameterless constructor creates no channels and sets no
 * pre-calculation. Order matters because every channel is configured through a list index, and the
 * remarks on the first digital input and output are set only after all channels exist.
 */
using LorleLor.Serialization;
using System.Drawing;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class BKKL6581 : BeckhoffBoard
    {


        #region Constructor
        public BKKL6581()
            : base()
        {            
            Name = "";
            Remark = "";
            Image = "IMG_PLC_BECKBOARD";

            BusCurrentmA = 25;

        }

        /// <summary>
        /// Constructor by System..
        /// </summary>
        /// <param name="plc"></param>
        public BKKL6581(PLC plc)
            : base(plc)
        {

            Name = "";
            Remark = "";
            Image = "IMG_PLC_BECKBOARD";

            Remote = false;
            Internal = false;

            BusCurrentmA = 25;

            PreCalcType = (int)ADCPreCalculation.Calc_0_65535;

            // Each pass appends one ADC and one DAC and configures both through index i. That
            // index equals the new item's position only if both lists start empty. Each ADC gets
            // type INPUT_0_65535, sensor ID 350, and zero average and sample settings.
            for (int i = 0; i < 64; i++)
            {
                AddADCExtended(ADCSetting.ADCChannelType.INPUT_0_65535);
                ((ADC)ADCs[i]).SensorID = 350; //Termo PT100/PT1000
                ((ADC)ADCs[i]).ADCAverage = 0;
                ((ADC)ADCs[i]).Samples = 0;

                // DAC remarks are 1-based: i = 0 gives "Valvola 1" and i = 63 gives "Valvola 64".
                AddDAC(); ((DAC)DACs[i]).Remark = "Valvola " + (i + 1).ToString();
            }


            //uscite digitali
            AddDO(); //0
            AddDO(); //1
            AddDO(); //2
            AddDO(); //3
            AddDO(); //4
            AddDO(); //5
            AddDO(); //6
            AddDO(); //7
            AddDO(); //8
            AddDO(); //9
            AddDO(); //10
            AddDO(); //11
            AddDO(); //12
            AddDO(); //13
            AddDO(); //14
            AddDO(); //15


            // This second group of sixteen brings the digital outputs to 32, at indexes 16 to 31
            // when the list started empty.
            AddDO(); //16
            AddDO(); //17
            AddDO(); //18
            AddDO(); //19
            AddDO(); //20
            AddDO(); //21
            AddDO(); //22
            AddDO(); //23
            AddDO(); //24
            AddDO(); //25
            AddDO(); //26
            AddDO(); //27
            AddDO(); //28
            AddDO(); //29
            AddDO(); //30
            AddDO(); //31

            //ingressi digitali
            AddDI(); //0
            AddDI(); //1
            AddDI(); //2
            AddDI(); //3
            AddDI(); //4
            AddDI(); //5
            AddDI(); //6
            AddDI(); //7
            AddDI(); //8
            AddDI(); //9
            AddDI(); //10
            AddDI(); //11
            AddDI(); //12
            AddDI(); //13
            AddDI(); //14
            AddDI(); //15

            // This second group of sixteen brings the digital inputs to 32, so DIs[0] below is the
            // first one added in this constructor.
            AddDI(); //16 
            AddDI(); //17
            AddDI(); //18
            AddDI(); //19
            AddDI(); //20
            AddDI(); //21
            AddDI(); //22
            AddDI(); //23
            AddDI(); //24
            AddDI(); //25
            AddDI(); //26
            AddDI(); //27
            AddDI(); //28
            AddDI(); //29
            AddDI(); //30
            AddDI(); //31

            ((DI)DIs[0]).Remark = "Enocean Inizializzato";
            ((DO)DOs[0]).Remark = "Modalità riposo Estate";

        }

        #endregion Constructor


    }
}
