/*
 * Specialises BK4AI as a four-input board that uses the Calc010V pre-calculation. The
 * parameterless constructor sets only fields and the pre-calculation and creates no channels. The
 * PLC constructor first runs BK4AI(plc), then sets the same values again and appends four
 * INPUT_010V analog inputs, each with sensor ID 1.
 */
using System.Drawing;
using LorleLor.Serialization;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class BK4AI_010V : BK4AI
    {
        #region Constructor
        public BK4AI_010V()
            : base()
        {
            Name = "";
            Remark = "";
            Image = "IMG_PLC_BECKBOARD";

            BusCurrentmA = 25;

            PreCalcType = (int)ADCPreCalculation.Calc010V;

        }


        /// <summary>
        /// Constructor by System..
        /// </summary>
        /// <param name="plc"></param>
        public BK4AI_010V(PLC plc)
            : base(plc)
        {
            Name = "";
            Remark = "";
            Image = "IMG_PLC_BECKBOARD";

            Remote = false;
            Internal = false;

            BusCurrentmA = 25;

            PreCalcType = (int)ADCPreCalculation.Calc010V;

            // The later casts on ADCs[0] to ADCs[3] reach these four channels only if the ADC list
            // was empty before the first call. BK4AI(plc) itself adds none.
            AddADCExtended(ADCSetting.ADCChannelType.INPUT_010V);
            AddADCExtended(ADCSetting.ADCChannelType.INPUT_010V);
            AddADCExtended(ADCSetting.ADCChannelType.INPUT_010V);
            AddADCExtended(ADCSetting.ADCChannelType.INPUT_010V);


            ((ADC)ADCs[0]).SensorID = 1; //Potenziometro
            ((ADC)ADCs[1]).SensorID = 1; //Potenziometro
            ((ADC)ADCs[2]).SensorID = 1; //Potenziometro
            ((ADC)ADCs[3]).SensorID = 1; //Potenziometro

        }

        #endregion Constructor

    }
}
