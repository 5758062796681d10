// Stands in for Microsoft SQL Server: the database engine part. Tables, table types and the sys.*
// catalog live in SQLite; the T-SQL that the schema script and the Forms2021 callers send is
// translated to SQLite, with table-valued parameters loaded into temporary tables.
using System;
using System.Collections.Generic;
using System.Data.SQLite;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

namespace SqlServerStandIn
{
    /// <summary>A table-valued parameter as received: its type name and rows (one value per type column).</summary>
    internal sealed class TableValue
    {
        public string Schema, TypeName;
        public int ColumnCount;   // -1 when the client sent the parameter as null (no rows)
        public List<object[]> Rows = new List<object[]>();
    }

    /// <summary>A result set to send back.</summary>
    internal sealed class ResultSet
    {
        public List<SqlColumn> Columns = new List<SqlColumn>();
        public List<object[]> Rows = new List<object[]>();
    }

    internal sealed class Engine
    {
        private readonly string _connectionString;
        private readonly object _catalogLock = new object();
        /// <summary>Tables and table types by "schema.name", with their columns in column_id order.</summary>
        private readonly Dictionary<string, List<SqlColumn>> _objects = new Dictionary<string, List<SqlColumn>>(StringComparer.OrdinalIgnoreCase);
        private readonly Dictionary<string, string> _primaryKeyNames = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);

