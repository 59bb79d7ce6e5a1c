/*
 * An alarm definition stored in the alarm configuration, plus runtime fields fed from its OPC
 * item's Value, Quality and Timestamp. CheckState evaluates Condition against those fields and
 * flips State. On activation it clears Notified; on clearing it clears Acquired and
 * AcquiredTimestamp. Each flip sets StateChanged on the passed configuration. Duration measures
 * how long the current State has held.
 */
using System;

using SelriVo.IO.OPCNet;

namespace SelriVo.Serialization
{	
	[XMLSerializableClass]
	public class Alarm
	{
        public Alarm()
		{
			Tag = "";
			// Each new instance takes the next value of a static counter starting at 0, so client
			// handles differ between instances created in this process.
			ClientHandle = m_handles++;
            Subject = "Allarme";
            Area = "";
            EnableNotify = true;
            SMSNotify = false;
            EmailNotify = true;
            RecipientsList = "*";
            Resetable = true;
            Condition = "SET";
            DurationFilter = 10;
            ReadSecurityCategory = UserSecurityCategories.Guest;
            NotifySecurityCategory = UserSecurityCategories.Guest;
		}

        /// <summary>
        /// Alarm's tag name.
        /// </summary>
        [XMLSerialize]
        public string Tag;

        /// <summary>
        /// An arbitrary condition. 
        /// Supported formats: {set, reset, quality bad}
        /// </summary>
        [XMLSerialize]
        public string Condition;

        /// <summary>
        /// Wether or not is required an ACK.
        /// </summary>
        [XMLSerialize]
        public bool Resetable;
        
        /// <summary>
        /// Contact's IDs (email or telephone numbers).
        /// </summary>
        [XMLSerialize]
        public string RecipientsList;

        /// <summary>
        /// Alarm's notify subject.
        /// </summary>
        [XMLSerialize]
        public string Subject;

        /// <summary>
        /// Alarm's notify description.
        /// </summary>
        [XMLSerialize]
        public string Description;

        /// <summary>
        /// Alarm's area.
        /// </summary>
        [XMLSerialize]
        public string Area;

        /// <summary>
        /// Duration filter in minutes. 
        /// </summary>
        [XMLSerialize]
        public int DurationFilter;

        /// <summary>
        /// Enable/disable all notify services.
        /// </summary>
        [XMLSerialize]
        public bool EnableNotify;

        /// <summary>
        /// Notify via email.
        /// </summary>
        [XMLSerialize]
        public bool EmailNotify;

        /// <summary>
        /// Notify via SMS.
        /// </summary>
        [XMLSerialize]
        public bool SMSNotify;

        /// <summary>
        /// Categories are plain byte values from Guest 0 to Admin 255, so they can be compared
        /// numerically.
        /// </summary>
        public enum UserSecurityCategories : byte { Admin = 255, Manager = 200, Supervisor = 100, Maintainer = 50, Guest = 0 };

        /// <summary>
        /// Read security category.
        /// </summary>
        [XMLSerialize]
        public UserSecurityCategories ReadSecurityCategory;

        /// <summary>
        /// Notify security category.
        /// </summary>
        [XMLSerialize]
        public UserSecurityCategories NotifySecurityCategory;        

        /// <summary>
        /// Whether or not the alarm is a SendAlarm.set() command
        /// </summary>
        [XMLSerialize]
        public bool ReservedAlarm;

        #region Runtime fields

        private static int m_handles;
		        
        public bool Trigger;

        public bool State;
        
        public bool Acquired;
        
		public bool Notified;

        public bool ErrorMode;

        public DateTime StateTimestamp;

        public DateTime AcquiredTimestamp;

        public int ClientHandle;

        public int ServerHandle;

		public object Value;

		public Quality Quality;

		public DateTime Timestamp;

        #endregion

        /// <summary>
        /// The QUALITY BAD condition follows Quality alone. SET and RESET follow the byte Value,
        /// but only while quality is good and ErrorMode is false; otherwise State is left as it is.
        /// Conditions are matched case-insensitively via ToUpper.
        /// </summary>
        internal void CheckState(AlarmConfiguration dispatcher)
		{
            if (Condition.ToUpper() == "QUALITY BAD")
            {
                // Quality counts as good only when both masked bits 0xC0 are set. Uncertain (0x40)
                // therefore counts as bad.
                if (((short)Quality & (short)Quality.Qualitymask) != (short)Quality.Good && State == false)
                {
                    State = true;
                    Notified = false;
                    // Quality transitions are stamped with the local clock, while SET and RESET
                    // use the value's own Timestamp.
                    StateTimestamp = DateTime.Now;
                    dispatcher.StateChanged = true;
                }
                else
                    if (((short)Quality & (short)Quality.Qualitymask) == (short)Quality.Good && State == true)
                    {
                        Acquired = false;
                        AcquiredTimestamp = DateTime.MinValue;
                        State = false;
                        StateTimestamp = DateTime.Now;
                        dispatcher.StateChanged = true;
                    }
            }
		    else if (((short)Quality & (short)Quality.Qualitymask) == (short)Quality.Good && ErrorMode == false)
            {
                if (Condition.ToUpper() == "SET")
                {
                    // Value must be a boxed byte. Unboxing any other type throws
                    // InvalidCastException.
                    if ((Byte)Value != 0 && State == false)
                    {
                        State = true;
                        Notified = false;
                        StateTimestamp = Timestamp;
                        dispatcher.StateChanged = true;
                    }
                    else
                        if ((Byte)Value == 0 && State == true)
                        {
						    // Clearing the alarm also drops its acknowledgement, so the next
						    // activation needs a new one.
						    Acquired = false;
						    AcquiredTimestamp = DateTime.MinValue;
                            State = false;
						    StateTimestamp = Timestamp;
                            dispatcher.StateChanged = true;
					    }
                }
                else
				    if (Condition.ToUpper() == "RESET")
				    {
                        // RESET is the inverse of SET: the alarm is active while the value is 0.
                        if ((Byte)Value == 0 && State == false)
					    {
						    State = true;
						    Notified = false;
						    StateTimestamp = Timestamp;
						    dispatcher.StateChanged = true;
					    }
					    else
						    if ((Byte)Value != 0 && State == true)
					    {
						    Acquired = false;
						    AcquiredTimestamp = DateTime.MinValue;
						    State = false;
							StateTimestamp = Timestamp;
						    dispatcher.StateChanged = true;
                        }
                }
            }
        }

        /// <summary>
        /// Duration time of Alarm's State.
        /// </summary>
        public TimeSpan Duration
        {
            get
            {
                // For SET and RESET alarms this counts from the value's Timestamp, so it includes
                // time before the check ran.
                return DateTime.Now.Subtract(StateTimestamp);
            }
        }
    }
}
