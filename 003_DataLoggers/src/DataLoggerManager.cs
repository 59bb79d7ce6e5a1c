/*
 * Reads a logger's ring buffer through IDataLoggerCom and raises events carrying decoded records.
 * Start reads the device's write index, turns it into a slot number in mIndex and calls
 * ReadTimeSpan, which scans forward to find the newest and oldest timestamps; Start reports them
 * through TimeSpanRead. Continue then walks backwards from the newest slot in chunks, sending
 * records no older than EndDate minus timespan through ReadData until it passes that limit or
 * comes round the ring. RealTimeSampling, polled once a second while Play is set, reads forward
 * from mIndex and reports records at least as new as EndDate. mIndex and EndDate are the state
 * these steps hand on, so Start must succeed before either of the others is used.
 */
using System;
using System.Threading;
using System.Collections.Generic;

namespace DataLoggers
{
    internal class DataLoggerManager
    {
        /// <summary>
        /// COMUNICATION marks a failed Com.Read. DATA marks an index off a record boundary, a
        /// failed time scan, or a buffer that did not parse.
        /// </summary>
        public enum ErrorCodes
        {
            NONE = 0x00,
            COMUNICATION = 0x01,
            DATA = 0x02
        };

        public class TimeSpanReadArguments
        {
            public ErrorCodes Error;
            public object Begin;
            public object End;
            /// <summary>
            /// Number of records in the ring: Size once writing has wrapped, otherwise the number
            /// of slots below the write index.
            /// </summary>
            public int Samples;

            public TimeSpanReadArguments(object begin, object end, int samples, ErrorCodes error)
            {
                Begin = begin;
                End = end;
                Error = error;
                Samples = samples;
            }
        }

        public delegate void TimeSpanReadDelegate(object sender, TimeSpanReadArguments e);
        public event TimeSpanReadDelegate TimeSpanRead;

        // Read
        public class ReadDataArguments
        {
            public ErrorCodes Error;
            public bool Complete;
            public bool RealTimeMode;
            public List<DataLogger.DataLoggerRecord> RecordList;

            public ReadDataArguments(List<DataLogger.DataLoggerRecord> recordList, bool complete, bool realtimemode, ErrorCodes error)
            {
                RealTimeMode = realtimemode;
                RecordList = recordList;
                Complete = complete;
                Error = error;
            }
        }

        public delegate void ReadDataDelegate(object sender, ReadDataArguments e);
        public event ReadDataDelegate ReadData;

        private DataLogger mDataLogger;
        private object BeginDate;
        private object EndDate;
        /// <summary>
        /// Slot number of the next record the logger will write. ReadTimeSpan and RealTimeSampling
        /// advance it past each newer record they find, so slot mIndex - 1, or Size - 1 when mIndex
        /// is 0, holds the newest known record.
        /// </summary>
        private int mIndex;
        public bool Play;
        private IDataLoggerCom Com;
        /// <summary>
        /// History length that Continue subtracts from EndDate. If it is left at zero, only records
        /// timed at EndDate or later pass Continue's filter.
        /// </summary>
        public TimeSpan timespan;

        public DataLoggerManager(IDataLoggerCom com, DataLogger datalogger)
        {
            mDataLogger = datalogger;
            Play = true;
            Com = com;
            mDataLogger.Filled = true;
        }

        public static void StartThread(object obj)
        {
            ((DataLoggerManager)obj).Start();
        }

        public static void ContinueThread(object obj)
        {
            ((DataLoggerManager)obj).Continue();
        }

        public static void RealTimeThread(object obj)
        {
            ((DataLoggerManager)obj).RealTimeSamplingThread();
        }

        /// <summary>
        /// Raises TimeSpanRead once when subscribed: COMUNICATION if the index read fails, DATA if
        /// the index is off a record boundary or ReadTimeSpan fails, and otherwise the span found.
        /// </summary>
        public void Start()
        {
            byte[] buffer;
            int Samples;

            //Leer inidice
            if (Com.Read(mDataLogger.PLCCode, mDataLogger.IndexAddress, 4, out buffer))
            {
                // The fourth byte is cleared so only the low three bytes form the address. For
                // example, with DataAddress 10 and RecordLen 13, a stored 530 gives offset 520 and
                // slot 40.
                buffer[3] = 0;
                mIndex = BitConverter.ToInt32(buffer, 0) - mDataLogger.DataAddress;

                if ((mIndex % mDataLogger.RecordLen) == 0)
                {
                    mIndex /= mDataLogger.RecordLen;

                    if (ReadTimeSpan(out BeginDate, out EndDate, out Samples))
                    {
                        if (TimeSpanRead != null)
                        {
                            TimeSpanRead(this,
                                new TimeSpanReadArguments(BeginDate, EndDate, Samples, ErrorCodes.NONE));
                        }

                        return;
                    }
                }

                if (TimeSpanRead != null)
                {
                    TimeSpanRead(this,
                        new TimeSpanReadArguments(null, null, 0, ErrorCodes.DATA));
                }
            }
            else
            {
                if (TimeSpanRead != null)
                {
                    TimeSpanRead(this,
                     new TimeSpanReadArguments(null, null, 0, ErrorCodes.COMUNICATION));
                }
            }
        }

