/*
 * Specialises BK4AI as a four-input board with INPUT_R1700 channels and the Calc_RTD1700_x2
 * pre-calculation, which differs from the eight-channel RTD board in channel count and
 * pre-calculation. Only the PLC constructor adds channels. BK4AI(plc) adds none itself, so the
 * four appended here sit at indexes 0 to 3, and each receives sensor ID 23.
 */
using System.Drawing;
using LorleLor.Serialization;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class BKE4AI_RTD : BK4AI
    {
        #region Constructor
        public BKE4AI_RTD()
            : base()
        {
            Name = "";
            Remark = "";
            Image = "IMG_PLC_BECKBOARD";

            BusCurrentmA = 25;

            // The pre-calculation is set in both constructors, so a board built without a PLC
            // still carries it.
            PreCalcType = (int)ADCPreCalculation.Calc_RTD1700_x2;

        }


        /// <summary>
        /// Constructor by System..
        /// </summary>
        /// <param name="plc"></param>
        public BKE4AI_RTD(PLC plc)
            : base(plc)
        {
            Name = "";
            Remark = "";
            Image = "IMG_PLC_BECKBOARD";

            Remote = false;
            Internal = false;

            BusCurrentmA = 25;

            PreCalcType = (int)ADCPreCalculation.Calc_RTD1700_x2;


            AddADCExtended(ADCSetting.ADCChannelType.INPUT_R1700);
            AddADCExtended(ADCSetting.ADCChannelType.INPUT_R1700);
            AddADCExtended(ADCSetting.ADCChannelType.INPUT_R1700);
            AddADCExtended(ADCSetting.ADCChannelType.INPUT_R1700);

            ((ADC)ADCs[0]).SensorID = 23; //PT1000/RTD
            ((ADC)ADCs[1]).SensorID = 23; //PT1000/RTD
            ((ADC)ADCs[2]).SensorID = 23; //PT1000/RTD
            ((ADC)ADCs[3]).SensorID = 23; //PT1000/RTD
        }

        #endregion Constructor

    }
}
