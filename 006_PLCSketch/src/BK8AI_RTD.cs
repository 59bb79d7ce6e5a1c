/*
 * Specialises BK8AI as an eight-input board that uses the Calc_RTD1700 pre-calculation. The
 * parameterless constructor sets only fields and the pre-calculation. The PLC constructor runs
 * BK8AI(plc) first, then sets the same fields, clears Remote and Internal, and appends eight
 * INPUT_R1700 channels, each given sensor ID 23.
 */
using System.Drawing;
using LorleLor.Serialization;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class BK8AI_RTD : BK8AI
    {
        #region Constructor
        public BK8AI_RTD()
            : base()
        {
            Name = "";
            Remark = "";
            Image = "IMG_PLC_BECKBOARD";

            BusCurrentmA = 25;

            PreCalcType = (int)ADCPreCalculation.Calc_RTD1700;

        }


        /// <summary>
        /// Constructor by System..
        /// </summary>
        /// <param name="plc"></param>
        public BK8AI_RTD(PLC plc)
            : base(plc)
        {
            Name = "";
            Remark = "";
            Image = "IMG_PLC_BECKBOARD";

            Remote = false;
            Internal = false;

            BusCurrentmA = 25;

            PreCalcType = (int)ADCPreCalculation.Calc_RTD1700;


            // The eight channels are added in two groups of four. SensorID is then set on indexes
            // 0 to 7, which match these channels only when the ADC list was empty before the first
            // call here.
            AddADCExtended(ADCSetting.ADCChannelType.INPUT_R1700);
            AddADCExtended(ADCSetting.ADCChannelType.INPUT_R1700);
            AddADCExtended(ADCSetting.ADCChannelType.INPUT_R1700);
            AddADCExtended(ADCSetting.ADCChannelType.INPUT_R1700);

            AddADCExtended(ADCSetting.ADCChannelType.INPUT_R1700);
            AddADCExtended(ADCSetting.ADCChannelType.INPUT_R1700);
            AddADCExtended(ADCSetting.ADCChannelType.INPUT_R1700);
            AddADCExtended(ADCSetting.ADCChannelType.INPUT_R1700);

            ((ADC)ADCs[0]).SensorID = 23; //PT1000/RTD
            ((ADC)ADCs[1]).SensorID = 23; //PT1000/RTD
            ((ADC)ADCs[2]).SensorID = 23; //PT1000/RTD
            ((ADC)ADCs[3]).SensorID = 23; //PT1000/RTD

            ((ADC)ADCs[4]).SensorID = 23; //PT1000/RTD
            ((ADC)ADCs[5]).SensorID = 23; //PT1000/RTD
            ((ADC)ADCs[6]).SensorID = 23; //PT1000/RTD
            ((ADC)ADCs[7]).SensorID = 23; //PT1000/RTD
        }

        #endregion Constructor

    }
}