        /// <summary>
        /// Each Com.Read fetches the contiguous slots from post_mIndex to post_mIndex_mark and
        /// never crosses the end of the ring. After a successful read the window moves down by
        /// bytes_per_request slots, or jumps to the top of the ring after the read that reached
        /// slot 0.
        /// </summary>
        public void Continue()
        {
            byte[] buffer;
            object t = TimeDifference(EndDate, timespan);     // Inicio de la captura siguiente

            bool complete = false;
            // Records per request: as many whole records as fit in 200 bytes, for example 15 when
            // RecordLen is 13.
            int bytes_per_request = 200 / mDataLogger.RecordLen;
            int post_mIndex_mark;
            int post_mIndex;
            int index_buffer;
            bool InTheMiddleOfBuffer = false;
            bool roundtrip = false;
            index_buffer = 0;

            if ((mIndex - 1) >= 0)
                post_mIndex_mark = mIndex - 1;
            else
                post_mIndex_mark = mDataLogger.Size - 1;

            // The first window spans bytes_per_request + 1 slots and later ones span
            // bytes_per_request. With mIndex 40 and 15 per request, the first read covers slots 24
            // to 39 and the next one 9 to 23.
            post_mIndex = post_mIndex_mark - bytes_per_request;

            while (!complete)
            {
                InTheMiddleOfBuffer = false;

                // Once the walk has wrapped, it stops when it comes down to mIndex, the oldest
                // slot of a full ring, and that last read starts at mIndex itself.
                if (roundtrip && post_mIndex <= mIndex)
                {
                    post_mIndex = mIndex;
                    complete = true;
                }

                // If the log has never wrapped, or the write index is slot 0 so the oldest record
                // is slot 0, no older slots lie below zero, so the walk clamps at slot 0 and ends.
                if ((!mDataLogger.Filled || mIndex == 0) && post_mIndex < 0)
                {
                    post_mIndex = 0;
                    if (post_mIndex_mark < 0)
                        post_mIndex_mark = post_mIndex + bytes_per_request - 1;
                    complete = true;
                }

                // In a full ring, a window that dips below 0 is cut at 0, and the part below is
                // kept in index_buffer as top slots. With Size 1000 and post_mIndex -6, slots 0 to
                // 8 are read now and 994 to 999 next. The clamp above runs first, so a ring that
                // is not full, or has mIndex 0, never wraps here.
                if (mDataLogger.Filled && post_mIndex < 0)
                {
                    index_buffer = mDataLogger.Size + post_mIndex;
                    post_mIndex = 0;
                    roundtrip = true;
                    InTheMiddleOfBuffer = true;
                }

                if (Com.Read(mDataLogger.PLCCode, mDataLogger.DataAddress + (post_mIndex * mDataLogger.RecordLen),
                    (post_mIndex_mark - post_mIndex + 1) * mDataLogger.RecordLen, out buffer))
                {
                    try
                    {
                        // ParseData throws on a timestamp TimeIsValid rejects, which lands in the
                        // catch below as a DATA error.
                        List<DataLogger.DataLoggerRecord> list = ParseData(buffer);
                        List<DataLogger.DataLoggerRecord> listrecord = new List<DataLogger.DataLoggerRecord>();
                        bool over_limit = false;
                        foreach (DataLogger.DataLoggerRecord record in list)
                        {
                            // Records at or after t are kept. Any older record means the history
                            // limit was reached, so this batch is the last.
                            if (CompareTime(record.Time, t) >= 0)
                            {
                                listrecord.Add(record);
                            }
                            else
                            {
                                over_limit = true;
                            }
                        }

                        if (over_limit)
                            complete = true;

                        // ParseData returns a window oldest first; reversing it makes each event
                        // run newest to oldest, like the walk itself.
                        listrecord.Reverse();
               
                        if (ReadData != null)
                        {
                            ReadData(this,
                                new ReadDataArguments(listrecord, complete, false, ErrorCodes.NONE));
                        }

                        if (!InTheMiddleOfBuffer)
                        {
                            post_mIndex -= bytes_per_request;
                            post_mIndex_mark = post_mIndex + bytes_per_request - 1;
                        }
                        else
                        {
                            post_mIndex = index_buffer;
                            post_mIndex_mark = mDataLogger.Size - 1;
                        }
                    }
                    catch
                    {
                        // A parse failure ends the walk with an empty DATA event; records sent in
                        // earlier events stand.
                        complete = true;

                        if (ReadData != null)
                        {
                            ReadData(this,
                                new ReadDataArguments(new List<DataLogger.DataLoggerRecord>(), true, false, ErrorCodes.DATA));
                        }
                    }
                            
                }
                else
                {
                    complete = true;

                    if (ReadData != null)
                    {
                        ReadData(this,
                            new ReadDataArguments(new List<DataLogger.DataLoggerRecord>(), true, false, ErrorCodes.COMUNICATION));
                    }
                }
            }
        }

