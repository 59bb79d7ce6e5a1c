/*
 * Packs bitmap strings into one shared buffer, reusing data already present, and returns each
 * one's starting offset.
 */
using System;

namespace PLCSketch
{
    public class BitmapAllocator
    {
        private string mstream;

        public BitmapAllocator()
        {
            mstream = "";
        }

        public void Clear()
        {
            mstream = "";
        }

        public byte[] GetBuffer()
        {
            byte[] ret = new byte[mstream.Length];
            for (int i = 0; i < mstream.Length; i++)
            {
                // Each char keeps only its low eight bits.
                ret[i] = (byte)mstream[i];
            }
            return ret;
        }

        public ushort AddBitmap(string bitmapstream)
        {
            // Matches may span earlier entries: buffer "abcd" given "bc" returns 1 unchanged.
            int idx = mstream.IndexOf(bitmapstream, StringComparison.Ordinal);
            if (idx == -1)
            {
                idx = mstream.Length;
                mstream += bitmapstream;
            }
            return (ushort)idx;
        }

    }
}
