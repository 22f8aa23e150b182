// Stand-in for SQL Server: runs the translated statements of one connection on its SQLite database and shapes
// the results (column types, row counts) and errors (SQL Server's numbers where callers test them) as SQL Server does.
using System.Globalization;
using System.Text;
using Microsoft.Data.Sqlite;
using SQLitePCL;

namespace SqlServerStandIn;

/// <summary>
/// DatabaseStore.Open matches a database name to a SQLite file without regard to case, under one
/// lock, and opens it in WAL mode with a 30-second busy timeout. A new file first gets the schema's
/// GO-separated batches in one transaction and is deleted if any batch fails. ExecuteBatch has
/// TSqlTranslator split and translate each statement and runs the results through Step. Step binds
/// named parameters, collects rows, types each column from its declared type or else its values,
/// and converts the values. SQLite failures become SqlError by matching the message and the
/// extended code.
/// </summary>
enum ColType { TinyInt, SmallInt, Int, BigInt, Bit, Float, Real, DateTime, NVarChar, VarBinary }

sealed record Column(string Name, ColType Type);

/// <summary>An error as SQL Server reports it: number, severity class and text.</summary>
sealed class SqlError(int number, byte severity, string message) : Exception(message)
{
    public int Number => number;
    public byte Class => severity;
}

sealed class StatementResult
{
    public List<Column> Columns;          // null when the statement returns no result set
    public List<object[]> Rows;
    public long? Count;                   // rows affected or returned (DONE_COUNT)
    public ushort CurCmd;                 // SQL Server's command code in DONE
    public SqlError Error;
}

/// <summary>The databases: one SQLite file per name in the data folder; a new one gets the schema applied.</summary>
sealed class DatabaseStore(string folder, string schema)
{
    private readonly object gate = new();

    public IEnumerable<string> List() =>
        Directory.GetFiles(folder, "*.sqlite").Select(Path.GetFileNameWithoutExtension).OrderBy(n => n, StringComparer.OrdinalIgnoreCase).ToList();

    public SqlEngine Open(string name)
    {
        if (string.IsNullOrWhiteSpace(name)) name = "master";
        if (name.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0 || name.StartsWith('.'))
            throw new SqlError(4060, 11, $"Cannot open database \"{name}\" requested by the login. The login failed.");
        lock (gate)
        {
            string existing = List().FirstOrDefault(n => n.Equals(name, StringComparison.OrdinalIgnoreCase));
            var conn = new SqliteConnection(new SqliteConnectionStringBuilder
            {
                DataSource = Path.Combine(folder, (existing ?? name) + ".sqlite"),
                Pooling = false,
                DefaultTimeout = 30,
            }.ToString());
            conn.Open();
            raw.sqlite3_busy_timeout(conn.Handle, 30000);
            var engine = new SqlEngine(conn, existing ?? name, this);
            engine.Run("PRAGMA journal_mode=WAL");
            // A name with no file gets a new database rather than the error 4060 SQL Server gives
            // for a database that does not exist.
            if (existing == null && schema != null && !name.Equals("master", StringComparison.OrdinalIgnoreCase))
                ApplySchema(engine, name);
            return engine;
        }
    }

    private void ApplySchema(SqlEngine engine, string name)
    {
        engine.Run("BEGIN");
        foreach (var batch in System.Text.RegularExpressions.Regex.Split(schema, @"^\s*GO\s*$", System.Text.RegularExpressions.RegexOptions.Multiline | System.Text.RegularExpressions.RegexOptions.IgnoreCase))
        {
            var failed = engine.ExecuteBatch(batch, null).FirstOrDefault(r => r.Error != null);
            if (failed != null)
            {
                engine.Dispose();
                File.Delete(Path.Combine(folder, name + ".sqlite"));
                throw new SqlError(4060, 11, $"Cannot open database \"{name}\": the schema failed: {failed.Error.Message}");
            }
        }
        engine.Run("COMMIT");
    }
}

