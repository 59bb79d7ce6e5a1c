/*
 * A2O2 is an analog board that starts with ADCAddress 0, TableAddress 0x6400 and correction turned
 * on. The correction flag is kept in bit 0 of the TargetBuffer byte at ConfigAIBufferBegin.
 * ResetBoard writes 37 to 0xFF6D00 and waits one second. It succeeds only if the first byte read
 * from 0xFF6E00 went up by exactly one in that time.
 */
using RalroVio.Controls;
using LorleLor.Serialization;

using AnalogPoint = RalroVio.Controls.Pin;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class A2O2 : ADCBoard
    {
        public A2O2()
        {
            ADCAddress = 0;
            TableAddress = 0x6400;
            EnableCorrect = true;
        }
        
        public A2O2 (PLC plc) : base (plc)
        {
            ADCAddress = 0;
            TableAddress = 0x6400;
            EnableCorrect = true;
        }

        public override byte[] GetTuneBuffer ()
        {
            return null;
        }

        public override bool ResetBoard()
        {
            byte[] buf = new byte[4];
            if (App.Channel.ReadMemory(LocalRemoteSlot, 0xFF6E00, 4, ref buf))
            {
                byte cnb = buf[0];
                App.Channel.WriteRam(LocalRemoteSlot, 0xFF6D00, new byte[]{37});
                System.Threading.Thread.Sleep(1000);
                App.Channel.ReadMemory(LocalRemoteSlot, 0xFF6E00, 4, ref buf);
                byte cna = buf[0];
                // Example: a byte of 7 before and 8 after returns true. A start of 255 can only
                // pass through the next check, because it wraps to 0. A failed first read returns
                // false.
                if (cnb != 255 && cna == cnb + 1) return true;
                if (cnb == 255 && cna == 0) return true;
            }
            return false;
        }

        public override bool EnableCorrect
        {
            // The setter changes only bit 0: it ORs in 0x01 or ANDs with 0xFE, so the other bits
            // of the byte keep their values.
            get { return ((TargetBuffer[ConfigAIBufferBegin] & 0x01) == 0x01); }
            set 
            {
                if (value) TargetBuffer[ConfigAIBufferBegin] |= 0x01;
                else TargetBuffer[ConfigAIBufferBegin] &= 0xFE;
            }
        }
    }
}
