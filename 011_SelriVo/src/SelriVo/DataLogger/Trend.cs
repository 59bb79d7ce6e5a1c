/*
 * Keeps one time-series table per trend in the engine's shared database and reads it back as
 * TrendSample arrays. Readings pass through CheckStoreSample into AddSample's in-memory queue.
 * When the queue fills, Syncronize writes the queued samples as one row each or as one averaged
 * row, depending on CacheMode, and trims the table once it grows past MaxSamples. Init must run
 * first: it sets the table name, counts the rows, rebuilds the table if its column layout changed,
 * and seeds the change-detection state. Read methods add computed trend-line values after the
 * stored columns, and Aggregate resamples a result into time buckets.
 */
using System;
using System.Collections.Generic;
using System.Data;
// Jet can't be opened under Mono: the trends run on an SQLite file through Mono.Data.Sqlite, their
// Jet SQL passed through JetSql; its counts come back as Int64, hence Convert.ToInt32.
using OleDbConnection = Mono.Data.Sqlite.SqliteConnection;
using OleDbDataAdapter = Mono.Data.Sqlite.SqliteDataAdapter;
using OleDbCommand = Mono.Data.Sqlite.SqliteCommand;
using OleDbCommandBuilder = Mono.Data.Sqlite.SqliteCommandBuilder;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows;
using System.Xml.Serialization;
using Scada.Server.NameSpace;
using SelriVo.IO.OPCNet;

namespace SelriVo.DataLogger {
  // Classe base della logica degli Storici
  public class Trend : ICloneable {
    /// <summary>
    /// Selects how Aggregate sizes its buckets: None keeps the caller's seconds, Monthly uses 86400
    /// times the days in the bucket's month, and Hour uses 3600.
    /// </summary>
    public enum AggregationIntevalType {
      None,
      Monthly,
      Hour
    }
    /// <summary>
    /// Payload of DBUpdateCompleted: the outcome flag and the samples that were written.
    /// </summary>
    public class DBUpdateCompletedDelegateEventArgs : EventArgs {
      public List<TrendSample> Samples = null;
      public bool Result = true;
      internal DBUpdateCompletedDelegateEventArgs(bool result, List<TrendSample> samples) {
        Result = result;
        Samples = samples;
      }
    }

    /// <summary>
    /// Syncronize fires DBUpdateCompleted with BeginInvoke and does not wait for it. In Normal mode
    /// the handlers receive the samples just written; in the averaged modes they receive an empty
    /// list.
    /// </summary>
    public delegate void DBUpdateCompletedDelegate(Object sender, DBUpdateCompletedDelegateEventArgs e);
    public event DBUpdateCompletedDelegate DBUpdateCompleted;
    public string Name { get; set; }
    public string Description { get; set; }
    public int MaxShowTracks { get; set; }
    /// <summary>
    /// The item attributes let the list hold any of the four column subclasses, so configuration
    /// loading and Clone keep each column's concrete type.
    /// </summary>
    [XmlArray("Columns"), XmlArrayItem("TrendColumn", typeof(TrendColumn)), XmlArrayItem("TrendDDCColumn", typeof(TrendDDCColumn)), XmlArrayItem("TrendHistorianColumn", typeof(TrendHistorianColumn)), XmlArrayItem("TrendHistorianDBColumn", typeof(TrendHistorianDBColumn))]
    public List<TrendColumnBase> Columns { get; set; }
    /// <summary>
    /// These columns are computed and never stored. Every read appends their values after the
    /// stored columns, so result arrays have Columns.Count plus TrendLineColumns.Count entries.
    /// </summary>
    [XmlArray("TrendLineColumns"), XmlArrayItem("TrendColumnMonthLine", typeof(TrendColumnMonthLine))]
    public List<TrendColumnRefLine> TrendLineColumns { get; set; }
    /// <summary>
    /// Target row count for the table. Syncronize trims back to this value only after the count
    /// passes 1.2 times it.
    /// </summary>
    public int MaxSamples { get; set; }
    /// <summary>
    /// Queue length that makes AddSample flush. With 10, the tenth queued sample triggers
    /// Syncronize.
    /// </summary>
    public int CacheSize { get; set; }
    /// <summary>
    /// Compared in IsTimeToSample against elapsed milliseconds.
    /// </summary>
    public int SampleTime { get; set; }
    public bool Pause { get; set; }
    /// <summary>
    /// Chooses the flush strategy in Syncronize. Any value other than Normal, Average and AverageN
    /// writes nothing, yet Syncronize still reports success, so AddSample then empties the queue.
    /// </summary>
    public CacheMode CacheMode { get; set; }
    /// <summary>
    /// Used only by the AverageN flush, which rounds the stored timestamp to the nearest hour or
    /// minute.
    /// </summary>
    public TimeStoreMode TimeStoreMode { get; set; }
    public bool Modify { get; set; }
    public string PermittedAggregation { get; set; }
    /// <summary>
    /// When set, AddSample drops any reading that has at least one non-good quality.
    /// </summary>
    public bool QualitiesAllGood { get; set; }
    protected DateTime m_beginsampletime = DateTime.MinValue;


    public TrendAggregationType QueryAggregationDefault;
    public TrendQueryType QueryTypeDefault;
    /// <summary>
    /// Holds the parent ID passed to Init.
    /// </summary>
    public string TrendID { get => m_trendID; }
    public string m_trendID;



    // Costruttore
    public Trend() {
      m_beginsampletime = DateTime.MinValue;
      CacheSize = 10;
      MaxSamples = 100;
      Name = "";
      Description = "";
      PermittedAggregation = "";
      Pause = false;
      MaxShowTracks = 4;
      CacheMode = CacheMode.Normal;
      TimeStoreMode = TimeStoreMode.Normal;
      // Init replaces this with ParentID_Name before any database access.
      m_tablename = "TableProva";
      m_cache = new Queue<TrendSample>();
      // Starting from now makes IsTimeToSample wait one full SampleTime before the first sample.
      m_LastSampleTimeStamp = DateTime.Now;
      QueryAggregationDefault = TrendAggregationType.Normal;
      QueryTypeDefault = TrendQueryType.Interval;
      Columns = new List<TrendColumnBase>();
      TrendLineColumns = new List<TrendColumnRefLine>();
    }

