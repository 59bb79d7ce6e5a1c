/*
 * Holds one time-stamped row of values, filled by metacolumns through FillSample.
 */
namespace SelriVo.Historian
{
    using System;
    using System.Xml.Serialization;

    public class SampleCache
    {
        public DateTime TimeStamp;
        public double[] V;
    }
}
