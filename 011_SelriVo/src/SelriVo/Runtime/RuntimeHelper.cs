using System;
using SelriVo;
using SelriVo.IO.OPCNet;
using System.Linq;

namespace SelriVo.Runtime
{
    /// <summary>
    /// Helper class for OPC item quality checks
    /// </summary>
    public class RuntimeHelper
    {
        public const string CLIENT_CONFIGURATION_FILE = "clientconfiguration.xml";
        public const string WEBCLIENT_CONFIGURATION_FILE = "WebClientConfiguration.xml";

        public static UIEngine UIEngine;

        /// <summary>
        /// True as soon as one created item has good quality; items not yet created are skipped. An
        /// empty array returns false, and a null array throws.
        /// </summary>
        public static bool QualityIsGood(OPCItem[] items)
        {
            foreach (OPCItem item in items)
            {
                if (item.ItemCreated && QualityIsGood(item.Quality))
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Returns true if the quality is good
        /// </summary>
        /// <param name="quality"></param>
        /// <returns></returns>
        public static bool QualityIsGood(Quality quality)
        {
            // Every bit of the Good mask must be set, so a value with only some of those bits
            // counts as not good.
            return ((quality & (Quality.Good)) == (Quality.Good));
        }

        /// <summary>
        /// Returns true if the quality is good or uncertain
        /// </summary>
        /// <param name="quality"></param>
        /// <returns></returns>
        public static bool QualityIsGoodOrUncertain(Quality quality)
        {
            return (QualityIsGood(quality) || QualityIsUncertain(quality));
        }

        /// <summary>
        /// Returns true if the quality is bad
        /// </summary>
        /// <param name="quality"></param>
        /// <returns></returns>
        public static bool QualityIsBad(Quality quality)
        {
            // Bad means none of the Good mask bits are set.
            return ((quality & (Quality.Good)) == 0);
        }

        /// <summary>
        /// Returns true if the quality is uncertain
        /// </summary>
        /// <param name="quality"></param>
        /// <returns></returns>
        public static bool QualityIsUncertain(Quality quality)
        {
            // The Good value doubles as the mask here; the masked bits must equal Uncertain
            // exactly.
            return ((quality & (Quality.Good)) == Quality.Uncertain);
        }

        /// <summary>
        /// Returns true if the quality is uncertain and flags the high limit
        /// </summary>
        /// <param name="quality"></param>
        /// <returns></returns>
        public static bool QualityIsOutOffLimitsHi(Quality quality)
        {
            if (QualityIsUncertain(quality))
            {
                // Math.Pow(2, 6) - 1 is 63, so only the low six bits are kept and compared with
                // 22.
                int limit = (((short)quality) & ((int)(Math.Pow(2, 6) - 1)));
                return (limit == 22);
            }
            return false;
        }

        /// <summary>
        /// Returns true if the quality is uncertain and flags the low limit
        /// </summary>
        /// <param name="quality"></param>
        /// <returns></returns>
        public static bool QualityIsOutOffLimitsLow(Quality quality)
        {
            if (QualityIsUncertain(quality))
            {
                // Same 63 mask as the high check, compared with 21 instead.
                int limit = (((short)quality) & ((int)(Math.Pow(2, 6) - 1)));
                return (limit == 21);
            }
            return false;
        }

        /// <summary>
        /// Returns true if the item has not been updated from the DataSource
        /// </summary>
        /// <param name="quality"></param>
        /// <returns></returns>
        public static bool QualityIsWaitingForInitialData(Quality quality)
        {
            if (RuntimeHelper.QualityIsBad(quality))
            {
                // 60 & 32 is 32, so only bit 32 decides this; for example, 36 & 32 gives 32 and
                // returns true.
                return (((short)quality) & 60 & 32) == 32;
            }
            return false;
        }
    }
}