    /// <summary>
    /// Returns the row count and the oldest and newest timestamps, each from its own query. It
    /// takes no lock, unlike the writers. Any exception leaves the values set so far, so an empty
    /// or missing table gives zero records and MinValue for both dates.
    /// </summary>
    public virtual void GetStatsNotLocked(out DateTime startdate, out DateTime enddate, out int records) {
      startdate = DateTime.MinValue;
      enddate = DateTime.MinValue;
      records = 0;
      try {
        OleDbCommand cmd = new OleDbCommand();
        cmd.Connection = Engine.DBConnection;
        string cmdstr = "SELECT COUNT(*) FROM " + m_tablename;
        cmd.CommandText = Scada.Server.Logs.JetSql.ToSqlite(cmdstr);
        records = Convert.ToInt32(cmd.ExecuteScalar());
        cmdstr = "SELECT TOP 1 * FROM " + m_tablename + " ORDER BY [TimeStamp]";
        cmd.CommandText = Scada.Server.Logs.JetSql.ToSqlite(cmdstr);
        OleDbDataAdapter da = new OleDbDataAdapter(Scada.Server.Logs.JetSql.ToSqlite(cmdstr), Engine.DBConnection);
        DataSet ds = new DataSet(m_tablename);
        da.Fill(ds, m_tablename);
        if (ds.Tables[m_tablename].Rows.Count > 0) {
          DataRow dr = ds.Tables[m_tablename].Rows[0];
          startdate = (DateTime)dr["Timestamp"];
          // The newest row is read only when the oldest query returned a row, so Rows[0] exists
          // here.
          cmdstr = "SELECT TOP 1 * FROM " + m_tablename + " ORDER BY [TimeStamp] DESC";
          cmd.CommandText = Scada.Server.Logs.JetSql.ToSqlite(cmdstr);
          da = new OleDbDataAdapter(Scada.Server.Logs.JetSql.ToSqlite(cmdstr), Engine.DBConnection);
          ds = new DataSet(m_tablename);
          da.Fill(ds, m_tablename);
          dr = ds.Tables[m_tablename].Rows[0];
          enddate = (DateTime)dr["Timestamp"];
        }
      } catch { }
    }

    /// <summary>
    /// Deletes rows whose timestamp equals the given time at whole-second resolution, the same
    /// resolution the inserts use. The queue is left untouched. An exception gives false.
    /// </summary>
    public bool RemoveSample(DateTime timestamp) {
      lock (Engine.DBSyncro) {
        try {
          OleDbCommand cmd = new OleDbCommand();
          cmd.Connection = Engine.DBConnection;
          string cmdstr = string.Format("DELETE * FROM [{0}] WHERE (Timestamp={1})  ", m_tablename, DateForSQL(timestamp));
          cmd.CommandText = Scada.Server.Logs.JetSql.ToSqlite(cmdstr);
          cmd.ExecuteNonQuery();
        } catch {
          return false;
        }
      }
      return true;
    }



    /// <summary>
    /// Takes copies of the arrays so the caller can reuse its buffers. TTS records how many
    /// milliseconds old the reading was when queued.
    /// </summary>
    public bool AddSample(DateTime sample, double[] values, Quality[] qualities) {
      lock (m_cache) {
        TrendSample ts;
        ts.TimeStamp = sample;
        ts.Values = (double[])values.Clone();
        ts.Qualities = (Quality[])qualities.Clone(); ;
        ts.TTS = DateTime.Now.Subtract(sample).TotalMilliseconds;
        // The quality check comes before the enqueue, so a rejected reading never reaches the
        // queue.
        if (QualitiesAllGood) {
          foreach (Quality q in ts.Qualities) {
            if (!OPCNetItem.QualityIsGood(q)) { return false; }
          }
        }
        m_cache.Enqueue(ts);
        // The flush runs synchronously while m_cache is locked, and Syncronize then takes
        // Engine.DBSyncro. Other paths that need both locks must take them in this order. A failed
        // flush keeps the queue, so the next AddSample retries with all the samples still pending.
        if (m_cache.Count >= CacheSize) {
          if (Syncronize()) {
            m_cache.Clear();
          } else {
            Console.WriteLine("Trend Cache Error!!!");
          }
        }
        return true;
      }
    }

    /// <summary>
    /// Writes one row at once, bypassing the queue, with TTS 0. It updates ActualDBSize but does
    /// not trim the table or raise DBUpdateCompleted. Arrays shorter than Columns.Count throw
    /// inside the try, and the method returns false.
    /// </summary>
    public bool AddRecord(DateTime sample, double[] values, Quality[] qualities) {
      lock (Engine.DBSyncro) {
        try {
          OleDbCommand cmd = new OleDbCommand();
          cmd.Connection = Engine.DBConnection;
          List<TrendSample> cachetodel = new List<TrendSample>();
          int cachecount = m_cache.Count;
          TrendSample ts;
          ts.TimeStamp = sample;
          ts.Values = (double[])values.Clone();
          ts.Qualities = (Quality[])qualities.Clone(); ;
          ts.TTS = 0;
          string cmdstr = "INSERT INTO [" + m_tablename + "] ([Timestamp]";
          for (int i = 0; i < Columns.Count; i++) {
            cmdstr += string.Format(",[V{0}],[Q{0}]", i);
          }
          cmdstr += ",[TTS]) VALUES (";
          // The timestamp is written as an invariant-culture date between # marks, the Jet date
          // literal that JetSql.ToSqlite rewrites for SQLite.
          cmdstr += "#" + ts.TimeStamp.ToString(DateTimeFormatInfo.InvariantInfo) + "#";
          for (int i = 0; i < Columns.Count; i++) {
            cmdstr += "," + ts.Values[i].ToString(NumberFormatInfo.InvariantInfo);
            cmdstr += "," + ((short)ts.Qualities[i]).ToString();
          }
          cmdstr += "," + ((int)ts.TTS).ToString();
          cmdstr += ")";
          cmd.CommandText = Scada.Server.Logs.JetSql.ToSqlite(cmdstr);
          cmd.ExecuteNonQuery();
          ActualDBSize++;
          return true;
        }
        catch {
          return false;
        }
      }
    }



    private delegate bool SyncroDelegate();
    /// <summary>
    /// Completion callback for an asynchronous flush. AsyncState must be the SyncroDelegate that
    /// was started; the queue is emptied only if that flush returned true.
    /// </summary>
    public void SyncronizeEnd(IAsyncResult res) {
      if ((res.AsyncState as SyncroDelegate).EndInvoke(res)) {
        m_cache.Clear();
      }
    }

