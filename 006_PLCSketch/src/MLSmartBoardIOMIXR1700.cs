/*
 * Turns the two-plus-two mixed board into a 0-1700 ohm variant. The base constructor creates two
 * analog inputs typed as 0-10 V. This constructor then sets their sensor identifier to 23 and
 * their compatible channel type to INPUT_R1700, and gives the board its own name and remark.
 */
using System.Xml.Serialization;

using System.Reflection.Emit;
using PLCSketch.UI;
using LorleLor.Serialization;
using DataLoggers;
using System.Drawing;
using LorleLor.Protocols;

using System.ServiceModel;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class MLSmartBoardIOMIXR1700 : SmartBoardIOMIX22
    {
        public MLSmartBoardIOMIXR1700()
        {
        }
        public MLSmartBoardIOMIXR1700(PLC plc, bool slaveboard) : base(plc, slaveboard)
        {
            Name = "ML-IOMIX-R1700";
            Remark = "2 I/O Digitali 2 AO e 2AI 0-1700 Ohm";
            Image = "IMG_PLC_IO22";
            (ADCs[0] as ADC).SensorID =23;
            (ADCs[1] as ADC).SensorID = 23;
            (ADCs[0] as ADC).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
            (ADCs[1] as ADC).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
        }
    }
}
