/*
 * Defines the half-size variant of the mixed-I/O board. The PLC constructor builds 32 analog
 * inputs, each paired with an analog output, then 16 digital outputs and 16 digital inputs, under
 * the Calc_0_65535 pre-calculation. The parameterless constructor adds no channels. The first
 * digital input and output receive remarks only after every channel exists, because they are
 * addressed by index.
 */
using LorleLor.Serialization;
using System.Drawing;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class BKKL6581_32 : BeckhoffBoard
    {


        #region Constructor
        public BKKL6581_32()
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
        public BKKL6581_32(PLC plc)
            : base(plc)
        {

            Name = ""; 
            Remark = "";
            Image = "IMG_PLC_BECKBOARD";

            Remote = false;
            Internal = false;

            BusCurrentmA = 25;

            PreCalcType = (int)ADCPreCalculation.Calc_0_65535;

            // Each iteration appends an ADC and a DAC, then sets them through index i. This
            // matches the appended items as long as both lists were empty before the loop.
            for (int i = 0; i < 32; i++)
            {
                AddADCExtended(ADCSetting.ADCChannelType.INPUT_0_65535);
                ((ADC)ADCs[i]).SensorID = 350; //Termo PT100/PT1000
                ((ADC)ADCs[i]).ADCAverage = 0;
                ((ADC)ADCs[i]).Samples = 0;

                // Adding 1 to i makes the labels run from "Valvola 1" to "Valvola 32".
                AddDAC(); ((DAC)DACs[i]).Remark = "Valvola " + (i+1).ToString();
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


            ((DI)DIs[0]).Remark = "Enocean Inizializzato";
            ((DO)DOs[0]).Remark = "Modalità riposo Estate";

        }

        #endregion Constructor


    }
}