    /// <summary>
    /// Empties both the table and the queue and resets the in-memory row count. Setting the last
    /// sample time to now makes the next sample wait a full SampleTime.
    /// </summary>
    public virtual bool Clear() {
      lock (Engine.DBSyncro) {
        try {
          OleDbCommand cmd = new OleDbCommand();
          cmd.Connection = Engine.DBConnection;
          string cmdstr = string.Format("DELETE * FROM [{0}]", m_tablename);
          cmd.CommandText = Scada.Server.Logs.JetSql.ToSqlite(cmdstr);
          cmd.ExecuteNonQuery();
          m_cache.Clear();
          ActualDBSize = 0;
          m_LastSampleTimeStamp = DateTime.Now;
        } catch {
          return false;
        }
      }
      return true;
    }



    /// <summary>
    /// Flushes the queue under Engine.DBSyncro. The count is taken once at the start, so the number
    /// of samples processed is fixed for this call. An empty queue makes Peek throw in each
    /// flushing mode, and the method returns false.
    /// </summary>
    public bool Syncronize() {
      lock (Engine.DBSyncro) {
        try {
          OleDbCommand cmd = new OleDbCommand();
          cmd.Connection = Engine.DBConnection;
          List<TrendSample> cachetodel = new List<TrendSample>();
          int cachecount = m_cache.Count;
          if (CacheMode == CacheMode.Normal) {
            for (int i = 0; i < cachecount; i++) {
              // Each sample is peeked, inserted and only then dequeued. If an insert fails, that
              // sample and every later one stay queued; the ones already written are gone from the
              // queue.
              TrendSample ts = m_cache.Peek();
              cachetodel.Add(ts);
              string cmdstr = "INSERT INTO [" + m_tablename + "] ([Timestamp]";
              for (int v = 0; v < Columns.Count; v++) {
                cmdstr += string.Format(",[V{0}],[Q{0}]", v);
              }
              cmdstr += ",[TTS]) VALUES (";
              cmdstr += "#" + ts.TimeStamp.ToString(DateTimeFormatInfo.InvariantInfo) + "#";
              for (int v = 0; v < Columns.Count; v++) {
                cmdstr += "," + ts.Values[v].ToString(NumberFormatInfo.InvariantInfo);
                cmdstr += "," + ((short)ts.Qualities[v]).ToString();
              }
              cmdstr += "," + ((int)ts.TTS).ToString();
              cmdstr += ")";
              cmd.CommandText = Scada.Server.Logs.JetSql.ToSqlite(cmdstr);
              cmd.ExecuteNonQuery();
              ts = m_cache.Dequeue();
              m_LastRecSampleTimeStamp = ts.TimeStamp;
              ActualDBSize++;
            }
          } else if (CacheMode == CacheMode.Average) {
            // Average mode stores a time-weighted mean: each value is weighted by the seconds
            // since the previous sample, so the first sample has weight zero. Example: values 10,
            // 20 and 30 at 0 s, 5 s and 10 s give 10·0 + 20·5 + 30·5 = 250, and 250 divided by 10
            // s gives 25.
            double[] val2 = new double[Columns.Count];
            Quality[] qua2 = new Quality[Columns.Count];
            for (int v = 0; v < Columns.Count; v++) {
              qua2[v] = Quality.Good;
            }
            TrendSample ts = m_cache.Peek();
            DateTime dt = ts.TimeStamp;
            DateTime prev = dt;
            for (int i = 0; i < cachecount; i++) {
              ts = m_cache.Dequeue();
              TimeSpan ts2 = TimeSpan.FromSeconds(ts.TimeStamp.Subtract(prev).TotalSeconds);
              for (int v = 0; v < Columns.Count; v++) {
                // Each column's quality starts as Good and follows each sample's quality until one
                // is not good; from then on that first non-good quality stays.
                if (OPCNetItem.QualityIsGood(qua2[v])) {
                  qua2[v] = ts.Qualities[v];
                }
                if (OPCNetItem.QualityIsGood(ts.Qualities[v])) {
                  val2[v] += ts.Values[v] * ts2.TotalSeconds;
                }
              }
              prev = ts.TimeStamp;
            }
            for (int v = 0; v < Columns.Count; v++) {
              if (!OPCNetItem.QualityIsGood(qua2[v])) {
                val2[v] = 0;
              }
            }
            // The span from the first to the last sample is the divisor, and it is also stored in
            // the TTS column. The row takes the first sample's timestamp.
            double totage = prev.Subtract(dt).TotalSeconds;
            for (int v = 0; v < Columns.Count; v++) {
              if (OPCNetItem.QualityIsGood(qua2[v])) {
                val2[v] = val2[v] / totage;
              }
            }

            string cmdstr = "INSERT INTO [" + m_tablename + "] ([Timestamp]";
            for (int v = 0; v < Columns.Count; v++) {
              cmdstr += string.Format(",[V{0}],[Q{0}]", v);
            }
            cmdstr += ",[TTS]) VALUES (";
            cmdstr += "#" + dt.ToString(DateTimeFormatInfo.InvariantInfo) + "#";
            for (int v = 0; v < Columns.Count; v++) {
              cmdstr += "," + val2[v].ToString(NumberFormatInfo.InvariantInfo);
              cmdstr += "," + ((short)qua2[v]).ToString();
            }
            cmdstr += "," + ((int)totage).ToString();
            cmdstr += ")";
            cmd.CommandText = Scada.Server.Logs.JetSql.ToSqlite(cmdstr);
            cmd.ExecuteNonQuery();
            m_LastRecSampleTimeStamp = dt;
            ActualDBSize++;
          } else if (CacheMode == CacheMode.AverageN) {
            // AverageN stores the plain mean of the good readings for each column. A column with
            // at least one good reading is stored as Good; a column with none is stored as Bad
            // with value 0.
            TrendSample ts = m_cache.Peek();
            DateTime dt = ts.TimeStamp;
            double[] val2 = new double[Columns.Count];
            bool[] avail = new bool[Columns.Count];
            int[] val2count = new int[Columns.Count];
            Quality[] qua2 = new Quality[Columns.Count];
            for (int i = 0; i < Columns.Count; i++) {
              avail[i] = false;
              val2[i] = 0;
              val2count[i] = 0;
            }
            for (int i = 0; i < cachecount; i++) {
              ts = m_cache.Dequeue();
              for (int v = 0; v < Columns.Count; v++) {
                if (OPCNetItem.QualityIsGood(ts.Qualities[v])) {
                  avail[v] = true;
                  val2[v] += ts.Values[v];
                  val2count[v]++;
                }
              }
            }
            for (int v = 0; v < Columns.Count; v++) {
              if (avail[v]) {
                qua2[v] = Quality.Good;
                val2[v] = val2[v] / val2count[v];
              } else {
                qua2[v] = Quality.Bad;
              }
            }
            // Rounds half up. With ApproxToHour, 10:29:59 becomes 10:00:00 and 10:30:00 becomes
            // 11:00:00. ApproxToMinute does the same on the seconds.
            if (TimeStoreMode == TimeStoreMode.ApproxToHour) {
              if (dt.Minute >= 30) {
                dt = dt.AddHours(1);
              }
              dt = new DateTime(dt.Year, dt.Month, dt.Day, dt.Hour, 0, 0);
            } else if (TimeStoreMode == TimeStoreMode.ApproxToMinute) {
              if (dt.Second >= 30) {
                dt = dt.AddMinutes(1);
              }
              dt = new DateTime(dt.Year, dt.Month, dt.Day, dt.Hour, dt.Minute, 0);
            }


            string cmdstr = "INSERT INTO [" + m_tablename + "] ([Timestamp]";
            for (int v = 0; v < Columns.Count; v++) {
              cmdstr += string.Format(",[V{0}],[Q{0}]", v);
            }
            cmdstr += ",[TTS]) VALUES (";
            cmdstr += "#" + dt.ToString(DateTimeFormatInfo.InvariantInfo) + "#";
            for (int v = 0; v < Columns.Count; v++) {
              cmdstr += "," + val2[v].ToString(NumberFormatInfo.InvariantInfo);
              cmdstr += "," + ((short)qua2[v]).ToString();
            }
            cmdstr += "," + 0.ToString();
            cmdstr += ")";
            cmd.CommandText = Scada.Server.Logs.JetSql.ToSqlite(cmdstr);
            cmd.ExecuteNonQuery();
            m_LastRecSampleTimeStamp = dt;
            ActualDBSize++;
          } else {
            return true; //nothing to sincronize
          }
          //Send Notify(s)
          if (DBUpdateCompleted != null) {
            DBUpdateCompletedDelegateEventArgs args = new DBUpdateCompletedDelegateEventArgs(true, cachetodel);
            DBUpdateCompleted.BeginInvoke(this, args, null, null);
          }
          //Check Db size
          if (ActualDBSize > MaxSamples * 1.2) {
            int todelete = ActualDBSize - MaxSamples;
            string cmdstr = string.Format("DELETE * FROM [{1}] WHERE Count IN (SELECT TOP {0} X.Count FROM {1} AS X ORDER BY [Timestamp])", todelete, m_tablename);
            cmd.CommandText = Scada.Server.Logs.JetSql.ToSqlite(cmdstr);
            cmd.ExecuteNonQuery();
            ActualDBSize -= todelete;
          }
        }
        catch (Exception) {
          return false;
        }
      }
      return true;
    }