sealed class SqlEngine(SqliteConnection conn, string database, DatabaseStore store) : IDisposable
{
    public string Database => database;
    private sqlite3 Db => conn.Handle;
    public bool InTransaction => raw.sqlite3_get_autocommit(Db) == 0;

    public void Begin() => Run("BEGIN");
    public void Commit() { if (InTransaction) Run("COMMIT"); }
    public void Rollback() { if (InTransaction) Run("ROLLBACK"); }

    public void Run(string sql) => Step(sql, null, new StatementResult());

    /// <summary>Runs a batch statement by statement, each with its own result. Errors other than a constraint
    /// violation end the batch, as SQL Server's batch-aborting errors do.</summary>
    public List<StatementResult> ExecuteBatch(string batch, IReadOnlyDictionary<string, object> parameters)
    {
        var results = new List<StatementResult>();
        foreach (var stmt in TSqlTranslator.SplitStatements(batch))
        {
            var result = new StatementResult
            {
                CurCmd = stmt.First(t => t.Sig).Upper switch { "SELECT" => 0xC1, "INSERT" => 0xC3, "DELETE" => 0xC4, "UPDATE" => 0xC5, _ => 0 },
            };
            try
            {
                foreach (var sql in TSqlTranslator.Translate(stmt, database, store.List()))
                    Step(sql, parameters, result);
            }
            catch (SqlError e) { result.Error = e; }
            catch (TranslationException e) { result.Error = new SqlError(50000, 16, e.Message); }
            results.Add(result);
            if (result.Error != null && result.Error.Number is not (2627 or 2601 or 515)) break;
        }
        return results;
    }

    private void Step(string sql, IReadOnlyDictionary<string, object> parameters, StatementResult result)
    {
        if (raw.sqlite3_prepare_v2(Db, sql, out sqlite3_stmt st, out _) != raw.SQLITE_OK) throw LastError();
        using (st)
        {
            if (st.IsInvalid) return;
            for (int p = 1; p <= raw.sqlite3_bind_parameter_count(st); p++)
            {
                string name = raw.sqlite3_bind_parameter_name(st, p).utf8_to_string();
                var key = parameters?.Keys.FirstOrDefault(k => k.Equals(name, StringComparison.OrdinalIgnoreCase));
                if (key == null) throw new SqlError(137, 15, $"Must declare the scalar variable \"{name}\".");
                Bind(st, p, parameters[key]);
            }
            int columns = raw.sqlite3_column_count(st);
            var rows = new List<object[]>();
            int rc;
            while ((rc = raw.sqlite3_step(st)) == raw.SQLITE_ROW)
            {
                var row = new object[columns];
                for (int i = 0; i < columns; i++) row[i] = RawValue(st, i);
                rows.Add(row);
            }
            if (rc != raw.SQLITE_DONE) throw LastError();
            if (columns > 0)
            {
                result.Columns = Enumerable.Range(0, columns)
                    .Select(i => new Column(raw.sqlite3_column_name(st, i).utf8_to_string(), TypeOf(raw.sqlite3_column_decltype(st, i).utf8_to_string(), rows, i)))
                    .ToList();
                result.Rows = rows.Select(r => r.Select((v, i) => Convert(v, result.Columns[i].Type)).ToArray()).ToList();
                result.Count = rows.Count;
                result.CurCmd = 0xC1;
            }
            else if (result.CurCmd is 0xC3 or 0xC4 or 0xC5 && result.Count == null)
                result.Count = raw.sqlite3_changes(Db);
        }
    }

