using System.Text.RegularExpressions;

namespace Scada.Server.Logs
{
    /// <summary>
    /// The logs and trends keep their Access (Jet) SQL; SQLite, which serves them here, has LIMIT
    /// where Jet has TOP, and DELETE without "*". A single-level "SELECT TOP n ..." becomes
    /// "SELECT ... LIMIT n"; the rest of the text is left as it is.
    /// For the trends also: a nested "(SELECT TOP n ...)", Jet's #date# literals (month/day/year or
    /// year-month-day) become 'yyyy-MM-dd HH:mm:ss' text, and the AUTOINCREMENT key column of a new table
    /// an INTEGER PRIMARY KEY AUTOINCREMENT.
    /// </summary>
    internal static class JetSql
    {
        internal static string ToSqlite(string sql)
        {
            sql = Regex.Replace(sql, @"DELETE\s+\*\s+FROM", "DELETE FROM", RegexOptions.IgnoreCase);
            sql = Regex.Replace(sql, @"\(SELECT\s+TOP\s+(\d+)\s+([^()]*)\)", "(SELECT $2 LIMIT $1)", RegexOptions.IgnoreCase);
            sql = Regex.Replace(sql, @"#(\d{1,2})/(\d{1,2})/(\d{4}) (\d{1,2}):(\d{2}):(\d{2})#", m => string.Format("'{0}-{1:00}-{2:00} {3:00}:{4}:{5}'",
                m.Groups[3].Value, int.Parse(m.Groups[1].Value), int.Parse(m.Groups[2].Value), int.Parse(m.Groups[4].Value), m.Groups[5].Value, m.Groups[6].Value));
            sql = Regex.Replace(sql, @"#(\d{4}-\d{2}-\d{2} \d{2}:\d{2}:\d{2})#", "'$1'");
            sql = Regex.Replace(sql, @"AUTOINCREMENT NOT NULL PRIMARY KEY", "INTEGER PRIMARY KEY AUTOINCREMENT", RegexOptions.IgnoreCase);
            Match top = Regex.Match(sql, @"^\s*SELECT\s+TOP\s+(\d+)\s+(.*?);?\s*$", RegexOptions.IgnoreCase | RegexOptions.Singleline);
            return top.Success && !Regex.IsMatch(top.Groups[2].Value, @"\bSELECT\b", RegexOptions.IgnoreCase)
                ? "SELECT " + top.Groups[2].Value + " LIMIT " + top.Groups[1].Value : sql;
        }
    }
}