    /// <summary>
    /// Returns at most maxrecords rows in ascending time order, so the earliest rows in the range
    /// are kept. The range is inclusive at both ends, with whole-second bounds. The Quality fields
    /// are unboxed as int and then narrowed, because unboxing needs the exact stored type.
    /// </summary>
    public virtual TrendSample[] GetInterval(DateTime date0, DateTime date1, int maxrecords, int[] columnsfilter) {
      if (columnsfilter == null || columnsfilter.Length == 0) {
        OleDbDataAdapter da = new OleDbDataAdapter(Scada.Server.Logs.JetSql.ToSqlite(string.Format("SELECT TOP {0} * FROM {1} WHERE (Timestamp>={2} AND Timestamp<={3}) ORDER BY {1}.Timestamp", maxrecords, m_tablename, DateForSQL(date0), DateForSQL(date1))), Engine.DBConnection);
        DataSet ds = new DataSet(m_tablename);
        da.Fill(ds, m_tablename);
        TrendSample[] retval = new TrendSample[ds.Tables[m_tablename].Rows.Count];
        int ri = 0;
        foreach (DataRow dr in ds.Tables[m_tablename].Rows) {
          TrendSample ts = new TrendSample();
          ts.Values = new double[Columns.Count + TrendLineColumns.Count];
          ts.Qualities = new Quality[Columns.Count + TrendLineColumns.Count];
          ts.TimeStamp = (DateTime)dr["Timestamp"];
          for (int j = 0; j < Columns.Count; j++) {
            ts.Values[j] = (double)dr["V" + j.ToString()];
            ts.Qualities[j] = (Quality)(short)(int)dr["Q" + j.ToString()];
          }
          for (int tl = 0; tl < TrendLineColumns.Count; tl++) {
            Quality q;
            ts.Values[Columns.Count + tl] = TrendLineColumns[tl].GetValue(ts.TimeStamp, out q);
            ts.Qualities[Columns.Count + tl] = q;
          }
          retval[ri] = ts;
          ri++;
        }
        return retval;
      } else {
        // The filter uses 1-based column numbers. The SELECT list follows the order of Columns,
        // but the output follows the order of columnsfilter. For example, {3,1} selects
        // V0,Q0,V2,Q2, and then Values[0] comes from V2 and Values[1] from V0.
        string filter = "Timestamp,";
        int i = 1;
        foreach (TrendColumnBase col in Columns) {
          if (columnsfilter.Contains(i)) {
            filter += "V" + (i - 1).ToString() + ",Q" + (i - 1).ToString() + ",";
          }
          i++;
        }
        if (filter.EndsWith(",")) { filter = filter.Substring(0, filter.Length - 1); }
        OleDbDataAdapter da = new OleDbDataAdapter(Scada.Server.Logs.JetSql.ToSqlite(string.Format("SELECT TOP {0} {4} FROM {1} WHERE (Timestamp>={2} AND Timestamp<={3}) ORDER BY {1}.Timestamp", maxrecords, m_tablename, DateForSQL(date0), DateForSQL(date1), filter)), Engine.DBConnection);
        DataSet ds = new DataSet(m_tablename);
        da.Fill(ds, m_tablename);
        TrendSample[] retval = new TrendSample[ds.Tables[m_tablename].Rows.Count];
        int ri = 0;
        foreach (DataRow dr in ds.Tables[m_tablename].Rows) {
          TrendSample ts = new TrendSample();
          ts.Values = new double[columnsfilter.Length + TrendLineColumns.Count];
          ts.Qualities = new Quality[columnsfilter.Length + TrendLineColumns.Count];
          ts.TimeStamp = (DateTime)dr["Timestamp"];
          for (int j = 0; j < columnsfilter.Length; j++) {
            int jj = columnsfilter[j] - 1;
            ts.Values[j] = (double)dr["V" + jj.ToString()];
            ts.Qualities[j] = (Quality)(short)(int)dr["Q" + jj.ToString()];
          }
          for (int tl = 0; tl < TrendLineColumns.Count; tl++) {
            Quality q;
            ts.Values[columnsfilter.Length + tl] = TrendLineColumns[tl].GetValue(ts.TimeStamp, out q);
            ts.Qualities[columnsfilter.Length + tl] = q;
          }
          retval[ri] = ts;
          ri++;
        }
        return retval;
      }
    }



