/*
 * Holds one logged sample: a time, a count, eight float values (all 0 at first), a status code
 * byte and a description. Samples order by time or by count, so lists of them can be sorted.
 */
using System;

namespace PLCSketch.UI
{
    #region TPoint NEW

    public class TPoint : IComparable
    {
        public int Count;
        public DateTime Time;
        public float[] Value;
        public UIGraph.TimeTypes TimeType;
        public string Description = "";
        public byte Code = 0;

        public TPoint()
        {
            Time = DateTime.MinValue;
            Description = "";
            Value = new float[8];
            Value[0] = 0.0f;
            Value[1] = 0.0f;
            Value[2] = 0.0f;
            Value[3] = 0.0f;
            Value[4] = 0.0f;
            Value[5] = 0.0f;
            Value[6] = 0.0f;
            Value[7] = 0.0f;
            Count = 0;
        }
        #region IComparable Members
        
        /// <summary>
        /// Casts obj to TPoint without a type check. This point's TimeType, not obj's, picks
        /// whether Time or Count is compared.
        /// </summary>
        public int CompareTo(object obj)
        {
            if (TimeType == UIGraph.TimeTypes.DATETIME)
                return Time.CompareTo(((TPoint) obj).Time);
            return Count.CompareTo(((TPoint) obj).Count);
        }

        #endregion
    }

    #endregion
}
