/*
 * Describes one logger's ring of fixed-length records in device memory, and the record object that
 * DataLoggerManager fills when it parses that memory. RecordLen is the byte length of each record
 * and Size the number of slots. DataAddress is where slot 0 starts and IndexAddress where the
 * write index is read. HasDateTimeField picks whether records carry a six-byte date-time or a
 * three-byte integer time.
 */
using System;
using System.Collections.Generic;

namespace DataLoggers
{
    #region DataLogger
    internal class DataLogger
    {
        private int mRecordLen;
        private List<String> mFields;
        private bool mNewData;
        /// <summary>
        /// Set to true by the DataLoggerManager constructor and cleared by ReadTimeSpan when it
        /// finds an empty slot. Continue reads it to decide whether reading back past slot 0 wraps
        /// to the top of the ring.
        /// </summary>
        private bool mFilled;

        // Propiedades
        public int RecordLen
        {
            get
            {
                return mRecordLen;
            }
        }

        public List<String> Fields
        {
            get
            {
                return mFields;
            }
        }

        public bool NewData
        {
            get
            {
                return mNewData;
            }
            set
            {
                mNewData = value;
            }
        }

        public bool Filled
        {
            get
            {
                return mFilled;
            }
            set
            {
                mFilled = value;
            }
        }

        public int PLCCode
        {
            get;
            set;
        }

        public int IndexAddress
        {
            get;
            set;
        }

        public int DataAddress
        {
            get;
            set;
        }

        public int SamplingTime
        {
            get;
            set;
        }

        public int Size
        {
            get;
            set;
        }

        public bool HasDateTimeField
        {
            get;
            set;
        }

        public class DataLoggerRecord
        {
            /// <summary>
            /// ParseData casts each record's raw first byte to this enum. A byte that matches no
            /// member still casts, and only SAMPLE records get their Values decoded.
            /// </summary>
            public enum RecordTypes
            {
                INIT = 0xFF,
                TIME = 0xAA,
                SYNC = 0xBB,
                SAMPLE = 0xA0
            }

            private RecordTypes mType;
            private double[] mValues;
            private object mTime;

            public RecordTypes Type
            {
                get
                {
                    return mType;
                }
                set
                {
                    mType = value;
                }
            }

            public object Time
            {
                get
                {
                    return mTime;
                }
                set
                {
                    mTime = value;
                }
            }

            public double[] Values
            {
                get
                {
                    return mValues;
                }
                set
                {
                    mValues = value;
                }
            }

            /// <summary>
            /// Values gets one entry per name in Fields after the first two, so Fields must hold at
            /// least two names. Time starts as a DateTime or an Int32, matching the kind GetTime
            /// returns for this logger.
            /// </summary>
            public DataLoggerRecord(DataLogger datalogger)
            {
                mType = RecordTypes.INIT;

                mValues = new double[datalogger.Fields.Count - 2];

                if (datalogger.HasDateTimeField)
                    mTime = new DateTime(2000, 1, 1, 0, 0, 0);
                else
                    mTime = Convert.ToInt32(0);
            }
        }
    }
    #endregion DataLogger
}