    /// <summary>
    /// Counts the rows in the inclusive range. It takes no lock and does not catch exceptions.
    /// </summary>
    public virtual int GetIntervalN(DateTime date0, DateTime date1) {
      OleDbCommand scalarCmd = new OleDbCommand();
      string scalarquery = string.Format("SELECT COUNT (*) FROM {0} WHERE (Timestamp>={1} AND Timestamp<={2})", m_tablename, DateForSQL(date0), DateForSQL(date1));
      scalarCmd.Connection = Engine.DBConnection;
      scalarCmd.CommandText = Scada.Server.Logs.JetSql.ToSqlite(scalarquery);
      return Convert.ToInt32(scalarCmd.ExecuteScalar());
    }



    /// <summary>
    /// tracknumber is the 0-based stored column. When no rows match, SUM gives a database null, the
    /// double cast throws, and the method returns false with sum at 0.
    /// </summary>
    public bool AddValues(int tracknumber, DateTime dt1, DateTime dt2, out double sum) {
      sum = 0;
      try {
        OleDbCommand scalarCmd = new OleDbCommand();
        string scalarquery = string.Format("SELECT SUM ({0}) FROM {1} WHERE (Timestamp>={2} AND Timestamp<={3})", string.Format("V{0}", tracknumber), m_tablename, DateForSQL(dt1), DateForSQL(dt2));
        scalarCmd.Connection = Engine.DBConnection;
        scalarCmd.CommandText = Scada.Server.Logs.JetSql.ToSqlite(scalarquery);
        sum = (double)scalarCmd.ExecuteScalar();
      } catch {
        return false;
      }
      return true;
    }


    /// <summary>
    /// Returns an array with the newest row, or an empty array when the table is empty. Trend-line
    /// values are added as in GetInterval.
    /// </summary>
    public TrendSample[] GetLastSample() {
      OleDbDataAdapter da = new OleDbDataAdapter(Scada.Server.Logs.JetSql.ToSqlite("SELECT TOP 1 * FROM " + m_tablename + " ORDER BY [TimeStamp] DESC"), Engine.DBConnection);
      DataSet ds = new DataSet(m_tablename);
      da.Fill(ds, m_tablename);
      TrendSample[] retval = new TrendSample[ds.Tables[m_tablename].Rows.Count];
      int ri = 0;
      foreach (DataRow dr in ds.Tables[m_tablename].Rows) {
        TrendSample ts = new TrendSample();
        ts.Values = new double[Columns.Count + TrendLineColumns.Count];
        ts.Qualities = new Quality[Columns.Count + TrendLineColumns.Count];
        ts.TimeStamp = (DateTime)dr["Timestamp"];
        for (int j = 0; j < Columns.Count; j++) {
          ts.Values[j] = (double)dr["V" + j.ToString()];
          ts.Qualities[j] = (Quality)(short)(int)dr["Q" + j.ToString()];
        }
        for (int tl = 0; tl < TrendLineColumns.Count; tl++) {
          Quality q;
          ts.Values[Columns.Count + tl] = TrendLineColumns[tl].GetValue(ts.TimeStamp, out q);
          ts.Qualities[Columns.Count + tl] = q;
        }
        retval[ri] = ts;
        ri++;
      }
      return retval;
    }


    /// <summary>
    /// Same as GetLastSample, but returns the oldest row.
    /// </summary>
    public TrendSample[] GetFirstSample() {
      OleDbDataAdapter da = new OleDbDataAdapter(Scada.Server.Logs.JetSql.ToSqlite("SELECT TOP 1 * FROM " + m_tablename + " ORDER BY [TimeStamp]"), Engine.DBConnection);
      DataSet ds = new DataSet(m_tablename);
      da.Fill(ds, m_tablename);
      TrendSample[] retval = new TrendSample[ds.Tables[m_tablename].Rows.Count];
      int ri = 0;
      foreach (DataRow dr in ds.Tables[m_tablename].Rows) {
        TrendSample ts = new TrendSample();
        ts.Values = new double[Columns.Count + TrendLineColumns.Count];
        ts.Qualities = new Quality[Columns.Count + TrendLineColumns.Count];
        ts.TimeStamp = (DateTime)dr["Timestamp"];
        for (int j = 0; j < Columns.Count; j++) {
          ts.Values[j] = (double)dr["V" + j.ToString()];
          ts.Qualities[j] = (Quality)(short)(int)dr["Q" + j.ToString()];
        }
        for (int tl = 0; tl < TrendLineColumns.Count; tl++) {
          Quality q;
          ts.Values[Columns.Count + tl] = TrendLineColumns[tl].GetValue(ts.TimeStamp, out q);
          ts.Qualities[Columns.Count + tl] = q;
        }
        retval[ri] = ts;
        ri++;
      }
      return retval;
    }



