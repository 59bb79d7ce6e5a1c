/*
 * Memory variable preset as an unprotected digital alarm flag in FIXED memory with no default
 * value, overriding what MemoryVariable's constructor set first.
 */
using System;

using LorleLor.Serialization;

using RalroVio.Controls;

namespace PLCSketch
{
    /// <summary>
    /// Summary description for AlarmVariable.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class AlarmVariable : MemoryVariable
    {
        public AlarmVariable()
        {
            DefaultValue = "";
            MemoryType = MemoryTypes.FIXED;
            Protected = false;

            Type = Pin.Types.DIGITAL;
        }
    }
}