    private static void Bind(sqlite3_stmt st, int p, object value)
    {
        switch (value)
        {
            case null or DBNull: raw.sqlite3_bind_null(st, p); break;
            case bool b: raw.sqlite3_bind_int64(st, p, b ? 1 : 0); break;
            case byte or short or int or long: raw.sqlite3_bind_int64(st, p, System.Convert.ToInt64(value)); break;
            case float or double or decimal: raw.sqlite3_bind_double(st, p, System.Convert.ToDouble(value, CultureInfo.InvariantCulture)); break;
            case DateTime d: raw.sqlite3_bind_text(st, p, d.ToString(TSqlTranslator.DateFormat, CultureInfo.InvariantCulture)); break;
            case byte[] bytes: raw.sqlite3_bind_blob(st, p, bytes); break;
            // A Guid is stored as upper-case text, and no column type here stands for
            // uniqueidentifier, so such values read back as nvarchar strings rather than Guid.
            case Guid g: raw.sqlite3_bind_text(st, p, g.ToString().ToUpperInvariant()); break;
            default: raw.sqlite3_bind_text(st, p, System.Convert.ToString(value, CultureInfo.InvariantCulture)); break;
        }
    }

    private static object RawValue(sqlite3_stmt st, int i) => raw.sqlite3_column_type(st, i) switch
    {
        raw.SQLITE_INTEGER => raw.sqlite3_column_int64(st, i),
        raw.SQLITE_FLOAT => raw.sqlite3_column_double(st, i),
        raw.SQLITE_TEXT => raw.sqlite3_column_text(st, i).utf8_to_string(),
        raw.SQLITE_BLOB => raw.sqlite3_column_blob(st, i).ToArray(),
        _ => null,
    };

    /// <summary>SQL Server's type for a column: from the declared type of a table column, else from the values
    /// (whole numbers are int, as COUNT(...) is; NULL alone is int).</summary>
    private static ColType TypeOf(string declared, List<object[]> rows, int i)
    {
        string d = declared?.ToUpperInvariant().Split('(', ' ')[0];
        switch (d)
        {
            case "INT" or "INTEGER": return ColType.Int;
            case "BIGINT": return ColType.BigInt;
            case "SMALLINT": return ColType.SmallInt;
            case "TINYINT": return ColType.TinyInt;
            case "BIT": return ColType.Bit;
            case "DATETIME" or "DATE" or "SMALLDATETIME" or "DATETIME2": return ColType.DateTime;
            // DECIMAL, NUMERIC and MONEY are reported as float, so callers receive double values
            // where SQL Server returns decimal.
            case "FLOAT" or "DOUBLE" or "DECIMAL" or "NUMERIC" or "MONEY": return ColType.Float;
            case "REAL": return ColType.Real;
            case "NVARCHAR" or "VARCHAR" or "NCHAR" or "CHAR" or "NTEXT" or "TEXT" or "SYSNAME": return ColType.NVarChar;
            case "VARBINARY" or "BINARY" or "IMAGE" or "BLOB": return ColType.VarBinary;
        }
        var values = rows.Select(r => r[i]).Where(v => v != null).ToList();
        if (values.Any(v => v is byte[])) return ColType.VarBinary;
        if (values.Count > 0 && values.All(v => v is string s && IsStoredDate(s))) return ColType.DateTime;   // GETDATE(), MAX(DateField) ...
        if (values.Any(v => v is string)) return ColType.NVarChar;
        if (values.Any(v => v is double)) return ColType.Float;
        return values.All(v => (long)v is >= int.MinValue and <= int.MaxValue) ? ColType.Int : ColType.BigInt;
    }

    private static bool IsStoredDate(string s) =>
        s.Length == TSqlTranslator.DateFormat.Length && DateTime.TryParseExact(s, TSqlTranslator.DateFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, out _);

    private static readonly string[] DateFormats =
        { "yyyy-MM-dd HH:mm:ss.FFFFFFF", "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm", "yyyy-MM-dd", "yyyy-MM-ddTHH:mm:ss.FFFFFFF", "yyyy-MM-ddTHH:mm:ss" };

