-- Table layout of the alarm and event log (silvereyedb.mdb), as Scada/Server/Logs/Logs.cs reads and writes it.
-- The file is an SQLite database here (Mono.Data.Sqlite); INT columns read back as Int32, as the code casts them.
CREATE TABLE Alarms (ID INTEGER PRIMARY KEY AUTOINCREMENT, [Timestamp] DATETIME, DeviceTimestamp DATETIME, Duration INT, Status INT,
  Operation INT, Tag TEXT, Area TEXT, Description TEXT, PlantName TEXT, PlantID TEXT, [User] TEXT, Notes MEMO);
CREATE TABLE Events (ID INTEGER PRIMARY KEY AUTOINCREMENT, [Timestamp] DATETIME, Category INT, PlantName TEXT, PlantID TEXT,
  [User] TEXT, UserCategory TINYINT, Description TEXT, Notes MEMO, Device TEXT);
