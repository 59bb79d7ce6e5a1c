/*
 * Writes alarm and event records to two database tables and reads them back as lists of
 * descriptors. The constructor opens one connection, loads each table into a DataSet and attaches
 * a command builder. After that, AddAlarm and AddEvent only append a DataRow and call Update to
 * insert it. The read methods run their own SELECTs on the same connection, and the ...2 variants
 * return one page plus the total matching count. Every add and read method locks the instance
 * because the connection and both DataSets are shared; Close closes that connection for all of
 * them.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;
// Jet can't be opened under Mono: the same code runs on an SQLite file through Mono.Data.Sqlite
// (the Provider key of the connection string is ignored there). Table layout: sample/silvereyedb.sql.
using OleDbConnection = Mono.Data.Sqlite.SqliteConnection;
using OleDbDataAdapter = Mono.Data.Sqlite.SqliteDataAdapter;
using OleDbCommand = Mono.Data.Sqlite.SqliteCommand;
using OleDbCommandBuilder = Mono.Data.Sqlite.SqliteCommandBuilder;
using Scada.Server.Alarms;
using Scada.Server.Security;
using Scada.Server.NameSpace;

namespace Scada.Server.Logs
{
  public class Logs
  {

    /// <summary>
    /// AddAlarm stores these values in the Operation column and the getters read them back as int.
    /// Because the members have implicit values, reordering them changes the meaning of rows
    /// already stored.
    /// </summary>
    public enum AlarmOperations
    {
      SetAlarm,
      AcquireAlarm,
      ResettingAlarm, 
      ResetAlarm,
      ResetAlarmByCommand,
      ResetAlarmByCommandFailed,
    }

    /// <summary>
    /// These explicit values are written to the Category column, so they must stay fixed for
    /// existing rows to keep their category.
    /// </summary>
    public enum EventCategories
    {
      System = 0,
      Alarms = 1,
      Login =2,
      Client=3,
      Write=100,
      SystemCritical = 999,
    }

    private OleDbConnection dbconnection;
    private OleDbDataAdapter alarmsAdapter;
    private OleDbDataAdapter eventsAdapter;

    private DataSet AlarmsDataset;
    private DataSet EventsDataset;

    private const string EventsTableName = "Events";
    private const string AlarmsTableName = "Alarms";

    /// <summary>
    /// Length limit for event notes. The constructor replaces it with the column size, and AddEvent
    /// lowers it to 50 after a failed insert.
    /// </summary>
    private int maxnoteslen = 255;

    public Logs(string databasebath)
    {
      try
      {

      dbconnection = new OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + databasebath);
      dbconnection.Open();
      string connString = "SELECT * FROM " + AlarmsTableName;

        this.alarmsAdapter = new OleDbDataAdapter(connString, dbconnection);
        AlarmsDataset = new DataSet(AlarmsTableName);
        alarmsAdapter.Fill(AlarmsDataset);

        // Filling with an explicit table name makes the DataTable answer to "Alarms", the name
        // AddAlarm looks up. This adapter and DataSet replace the ones built just above.
        alarmsAdapter = new OleDbDataAdapter();
        alarmsAdapter.SelectCommand = new OleDbCommand("SELECT * FROM " + AlarmsTableName, dbconnection);
        AlarmsDataset = new DataSet(AlarmsTableName);
        alarmsAdapter.Fill(AlarmsDataset, AlarmsTableName);
        // The command builder derives the INSERT that Update uses for rows added by AddAlarm; the
        // brackets quote column names such as User.
        OleDbCommandBuilder da = new OleDbCommandBuilder(alarmsAdapter);
        da.QuotePrefix = "[";
        da.QuoteSuffix = "]";

        eventsAdapter = new OleDbDataAdapter();
        eventsAdapter.SelectCommand = new OleDbCommand("SELECT * FROM " + EventsTableName, dbconnection);
        EventsDataset = new DataSet(EventsTableName);
        eventsAdapter.Fill(EventsDataset, EventsTableName);
        OleDbCommandBuilder db = new OleDbCommandBuilder(eventsAdapter);
        db.QuotePrefix = "[";
        db.QuoteSuffix = "]";

        // A MaxLength of -1 means the schema gives no size, and in that case notes are capped at
        // 10000 characters.
        var ml = EventsDataset.Tables[0].Columns["Notes"].MaxLength;

        if (ml == -1)
          maxnoteslen = 10000;
        else
          maxnoteslen = ml;

        }
        catch (Exception ex)
      {
        throw ex;
      }
    }

    public void Close()
    {
      dbconnection.Close();
      dbconnection.Dispose();
    }

    /// <summary>
    /// Appends one row for an alarm transition and inserts it at once. SetAlarm stores the alarm's
    /// state time with zero duration. AcquireAlarm, ResetAlarm and ResetAlarmByCommand store the
    /// current time and the alarm's duration in whole seconds. ResettingAlarm and
    /// ResetAlarmByCommandFailed store the current time with zero duration. DeviceTimestamp and
    /// Notes are written only when those columns exist, so databases without them still accept the
    /// row.
    /// </summary>
    public void AddAlarm(Alarms.Alarm alarm, AlarmOperations operation, string user, string plantID, string plant,string  notes="")
    {
      lock (this)
      {
        DataRow dr = AlarmsDataset.Tables[AlarmsTableName].NewRow();
        // The row is attached before its fields are set; any column left unset is inserted with
        // its DataColumn default.
        AlarmsDataset.Tables[AlarmsTableName].Rows.Add(dr);

        bool deviceTimestampEnabled = AlarmsDataset.Tables[AlarmsTableName].Columns.IndexOf("DeviceTimestamp") >= 0;
        bool notesEnabled = AlarmsDataset.Tables[AlarmsTableName].Columns.IndexOf("Notes") >= 0;
        dr["Status"] = alarm.State;

        if (operation == AlarmOperations.AcquireAlarm)
        {
          int duration;
          // The same clamp is used for both reset cases below and keeps the int cast from
          // overflowing. For example, 90.7 s stores 90, while 3,000,000,000 s stores 999999999.
          if (alarm.Duration.TotalSeconds > 999999999)
            duration = 999999999;
          else
            duration = (int)alarm.Duration.TotalSeconds;
          
          dr["Duration"] = duration;

          dr["Timestamp"] = DateTime.Now;
        }
        else if (operation == AlarmOperations.SetAlarm)
        {
          if (deviceTimestampEnabled)
            dr["DeviceTimestamp"] = alarm.DeviceTimestamp;
          dr["Duration"] = 0;
          dr["Timestamp"] = alarm.StateTimestamp;
        }

        else if (operation == AlarmOperations.ResettingAlarm)
        {
          dr["Duration"] = 0;
          dr["Timestamp"] = DateTime.Now;
        }

        else if (operation == AlarmOperations.ResetAlarm)
        {
          int duration;
          if (alarm.Duration.TotalSeconds > 999999999)
            duration = 999999999;
          else
            duration = (int)alarm.Duration.TotalSeconds;

          dr["Duration"] = duration;
          dr["Timestamp"] = DateTime.Now;

          if (deviceTimestampEnabled)
            dr["DeviceTimestamp"] = alarm.DeviceTimestamp;
        }

        else if (operation == AlarmOperations.ResetAlarmByCommand)
        {
          int duration;
          if (alarm.Duration.TotalSeconds > 999999999)
            duration = 999999999;
          else
            duration = (int)alarm.Duration.TotalSeconds;

          dr["Duration"] = duration;
          dr["Timestamp"] = DateTime.Now;

          if (deviceTimestampEnabled)
            dr["DeviceTimestamp"] = alarm.DeviceTimestamp;
        }

        else if (operation == AlarmOperations.ResetAlarmByCommandFailed)
        {
          dr["Duration"] = 0;
          dr["Timestamp"] = DateTime.Now;
        }

        else
        {
          dr["Duration"] = 0;
          dr["Timestamp"] = alarm.StateTimestamp;
        }

        dr["Area"] = alarm.Area;

        dr["PlantName"] = plant;
        dr["PlantID"] = plantID;

        dr["User"] = user;

        

        if (alarm.Value !=null && alarm.Value.GetType().IsPrimitive)
        {
          dr["Description"] = alarm.Description;
        }
        else
        {
          dr["Description"] = alarm.Description;
        }

        if (notesEnabled)
        {
          var n = notes;
          // Alarm notes are cut to 255 characters regardless of maxnoteslen; a 300-character note
          // keeps its first 255.
          if (n.Length>=255)
          {
            n = notes.Substring(0, 255);
          }

          dr["Notes"] = n;
        }

        dr["Operation"] = operation;

        dr["Tag"] = alarm.Tag;
        // Only the new row is sent, because earlier rows were accepted by previous Update calls
        // and are no longer in the added state.
        alarmsAdapter.Update(AlarmsDataset, AlarmsTableName);
      }
    }

    /// <summary>
    /// Appends one event row and inserts it. A null user is logged under a fixed name with category
    /// 254. The description is limited to 255 characters and the notes to maxnoteslen. If the
    /// insert fails, the notes are cut to 50 characters, that limit is kept for all later events,
    /// and the insert is tried once more. If that also fails, the row is dropped from the DataSet
    /// so a later Update does not send it again.
    /// </summary>
    public void AddEvent(string description, EventCategories category, string plantID, string plantname, User user, string notes, string device)
    {
      lock (this)
      {
        DataRow dr = EventsDataset.Tables[EventsTableName].NewRow();
        EventsDataset.Tables[EventsTableName].Rows.Add(dr);
        dr["Timestamp"] = DateTime.Now;
        dr["Category"] = category;
        dr["PlantName"] = plantname;
        dr["PlantID"] = plantID;

        bool deviceEnabled = EventsDataset.Tables[EventsTableName].Columns.IndexOf("Device")>=0;

        if (user != null)
        {
          dr["User"] = user.Name;
          dr["UserCategory"] = user.Category;
        }
        else
        {
          dr["User"] = "SelriVo";
          dr["UserCategory"] = (byte)254;
        }
        if (description.Length <= 255)
          dr["Description"] = description;
         else
          dr["Description"] = description.Substring(0, 255);

        // Notes must not be null, since Length is read. Notes of exactly maxnoteslen characters
        // pass through Substring unchanged.
        if (notes.Length >= maxnoteslen)
          dr["Notes"] = notes.Substring(0, maxnoteslen);
        else
          dr["Notes"] = notes;

        if (deviceEnabled)
          dr["Device"] = device;
        try
        {
          eventsAdapter.Update(EventsDataset, EventsTableName);
        }
        catch (Exception exp)
        {
          Console.WriteLine(exp.Message);
          maxnoteslen = 50;
          dr["Notes"] = notes.Substring(0, Math.Min(maxnoteslen, notes.Length));
          try
          {
            eventsAdapter.Update(EventsDataset, EventsTableName);

          }catch
          {
            EventsDataset.Tables[EventsTableName].Rows.Remove(dr);
          
          }
        }
      }
    }


    /// <summary>
    /// Passes empty strings rather than null because the full overload reads notes.Length.
    /// </summary>
    public void AddEvent(string description, EventCategories category, string plantID, string plantname, User user)
    {
      AddEvent(description, category, plantID, plantname, user, "", "");
    }


    /// <summary>
    /// Returns up to maxelements alarm rows of one plant, newest first; the plantname argument is
    /// compared with the PlantID column. Operation, Tag, Area, Timestamp, Duration, Description and
    /// User are cast directly, so a null in any of them throws. A missing or null DeviceTimestamp
    /// becomes DateTime.MinValue.
    /// </summary>
    internal List<AlarmLogEntryDescriptor> GetAlarms(string plantname, int maxelements)
    {
      List<AlarmLogEntryDescriptor> alarms = new List<AlarmLogEntryDescriptor>();
      lock (this)
      {
        // maxelements goes into the SQL text as a number and only the plant is a parameter; a null
        // plant is matched as an empty PlantID. The Jet-style text is passed through
        // JetSql.ToSqlite before it runs.
        OleDbDataAdapter da = new OleDbDataAdapter(JetSql.ToSqlite(@"SELECT TOP " + maxelements.ToString() + @" * FROM Alarms WHERE Alarms.PlantID=? ORDER BY Alarms.Timestamp DESC;"), dbconnection);
        da.SelectCommand.Parameters.AddWithValue("@PlantID", plantname ?? "");



        DataSet ds = new DataSet(AlarmsTableName);
        da.Fill(ds, AlarmsTableName);

        bool deviceTimestampEnabled = ds.Tables[AlarmsTableName].Columns.IndexOf("DeviceTimestamp") >= 0;

        foreach (DataRow row in ds.Tables[AlarmsTableName].Rows)
        {
          AlarmLogEntryDescriptor
          ride = new AlarmLogEntryDescriptor()
          {
            Operation = (int)row["Operation"],
            Tag = (string)row["Tag"],
            Area = (string)row["Area"],
            Timestamp = (DateTime)row["Timestamp"],
            Duration = (int)row["Duration"],
            Description = (string)row["Description"],
            
          };
          if (deviceTimestampEnabled && !(row["DeviceTimestamp"] is DBNull))
            ride.DeviceTimestamp = (DateTime)row["DeviceTimestamp"];
          else
            ride.DeviceTimestamp = DateTime.MinValue;
          ride.User = (string)row["User"];
          alarms.Add(ride);
        }

      }
      return alarms;
    }

    /// <summary>
    /// Works like GetAlarms but matches PlantName instead of PlantID and keeps only rows of one
    /// tag. This gives the history of a single alarm source, newest first.
    /// </summary>
    internal List<AlarmLogEntryDescriptor> GetAlarm(string plantname, string alarmsource, int maxelements)
    {
      List<AlarmLogEntryDescriptor> alarms = new List<AlarmLogEntryDescriptor>();
      lock (this)
      {
        OleDbDataAdapter da = new OleDbDataAdapter(JetSql.ToSqlite(@"SELECT TOP " + maxelements.ToString() + @" * FROM Alarms WHERE Alarms.PlantName=? AND Alarms.Tag=? ORDER BY Alarms.Timestamp DESC;"), dbconnection);
        da.SelectCommand.Parameters.AddWithValue("@PlantName", plantname ?? "");
        da.SelectCommand.Parameters.AddWithValue("@Tag", alarmsource ?? "");

        DataSet ds = new DataSet(AlarmsTableName);
        da.Fill(ds, AlarmsTableName);

        bool deviceTimestampEnabled = ds.Tables[AlarmsTableName].Columns.IndexOf("DeviceTimestamp") >= 0;

        foreach (DataRow row in ds.Tables[AlarmsTableName].Rows)
        {
          AlarmLogEntryDescriptor
          ride = new AlarmLogEntryDescriptor()
          {
            Operation = (int)row["Operation"],
            Tag = (string)row["Tag"],
            Area = (string)row["Area"],
            Timestamp = (DateTime)row["Timestamp"],
            Duration = (int)row["Duration"],
            Description = (string)row["Description"],
            User = (string)row["User"],
          };

          if (deviceTimestampEnabled && !(row["DeviceTimestamp"] is DBNull))
            ride.DeviceTimestamp = (DateTime)row["DeviceTimestamp"];
          else
            ride.DeviceTimestamp = DateTime.MinValue;          

          alarms.Add(ride);
        }

      }
      return alarms;
    }

    /// <summary>
    /// Returns up to maxelements events, newest first. With nofilter every event is read. Otherwise
    /// the result holds events of the plant whose UserCategory is below usercategory, plus every
    /// event recorded under the given user name. For example, usercategory 3 admits the plant's
    /// rows with categories below 3 and all of the user's own rows. Notes must be non-null in every
    /// row, while a missing Device reads as "-".
    /// </summary>
    internal List<EventLogEntryDescriptor> GetEvents(string user,int usercategory, string plantname, int maxelements, bool nofilter)
    {
      List<EventLogEntryDescriptor> events = new List<EventLogEntryDescriptor>();
      lock (this)
      {
      string connString;

      if (nofilter)
        connString = @"SELECT TOP " + maxelements.ToString() + @" * FROM Events ORDER BY Events.Timestamp DESC;";
      else
        connString = @"SELECT TOP " + maxelements.ToString() + @" * FROM Events WHERE ((Events.PlantID=? AND  Events.UserCategory<" + usercategory.ToString() + @") OR Events.User=?  ) ORDER BY Events.Timestamp DESC;";

        OleDbDataAdapter da = new OleDbDataAdapter(JetSql.ToSqlite(connString), dbconnection);
        if (!nofilter)
        {
          da.SelectCommand.Parameters.AddWithValue("@PlantID", plantname ?? "");
          da.SelectCommand.Parameters.AddWithValue("@User", user ?? "");
        }

        DataSet ds = new DataSet(EventsTableName);
        da.Fill(ds, EventsTableName);

        bool deviceEnabled = ds.Tables[EventsTableName].Columns.IndexOf("Device") >= 0;

        foreach (DataRow row in ds.Tables[EventsTableName].Rows)
        {
          EventLogEntryDescriptor
          ride = new EventLogEntryDescriptor()
          {
            Category = (int)row["Category"],
            Notes = (string)row["Notes"],
            Timestamp = (DateTime)row["Timestamp"],
            Description = (string)row["Description"],
            User = (string)row["User"],
            
          };

          if (deviceEnabled && !(row["Device"] is DBNull))
            ride.Device = (string)row["Device"];
          else
            ride.Device = "-";

          events.Add(ride);
        }

      }
      return events;
    }

    /// <summary>
    /// Returns one page of events and, through ndata, the number of events matching the same
    /// filter. The query takes the newest index+maxelements rows, keeps the oldest maxelements of
    /// those and returns them newest first. With index 20 and maxelements 10 it returns the 21st to
    /// 30th newest events. Null Description, User and Device values become placeholders instead of
    /// throwing.
    /// </summary>
    internal List<EventLogEntryDescriptor> GetEvents2(string user, int usercategory, string plantname,int index, int maxelements, bool nofilter, out int ndata)
    {
      List<EventLogEntryDescriptor> events = new List<EventLogEntryDescriptor>();
      lock (this)
      {
        ndata = 0;
      string connString;
        string connCount;
      if (nofilter)
        {
          connCount = @"SELECT COUNT (*) FROM Events;";
        connString = @"SELECT* FROM( SELECT Top "+maxelements.ToString()+ " * FROM ( SELECT TOP " + (index + maxelements).ToString() + @" * FROM ( SELECT TOP " + (index + maxelements).ToString() + @" * FROM Events ORDER BY Timestamp DESC) ORDER BY ID DESC) AS sub1 ORDER BY sub1.Timestamp) AS clients ORDER BY Timestamp DESC";
      }
      else
        {
          connCount = @"SELECT COUNT (*) FROM Events WHERE ((Events.PlantID=? AND  Events.UserCategory<" + usercategory.ToString() + @") OR Events.User=?  );";
          connString = @"SELECT* FROM( SELECT Top "+maxelements.ToString()+ " * FROM ( SELECT TOP " + (index + maxelements).ToString() + @" * FROM ( SELECT TOP " + (index + maxelements).ToString() + @" * FROM Events WHERE((Events.PlantID =? AND  Events.UserCategory<" + usercategory.ToString() + @") OR Events.User=?  ) ORDER BY Timestamp DESC) ORDER BY ID DESC) AS sub1 ORDER BY sub1.Timestamp) AS clients ORDER BY Timestamp DESC";
        }

        OleDbDataAdapter da = new OleDbDataAdapter(connString, dbconnection);
        if (!nofilter)
        {
          da.SelectCommand.Parameters.AddWithValue("@PlantID", plantname ?? "");
          da.SelectCommand.Parameters.AddWithValue("@User", user ?? "");
        }

        DataSet ds = new DataSet(EventsTableName);
        da.Fill(ds, EventsTableName);

        bool deviceEnabled = ds.Tables[EventsTableName].Columns.IndexOf("Device") >= 0;

        foreach (DataRow row in ds.Tables[EventsTableName].Rows)
        {

          EventLogEntryDescriptor
          ride = new EventLogEntryDescriptor()
          {
            Category = (int)row["Category"],
            Timestamp = (DateTime)row["Timestamp"],
          };

          if (deviceEnabled && !(row["Device"] is DBNull))
            ride.Notes = (string)row["Notes"];
          else
            ride.Notes = "";


          if (!(row["Description"] is DBNull))
            ride.Description = (string)row["Description"];
          else
            ride.Description = "";

          if (!(row["User"] is DBNull))
            ride.User = (string)row["User"];
          else
            ride.User = "-";


          if (deviceEnabled && !(row["Device"] is DBNull))
            ride.Device = (string)row["Device"];
          else
            ride.Device = "-";

          events.Add(ride);
        }

        OleDbCommand cmd = new OleDbCommand();
        cmd.Connection = dbconnection;
        cmd.CommandText = connCount;
        if (!nofilter)
        {
          cmd.Parameters.AddWithValue("@PlantID", plantname ?? "");
          cmd.Parameters.AddWithValue("@User", user ?? "");
        }
        // ndata counts every matching row, not just the page, so the caller can work out how many
        // pages exist.
        ndata =(int)cmd.ExecuteScalar();
        // On the last page the query also returns rows of the previous page; keep only the remaining ones.
        int surplus = index + maxelements - ndata;
        // With 25 matching rows, index 20 and maxelements 10, the query returns the 16th to 25th
        // rows. The surplus is 5, so the five newest are removed and the 21st to 25th remain.
        if (surplus > 0)
          events.RemoveRange(0, Math.Min(surplus, events.Count));
      }
      return events;
    }

    /// <summary>
    /// Paged version of GetAlarms that uses the same nested TOP query and trimming as GetEvents2,
    /// filtered by PlantID. It also returns Notes when that column exists, and it reads a null Area
    /// as null rather than throwing.
    /// </summary>
    internal List<AlarmLogEntryDescriptor2> GetAlarms2(string plantname, int index, int maxelements, out int ndata)
    {
      List<AlarmLogEntryDescriptor2> alarms = new List<AlarmLogEntryDescriptor2>();
      lock (this)
      {
        ndata = 0;
        string connCount = @"SELECT COUNT (*) FROM Alarms WHERE(Alarms.PlantID=?);";
        
        OleDbDataAdapter da = new OleDbDataAdapter(@"SELECT* FROM( SELECT TOP " + maxelements.ToString() + @" * FROM ( SELECT TOP " + (index + maxelements).ToString() + @" * FROM ( SELECT TOP " + (index + maxelements).ToString() + @" * FROM Alarms WHERE(Alarms.PlantID=? ) ORDER BY Timestamp DESC) ORDER BY ID DESC) AS sub1 ORDER BY sub1.Timestamp) AS clients ORDER BY clients.Timestamp DESC", dbconnection);
        da.SelectCommand.Parameters.AddWithValue("@PlantID", plantname ?? "");

        DataSet ds = new DataSet(AlarmsTableName);
        da.Fill(ds, AlarmsTableName);

        bool deviceTimestampEnabled = ds.Tables[AlarmsTableName].Columns.IndexOf("DeviceTimestamp") >= 0;
        bool notesenabled = ds.Tables[AlarmsTableName].Columns.IndexOf("Notes") >= 0;
       

        foreach (DataRow row in ds.Tables[AlarmsTableName].Rows)
        {
          AlarmLogEntryDescriptor2
          ride = new AlarmLogEntryDescriptor2()
          {
            Operation = (int)row["Operation"],
            Tag = (string)row["Tag"],
            Area = row["Area"] as string,
            
            Timestamp = (DateTime)row["Timestamp"],
            Duration = (int)row["Duration"],
            Description = (string)row["Description"],
            User = (string)row["User"],
            
          };

          if (deviceTimestampEnabled && !(row["DeviceTimestamp"] is DBNull))
            ride.DeviceTimestamp = (DateTime)row["DeviceTimestamp"];
          else
            ride.DeviceTimestamp = DateTime.MinValue;

          if (notesenabled && !(row["Notes"] is DBNull))
            ride.Notes =(string) row["Notes"];
          else
            ride.Notes = "";
          alarms.Add(ride);
        }

        OleDbCommand cmd = new OleDbCommand();
        cmd.Connection = dbconnection;
        cmd.CommandText = connCount;
        cmd.Parameters.AddWithValue("@PlantID", plantname ?? "");
        // Total alarms of the plant; it is used below to trim the last page and is returned so the
        // caller can page.
        ndata = (int)cmd.ExecuteScalar();
        // On the last page the query also returns rows of the previous page; keep only the remaining ones.
        int surplus = index + maxelements - ndata;
        if (surplus > 0)
          alarms.RemoveRange(0, Math.Min(surplus, alarms.Count));

      }
      return alarms;
    }
  }
}