        private void RealTimeSamplingThread()
        {
            while (true)
            {
                if (Play)
                    RealTimeSampling();

                Thread.Sleep(1000);
            }
        }

        /// <summary>
        /// Reads at most bytes_per_request slots starting at mIndex, cut at the last slot rather
        /// than wrapping. Records past the end of the ring are picked up on a later call, once
        /// mIndex has wrapped to 0.
        /// </summary>
        public void RealTimeSampling()
        {
            byte[] buffer, ParsedDataBuffer;
            int j = 0;
            bool hasNewData = false;
            int post_mIndex, post_mIndex_mark;
            int bytes_per_request = 200 / mDataLogger.RecordLen;

            post_mIndex = mIndex;
            post_mIndex_mark = Math.Min(mDataLogger.Size - 1, post_mIndex + bytes_per_request - 1);

            if (Com.Read(mDataLogger.PLCCode, (mDataLogger.DataAddress + (post_mIndex * mDataLogger.RecordLen)),
                    (post_mIndex_mark - post_mIndex + 1) * mDataLogger.RecordLen, out buffer))
            {
                List<DataLogger.DataLoggerRecord> list =
                    new List<DataLogger.DataLoggerRecord>();

                // ParsedDataBuffer starts zero-filled, so after the copied records ParseData meets
                // a zero type byte and stops.
                ParsedDataBuffer
                    = new byte[buffer.Length];

                // Records are accepted in order until an empty slot or one older than EndDate,
                // which in a full ring is the oldest record waiting to be overwritten. Equal times
                // pass, and each accepted record moves EndDate and mIndex forward.
                for (int i = 0; i < buffer.Length / mDataLogger.RecordLen; i++)
                {
                    if (buffer[i * mDataLogger.RecordLen] == 0)
                        break;

                    object t = GetTime(buffer, i * mDataLogger.RecordLen + 1);

                    if (CompareTime(t, EndDate) < 0)
                        break;

                    Array.Copy(buffer, i * mDataLogger.RecordLen, ParsedDataBuffer, j, mDataLogger.RecordLen);
                    j += mDataLogger.RecordLen;

                    hasNewData = true;

                    EndDate = t;

                    mIndex++;

                    if (mIndex == mDataLogger.Size)
                        mIndex = 0;
                }

                // Parse errors are dropped without an event, but mIndex and EndDate have already
                // moved past those records, so they are not read again.
                if (hasNewData)
                {
                    try
                    {
                        List<DataLogger.DataLoggerRecord> Records = ParseData(ParsedDataBuffer);

                        if (ReadData != null)
                        {
                            ReadData(this,
                                new ReadDataArguments(Records, false, true, ErrorCodes.NONE));
                        }
                    }
                    catch
                    {
                    }
                }
            }
        }

