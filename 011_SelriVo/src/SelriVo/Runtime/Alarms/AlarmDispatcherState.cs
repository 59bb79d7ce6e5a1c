/*
 * Holds the persisted state of the alarm dispatcher: one AlarmState per alarm, plus running counts
 * of sent SMS and email messages. The constructor starts the counters at zero. CurrentMonth keeps
 * the int default of 0.
 */
using System.Collections.Generic;

using SelriVo.Serialization;

namespace SelriVo.Runtime.Alarms
{
    [XMLSerializableClass]
    internal class AlarmDispatcherState
    {
        public AlarmDispatcherState()
        {
            // Starts empty, so a fresh state can be serialized without a null list.
            Items = new List<AlarmState>();
            TotalMonthSMSSent = 0;
            TotalEmailSent = 0;
            TotalSMSSent = 0;
        }

        [XMLSerialize]
        [XMLArrayElement(typeof(AlarmState))]
        public List<AlarmState> Items;

        [XMLSerialize]
        public int TotalMonthSMSSent;

        [XMLSerialize]
        public int TotalSMSSent;

        [XMLSerialize]
        public int TotalEmailSent;

        [XMLSerialize]
        public int CurrentMonth;
    }
}
