/*
 * Extension that creates, names and adds a typed parameter to a SQLite command in one call.
 */
using Microsoft.Data.Sqlite;

namespace IFs.Data
{
    internal static class SqliteExtensions
    {
        public static SqliteParameter AddParameter(this SqliteCommand stmt, string name, SqliteType type)
        {
            var p = stmt.CreateParameter();

            // Prefixed so "id" binds to $id in the SQL.
            p.ParameterName = "$" + name;
            p.SqliteType = type;

            return stmt.Parameters.Add(p);
        }
    }
}
