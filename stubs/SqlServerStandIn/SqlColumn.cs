// Stands in for Microsoft SQL Server: a column of a table or table type as the T-SQL schema declares
// it, with SQL Server's conversions from what a client sends to what SQLite stores and back.
using System;
using System.Globalization;
using System.Text.RegularExpressions;

namespace SqlServerStandIn
{
    internal sealed class SqlColumn
    {
        public string Name;
        public string TypeName;     // bigint, int, bit, decimal, date, nvarchar, ...
        public int MaxLength;       // characters for nvarchar; -1 for max
        public byte Precision, Scale;
        public bool Nullable = true;

        private static readonly Regex Definition = new Regex(
            @"^\[(?<name>[^\]]+)\]\s+(?<type>\w+)(\s*\(\s*(?<a>\w+)\s*(,\s*(?<b>\d+)\s*)?\))?\s*(?<null>NOT\s+NULL|NULL)?\s*(?<pk>PRIMARY\s+KEY)?$",
            RegexOptions.IgnoreCase);

        /// <summary>Parses "[Name] type[(n[, s])] [NOT NULL|NULL] [PRIMARY KEY]"; null if it is no column definition.</summary>
        public static SqlColumn Parse(string text, out bool primaryKey)
        {
            primaryKey = false;
            var m = Definition.Match(text.Trim());
            if (!m.Success) return null;
            var c = new SqlColumn { Name = m.Groups["name"].Value, TypeName = m.Groups["type"].Value.ToLowerInvariant() };
            var a = m.Groups["a"].Value;
            switch (c.TypeName)
            {
                case "bigint": case "int": case "bit": case "date": case "float": break;
                case "decimal": case "numeric":
                    c.Precision = a.Length > 0 ? byte.Parse(a) : (byte)18;
                    c.Scale = m.Groups["b"].Success ? byte.Parse(m.Groups["b"].Value) : (byte)0;
                    break;
                case "nvarchar": case "nchar": case "varchar": case "char":
                    // char and varchar columns are kept as nvarchar here, unlike SQL Server, where
                    // they stay distinct non-Unicode types with their own storage and catalog
                    // lengths.
                    c.TypeName = "nvarchar";
                    c.MaxLength = a.Length == 0 ? 1 : a.Equals("max", StringComparison.OrdinalIgnoreCase) ? -1 : int.Parse(a);
                    break;
                default:
                    // Any type outside this list, such as datetime or uniqueidentifier, is
                    // rejected here, while SQL Server accepts them.
                    throw new SqlError(2715, 16, $"Column, parameter, or variable #1: Cannot find data type {m.Groups["type"].Value}.");
            }
            c.Nullable = !m.Groups["null"].Value.StartsWith("NOT", StringComparison.OrdinalIgnoreCase);
            primaryKey = m.Groups["pk"].Success;
            if (primaryKey) c.Nullable = false;
            return c;
        }

        public string SqliteType => TypeName == "bigint" || TypeName == "int" || TypeName == "bit" ? "INTEGER" : TypeName == "float" ? "REAL" : "TEXT";

        /// <summary>Byte length as sys.columns.max_length gives it.</summary>
        public int CatalogMaxLength
        {
            get
            {
                switch (TypeName)
                {
                    case "bigint": case "float": return 8;
                    case "int": return 4;
                    case "bit": return 1;
                    case "date": return 3;
                    case "decimal": case "numeric": return Precision <= 9 ? 5 : Precision <= 19 ? 9 : Precision <= 28 ? 13 : 17;
                    default: return MaxLength < 0 ? -1 : MaxLength * 2;
                }
            }
        }

