/*
 * Base for GPANEL models: it allocates a 2048-byte SchedulerTypeList and reports a generic CPU
 * name.
 */
using System;

namespace PLCSketch
{
    public class PLC_GPANEL : StandAlonePLC
    {
        public PLC_GPANEL()
        {
            SchedulerTypeList = new byte[2048];
        }

        public override String GetCPUDescription()
        {
            return "CPU-GPANEL-XX";
        }
    }
}
