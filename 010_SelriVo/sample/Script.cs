using System.Threading;
using SelriVo.IO.OPCNet;

namespace SelriVo.Framework
{
    /// <summary>
    /// Sample plant script: every second it reads the temperature of CH1 and writes it, in tenths,
    /// into the plant's virtual memory at 0x10, which CH0:Temperature10 reads.
    /// </summary>
    public class SelriVoScript
    {
        public void Main(Context context)
        {
            while (true)
            {
                OPCNetReadResult result = OPCNetReadResult.Failed;
                object value;
                Quality quality;
                if (context.Channels.Read("CH1:Temperature", OPCNetTypeCode.Double, ref result, out value, out quality) && result == OPCNetReadResult.Success)
                    context.VirtualMemory.Write(0x10, (short)((double)value * 10));
                Thread.Sleep(1000);
            }
        }
    }
}