        /// <summary>
        /// Decodes consecutive records from the start of buffer. It stops at the first zero type
        /// byte or at the first record older than the one before it, so the result runs in
        /// non-decreasing time order. It throws ApplicationException on a timestamp TimeIsValid
        /// rejects. Non-SAMPLE records are kept with zeroed Values.
        /// </summary>
        public List<DataLogger.DataLoggerRecord> ParseData(byte[] buffer)
        {
            object PreviousRecordTime = null;
            List<DataLogger.DataLoggerRecord> Records = new List<DataLogger.DataLoggerRecord>();

            for (int i = 0; i < (buffer.Length / mDataLogger.RecordLen); i++)
            {
                if (buffer[i * mDataLogger.RecordLen] == 0x00) //No más registros
                    return Records;

                DataLogger.DataLoggerRecord Rec = new DataLogger.DataLoggerRecord(mDataLogger);
                Rec.Time = GetTime(buffer, (i * mDataLogger.RecordLen) + 1);

                if (!TimeIsValid(Rec.Time))
                    throw new ApplicationException();
                if (PreviousRecordTime != null && CompareTime(PreviousRecordTime, Rec.Time) > 0)
                    return Records;

                Rec.Type = (DataLogger.DataLoggerRecord.RecordTypes)buffer[i * mDataLogger.RecordLen];
                Records.Add(Rec);

                if (Rec.Type == DataLogger.DataLoggerRecord.RecordTypes.SAMPLE)
                {
                    int k = mDataLogger.RecordLen - 1; //Desde el final del registro
                    byte[] Var;

                    // Fields are packed back to front: the last field ends at the record's last
                    // byte, and k moves down past each one. With RecordLen 13 and fields SHORT,
                    // SHORT, BOOL, BOOL after time and type, the BOOLs are bytes 12 and 11 and the
                    // SHORTs are bytes 9-10 and 7-8.
                    for (int j = Rec.Values.Length - 1; j >= 0; j--)
                    {
                        // A name that matches no case leaves its value at 0 and does not move k.
                        switch (mDataLogger.Fields[j + 2])  // Saltamos Timestamp y Tipo
                        {
                            case "BOOL":
                                if (buffer[i * mDataLogger.RecordLen + k] == 0x00)
                                    Rec.Values[j] = 0;
                                else
                                    Rec.Values[j] = 1;
                                k--;
                                break;
                            case "BYTE":
                                Rec.Values[j] = buffer[i * mDataLogger.RecordLen + k];
                                k--;
                                break;
                            case "SBYTE":
                            case "SIGNED_BYTE":
                                Rec.Values[j] = (SByte)buffer[i * mDataLogger.RecordLen + k];
                                k--;
                                break;
                            case "SHORT":
                                // Multi-byte fields end at k, so they start at k minus their size
                                // plus one, and BitConverter reads them low byte first on a
                                // little-endian host.
                                Rec.Values[j] = BitConverter.ToInt16(buffer, i * mDataLogger.RecordLen + k - 1);
                                k -= 2;
                                break;
                            case "USHORT":
                            case "UNSIGNED_SHORT":
                                Rec.Values[j] = BitConverter.ToUInt16(buffer, i * mDataLogger.RecordLen + k - 1);
                                k -= 2;
                                break;
                            // INT uses three data bytes, sign-extended from bit 7 of the top byte.
                            // For example, bytes 00 00 80 decode to -8388608.
                            case "INT":
                                Var = new byte[4];
                                Var[0] = buffer[i * mDataLogger.RecordLen + k - 2];
                                Var[1] = buffer[i * mDataLogger.RecordLen + k - 1];
                                Var[2] = buffer[i * mDataLogger.RecordLen + k];
                                if ((Var[2] & 0x80) != 0)
                                    Var[3] = 0xFF;
                                else
                                    Var[3] = 0x00;
                                Rec.Values[j] = BitConverter.ToInt32(Var, 0);
                                k -= 3;
                                break;
                            case "UINT":
                            case "UNSIGNED_INT":
                                Var = new byte[4];
                                Var[0] = buffer[i * mDataLogger.RecordLen + k - 2];
                                Var[1] = buffer[i * mDataLogger.RecordLen + k - 1];
                                Var[2] = buffer[i * mDataLogger.RecordLen + k];
                                Var[3] = 0x00;
                                Rec.Values[j] = BitConverter.ToInt32(Var, 0);
                                k -= 3;
                                break;
                            case "LONG":
                                Rec.Values[j] = BitConverter.ToInt32(buffer, i * mDataLogger.RecordLen + k - 3);
                                k -= 4;
                                break;
                            case "ULONG":
                            case "UNSIGNED_LONG":
                                Rec.Values[j] = BitConverter.ToUInt32(buffer, i * mDataLogger.RecordLen + k - 3);
                                k -= 4;
                                break;
                        }
                    }
                }
                else
                {
                    System.Console.WriteLine("c2");
                }
                PreviousRecordTime = Rec.Time;
            }

            return Records;
        }