    private static object Convert(object v, ColType type)
    {
        if (v == null) return null;
        try
        {
            return type switch
            {
                ColType.TinyInt => System.Convert.ToByte(v, CultureInfo.InvariantCulture),
                ColType.SmallInt => System.Convert.ToInt16(v, CultureInfo.InvariantCulture),
                ColType.Int => System.Convert.ToInt32(v, CultureInfo.InvariantCulture),
                ColType.BigInt => System.Convert.ToInt64(v, CultureInfo.InvariantCulture),
                ColType.Bit => v is string s ? s == "1" || s.Equals("true", StringComparison.OrdinalIgnoreCase) : System.Convert.ToDouble(v) != 0,
                ColType.Float => System.Convert.ToDouble(v, CultureInfo.InvariantCulture),
                ColType.Real => System.Convert.ToSingle(v, CultureInfo.InvariantCulture),
                ColType.DateTime => v is string s ? DateTime.ParseExact(s, DateFormats, CultureInfo.InvariantCulture, DateTimeStyles.None) : throw new FormatException(),
                ColType.NVarChar => v is double dbl ? dbl.ToString("R", CultureInfo.InvariantCulture) : System.Convert.ToString(v, CultureInfo.InvariantCulture),
                _ => v as byte[] ?? Encoding.UTF8.GetBytes(System.Convert.ToString(v, CultureInfo.InvariantCulture)),
            };
        }
        catch (Exception e) when (e is FormatException or OverflowException or InvalidCastException)
        {
            throw new SqlError(245, 16, $"Conversion failed when converting the value '{v}' to data type {type.ToString().ToLowerInvariant()}.");
        }
    }

    private SqlError LastError()
    {
        int code = raw.sqlite3_extended_errcode(Db);
        string msg = raw.sqlite3_errmsg(Db).utf8_to_string();
        string After(string prefix) => msg.Substring(prefix.Length);
        if (msg.StartsWith("no such table: "))
        {
            string name = After("no such table: ");
            return new SqlError(208, 16, $"Invalid object name '{(name.StartsWith("main.") ? name.Substring(5) : name)}'.");
        }
        if (msg.StartsWith("no such column: ")) return new SqlError(207, 16, $"Invalid column name '{After("no such column: ")}'.");
        if (code is raw.SQLITE_CONSTRAINT_PRIMARYKEY or raw.SQLITE_CONSTRAINT_UNIQUE)
        {
            string table = msg.Substring(msg.IndexOf(": ", StringComparison.Ordinal) + 2).Split('.')[0];
            // The primary key name is built as PK_ plus the table name, not taken from the
            // constraint's own name as SQL Server reports it.
            return code == raw.SQLITE_CONSTRAINT_PRIMARYKEY
                ? new SqlError(2627, 14, $"Violation of PRIMARY KEY constraint 'PK_{table}'. Cannot insert duplicate key in object 'dbo.{table}'.")
                : new SqlError(2601, 14, $"Cannot insert duplicate key row in object 'dbo.{table}' with unique index '{msg.Substring(msg.IndexOf(": ", StringComparison.Ordinal) + 2)}'.");
        }
        if (code == raw.SQLITE_CONSTRAINT_NOTNULL)
        {
            var parts = After("NOT NULL constraint failed: ").Split('.');
            return new SqlError(515, 16, $"Cannot insert the value NULL into column '{parts[^1]}', table '{database}.dbo.{parts[0]}'; column does not allow nulls. INSERT fails.");
        }
        if (msg.StartsWith("table ") && msg.EndsWith(" already exists"))
            return new SqlError(2714, 16, $"There is already an object named '{msg.Substring(6, msg.Length - 21)}' in the database.");
        if (msg.EndsWith("syntax error") && msg.StartsWith("near \""))
            return new SqlError(102, 15, $"Incorrect syntax near '{msg.Substring(6, msg.LastIndexOf('"') - 6)}'.");
        // Any other SQLite error comes back as number 50000 with SQLite's own message text.
        return new SqlError(50000, 16, msg);
    }

    public void Dispose() => conn.Dispose();
}