    /// <summary>
    /// Runs a caller-supplied query template against this trend's table and returns the result as
    /// JSON. Only the command "sqlquery" is handled. param2 chooses "scalar", which gives one
    /// serialized value, or "table", which gives an array of objects keyed by column name. When a
    /// connection exists but is not open, it returns false at once.
    /// </summary>
    public virtual bool QueryDB(string trendname, string command, string param1, string param2, string param3, out string jsonObject) {
      jsonObject = "";
      lock (Engine.DBSyncro) {
        try {
          if (Engine.DBConnection != null && Engine.DBConnection.State != ConnectionState.Open) {
            return false;
          }
          if (command.ToLower() == "sqlquery") {
            string dataora = "";
            string dataOriginale = "";
            int searchStart = 0;
            // For each <Timestamp> marker, the next quoted literal is split on spaces and dashes.
            // A four-part value in the form 'yyyy-MM-dd hh:mm:ss' is rewritten as the Jet literal
            // #yyyy-MM-dd hh:mm:ss#. Each copy of that quoted text is replaced.
            if (param1.Contains("<Timestamp>")) {
              while (searchStart < param1.Length) {
                int idx = param1.IndexOf("<Timestamp>", searchStart);
                if (idx == -1) break;
                int apos1 = param1.IndexOf("'", idx);
                if (apos1 == -1) break;
                int apos2 = param1.IndexOf("'", apos1 + 1);
                dataOriginale = param1.Substring(apos1 + 1, apos2 - apos1 - 1);
                string[] dpts = dataOriginale.Split(new char[] { ' ', '-' });
                if (dpts.Length == 4) {
                  dataora = "#" + dpts[0] + "-" + dpts[1] + "-" + dpts[2] + " " + dpts[3] + "#";
                }

                param1 = param1.Replace("'" + dataOriginale + "'", dataora);
                searchStart = param1.IndexOf("<Timestamp>") + "<Timestamp>".Length;
              }
            }
            // Placeholders are replaced only after the date rewrite, because that loop searches
            // for the literal <Timestamp> marker.
            param1 = param1.Replace("<TableName>", string.Format("[{0}]", m_tablename));
            param1 = param1.Replace("<Timestamp>", "Timestamp");
            // Converts DATEPART part names written as keywords into the quoted Jet interval codes
            // that JetSql.ToSqlite expects.
            param1 = param1.Replace("DATEPART(weekday", "DATEPART(\"w\"");
            param1 = param1.Replace("DATEPART(hour", "DATEPART(\"h\"");
            param1 = param1.Replace("DATEPART(day", "DATEPART(\"d\"");
            param1 = param1.Replace("DATEPART(month", "DATEPART(\"m\"");
            param1 = param1.Replace("DATEPART(year", "DATEPART(\"yyyy\"");
            try {
              if (param2.ToLower() == "scalar") {
                using (OleDbCommand cmd = new OleDbCommand(Scada.Server.Logs.JetSql.ToSqlite(param1), Engine.DBConnection)) {
                  jsonObject = new System.Web.Script.Serialization.JavaScriptSerializer().Serialize(cmd.ExecuteScalar());
                  return true;
                }
              } else if (param2.ToLower() == "table") {
                // Esegui la query e ottieni il risultato in una DataTable
                OleDbDataAdapter da = new OleDbDataAdapter(Scada.Server.Logs.JetSql.ToSqlite(param1), Engine.DBConnection);
                OleDbCommandBuilder builder = new OleDbCommandBuilder(da);
                DataTable t = new DataTable { Locale = CultureInfo.InvariantCulture };
                da.Fill(t);
                jsonObject = new System.Web.Script.Serialization.JavaScriptSerializer().Serialize(t.Rows.Cast<DataRow>().Select(r => t.Columns.Cast<DataColumn>().ToDictionary(c => c.ColumnName, c => r[c])));
                return true;
              } else {
                return false;
              }
            } catch (Exception ex) {
              Console.WriteLine(ex.Message);
              return false;
            }
          } else {
            return false;
          }
        } catch (Exception ex) {
          Console.WriteLine(ex.Message);
          return false;
        }
      }
    }

    /// <summary>
    /// Builds a Jet date literal with the fractional seconds dropped. For example, 9:05:07.8
    /// becomes ...09:05:07#, which matches the way the inserts store timestamps.
    /// </summary>
    private string DateForSQL(DateTime dt) { return string.Format("#{0:0000}-{1:00}-{2:00} {3:00}:{4:00}:{5:00}#", dt.Year, dt.Month, dt.Day, dt.Hour, dt.Minute, dt.Second); }

    protected string m_tablename;

    /// <summary>
    /// Reference point for IsTimeToSample.
    /// </summary>
    protected DateTime m_LastSampleTimeStamp;
    /// <summary>
    /// Timestamp of the last row Syncronize wrote. In the averaged modes this is the first or
    /// rounded timestamp of the batch.
    /// </summary>
    protected DateTime m_LastRecSampleTimeStamp;

    protected bool m_sampling = false;

    /// <summary>
    /// Samples waiting to be flushed. AddSample also uses this queue as its lock object.
    /// </summary>
    protected Queue<TrendSample> m_cache;


    /// <summary>
    /// Supplies DBConnection and the DBSyncro lock. It must be set before Init or any database
    /// call.
    /// </summary>
    internal TrendEngine Engine;
    /// <summary>
    /// Row count kept in memory. Init seeds it from the table, each insert adds one, and trimming
    /// subtracts the deleted rows. Syncronize trims by this count, not by a fresh query.
    /// </summary>
    internal int ActualDBSize;


    /// <summary>
    /// If the COUNT succeeds, the table exists. The newest row is then read to restore the
    /// change-detection state. If the COUNT throws, the table is treated as missing and is created.
    /// </summary>
    public virtual bool Init(String ParentID) {
      lock (Engine.DBSyncro) {
        m_trendID = ParentID;
        m_tablename = ParentID + "_" + Name;
        OleDbCommand cmd = new OleDbCommand();
        cmd.Connection = Engine.DBConnection;
        cmd.CommandText = Scada.Server.Logs.JetSql.ToSqlite("SELECT COUNT(*) FROM " + m_tablename);
        try {
          ActualDBSize = Convert.ToInt32(cmd.ExecuteScalar());
          try {
            Previousvalues = new double[Columns.Count];
            Previousqualities = new Quality[Columns.Count];
            OleDbDataAdapter da = new OleDbDataAdapter(Scada.Server.Logs.JetSql.ToSqlite(string.Format("SELECT TOP 1 * FROM {0} ORDER BY {0}.Timestamp DESC;", m_tablename)), Engine.DBConnection);
            DataSet ds = new DataSet(m_tablename);
            da.Fill(ds, m_tablename);
            if (ds.Tables.Count > 0) {
              // The expected layout is Count, Timestamp and TTS plus a value and quality column
              // for each trend column: 3 columns need 9. On a mismatch the table is dropped and
              // recreated, and all stored history is lost.
              if (ds.Tables[0].Columns.Count != ((Columns.Count * 2) + 1 + 1 + 1)) {
                //DataTable Structural changes detected!
                if (DeleteTable()) {
                  return CreateTable();
                }
                return false;
              }
            }
            // On an empty table Rows[0] throws, and the inner catch takes over. Previousvalues
            // then stays an all-default array rather than null, so CheckStoreSample compares the
            // first reading against it.
            DataRow dr = ds.Tables[m_tablename].Rows[0];
            m_LastSampleTimeStamp = (DateTime)dr["Timestamp"];
            m_LastRecSampleTimeStamp = m_LastSampleTimeStamp;
            for (int i = 0; i < Columns.Count; i++) {
              Previousvalues[i] = (double)dr[string.Format("V{0}", i)];
              Previousqualities[i] = (Quality)(short)(int)dr[string.Format("Q{0}", i)];
            }
          }
          catch {
            // Moving the reference two sample periods back makes the first sample due immediately.
            m_LastSampleTimeStamp = DateTime.Now.Subtract(TimeSpan.FromSeconds(SampleTime * 2));
          }
          return true;
        } catch {
          ActualDBSize = 0;
          return CreateTable();
        }
      }
    }

