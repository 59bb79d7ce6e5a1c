/*
 * Holds a serializable position, made of a Value plus a Bit within it and a separate Reference,
 * and orders positions by Value first and then Bit, so Reference never affects sorting.
 */
using System;
using LorleLor.Serialization;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class BitPointer : IComparable
    {
        [BinSerializable(0)]
        public int Value;

        [BinSerializable(1)]
        public byte Bit;

        [BinSerializable(2)]
        public int Reference;

        public BitPointer() {
            Value = 0;
            Bit = 0;
            Reference = 0;
        }

        public int CompareTo(object obj) {
            if(obj is BitPointer) {
                int ov = ((BitPointer)obj).Value;
                int ob = ((BitPointer)obj).Bit;
                // Bit only breaks ties, so Value 3 Bit 7 versus Value 4 Bit 0 gives -1.
                if(Value > ov || (Value == ov && Bit > ob)) {
                    return 1;
                }
                else if(Value < ov || (Value == ov && Bit < ob)) {
                    return -1;
                }
                return 0;
            }
            // Null or any other type makes this instance compare as greater.
            return 1;
        }
    }
}
