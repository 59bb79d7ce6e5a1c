/*
 * Holds the numeric limits and codes that a compiler run reads, in a class marked for LorleLor
 * binary serialization under the version tag CFG_V01. Each persisted field carries a
 * BinSerializable number, and the constructor fills in defaults for a new object.
 */
using LorleLor.Serialization;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class CompilerSettings
    {
        [BinSerializable(0)]
        public int SharedAreaSlotSize;
        [BinSerializable(1)]
        public int SharedAreaMaxPLC;
        [BinSerializable(2)]
        public int SharedAreaMaxMessages;
        [BinSerializable(3)]
        public int I2CAreaMaxMessages;
        [BinSerializable(4)]
        public int MasterPLCCode;

        /// <summary>
        /// Numbering jumps from 4 to 10 here and from 15 to 20 below, so the reserved ints, bools
        /// and strings each sit in their own numbered block.
        /// </summary>
        [BinSerializable(10)]
        public int SharedAreaFirstPLC;
        [BinSerializable(11)]
        public int ReservedInt2;
        [BinSerializable(12)]
        public int ReservedInt3;
        [BinSerializable(13)]
        public int ReservedInt4;
        [BinSerializable(14)]
        public int ReservedInt5;
        [BinSerializable(15)]
        public int ReservedInt6;

        [BinSerializable(20)]
        public bool Reserved1;
        [BinSerializable(21)]
        public bool Reserved2;
        [BinSerializable(22)]
        public bool Reserved3;
        [BinSerializable(23)]
        public bool Reserved4;
        [BinSerializable(24)]
        public bool Reserved5;

        [BinSerializable(25)]
        public string ReservedString1 = "";
        [BinSerializable(26)]
        public string ReservedString2 = "";

        /// <summary>
        /// Only the named shared-area, I2C and master values get defaults here. The reserved ints
        /// and bools stay at zero and false, and the reserved strings start empty from their
        /// initializers.
        /// </summary>
        public CompilerSettings()
        {
            SharedAreaSlotSize = 16;
            SharedAreaFirstPLC = 1;
            SharedAreaMaxMessages = 48;
            I2CAreaMaxMessages = 27;
            SharedAreaMaxPLC = 10;

            MasterPLCCode = 254;
        }
    }
}
