/*
 * Serializable snapshot of one alarm's runtime flags and timestamps, mirroring the runtime fields
 * of the same name on Alarm. A new instance is inactive, unacknowledged and unnotified, with
 * StateTimestamp set to creation time.
 */
using System;

using SelriVo.Serialization;

namespace SelriVo.Runtime.Alarms
{
    [XMLSerializableClass]
    class AlarmState
    {
        public AlarmState()
        {
            this.Notified = false;
            this.State = false;
            this.Tag = "";
            this.Acquired = false;
            // AcquiredTimestamp is not set here, so it keeps DateTime.MinValue.
            this.StateTimestamp = DateTime.Now;
        }

        [XMLSerialize]
        public bool Notified;

        [XMLSerialize]
        public bool State;

        [XMLSerialize]
        public string Tag;

        [XMLSerialize]
        public DateTime StateTimestamp;

        [XMLSerialize]
        public DateTime AcquiredTimestamp;

        [XMLSerialize]
        public bool Acquired;
    }
}
