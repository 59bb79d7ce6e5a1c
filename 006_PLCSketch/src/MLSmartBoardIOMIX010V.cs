/*
 * Turns the two-plus-two mixed board into a 0-10 V variant by changing its name, remark and image.
 * It also sets both analog inputs to sensor identifier 0 and the INPUT_010V channel type, the same
 * values the base constructor already assigns.
 */
using System.Xml.Serialization;

using System.Reflection.Emit;
using PLCSketch.UI;
using LorleLor.Serialization;

using System.ServiceModel;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class MLSmartBoardIOMIX010V : SmartBoardIOMIX22
    {
        public MLSmartBoardIOMIX010V()
        {
        }
        public MLSmartBoardIOMIX010V(PLC plc, bool slaveboard) : base(plc, slaveboard)
        {
            Name = "ML-IOMIX-010V";
            Remark = "2 I/O Digitali 2 AO e 2AI 0-10V";
            Image = "IMG_PLC_IO22";

            (ADCs[0] as ADC).SensorID = 0;
            (ADCs[1] as ADC).SensorID = 0;
            (ADCs[0] as ADC).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
            (ADCs[1] as ADC).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
        }
    }
}
