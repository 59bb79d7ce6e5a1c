/*
 * A code block base whose work and backup work buffer lengths are both 0 and whose two buffer
 * queries return true; QuantumTime and StackSegment always read 0 and discard writes, so subclass
 * constructors can assign them with no effect.
 */
using System;
using RalroVio.Controls;
using LorleLor.Serialization;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class CodeBlockc : CodeBlock
    {
        public override int LenVariableWorkBuffer()
        {
            return 0;
        }

        public override int LenVariableBackupWorkBuffer()
        {
            return 0;
        }

        public override bool VariableWorkBuffer()
        {
            return true;
        }

        public override bool VariableBackupWorkBuffer()
        {
            return true;
        }

        public virtual UInt16 QuantumTime { get { return 0; } set {  } }
        public virtual Byte StackSegment { get { return 0; } set {  } }
        
    }
}
