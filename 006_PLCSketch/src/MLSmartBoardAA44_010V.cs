/*
 * Fits the analog board for 0-10 V inputs. After the base constructor has set the buffers and
 * filters, it adds four inputs and four outputs and gives each input sensor ID 0, five samples and
 * INPUT_010V compatibility.
 */
using LorleLor.Serialization;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class MLSmartBoardAA44_010V : MLSmartBoardAA44
    {
        //----------------------------------------------------------------------
        public MLSmartBoardAA44_010V()
        {     
        }

        //----------------------------------------------------------------------
        public MLSmartBoardAA44_010V(PLC plc, bool slaveboard)
            : base(plc, slaveboard)
        {
            // Every property here repeats a value the MLSmartBoardAA44 constructor already set,
            // except Name, which becomes ML-AA44-010V.
            Name = "ML-AA44-010V";
            Remark = "4 ingressi Analogici 0-10V 4 Uscite Anlogiche";
            Remote = false;
			Internal = false;
            SlotMask = 0;
            ReadMessage = true;
            WriteMessage = true;
            BusCurrentmA = 80;
            BoardID = 6;
            Image = "IMG_PLC_AA44";

            // All four channels are created as INPUT_010V, and all four channels are later
            // marked INPUT_010V compatible.
            AddADC(ADCSetting.ADCChannelType.INPUT_010V);
            AddADC(ADCSetting.ADCChannelType.INPUT_010V);
            AddADC(ADCSetting.ADCChannelType.INPUT_010V);
            AddADC(ADCSetting.ADCChannelType.INPUT_010V);
            // The outputs are added after the inputs, so ADCs[0] to ADCs[3] below are the four
            // inputs just created. Each cast throws InvalidCastException if an element is not an
            // ADC.
            AddDAC();
            AddDAC();
            AddDAC();
            AddDAC();

            ((ADC)ADCs[0]).SensorID = 0;
            ((ADC)ADCs[0]).Samples = 5;
            ((ADC)ADCs[1]).SensorID = 0;
            ((ADC)ADCs[1]).Samples = 5;
            ((ADC)ADCs[2]).SensorID = 0;
            ((ADC)ADCs[2]).Samples = 5;
            ((ADC)ADCs[3]).SensorID = 0;
            ((ADC)ADCs[3]).Samples = 5;

            ((ADC)ADCs[0]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
            ((ADC)ADCs[1]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
            ((ADC)ADCs[2]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
            ((ADC)ADCs[3]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
        }
 
    }
}