    /// <summary>
    /// Hook for subclasses; the base class holds nothing to release.
    /// </summary>
    public virtual void Close() {
    }

    /// <summary>
    /// Count is the auto-increment key that trimming deletes by. Jet type names are converted by
    /// JetSql.ToSqlite.
    /// </summary>
    private bool CreateTable() {
      try {
        string cmdstr = "[Count] AUTOINCREMENT NOT NULL PRIMARY KEY,[Timestamp] TIMESTAMP NOT NULL";
        for (int i = 0; i < Columns.Count; i++) {
          cmdstr += string.Format(",[V{0}] DOUBLE NOT NULL", i);
          cmdstr += string.Format(",[Q{0}] INT NOT NULL", i);
        }
        cmdstr += ",[TTS] DOUBLE NOT NULL";
        OleDbCommand cmd = new OleDbCommand();
        cmd.Connection = Engine.DBConnection;
        cmd.CommandText = Scada.Server.Logs.JetSql.ToSqlite("CREATE TABLE " + m_tablename + " (" + cmdstr + ")");
        cmd.ExecuteNonQuery();
        m_LastSampleTimeStamp = DateTime.Now.Subtract(TimeSpan.FromSeconds(SampleTime * 2));
        return true;
      } catch {
        return false;
      }
    }


    /// <summary>
    /// Drops the table and resets both timestamps. The callers recreate the table right after.
    /// </summary>
    private bool DeleteTable() {
      try {
        OleDbCommand cmd = new OleDbCommand();
        cmd.Connection = Engine.DBConnection;
        cmd.CommandText = Scada.Server.Logs.JetSql.ToSqlite("DROP TABLE " + m_tablename);
        cmd.ExecuteNonQuery();
        m_LastSampleTimeStamp = DateTime.Now.Subtract(TimeSpan.FromSeconds(SampleTime * 2));
        m_LastRecSampleTimeStamp = DateTime.MinValue;
        return true;
      } catch {
        return false;
      }
    }

    /// <summary>
    /// With SampleTime 1000, this returns true once one second has passed since
    /// m_LastSampleTimeStamp. Pause overrides it.
    /// </summary>
    internal bool IsTimeToSample() {
      if (Pause) { return false; }
      return (DateTime.Now.Subtract(m_LastSampleTimeStamp).TotalMilliseconds >= SampleTime);
    }

    /// <summary>
    /// Only sets the flag in the base class; subclasses extend it.
    /// </summary>
    internal virtual void BeginSample() {
      if (m_sampling) {
        return;
      }
      m_sampling = true;
    }



    /// <summary>
    /// Last values and qualities that were stored; CheckStoreSample compares new readings against
    /// them.
    /// </summary>
    protected Double[] Previousvalues;
    protected Quality[] Previousqualities;
    /// <summary>
    /// Stores a reading only when something significant changed. The whole reading is skipped while
    /// any quality still waits for initial data. If there is no previous reading, the reading is
    /// stored. Otherwise a trigger column must change quality, move by at least ValueFilter if
    /// analog, or change at all if digital. values must not be longer than Columns.
    /// </summary>
    protected void CheckStoreSample(DateTime sample, double[] values, Quality[] qualities) {
      bool campionaory = false;
      for (int c = 0; c < values.Length; c++) {
        if (OPCNetItem.QualityIsWaitingForInitialData(qualities[c])) {
          return;
        }
      }
      if (Previousvalues != null) {
        for (int c = 0; c < values.Length; c++) {
          if (Columns.ElementAt(c).IsTrigger && Previousqualities[c] != qualities[c]) {
            campionaory = true;
            break;
          } else if (Columns.ElementAt(c).IsTrigger && !Columns.ElementAt(c).IsDigital && Math.Abs(Previousvalues[c] - values[c]) >= Columns.ElementAt(c).ValueFilter) {
            campionaory = true;
            break;
          } else if (Columns.ElementAt(c).IsTrigger && Columns.ElementAt(c).IsDigital && Previousvalues[c] != values[c]) {
            campionaory = true;
            break;
          }
        }
      } else
        campionaory = true;
      if (campionaory) {
        AddSample(sample, values, qualities);
        // The reference moves only when a reading is stored, so slow drift builds up. With
        // ValueFilter 0.5 and a stored 10.0, readings of 10.2 and 10.4 are skipped, and 10.6 is
        // stored.
        Previousvalues = (Double[])values.Clone();
        Previousqualities = (Quality[])qualities.Clone();
      }
    }