        /// <summary>
        /// Reads forward from the newest slot known from the index, over SamplesSamplingTime()
        /// further slots, to catch records written after the index was read. Each later record that
        /// is not older moves EndDate and mIndex forward. The first older record is the oldest in
        /// the ring; it becomes BeginDate and the method returns true. An empty slot instead means
        /// writing never wrapped. The method returns false on a failed read, on an invalid time, or
        /// when the window holds no older record.
        /// </summary>
        public bool ReadTimeSpan(out object BeginDate, out object EndDate, out int Samples)
        {
            int post_mIndex, post_mIndex_mark;
            byte[] buffer = null;

            Samples = mDataLogger.Size;
            BeginDate = DateTime.MinValue;
            EndDate = DateTime.MinValue;
            if ((mIndex - 1) >= 0)
                post_mIndex = mIndex - 1;
            else
                post_mIndex = mDataLogger.Size - 1;

            // With mIndex 995, Size 1000 and 15 samples, post_mIndex is 994 and the mark is 10.
            // The else branch then reads slots 994-999 and 0-10 and joins them in ring order.
            post_mIndex_mark = AddIndex(SamplesSamplingTime());

            if (post_mIndex_mark >= post_mIndex)
            {
                if (!Com.Read(mDataLogger.PLCCode, mDataLogger.DataAddress + post_mIndex * mDataLogger.RecordLen,
                            (post_mIndex_mark - post_mIndex + 1) * mDataLogger.RecordLen, out buffer))
                {
                    return false;
                }
            }
            else
            {
                byte[] buffer1, buffer2;
                if (Com.Read(mDataLogger.PLCCode, mDataLogger.DataAddress + post_mIndex * mDataLogger.RecordLen,
                   (mDataLogger.Size - 1 - post_mIndex + 1) * mDataLogger.RecordLen, out buffer1))
                {
                    if (Com.Read(mDataLogger.PLCCode, mDataLogger.DataAddress,
                       (post_mIndex_mark + 1) * mDataLogger.RecordLen, out buffer2))
                    {
                        buffer = new byte[buffer1.Length + buffer2.Length];
                        Array.Copy(buffer1, 0, buffer, 0, buffer1.Length);
                        Array.Copy(buffer2, 0, buffer, buffer1.Length, buffer2.Length);
                    }
                    else
                    {
                        return false;
                    }
                }
                else
                {
                    return false;
                }
            }

            // The newest known record seeds EndDate. From here, buffer record j stands for ring
            // slot post_mIndex + j, wrapped at Size.
            EndDate = GetTime(buffer, 1);
            if (!TimeIsValid(EndDate))
                return false;

            object BaseDate = null;

            for (int j = 1; j < buffer.Length / mDataLogger.RecordLen; ++j)
            {
                // Samples still equal to Size means this branch has not run yet. The records then
                // occupy slots 0 to mIndex - 1, so Samples becomes mIndex and BeginDate comes from
                // slot 0.
                if (Samples == mDataLogger.Size && buffer[j * mDataLogger.RecordLen] == 0x00)
                {
                    Samples = mIndex;
                    mDataLogger.Filled = false;

                    byte[] b;
                    if (Com.Read(mDataLogger.PLCCode, mDataLogger.DataAddress, mDataLogger.RecordLen, out b))
                    {
                        BeginDate = GetTime(b, 1);
                        if (!TimeIsValid(BeginDate))
                            return false;

                        return true;
                    }
                }

                BaseDate = GetTime(buffer, j * mDataLogger.RecordLen + 1);

                if (CompareTime(BaseDate, EndDate) >= 0)
                {
                    EndDate = BaseDate;
                    mIndex++;
                    if (mIndex == mDataLogger.Size)
                        mIndex = 0;
                }
                else
                {
                    BeginDate = BaseDate;
                    if (!TimeIsValid(BeginDate))
                        return false;

                    return true;
                }
            }
            if (!TimeIsValid(BeginDate))
                return false;

            if (!TimeIsValid(EndDate))
                return false;

            return false;
        }

        // Funciones auxiliares

        // Operaciones con el tiempo entre dos marcas de tiempo
        public static double TimeDifference(object obj1, object obj2)
        {
            // Gives milliseconds between two DateTimes, a plain difference between two Int32
            // times, and 0 for any other pair.
            if (obj1 is DateTime && obj2 is DateTime)
            {
                return (((DateTime)obj1).Subtract((DateTime)obj2)).TotalMilliseconds;
            }
            else if (obj1 is Int32 && obj2 is Int32)
            {
                return ((Int32)obj1) - ((Int32)obj2);
            }
            return 0;
        }