        /// <summary>Converts a value sent by the client (mostly text from an untyped DataTable) to the stored form, as SQL Server converts it to the declared type.</summary>
        public object ToStorage(object value)
        {
            if (value == null || value is DBNull)
            {
                if (!Nullable) throw new SqlError(515, 16, $"Cannot insert the value NULL into column '{Name}'; column does not allow nulls. INSERT fails.");
                return null;
            }
            var text = value as string;
            try
            {
                switch (TypeName)
                {
                    case "bigint":
                        return text != null ? long.Parse(text.Trim(), CultureInfo.InvariantCulture) : Convert.ToInt64(value);
                    case "int":
                        return (long)(text != null ? int.Parse(text.Trim(), CultureInfo.InvariantCulture) : Convert.ToInt32(value));
                    case "bit":
                        if (text != null)
                        {
                            var t = text.Trim();
                            if (t.Equals("true", StringComparison.OrdinalIgnoreCase)) return 1L;
                            if (t.Equals("false", StringComparison.OrdinalIgnoreCase)) return 0L;
                            return decimal.Parse(t, NumberStyles.Float, CultureInfo.InvariantCulture) != 0 ? 1L : 0L;
                        }
                        return Convert.ToDecimal(value) != 0 ? 1L : 0L;
                    case "float":
                        return text != null ? double.Parse(text.Trim(), NumberStyles.Float, CultureInfo.InvariantCulture) : Convert.ToDouble(value);
                    case "decimal": case "numeric":
                    {
                        var d = text != null ? decimal.Parse(text.Trim(), NumberStyles.Float, CultureInfo.InvariantCulture) : Convert.ToDecimal(value);
                        d = Math.Round(d, Scale, MidpointRounding.AwayFromZero);
                        var integerDigits = decimal.Truncate(Math.Abs(d)).ToString(CultureInfo.InvariantCulture).TrimStart('0').Length;
                        if (integerDigits > Precision - Scale)
                            throw new SqlError(8115, 16, $"Arithmetic overflow error converting nvarchar to data type {TypeName}.");
                        return d.ToString("F" + Scale, CultureInfo.InvariantCulture);
                    }
                    case "date":
                    {
                        DateTime date;
                        if (value is DateTime dt) date = dt;
                        else if (!DateTime.TryParse(text, CultureInfo.GetCultureInfo("en-US"), DateTimeStyles.None, out date))
                            date = DateTime.Parse(text, CultureInfo.InvariantCulture);
                        return date.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture);
                    }
                    default:
                    {
                        var s = text ?? Convert.ToString(value, CultureInfo.InvariantCulture);
                        if (MaxLength > 0 && s.Length > MaxLength)
                            throw new SqlError(8152, 16, "String or binary data would be truncated.");
                        return s;
                    }
                }
            }
            catch (FormatException)
            {
                throw new SqlError(8114, 16, $"Error converting data type nvarchar to {TypeName}.");
            }
            catch (OverflowException)
            {
                throw new SqlError(8115, 16, $"Arithmetic overflow error converting nvarchar to data type {TypeName}.");
            }
        }

        /// <summary>Converts a stored SQLite value to the .NET value that the TDS row writer sends for this type.</summary>
        public object FromStorage(object value)
        {
            if (value == null || value is DBNull) return null;
            switch (TypeName)
            {
                case "bigint": case "int": return Convert.ToInt64(value, CultureInfo.InvariantCulture);
                case "bit": return Convert.ToInt64(value, CultureInfo.InvariantCulture) != 0;
                case "float": return Convert.ToDouble(value, CultureInfo.InvariantCulture);
                case "decimal": case "numeric": return Convert.ToDecimal(value, CultureInfo.InvariantCulture);
                case "date": return DateTime.ParseExact(Convert.ToString(value, CultureInfo.InvariantCulture), "yyyy-MM-dd", CultureInfo.InvariantCulture);
                default: return Convert.ToString(value, CultureInfo.InvariantCulture);
            }
        }
    }

    /// <summary>An error that goes back to the client as a TDS ERROR token.</summary>
    internal sealed class SqlError : Exception
    {
        public readonly int Number;
        public readonly byte Severity;

        public SqlError(int number, byte severity, string message) : base(message)
        {
            Number = number;
            Severity = severity;
        }
    }
}