    /// <summary>
    /// Resamples samples into buckets from startdate to startdate + interval − 1 s. Only samples
    /// whose qualities are all good are used. The value is integrated with the trapezoid rule
    /// between samples, and each bucket is closed when a sample falls past its end. The result is
    /// divided by the bucket length in seconds for a mean, or by each column's IntegrationTime when
    /// integrate is set.
    /// </summary>
    public static TrendSample[] Aggregate(TrendSample[] samples, DateTime startdate, bool integrate, bool integralaverage, Trend trend, int secondaggregationinterval, Trend.AggregationIntevalType aggregationtype) {
      List<TrendSample> rslt = new List<TrendSample>();
      DateTime dt = startdate;
      TrendSample saveTS = new TrendSample();
      if ((aggregationtype == AggregationIntevalType.Monthly)) { //Mensile
        secondaggregationinterval = 86400 * DateTime.DaysInMonth(startdate.Year, startdate.Month);
      }
      if ((aggregationtype == AggregationIntevalType.Hour)) {//Orario
        secondaggregationinterval = 3600;
      }
      DateTime dtnext = dt.AddSeconds(secondaggregationinterval - 1);
      bool writesample = false;
      if (samples.Length != 0) {
        TrendSample agg = new TrendSample();
        int x = 0;
        // Finds the first all-good sample and moves the bucket window forward until that sample
        // fits. If none is good, x ends on the last sample.
        for (int i = 0; i < samples.Length; i++) {
          x = i;
          writesample = false;
          for (int y = 0; y < samples[i].Values.Length; y++) {
            if (!OPCNetItem.QualityIsGood(samples[i].Qualities[y])) {
              writesample = true;
              break;
            }
          }
          if (!writesample) {
            if (samples[i].TimeStamp <= dtnext) {
              break;
            } else {
              do {
                dt = dtnext.AddSeconds(1);
                if ((aggregationtype == AggregationIntevalType.Monthly)) { //Mensile
                  secondaggregationinterval = 86400 * DateTime.DaysInMonth(dt.Year, dt.Month);
                }
                if ((aggregationtype == AggregationIntevalType.Hour)) {//Orario
                  secondaggregationinterval = 3600;
                }
                dtnext = dt.AddSeconds(secondaggregationinterval - 1);
              } while (samples[i].TimeStamp > dtnext);
              break;
            }
          }
        }
        agg.Values = new double[samples[x].Values.Length];
        agg.Qualities = new Quality[samples[x].Values.Length];
        double[] val_int = new double[samples[x].Values.Length];
        double[] val_avg = new double[samples[x].Values.Length];
        agg.TimeStamp = dt;
        // Seeds the accumulators with the first value held from the bucket start to the sample.
        // val_int and val_avg start equal.
        for (int k = 0; k < samples[x].Values.Length; k++) {
          val_int[k] = samples[x].Values[k] * samples[x].TimeStamp.Subtract(dt).TotalSeconds;
          val_avg[k] = samples[x].Values[k] * samples[x].TimeStamp.Subtract(dt).TotalSeconds;
        }
        int tsind = x;
        writesample = false;
        for (int i = x + 1; i < samples.Length; i++) {
          writesample = false;
          for (int y = 0; y < samples[i].Values.Length; y++) {
            if (!OPCNetItem.QualityIsGood(samples[i].Qualities[y])) {
              writesample = true;
              break;
            }
          }
          if (!writesample) {
            writesample = false;
            saveTS = samples[i];
            if (samples[i].TimeStamp >= dt && samples[i].TimeStamp <= dtnext && i != samples.Length - 1) {
              for (int k = 0; k < samples[i].Values.Length; k++) {
                // Trapezoid area: the mean of this value and the previous good value, times the
                // gap between them in seconds.
                double val = (((samples[i].Values[k] + samples[tsind].Values[k]) / 2) * samples[i].TimeStamp.Subtract(samples[tsind].TimeStamp).TotalSeconds);
                val_int[k] += val;
                val_avg[k] += val;
              }
            } else {
              // This closes the bucket. If the sample lies beyond the bucket, the previous value
              // is held to the bucket end; if it is the last sample, its own value is held to the
              // end. For an hourly bucket the mean divisor is 3599 s, because dtnext is one second
              // before the next bucket starts.
              if (tsind >= 0) {
                double val;
                if (samples[i].TimeStamp > dtnext) {
                  for (int k = 0; k < samples[i].Values.Length; k++) {
                    val = samples[tsind].Values[k] * dtnext.Subtract(samples[tsind].TimeStamp).TotalSeconds;
                    val_int[k] += val;
                    val_avg[k] += val;
                  }
                } else {
                  for (int k = 0; k < samples[i].Values.Length; k++) {
                    val = samples[i].Values[k] * dtnext.Subtract(samples[i].TimeStamp).TotalSeconds;
                    val_int[k] += val;
                    val_avg[k] += val;
                  }
                }
                for (int k = 0; k < samples[i].Values.Length && k < trend.Columns.Count; k++) {
                  if (integrate) {
                    if (integralaverage) {
                      agg.Values[k] = val_avg[k] / trend.Columns[k].IntegrationTime;
                    } else {
                      agg.Values[k] = val_int[k] / trend.Columns[k].IntegrationTime;
                    }
                  } else {
                    agg.Values[k] = val_avg[k] / dtnext.Subtract(dt).TotalSeconds;
                  }
                  agg.Qualities[k] = Quality.Good;
                }
                agg.TimeStamp = dt;
                rslt.Add(agg);
              }
              do {
                dt = dtnext.AddSeconds(1);
                if ((aggregationtype == AggregationIntevalType.Monthly)) { //Mensile
                  secondaggregationinterval = 86400 * DateTime.DaysInMonth(dt.Year, dt.Month);
                }
                if ((aggregationtype == AggregationIntevalType.Hour)) {//Orario
                  secondaggregationinterval = 3600;
                }
                dtnext = dt.AddSeconds(secondaggregationinterval - 1);
              } while (samples[i].TimeStamp > dtnext);
              agg = new TrendSample();
              agg.Values = new double[samples[0].Values.Length];
              agg.Qualities = new Quality[samples[0].Values.Length];
              agg.TimeStamp = dt;
              for (int k = 0; k < samples[0].Values.Length; k++) {
                // When the next bucket starts, val_avg restarts from this sample, but val_int
                // keeps adding. With integralaverage unset, integrated results are therefore
                // running totals across buckets rather than per-bucket amounts.
                double val = samples[i].Values[k] * samples[i].TimeStamp.Subtract(dt).TotalSeconds;
                val_int[k] += val;
                val_avg[k] = val;
              }
            }
            tsind = i;
          }
        }
        // writesample is still true here only when the final sample had a non-good quality. The
        // open bucket is then finished from saveTS, the last good sample, held to the bucket end.
        if (writesample) {
          for (int k = 0; k < samples[0].Values.Length && k < trend.Columns.Count; k++) {
            double val = saveTS.Values[k] * dtnext.Subtract(saveTS.TimeStamp).TotalSeconds;
            val_int[k] += val;
            val_avg[k] += val;
            if (integrate) {
              agg.Values[k] = val_int[k] / trend.Columns[k].IntegrationTime;
            } else {
              agg.Values[k] = val_avg[k] / dtnext.Subtract(dt).TotalSeconds;
            }
            agg.Qualities[k] = Quality.Good;
          }
          agg.TimeStamp = dt;
          rslt.Add(agg);
        }
      }
      //With Trend Line
      for (int tl = 0; tl < trend.TrendLineColumns.Count; tl++) {
        // TrendSample is a struct, so tr is a copy, but Values and Qualities are shared array
        // references, so these writes reach the stored results. The slots exist only if the input
        // arrays already had room for the trend lines, as GetInterval provides.
        foreach (TrendSample tr in rslt) {
          Quality q;
          tr.Values[trend.Columns.Count + tl] = trend.TrendLineColumns[tl].GetValue(tr.TimeStamp, out q);
          tr.Qualities[trend.Columns.Count + tl] = q;
        }
      }
      return rslt.ToArray();
    }
    #region ICloneable Members

    /// <summary>
    /// Makes a deep copy by XML round trip of the runtime type. Members that XmlSerializer skips,
    /// such as Engine, the table name and the queue, come back with their constructor values, so
    /// the copy needs Init before use. Any failure gives null.
    /// </summary>
    public object Clone() {
      MemoryStream st = null;
      try {
        st = new MemoryStream();
        XmlSerializer xx = new XmlSerializer(this.GetType());
        xx.Serialize(st, this);
        st.Position = 0;
        return xx.Deserialize(st);
      } catch (Exception) {
        return null;
      } finally {
        if (st != null) {
          st.Close();
        }
      }
    }

    #endregion
  }
}
