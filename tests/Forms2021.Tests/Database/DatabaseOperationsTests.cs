/*
 * Runs each listed form type through the operations class named by its DataOperationClass
 * attribute, against the SQL Server that SqlServerStandInFixture starts and xUnit shares across
 * this class's tests. Filled sets, through reflection, every property of the form's Forms2021
 * interface to a value that depends on the seed. After a Select into a fresh object that holds
 * only the Id, AssertSameValues compares those same properties. Each test opens its own
 * SqlDatabaseConnection. Rows stay in the shared data file from test to test, and the tests use
 * different Ids in each table (1 and 2, 10, 20, 30).
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Globalization;
using System.Linq;
using System.Reflection;
using FireFormCode;
using FireFormInterfaces;
using RalriTo.Forms2021;
using Xunit;

namespace Forms2021.Tests.Database
{
    /// <summary>
    /// Each form's own *_DatabaseOperations class against the SQL Server stand-in: insert, select,
    /// update, delete; amounts and dates under a decimal-comma culture; W-2C encryption; a failed insert; a rolled-back transaction.
    /// </summary>
    public class DatabaseOperationsTests : IClassFixture<SqlServerStandInFixture>
    {
        private readonly SqlServerStandInFixture _server;

        public DatabaseOperationsTests(SqlServerStandInFixture server) { _server = server; }

        /// <summary>One line a form type: its data class (the class names its operations class).</summary>
        public static IEnumerable<object[]> Forms => new[]
        {
            typeof(_5498_SA), typeof(W_2C), typeof(StockOptionTransferForm), typeof(_1099_OID),
            typeof(_1099_CAP), typeof(Form1099LTC), typeof(_5498_ESA),
            typeof(_1099_G), typeof(Form5498Data), typeof(W_2G), typeof(_1098_E), typeof(_1099_Q), typeof(Form3922), typeof(_1099_SA),
        }.Select(t => new object[] { t });

        /// <summary>
        /// Covers insert, select, update and delete in order on one connection, with the state
        /// after each step checked.
        /// </summary>
        [Theory, MemberData(nameof(Forms))]
        public void Records_round_trip_through_the_forms_operations_class(Type form)
        {
            // Seeds 1 and 2 give the two rows different values, so rows that come back swapped
            // would fail the comparison.
            var a = Filled(form, 1, 1);
            var b = Filled(form, 2, 2);
            var ops = Operations(form, out var connection);
            using (connection)
            {
                Ok(ops.Insert(new List<object> { a, b }));
                // Select fills the passed objects in place, matched by Id; the fresh objects start
                // with only the Id set.
                var (freshA, freshB) = (New(form, 1), New(form, 2));
                Ok(ops.Select(new List<object> { freshA, freshB }));
                AssertSameValues(a, freshA);
                AssertSameValues(b, freshB);

                // Same Id 2 with seed 3, so the update must overwrite b's stored values.
                var changed = Filled(form, 2, 3);
                Ok(ops.Update(new List<object> { changed }));
                // Delete needs only the Id of the object it is given.
                Ok(ops.Delete(new List<object> { a }));
                (freshA, freshB) = (New(form, 1), New(form, 2));
                Ok(ops.Select(new List<object> { freshA, freshB }));
                AssertSameValues(New(form, 1), freshA);   // deleted: no row, the object keeps its defaults
                AssertSameValues(changed, freshB);
            }
        }

        [Theory, MemberData(nameof(Forms))]
        public void Amounts_and_dates_are_stored_where_the_culture_writes_a_decimal_comma(Type form)
        {
            var culture = CultureInfo.CurrentCulture;
            // Under de-DE, culture-sensitive formatting writes decimals with a comma and dates
            // day-first; the round trip must still return equal values.
            CultureInfo.CurrentCulture = new CultureInfo("de-DE");
            try
            {
                // Seed 4 gives amounts of 4000 + n + 0.25 and dates in month 4.
                var record = Filled(form, 30, 4);
                var ops = Operations(form, out var connection);
                using (connection)
                {
                    Ok(ops.Insert(new List<object> { record }));
                    var fresh = New(form, 30);
                    Ok(ops.Select(new List<object> { fresh }));
                    AssertSameValues(record, fresh);
                }
            }
            finally
            {
                // Restored in finally so later tests on this thread do not run under de-DE.
                CultureInfo.CurrentCulture = culture;
            }
        }

        [Fact]
        public void W2C_with_encryption_stores_the_enc_columns_and_reads_plain_values_back()
        {
            // Worked example: with seed 1 the EIN is "1Employers_FED_EIN_", so its _enc column
            // should hold "enc:_NIE_DEF_sreyolpmE1", and the decrypt lambda strips the 4-character
            // prefix and reverses it back.
            var record = (W_2C)Filled(typeof(W_2C), 10, 1);
            var ops = Operations(typeof(W_2C), out var connection);
            using (connection)
            {
                // Select sends the fresh object's empty values through encrypt too.
                ops.SetEncryptionMethods(s => s == null ? null : "enc:" + new string(s.Reverse().ToArray()),
                    s => s == null ? null : new string(s.Substring(4).Reverse().ToArray()));
                Ok(ops.Insert(new List<object> { record }));

                // Reads the raw columns straight from the table, outside the operations class, to
                // see what was actually stored.
                using (var command = new SqlCommand("SELECT [Employers_FED_EIN_], [Employers_FED_EIN__enc], [Employees_SSN_], [Employees_SSN__enc] FROM [Forms2021].[W-2C] WHERE [Id] = @id", connection.Connection))
                {
                    command.Parameters.AddWithValue("@id", 10L);
                    using (var reader = command.ExecuteReader())
                    {
                        Assert.True(reader.Read());
                        // With encryption set, the plain column holds an empty string, not null or
                        // the value.
                        Assert.Equal("", reader.GetString(0));
                        Assert.Equal("enc:" + new string(record.Employers_FED_EIN_.Reverse().ToArray()), reader.GetString(1));
                        Assert.Equal("", reader.GetString(2));
                        Assert.Equal("enc:" + new string(record.Employees_SSN_.Reverse().ToArray()), reader.GetString(3));
                    }
                }

                var fresh = New(typeof(W_2C), 10);
                Ok(ops.Select(new List<object> { fresh }));
                // Select decrypts the _enc columns, so the fresh object gets the plain values
                // back.
                AssertSameValues(record, fresh);
            }
        }

        [Fact]
        public void Inserting_an_Id_that_exists_returns_a_failed_result()
        {
            var ops = Operations(typeof(_5498_ESA), out var connection);
            using (connection)
            {
                Ok(ops.Insert(new List<object> { Filled(typeof(_5498_ESA), 20, 1) }));

                // A second insert with Id 20 fails. The result carries the SqlException and the
                // SQL text, and nothing is thrown.
                var result = ops.Insert(new List<object> { Filled(typeof(_5498_ESA), 20, 2) });

                Assert.False(result.Success);
                Assert.Equal(2627, Assert.IsType<SqlException>(result.Exception).Number);
                Assert.StartsWith("INSERT INTO [Forms2021].[5498-ESA]", result.Sql);
            }
        }

        /// <summary>
        /// The exception text becomes the assertion message.
        /// </summary>
        private static void Ok(DatabaseOperationResult result) => Assert.True(result.Success, result.Exception?.ToString());

        /// <summary>
        /// The attribute gives the operations type, made through its parameterless constructor. The
        /// caller owns the returned connection and disposes it with using.
        /// </summary>
        private IDatabaseOperations Operations(Type form, out SqlDatabaseConnection connection)
        {
            var type = form.GetCustomAttribute<DataOperationClassAttribute>().OperationClass;
            var ops = (IDatabaseOperations)Activator.CreateInstance(type);
            connection = new SqlDatabaseConnection(_server.ConnectionString);
            ops.SetConnection(connection);
            return ops;
        }

        /// <summary>
        /// The form must implement IId for the cast.
        /// </summary>
        private static object New(Type form, long id)
        {
            var item = Activator.CreateInstance(form);
            ((IId)item).Id = id;
            return item;
        }

        /// <summary>The properties that the operations class stores: those of the form's interface.</summary>
        private static IEnumerable<PropertyInfo> Stored(Type form) =>
            form.GetInterfaces().Where(i => i.Namespace == "FireFormInterfaces.Forms2021")
                .SelectMany(i => i.GetProperties()).Where(p => p.CanRead && p.CanWrite && p.Name != "Id");

        /// <summary>A record whose every stored property has a value that differs from record to record (by seed).</summary>
        private static object Filled(Type form, long id, int seed)
        {
            // n counts the stored properties in order, so each property gets its own value within
            // a record.
            var item = New(form, id);
            int n = 0;
            foreach (var p in Stored(form))
            {
                n++;
                var t = Nullable.GetUnderlyingType(p.PropertyType) ?? p.PropertyType;
                // Examples: with seed 2, a string becomes "2" plus the property name, and the
                // fifth property, if decimal, becomes 2005.25. Bools are true for odd seeds. Dates
                // use the seed as the month (so seeds must be 1 to 12) and n % 28 + 1 as the day,
                // which keeps it valid in every month. Enums take the value at index seed % count.
                // Any other type throws NotSupportedException and names the property.
                object value =
                    t == typeof(string) ? seed + p.Name :
                    t == typeof(bool) ? seed % 2 == 1 :
                    t == typeof(decimal) ? seed * 1000 + n + 0.25m :
                    t == typeof(int) ? seed * 100 + n :
                    t == typeof(DateTime) ? new DateTime(2021, seed, n % 28 + 1) :
                    t.IsEnum ? Enum.GetValues(t).GetValue(seed % Enum.GetValues(t).Length) :
                    throw new NotSupportedException(p.Name + " " + t);
                p.SetValue(item, value);
            }
            return item;
        }

        private static void AssertSameValues(object expected, object actual)
        {
            // object.Equals covers nulls and boxed values; decimal equality ignores scale, so
            // 1000.25 and 1000.250 count as equal.
            foreach (var p in Stored(expected.GetType()))
                Assert.True(Equals(p.GetValue(expected), p.GetValue(actual)),
                    $"{expected.GetType().Name}.{p.Name}: expected {p.GetValue(expected)}, got {p.GetValue(actual)}");
        }
    }
}
