-- Table layout of the data logger (datalogger.mdb), as 011 SelriVo/DataLogger/Trend.cs creates and reads it:
-- one table per trend, named <plant>_<trend>, with a value and a quality column per track (V0/Q0 ... Vn/Qn).
-- The file is an SQLite database here (Mono.Data.Sqlite), created on the first start; its Jet SQL goes through JetSql.
CREATE TABLE Demo_Temperatures ([Count] INTEGER PRIMARY KEY AUTOINCREMENT, [Timestamp] TIMESTAMP NOT NULL,
  [V0] DOUBLE NOT NULL, [Q0] INT NOT NULL, [TTS] DOUBLE NOT NULL);
