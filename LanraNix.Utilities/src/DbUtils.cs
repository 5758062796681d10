/*
 * Runs SQL through System.Data.SQLite. Each entry point first passes its connection string through
 * ResolveConnectionString, so a string holding the |DataDirectory| token names a real file. Each
 * call opens its own connection and closes it before returning, so calls share no state.
 */
using System;
using System.Data;
using System.Data.SQLite;
using System.IO;

namespace LanraNix.Utilities
{
    /// <summary>
    /// Runs SQL against the program's SQLite database, named by a connection string.
    /// "|DataDirectory|" in the string stands for the AppDomain's DataDirectory, or the
    /// program's folder when none is set.
    /// </summary>
    public static class DbUtils
    {
        public static string ResolveConnectionString(string connectionString)
        {
            // A null string, or one without the token, is returned as it was; this check ignores
            // case.
            if (connectionString == null || connectionString.IndexOf("|DataDirectory|", StringComparison.OrdinalIgnoreCase) < 0)
                return connectionString;
            var dir = AppDomain.CurrentDomain.GetData("DataDirectory") as string;
            if (string.IsNullOrEmpty(dir))
                dir = AppDomain.CurrentDomain.BaseDirectory;
            // Trailing slashes are trimmed and one separator is added, so "|DataDirectory|tax.db"
            // becomes folder + separator + "tax.db" whether or not the folder path ended in a
            // slash.
            dir = dir.TrimEnd('\\', '/') + Path.DirectorySeparatorChar;
            return connectionString.Replace("|DataDirectory|", dir);
        }

        public static string GetSqLiteFilePath(string connectionString)
        {
            return new SQLiteConnectionStringBuilder(ResolveConnectionString(connectionString)).DataSource;
        }

        public static DataSet ExecuteSqLiteDataset(string connectionString, string query, params SQLiteParameter[] parameters)
        {
            using (var connection = new SQLiteConnection(ResolveConnectionString(connectionString)))
            using (var command = new SQLiteCommand(query, connection))
            {
                command.Parameters.AddRange(parameters);
                var dataSet = new DataSet();
                using (var adapter = new SQLiteDataAdapter(command))
                    adapter.Fill(dataSet);
                return dataSet;
            }
        }

        public static int ExecuteSqLiteNonQuery(string connectionString, string query, params SQLiteParameter[] parameters)
        {
            using (var connection = new SQLiteConnection(ResolveConnectionString(connectionString)))
            using (var command = new SQLiteCommand(query, connection))
            {
                command.Parameters.AddRange(parameters);
                // ExecuteNonQuery, unlike the adapter, needs an open connection.
                connection.Open();
                return command.ExecuteNonQuery();
            }
        }
    }
}