        public Engine(string dataFile, string schemaScript)
        {
            _connectionString = $"Data Source={dataFile};Version=3;Pooling=False";
            using (var c = Open())
            {
                bool fresh;
                using (var cmd = new SQLiteCommand("SELECT count(*) FROM sqlite_master WHERE name = 'sys_schemas'", c))
                    fresh = Convert.ToInt64(cmd.ExecuteScalar()) == 0;
                if (fresh)
                {
                    // The catalog is kept in ordinary tables named sys_schemas, sys_objects and so
                    // on, seeded with the dbo schema only. SQL Server exposes sys.schemas and the
                    // rest as views, and every database there also has schemas such as sys and
                    // guest.
                    Run(c, @"CREATE TABLE sys_schemas (schema_id INTEGER PRIMARY KEY, name TEXT COLLATE NOCASE NOT NULL UNIQUE);
                        CREATE TABLE sys_objects (object_id INTEGER PRIMARY KEY, name TEXT COLLATE NOCASE NOT NULL, schema_id INTEGER NOT NULL, parent_object_id INTEGER NOT NULL, type TEXT NOT NULL);
                        CREATE TABLE sys_table_types (user_type_id INTEGER PRIMARY KEY, name TEXT COLLATE NOCASE NOT NULL, schema_id INTEGER NOT NULL, type_table_object_id INTEGER NOT NULL);
                        CREATE TABLE sys_columns (object_id INTEGER NOT NULL, name TEXT COLLATE NOCASE NOT NULL, column_id INTEGER NOT NULL, type_name TEXT NOT NULL,
                            max_length INTEGER NOT NULL, precision INTEGER NOT NULL, scale INTEGER NOT NULL, is_nullable INTEGER NOT NULL, PRIMARY KEY (object_id, column_id));
                        INSERT INTO sys_schemas (schema_id, name) VALUES (1, 'dbo');");
                    // The schema script runs only when the catalog tables are missing, so a later
                    // change to the script has no effect on an existing data file.
                    RunScript(c, File.ReadAllText(schemaScript));
                }
                LoadCatalog(c);
            }
        }

        public SQLiteConnection Open()
        {
            var c = new SQLiteConnection(_connectionString);
            c.Open();
            Run(c, "PRAGMA busy_timeout = 30000;");
            return c;
        }

        private static void Run(SQLiteConnection c, string sql, params (string, object)[] parameters)
        {
            using (var cmd = new SQLiteCommand(sql, c))
            {
                foreach (var (name, value) in parameters) cmd.Parameters.AddWithValue(name, value ?? DBNull.Value);
                cmd.ExecuteNonQuery();
            }
        }

        private static long Scalar(SQLiteConnection c, string sql, params (string, object)[] parameters)
        {
            using (var cmd = new SQLiteCommand(sql, c))
            {
                foreach (var (name, value) in parameters) cmd.Parameters.AddWithValue(name, value);
                var v = cmd.ExecuteScalar();
                return v == null || v is DBNull ? 0 : Convert.ToInt64(v);
            }
        }

        private void LoadCatalog(SQLiteConnection c)
        {
            _objects.Clear();
            using (var cmd = new SQLiteCommand(@"SELECT s.name, o.name, c.name, c.type_name, c.max_length, c.precision, c.scale, c.is_nullable, o.type
                FROM sys_objects o INNER JOIN sys_schemas s ON s.schema_id = o.schema_id INNER JOIN sys_columns c ON c.object_id = o.object_id
                ORDER BY o.object_id, c.column_id", c))
            using (var r = cmd.ExecuteReader())
            {
                while (r.Read())
                {
                    var key = r.GetString(0) + "." + r.GetString(1);
                    if (!_objects.TryGetValue(key, out var list)) _objects[key] = list = new List<SqlColumn>();
                    var type = r.GetString(3);
                    var maxLength = Convert.ToInt32(r.GetValue(4));
                    list.Add(new SqlColumn
                    {
                        Name = r.GetString(2), TypeName = type, Precision = Convert.ToByte(r.GetValue(5)), Scale = Convert.ToByte(r.GetValue(6)),
                        Nullable = Convert.ToInt64(r.GetValue(7)) != 0, MaxLength = type == "nvarchar" ? (maxLength < 0 ? -1 : maxLength / 2) : 0,
                    });
                }
            }
            using (var cmd = new SQLiteCommand(@"SELECT s.name, t.name, o.name FROM sys_objects o INNER JOIN sys_objects t ON t.object_id = o.parent_object_id
                INNER JOIN sys_schemas s ON s.schema_id = t.schema_id WHERE o.type = 'PK'", c))
            using (var r = cmd.ExecuteReader())
                while (r.Read()) _primaryKeyNames[r.GetString(0) + "." + r.GetString(1)] = r.GetString(2);
        }

        // ---- The schema script: CREATE SCHEMA, CREATE TABLE, CREATE TYPE ... AS TABLE, batches split by GO.

        private static readonly Regex CreateSchema = new Regex(@"^CREATE\s+SCHEMA\s+\[?(?<s>[^\]\s]+)\]?$", RegexOptions.IgnoreCase | RegexOptions.Singleline);
        private static readonly Regex CreateTable = new Regex(
            @"^CREATE\s+(?<kind>TABLE|TYPE)\s+\[(?<s>[^\]]+)\]\.\[(?<n>[^\]]+)\]\s+(?<astable>AS\s+TABLE\s*)?\((?<defs>.*)\)$", RegexOptions.IgnoreCase | RegexOptions.Singleline);
        private static readonly Regex Constraint = new Regex(
            @"^(CONSTRAINT\s+\[(?<name>[^\]]+)\]\s+)?PRIMARY\s+KEY\s*(CLUSTERED\s*)?\((?<cols>[^)]*)\)$", RegexOptions.IgnoreCase | RegexOptions.Singleline);

        private void RunScript(SQLiteConnection c, string script)
        {
            using (var tx = c.BeginTransaction())
            {
                // Batches are split at lines that hold only GO, as sqlcmd and SSMS do on the
                // client. SQL Server itself rejects GO as a statement.
                foreach (var batch in Regex.Split(script, @"^\s*GO\s*$", RegexOptions.Multiline | RegexOptions.IgnoreCase))
                {
                    var text = Regex.Replace(batch, @"--[^\n]*", "");
                    foreach (var statement in SplitTopLevel(text, ';'))
                    {
                        var s = statement.Trim();
                        if (s.Length == 0) continue;
                        Match m;
                        if ((m = CreateSchema.Match(s)).Success)
                            Run(c, "INSERT INTO sys_schemas (name) VALUES (@n)", ("@n", m.Groups["s"].Value));
                        else if ((m = CreateTable.Match(s)).Success)
                            CreateObject(c, m);
                        else
                            throw new NotSupportedException("The stand-in cannot run this statement of the schema script: " + s);
                    }
                }
                tx.Commit();
            }
        }

        private void CreateObject(SQLiteConnection c, Match m)
        {
            bool isType = m.Groups["kind"].Value.Equals("TYPE", StringComparison.OrdinalIgnoreCase);
            string schema = m.Groups["s"].Value, name = m.Groups["n"].Value;
            long schemaId = Scalar(c, "SELECT schema_id FROM sys_schemas WHERE name = @s", ("@s", schema));
            if (schemaId == 0) throw new NotSupportedException($"Schema {schema} does not exist");
            var columns = new List<SqlColumn>();
            var primaryKey = new List<string>();
            string primaryKeyName = null;
            foreach (var def in SplitTopLevel(m.Groups["defs"].Value, ','))
            {
                var column = SqlColumn.Parse(def, out bool pk);
                if (column != null)
                {
                    columns.Add(column);
                    if (pk) primaryKey.Add(column.Name);
                    continue;
                }
                var cm = Constraint.Match(def.Trim());
                if (!cm.Success) throw new NotSupportedException("The stand-in cannot read this column definition: " + def);
                primaryKeyName = cm.Groups["name"].Success ? cm.Groups["name"].Value : null;
                primaryKey.AddRange(cm.Groups["cols"].Value.Split(',').Select(x => x.Trim().Trim('[', ']')));
            }
            foreach (var col in columns.Where(x => primaryKey.Contains(x.Name))) col.Nullable = false;

            Run(c, "INSERT INTO sys_objects (name, schema_id, parent_object_id, type) VALUES (@n, @s, 0, @t)",
                ("@n", isType ? "TT_" + name : name), ("@s", schemaId), ("@t", isType ? "TT" : "U"));
            long objectId = Scalar(c, "SELECT last_insert_rowid()");
            if (isType)
                Run(c, "INSERT INTO sys_table_types (name, schema_id, type_table_object_id) VALUES (@n, @s, @o)", ("@n", name), ("@s", schemaId), ("@o", objectId));
            for (int i = 0; i < columns.Count; i++)
            {
                var col = columns[i];
                Run(c, @"INSERT INTO sys_columns (object_id, name, column_id, type_name, max_length, precision, scale, is_nullable)
                    VALUES (@o, @n, @i, @t, @l, @p, @s, @u)", ("@o", objectId), ("@n", col.Name), ("@i", i + 1), ("@t", col.TypeName),
                    ("@l", col.CatalogMaxLength), ("@p", col.Precision), ("@s", col.Scale), ("@u", col.Nullable ? 1 : 0));
            }
            if (isType) return;
            // A key without a named constraint is called "PK_" plus the table name. SQL Server
            // generates names like PK__table__ followed by a hex suffix.
            if (primaryKey.Count > 0)
                Run(c, "INSERT INTO sys_objects (name, schema_id, parent_object_id, type) VALUES (@n, @s, @p, 'PK')",
                    ("@n", primaryKeyName ?? "PK_" + name), ("@s", schemaId), ("@p", objectId));
            var ddl = new StringBuilder($"CREATE TABLE {Quote(schema + "." + name)} (");
            ddl.Append(string.Join(", ", columns.Select(x => $"{Quote(x.Name)} {x.SqliteType}{(x.Nullable ? "" : " NOT NULL")}")));
            if (primaryKey.Count > 0) ddl.Append(", PRIMARY KEY (" + string.Join(", ", primaryKey.Select(Quote)) + ")");
            ddl.Append(")");
            Run(c, ddl.ToString());
        }

        private static string Quote(string identifier) => "\"" + identifier.Replace("\"", "\"\"") + "\"";

        private static IEnumerable<string> SplitTopLevel(string text, char separator)
        {
            int depth = 0, start = 0;
            for (int i = 0; i < text.Length; i++)
            {
                if (text[i] == '(') depth++;
                else if (text[i] == ')') depth--;
                else if (text[i] == separator && depth == 0)
                {
                    yield return text.Substring(start, i - start);
                    start = i + 1;
                }
            }
            yield return text.Substring(start);
        }

        // ---- Statements sent by the callers.

        private static readonly Regex UpdateJoin = new Regex(
            @"^UPDATE\s+(?<t>\w+)\s+SET\s+(?<set>.*?)\s+FROM\s+(?<table>\S+)\s+(AS\s+)?(?<a>\w+)\s+INNER\s+JOIN\s+(?<src>\S+)\s+(AS\s+)?(?<b>\w+)\s+ON\s+(?<on>.*)$",
            RegexOptions.IgnoreCase | RegexOptions.Singleline);
        private static readonly Regex DeleteJoin = new Regex(
            @"^DELETE\s+(FROM\s+)?(?<t>\w+)\s+FROM\s+(?<table>\S+)\s+(AS\s+)?(?<a>\w+)\s+INNER\s+JOIN\s+(?<src>\S+)\s+(AS\s+)?(?<b>\w+)\s+ON\s+(?<on>.*)$",
            RegexOptions.IgnoreCase | RegexOptions.Singleline);

        /// <summary>Runs one statement on a session's SQLite connection. Returns a result set for SELECT, else the row count.</summary>
        public ResultSet Execute(SQLiteConnection c, string sql, Dictionary<string, object> parameters, out long rowCount)
        {
            rowCount = 0;
            var statement = sql.Trim().TrimEnd(';').Trim();
            var tableValues = parameters.Where(p => p.Value is TableValue).ToList();
            var temporary = new List<string>();
            try
            {
                foreach (var p in tableValues)
                    temporary.Add(LoadTableValue(c, p.Key, (TableValue)p.Value));
                var translated = Translate(statement, tableValues.Select(p => p.Key));
                using (var cmd = new SQLiteCommand(translated, c))
                {
                    foreach (var p in parameters.Where(p => !(p.Value is TableValue)))
                        if (translated.IndexOf(p.Key, StringComparison.OrdinalIgnoreCase) >= 0)
                            cmd.Parameters.AddWithValue(p.Key, p.Value ?? DBNull.Value);
                    // Only a statement that begins with SELECT returns rows. A query that opens
                    // with WITH runs as a non-query here, while SQL Server returns its result set.
                    if (!statement.StartsWith("SELECT", StringComparison.OrdinalIgnoreCase))
                    {
                        rowCount = cmd.ExecuteNonQuery();
                        return null;
                    }
                    return ReadResult(cmd, statement);
                }
            }
            catch (SQLiteException e)
            {
                throw Translate(e, statement);
            }
            finally
            {
                foreach (var t in temporary) Run(c, "DROP TABLE IF EXISTS temp." + t);
            }
        }

        private string LoadTableValue(SQLiteConnection c, string parameterName, TableValue value)
        {
            var typeKey = value.Schema + "." + value.TypeName;
            if (!_objects.TryGetValue(value.Schema + ".TT_" + value.TypeName, out var columns))
                throw new SqlError(2715, 16, $"Column, parameter, or variable {parameterName}: Cannot find data type {typeKey}.");
            if (value.ColumnCount >= 0 && value.ColumnCount != columns.Count)
                throw new SqlError(8047, 16, $"The incoming tabular data stream (TDS) remote procedure call (RPC) protocol stream is incorrect. Table-valued parameter {parameterName} has {value.ColumnCount} columns, its type {typeKey} has {columns.Count}.");
            var table = Quote("tvp_" + parameterName.TrimStart('@'));
            Run(c, "DROP TABLE IF EXISTS temp." + table);
            Run(c, $"CREATE TEMP TABLE {table} (" + string.Join(", ", columns.Select(x => $"{Quote(x.Name)} {x.SqliteType}")) + ")");
            var insert = $"INSERT INTO temp.{table} VALUES (" + string.Join(", ", columns.Select((x, i) => "@p" + i)) + ")";
            using (var cmd = new SQLiteCommand(insert, c))
            {
                foreach (var row in value.Rows)
                {
                    cmd.Parameters.Clear();
                    for (int i = 0; i < columns.Count; i++)
                        cmd.Parameters.AddWithValue("@p" + i, columns[i].ToStorage(row[i]) ?? DBNull.Value);
                    cmd.ExecuteNonQuery();
                }
            }
            return table;
        }

        /// <summary>T-SQL to SQLite: [schema].[name] and sys.x become the stand-in's tables, [c] becomes "c",
        /// table-valued parameters become their temporary tables, and UPDATE/DELETE with a join become SQLite's forms.</summary>
        private static string Translate(string sql, IEnumerable<string> tableParameters)
        {
            var s = Regex.Replace(sql, @"\[([^\]]+)\]\.\[([^\]]+)\]", m => Quote(m.Groups[1].Value + "." + m.Groups[2].Value));
            s = Regex.Replace(s, @"\bsys\.(\w+)", "sys_$1", RegexOptions.IgnoreCase);
            s = Regex.Replace(s, @"\[([^\]]+)\]", m => Quote(m.Groups[1].Value));
            foreach (var p in tableParameters)
                s = Regex.Replace(s, Regex.Escape(p) + @"\b", "temp." + Quote("tvp_" + p.TrimStart('@')), RegexOptions.IgnoreCase);
            Match m2;
            if ((m2 = UpdateJoin.Match(s)).Success && m2.Groups["t"].Value == m2.Groups["a"].Value)
            {
                var a = m2.Groups["a"].Value;
                var set = Regex.Replace(m2.Groups["set"].Value, @"(^|,)\s*" + a + @"\.(""[^""]+""|\w+)\s*=", "$1 $2 =");
                return $"UPDATE {m2.Groups["table"].Value} AS {a} SET {set} FROM {m2.Groups["src"].Value} AS {m2.Groups["b"].Value} WHERE {m2.Groups["on"].Value}";
            }
            if ((m2 = DeleteJoin.Match(s)).Success && m2.Groups["t"].Value == m2.Groups["a"].Value)
                return $"DELETE FROM {m2.Groups["table"].Value} AS {m2.Groups["a"].Value} WHERE EXISTS (SELECT 1 FROM {m2.Groups["src"].Value} AS {m2.Groups["b"].Value} WHERE {m2.Groups["on"].Value})";
            return s;
        }

        private ResultSet ReadResult(SQLiteCommand cmd, string statement)
        {
            // A result column takes its declared type from the table of the statement that has a column of that name.
            var known = new List<SqlColumn>();
            foreach (Match m in Regex.Matches(statement, @"\[([^\]]+)\]\.\[([^\]]+)\]"))
                if (_objects.TryGetValue(m.Groups[1].Value + "." + m.Groups[2].Value, out var cols)) known.AddRange(cols);
            var result = new ResultSet();
            var raw = new List<object[]>();
            using (var r = cmd.ExecuteReader())
            {
                for (int i = 0; i < r.FieldCount; i++)
                    result.Columns.Add(known.FirstOrDefault(x => x.Name.Equals(r.GetName(i), StringComparison.OrdinalIgnoreCase)));
                while (r.Read())
                {
                    var values = new object[r.FieldCount];
                    r.GetValues(values);
                    raw.Add(values);
                }
                for (int i = 0; i < result.Columns.Count; i++)
                {
                    if (result.Columns[i] != null)
                    {
                        var declared = result.Columns[i];
                        result.Columns[i] = new SqlColumn { Name = r.GetName(i), TypeName = declared.TypeName, MaxLength = declared.MaxLength,
                            Precision = declared.Precision, Scale = declared.Scale, Nullable = declared.Nullable };
                        continue;
                    }
                    // A column not found in a table named in the statement takes its type from its
                    // first non-null value: bigint for an integer, float for a real, and
                    // nvarchar(4000) for anything else or when every value is null. SQL Server
                    // reports the type the query declares.
                    var sample = raw.Select(v => v[i]).FirstOrDefault(v => v != null && !(v is DBNull));
                    result.Columns[i] = new SqlColumn { Name = r.GetName(i), TypeName = sample is long ? "bigint" : sample is double ? "float" : "nvarchar", MaxLength = 4000 };
                }
            }
            foreach (var values in raw)
                result.Rows.Add(values.Select((v, i) => result.Columns[i].FromStorage(v)).ToArray());
            return result;
        }

        private SqlError Translate(SQLiteException e, string statement)
        {
            var message = e.Message;
            var target = Regex.Match(statement, @"^(INSERT\s+INTO|UPDATE|DELETE)\b.*?\[([^\]]+)\]\.\[([^\]]+)\]", RegexOptions.IgnoreCase | RegexOptions.Singleline);
            var objectName = target.Success ? target.Groups[2].Value + "." + target.Groups[3].Value : "";
            // Any UNIQUE failure, not only one on the primary key, becomes error 2627 naming the
            // table's primary key. SQL Server names the UNIQUE KEY constraint that failed.
            if (message.IndexOf("UNIQUE constraint failed", StringComparison.OrdinalIgnoreCase) >= 0
                || message.IndexOf("PRIMARY KEY", StringComparison.OrdinalIgnoreCase) >= 0)
            {
                _primaryKeyNames.TryGetValue(objectName, out var pk);
                return new SqlError(2627, 14, $"Violation of PRIMARY KEY constraint '{pk}'. Cannot insert duplicate key in object '{objectName}'.");
            }
            if (message.IndexOf("NOT NULL constraint failed", StringComparison.OrdinalIgnoreCase) >= 0)
                return new SqlError(515, 16, $"Cannot insert the value NULL into column of '{objectName}'; column does not allow nulls. {message}");
            if (message.IndexOf("no such table", StringComparison.OrdinalIgnoreCase) >= 0)
                return new SqlError(208, 16, "Invalid object name. " + message);
            if (message.IndexOf("no such column", StringComparison.OrdinalIgnoreCase) >= 0)
                return new SqlError(207, 16, "Invalid column name. " + message);
            // Every other SQLite failure becomes error 102, the number SQL Server uses for syntax
            // errors, whatever its real cause.
            return new SqlError(102, 15, "The stand-in could not run the statement: " + message);
        }
    }
}
