/*
 * Specialises BK4AI as a four-input board. Its channels are INPUT_0_65535 with sensor ID 350, and
 * the pre-calculation is Calc010V in both constructors. Only the PLC constructor creates channels:
 * it runs BK4AI(plc) first, then sets Name, Remark, Image and the bus current to the same values
 * again.
 */
using System.Drawing;
using LorleLor.Serialization;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class BK4AI_RTD : BK4AI
    {
        #region Constructor
        public BK4AI_RTD()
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
        public BK4AI_RTD(PLC plc)
            : base(plc)
        {
            Name = "";
            Remark = "";
            Image = "IMG_PLC_BECKBOARD";

            Remote = false;
            Internal = false;

            BusCurrentmA = 25;

            PreCalcType = (int)ADCPreCalculation.Calc010V;

            // The channels are appended in order, so the SensorID assignments on indexes 0 to 3
            // reach them provided the ADC list was empty on entry.
            AddADCExtended(ADCSetting.ADCChannelType.INPUT_0_65535);
            AddADCExtended(ADCSetting.ADCChannelType.INPUT_0_65535);
            AddADCExtended(ADCSetting.ADCChannelType.INPUT_0_65535);
            AddADCExtended(ADCSetting.ADCChannelType.INPUT_0_65535);

            ((ADC)ADCs[0]).SensorID = 350; //Termo PT100/PT1000
            ((ADC)ADCs[1]).SensorID = 350; //Termo PT100/PT1000
            ((ADC)ADCs[2]).SensorID = 350; //Termo PT100/PT1000
            ((ADC)ADCs[3]).SensorID = 350; //Termo PT100/PT1000
        }


        #endregion Constructor
    }
}
