/*
 * OnOffTime stores an hour and minute of the day. Out-of-range values are reset to zero rather
 * than rejected, so 00:00 also serves as the "unset" value tested by IsNull. Compare orders two
 * times by hour, then by minute.
 */
namespace RalroVio.Controls
{
    public class OnOffTime
    {
        short mHours;
        short mMinutes;

        public short Hours
        {
            get
            {
                return mHours;
            }
            // Any value outside 0–23, such as 24 or -1, becomes 0 instead of raising an error.
            set
            {
                if (value >= 0 && value <= 23)
                {
                    mHours = value;
                }
                else
                {
                    mHours = 0;
                }
            }
        }

        public short Minutes
        {
            get
            {
                return mMinutes;
            }
            // The same rule applies here: 60 becomes 0.
            set
            {
                if (value >= 0 && value <= 59)
                {
                    mMinutes = value;
                }
                else
                {
                    mMinutes = 0;
                }
            }
        }

        /// <summary>
        /// A real midnight time cannot be told apart from an unset one.
        /// </summary>
        public bool IsNull()
        {
            if (mHours == 0 && mMinutes == 0)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Returns the sign of t1 minus t2. For t1 = 08:30 and t2 = 08:15, the hours tie and t2's
        /// minutes are smaller, so the result is 1.
        /// </summary>
        public static int Compare(OnOffTime t1, OnOffTime t2)
        {
            if (t2.Hours > t1.Hours)
            {
                return -1;
            }
            else if (t2.Hours < t1.Hours)
            {
                return 1;
            }
            else if (t2.Hours == t1.Hours)
            {
                if (t2.Minutes > t1.Minutes)
                {
                    return -1;
                }
                else if (t2.Minutes == t1.Minutes)
                {
                    return 0;
                }
                else if (t2.Minutes < t1.Minutes)
                {
                    return 1;
                }
            }
            return 0;
        }
    }
}
