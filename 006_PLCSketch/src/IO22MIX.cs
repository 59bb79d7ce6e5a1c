/*
 * Configures an ADC board with fixed ADC and table addresses and the correction flag on, keeps
 * that flag as bit 0 of the first AI configuration byte of TargetBuffer, offers no tune buffer,
 * and resets the board by writing a command byte and checking that a status byte read one second
 * later moved on by exactly one.
 */
using LorleLor;
using LorleLor.Serialization;
using LorleLor.Protocols;
using System.Xml.Serialization;
using System.Windows.Forms;

using PLCSketch.UI;

#pragma warning disable 162

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class IO22MIX : ADCBoard
    {
        public IO22MIX()
        {
            ADCAddress = 0x00000000;
            TableAddress = 0x00006400;
            // The setter writes into TargetBuffer, so that buffer must already exist when this
            // constructor body runs.
            EnableCorrect = true;
        }

        public IO22MIX(PLC plc):base(plc)
        {
            ADCAddress = 0x00000000;
            TableAddress = 0x00006400;
            EnableCorrect = true;
        }

        public override byte[] GetTuneBuffer()
        {
            return null;
        }
        public override bool ResetBoard()
        {
            byte[] result = new byte[4];
            if (App.Channel.ReadMemory(LocalRemoteSlot, 0x00FFFF00, 4, ref result) == false)
                return false;
            byte start = result[0];
            App.Channel.WriteRam(LocalRemoteSlot, 0x00FFFE00, new byte[] { 0x25 });
            System.Threading.Thread.Sleep(1000);
            if (App.Channel.ReadMemory(LocalRemoteSlot, 0x00FFFF00, 4, ref result) == false)
                return false;
            byte end = result[0];
            // Example: a start byte of 0x07 must read 0x08 afterwards, while 0xFF must read 0x00;
            // the wrap is tested apart because start + 1 is an int, and 256 never equals a byte.
            if (start != 0xFF && end == start + 1)
                return true;
            if (start == 0xFF && end == 0x00)
                return true;
            return false;
        }
        public override bool EnableCorrect
        {
            get { return (TargetBuffer[ConfigAIBufferBegin] & 0x01) == 0x01; }
            set
            {
                if (value) TargetBuffer[ConfigAIBufferBegin] |= 0x01;
                else TargetBuffer[ConfigAIBufferBegin] &= 0xFE;
            }
        }
    }//endof class
}//namespace