        // Operaciones con el tiempo empleado entre dos marcas de tiempo
        public static object TimeDifference(object obj, TimeSpan timespan)
        {
            // Moves a time back by timespan. Int32 times lose the whole milliseconds and stop at
            // 0: 5000 less two seconds gives 3000, and 1000 less two seconds gives 0. A value that
            // is neither DateTime nor Int32 makes the cast throw.
            if (obj is DateTime)
            {
                return ((DateTime)obj).Subtract(timespan);
            }
            else
            {
                return (Int32)Math.Max(0, ((Int32)obj) - timespan.TotalMilliseconds);
            }
        }

        /// <summary>
        /// DateTime.MinValue is what GetDateTime returns on bad bytes and what ReadTimeSpan starts
        /// from, so it counts as no time. Int32 times from GetIntTime are never negative, so they
        /// pass.
        /// </summary>
        public bool TimeIsValid(object obj)
        {
            if (obj is DateTime)
            {
                return ((DateTime)obj) != DateTime.MinValue;
            }
            else
            {
                return ((Int32)obj) >= 0;
            }
        }

        /// <summary>
        /// Mixed or other types compare as equal, so such records pass every &gt;= 0 test.
        /// </summary>
        public int CompareTime(object obj1, object obj2)
        {
            if (obj1 is DateTime && obj2 is DateTime)
            {
                return DateTime.Compare((DateTime)obj1, (DateTime)obj2);
            }
            else if (obj1 is Int32 && obj2 is Int32)
            {
                if (((Int32)obj1) > ((Int32)obj2))
                    return 1;

                if (((Int32)obj1) == ((Int32)obj2))
                    return 0;

                if (((Int32)obj1) < ((Int32)obj2))
                    return -1;
            }

            return 0;
        }

        /// <summary>
        /// index is one past the record's type byte.
        /// </summary>
        public object GetTime(byte[] buffer, int index)
        {
            if (mDataLogger.HasDateTimeField)
                return GetDateTime(buffer, index);
            else
                return GetIntTime(buffer, index);
        }

        /// <summary>
        /// The bytes from index hold second, minute, hour, day, month and year minus 2000. A
        /// combination DateTime rejects, such as month 0 from an empty slot, yields
        /// DateTime.MinValue.
        /// </summary>
        public DateTime GetDateTime(byte[] buffer, int index)
        {
            DateTime t = DateTime.MinValue;

            try
            {
                t = new DateTime(
                    2000 + buffer[index + 5],
                    buffer[index + 4],
                    buffer[index + 3],
                    buffer[index + 2],
                    buffer[index + 1],
                    buffer[index + 0]);
            }
            catch
            {
                t = DateTime.MinValue;
            }

            return t;
        }

        /// <summary>
        /// Bytes index to index + 2 form the value low byte first under a zero top byte, giving 0
        /// to 16777215 on a little-endian host.
        /// </summary>
        public Int32 GetIntTime(byte[] buffer, int index)
        {
            byte[] b = new byte[4];
            b[0] = buffer[index + 0];
            b[1] = buffer[index + 1];
            b[2] = buffer[index + 2];
            b[3] = 0;
            return BitConverter.ToInt32(b, 0);
        }

        /// <summary>
        /// Wraps past the end only once, so mIndex + addend must stay below 2 * Size.
        /// </summary>
        public int AddIndex(int addend)
        {
            int pre_mIndex;
            pre_mIndex = mIndex;

            pre_mIndex += addend;
            if (pre_mIndex >= mDataLogger.Size)
                pre_mIndex -= mDataLogger.Size;

            return pre_mIndex;
        }

        /// <summary>
        /// Number of slots ReadTimeSpan's forward scan covers: 20000 / SamplingTime, at most Size,
        /// then cut to what fits in 200 bytes. SamplingTime 500 with RecordLen 13 gives 40, cut to
        /// 15. SamplingTime 0 throws DivideByZeroException.
        /// </summary>
        public int SamplesSamplingTime()
        {
            int samples_sampling_time = Math.Min(20000 / mDataLogger.SamplingTime, mDataLogger.Size);

            if (samples_sampling_time * mDataLogger.RecordLen > 200)
                samples_sampling_time = 200 / mDataLogger.RecordLen;

            return samples_sampling_time;
        }
    }
}
