using System;

namespace SelriVo.IO.OPCNet
{
    /// <summary>
    /// The 24-bit integers that BitConverter lacks, read in the same byte order (low byte first).
    /// </summary>
    public static class BitConverterExtension
    {
        public static int ToInt24(byte[] value, int startIndex)
        {
            return ((int)ToUInt24(value, startIndex) << 8) >> 8;
        }

        public static uint ToUInt24(byte[] value, int startIndex)
        {
            return (uint)(value[startIndex] | value[startIndex + 1] << 8 | value[startIndex + 2] << 16);
        }
    }
}
