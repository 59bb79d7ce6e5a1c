using System;
using System.Globalization;
using System.Text.RegularExpressions;

namespace Scada.Server.Logs
{
    /// <summary>
    /// The logs and trends keep their Access (Jet) SQL; SQLite, which serves them here, has LIMIT
    /// where Jet has TOP, DELETE without "*", quoted dates where Jet has #date# and INTEGER PRIMARY KEY
    /// AUTOINCREMENT columns. A single-level "SELECT TOP n ..." becomes "SELECT ... LIMIT n"; the
    /// rest of the text is left as it is.
    /// </summary>
    internal static class JetSql
    {
        internal static string ToSqlite(string sql)
        {
            sql = Regex.Replace(sql, @"DELETE\s+\*\s+FROM", "DELETE FROM", RegexOptions.IgnoreCase);
            sql = Regex.Replace(sql, @"#([\d/: -]+)#", m => DateTime.Parse(m.Groups[1].Value, CultureInfo.InvariantCulture).ToString("\\'yyyy-MM-dd HH:mm:ss\\'", CultureInfo.InvariantCulture));
            sql = Regex.Replace(sql, @"(\[\w+\]) AUTOINCREMENT NOT NULL PRIMARY KEY", "$1 INTEGER PRIMARY KEY AUTOINCREMENT");
            Match top = Regex.Match(sql, @"^\s*SELECT\s+TOP\s+(\d+)\s+(.*?);?\s*$", RegexOptions.IgnoreCase | RegexOptions.Singleline);
            return top.Success && !Regex.IsMatch(top.Groups[2].Value, @"\bSELECT\b", RegexOptions.IgnoreCase)
                ? "SELECT " + top.Groups[2].Value + " LIMIT " + top.Groups[1].Value : sql;
        }
    }
}
