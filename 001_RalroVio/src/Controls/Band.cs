/*
 * Band holds seven start/stop time pairs, one per index, plus a name and a TimeBand reference, and
 * offers static checks on such arrays. The first IsValidData overload checks a band on its own,
 * the second checks a band against the one before it, and IsNullBand detects an all-zero band.
 */
using System;

namespace RalroVio.Controls
{
    public class Band
    {
        public OnOffTime[] StartTime;
        public OnOffTime[] StopTime;
        public TimeBand UI;
        public String Name;

        /// <summary>
        /// Returns false on the first index whose stop is earlier than its start. Equal times pass.
        /// The loop runs over StartTime's length, so StopTime must be at least as long.
        /// </summary>
        public static bool IsValidData(OnOffTime[] StartTime, OnOffTime[] StopTime)
        {
            for (int a = 0; a <= StartTime.Length - 1; a++)
            {
                if (OnOffTime.Compare(StopTime[a], StartTime[a]) < 0)
                {
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// A second band may not start before the first band stops at the same index, unless the
        /// second band is 00:00–00:00 there. For example, a first stop of 10:00 and a second start
        /// of 09:30 give Compare &gt; 0 and fail.
        /// </summary>
        public static bool IsValidData(OnOffTime[] FirstStopTime, OnOffTime[] SecondStartTime, OnOffTime[] SecondStopTime)
        {
            for (int a = 0; a <= FirstStopTime.Length - 1; a++)
            {
                if (OnOffTime.Compare(FirstStopTime[a], SecondStartTime[a]) > 0)
                {
                    if (!SecondStartTime[a].IsNull() || !SecondStopTime[a].IsNull())
                    {
                        return false;
                    }
                }
            }
            return true;
        }
        /// <summary>
        /// Returns true only if every start and stop is 00:00, and also returns true for empty
        /// arrays.
        /// </summary>
        public static bool IsNullBand(OnOffTime[] StartTime, OnOffTime[] StopTime)
        {
            bool b = true;
            for (int a = 0; a <= StartTime.Length - 1; a++)
            {
                if (StartTime[a].Hours != 0 || StartTime[a].Minutes != 0 || StopTime[a].Hours != 0 || StopTime[a].Minutes != 0)
                {
                    b = false;
                }
            }
            return b;
        }

        public Band()
        {
            StartTime = new OnOffTime[7];
            StopTime = new OnOffTime[7];
            // Filling all seven slots means callers never meet null elements.
            for (int a = 0; a <= 6; a++)
            {
                StartTime[a] = new OnOffTime();
                StopTime[a] = new OnOffTime();
            }
        }
    }
}
