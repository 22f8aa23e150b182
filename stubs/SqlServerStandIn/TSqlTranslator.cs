// Stand-in for SQL Server: turns the T-SQL forms the suite sends into SQLite SQL. Not a T-SQL parser: it works on
// tokens (strings, [names], words, symbols) and rewrites only these forms:
//   SET ... (no-op) | SELECT [DISTINCT] TOP(n) / TOP n -> LIMIT n | N'..' -> '..' | dbo. dropped | sys.databases
//   | 'yyyy-MM-dd HH:mm[:ss[.fff]]' literals -> the stored date form | GETDATE() ISNULL LEN SCOPE_IDENTITY() @@IDENTITY
//   DB_NAME() | [NON]CLUSTERED dropped | ALTER TABLE t ADD col -> ADD COLUMN | CREATE TABLE: IDENTITY columns,
//   case-insensitive text columns (SQL Server's default collation). [bracketed] names SQLite takes as they are.
// Everything else goes to SQLite unchanged, and what SQLite cannot take fails with an error.
using System.Globalization;
using System.Text;
using System.Text.RegularExpressions;

namespace SqlServerStandIn;

enum TokKind { Space, Comment, Word, Number, String, Name, Variable, Symbol }

sealed class Tok(TokKind kind, string text)
{
    public TokKind Kind => kind;
    public string Text => text;
    public bool Sig => Kind != TokKind.Space && Kind != TokKind.Comment;
    /// <summary>The word or the [bracketed]/"quoted" name without its quotes, upper case.</summary>
    public string Upper => (Kind == TokKind.Name ? Text.Substring(1, Text.Length - 2) : Text).ToUpperInvariant();
    public bool Is(string word) => (Kind == TokKind.Word || Kind == TokKind.Name) && Upper == word;
    public bool IsSym(string s) => Kind == TokKind.Symbol && Text == s;
}

/// <summary>A T-SQL statement that the stand-in cannot turn into SQLite.</summary>
sealed class TranslationException(string message) : Exception(message);

static class TSqlTranslator
{
    public const string DateFormat = "yyyy-MM-dd HH:mm:ss.fff";
    private static readonly Regex DateLiteral = new(@"^\d{4}-\d{2}-\d{2}[ T]\d{2}:\d{2}(:\d{2}(\.\d{1,7})?)?$");
    private static readonly HashSet<string> CharTypes = new() { "NVARCHAR", "VARCHAR", "NCHAR", "CHAR", "NTEXT", "TEXT", "SYSNAME" };

    public static List<Tok> Tokenize(string sql)
    {
        var toks = new List<Tok>();
        int i = 0;
        while (i < sql.Length)
        {
            char c = sql[i];
            int start = i;
            TokKind kind;
            if (char.IsWhiteSpace(c)) { while (i < sql.Length && char.IsWhiteSpace(sql[i])) i++; kind = TokKind.Space; }
            else if (c == '-' && At(sql, i + 1) == '-') { while (i < sql.Length && sql[i] != '\n') i++; kind = TokKind.Comment; }
            else if (c == '/' && At(sql, i + 1) == '*') { int e = sql.IndexOf("*/", i + 2, StringComparison.Ordinal); i = e < 0 ? sql.Length : e + 2; kind = TokKind.Comment; }
            else if (c == '\'') { i = Quoted(sql, i, '\''); kind = TokKind.String; }
            else if (c == '[') { i = Quoted(sql, i, ']'); kind = TokKind.Name; }
            else if (c == '"') { i = Quoted(sql, i, '"'); kind = TokKind.Name; }
            else if (c == '@') { i++; while (i < sql.Length && (IsWordChar(sql[i]) || sql[i] == '@')) i++; kind = TokKind.Variable; }
            else if (char.IsDigit(c)) { while (i < sql.Length && (char.IsLetterOrDigit(sql[i]) || sql[i] == '.')) i++; kind = TokKind.Number; }
            else if (IsWordChar(c)) { while (i < sql.Length && IsWordChar(sql[i])) i++; kind = TokKind.Word; }
            else { i++; kind = TokKind.Symbol; }
            toks.Add(new Tok(kind, sql.Substring(start, i - start)));
        }
        return toks;
    }

    private static char At(string s, int i) => i < s.Length ? s[i] : '\0';
    private static bool IsWordChar(char c) => char.IsLetterOrDigit(c) || c == '_' || c == '#' || c == '$';

    private static int Quoted(string s, int i, char close)
    {
        i++;
        while (i < s.Length)
        {
            if (s[i] == close) { if (At(s, i + 1) == close) { i += 2; continue; } return i + 1; }
            i++;
        }
        return i;
    }

    /// <summary>Splits a batch at the semicolons between statements.</summary>
    public static List<List<Tok>> SplitStatements(string batch)
    {
        var result = new List<List<Tok>> { new() };
        foreach (var t in Tokenize(batch))
        {
            if (t.IsSym(";")) result.Add(new List<Tok>());
            else result[^1].Add(t);
        }
        return result.Where(s => s.Any(t => t.Sig)).ToList();
    }

    public static string Text(IEnumerable<Tok> toks) => string.Concat(toks.Select(t => t.Text));

    /// <summary>Turns one T-SQL statement into the SQLite statements that do its work (none for a SET option).</summary>
    public static List<string> Translate(List<Tok> stmt, string database, IEnumerable<string> databases)
    {
        var sig = stmt.Where(t => t.Sig).ToList();
        // SET LANGUAGE / NOCOUNT / DATEFORMAT ...: session options the stand-in does not keep.
        if (sig[0].Is("SET")) return new List<string>();

        var toks = new List<Tok>();
        for (int i = 0; i < stmt.Count; i++)
        {
            var t = stmt[i];
            Tok Next(int k = 1) => Peek(stmt, i, k);
            if (t.Kind == TokKind.Word && t.Upper == "N" && i + 1 < stmt.Count && stmt[i + 1].Kind == TokKind.String)
                continue;                                               // N'...' -> '...'
            if (t.Kind == TokKind.String && DateLiteral.IsMatch(t.Text.Trim('\'')))
                toks.Add(new Tok(TokKind.String, "'" + DateTime.Parse(t.Text.Trim('\''), CultureInfo.InvariantCulture).ToString(DateFormat, CultureInfo.InvariantCulture) + "'"));
            else if (t.Is("DBO") && Next()?.IsSym(".") == true)
                i = SkipTo(stmt, i, 1);                                 // dbo.X -> X
            else if (t.Is("SYS") && Next()?.IsSym(".") == true && Next(2)?.Is("DATABASES") == true)
            {
                toks.Add(new Tok(TokKind.Symbol, DatabasesQuery(databases)));
                i = SkipTo(stmt, i, 2);
            }
            else if (t.Kind == TokKind.Word && Next()?.IsSym("(") == true && Next(2)?.IsSym(")") == true && t.Upper is "GETDATE" or "SCOPE_IDENTITY" or "DB_NAME")
            {
                // SQLite's last_insert_rowid() gives the rowid of the last insert on the
                // connection, and 0 when there has been none. SQL Server's SCOPE_IDENTITY() gives
                // the identity value of the last insert in scope, and NULL when there is none. For
                // a non-key IDENTITY column numbered by the trigger below, that rowid is not the
                // column's value.
                toks.Add(new Tok(TokKind.Symbol, t.Upper switch
                {
                    "GETDATE" => "strftime('%Y-%m-%d %H:%M:%f','now','localtime')",
                    "SCOPE_IDENTITY" => "last_insert_rowid()",
                    _ => "'" + database.Replace("'", "''") + "'",
                }));
                i = SkipTo(stmt, i, 2);
            }
            else if (t.Kind == TokKind.Variable && t.Text.ToUpperInvariant() == "@@IDENTITY") toks.Add(new Tok(TokKind.Word, "last_insert_rowid()"));
            else if (t.Kind == TokKind.Word && t.Upper == "ISNULL") toks.Add(new Tok(TokKind.Word, "IFNULL"));
            else if (t.Kind == TokKind.Word && t.Upper == "LEN") toks.Add(new Tok(TokKind.Word, "LENGTH"));
            else if (t.Kind == TokKind.Word && t.Upper is "CLUSTERED" or "NONCLUSTERED") { }
            else toks.Add(t);
        }
        RewriteTop(toks);

        sig = toks.Where(t => t.Sig).ToList();
        if (sig.Count > 2 && sig[0].Is("CREATE") && sig[1].Is("TABLE")) return CreateTable(toks);
        if (sig.Count > 4 && sig[0].Is("ALTER") && sig[1].Is("TABLE") && sig[3].Is("ADD") && !sig[4].Is("COLUMN") && !sig[4].Is("CONSTRAINT"))
        {
            int add = toks.IndexOf(sig[3]);
            var def = ColumnDefinition(toks.Skip(add + 1).ToList(), out var identity);
            if (identity != null) throw new TranslationException("The stand-in cannot add an IDENTITY column to an existing table.");
            return new List<string> { Text(toks.Take(add + 1)) + " COLUMN" + def };
        }
        return new List<string> { Text(toks) };
    }

    private static Tok Peek(List<Tok> toks, int i, int k)
    {
        for (int j = i + 1; j < toks.Count; j++)
            if (toks[j].Sig && --k == 0) return toks[j];
        return null;
    }

    /// <summary>Index of the k-th significant token after i.</summary>
    private static int SkipTo(List<Tok> toks, int i, int k)
    {
        for (int j = i + 1; j < toks.Count; j++)
            if (toks[j].Sig && --k == 0) return j;
        return toks.Count;
    }

    private static string DatabasesQuery(IEnumerable<string> databases)
    {
        var sb = new StringBuilder("(SELECT 'master' AS name, 1 AS database_id");
        int id = 5;
        // The derived table has only name and database_id columns. master is 1, and the other
        // databases are numbered from 5 upward in the order given. SQL Server's sys.databases has
        // many more columns, so a query that asks for any other column fails here.
        foreach (var db in databases.Where(d => !d.Equals("master", StringComparison.OrdinalIgnoreCase)))
            sb.Append(" UNION ALL SELECT '").Append(db.Replace("'", "''")).Append("', ").Append(id++);
        return sb.Append(')').ToString();
    }

    /// <summary>SELECT [DISTINCT] TOP (n) / TOP n ... -> SELECT ... LIMIT n, the LIMIT closing that SELECT's own level.</summary>
    private static void RewriteTop(List<Tok> toks)
    {
        for (int i = 0; i < toks.Count; i++)
        {
            if (!toks[i].Is("TOP")) continue;
            var before = toks.Take(i).Where(t => t.Sig).Reverse().Take(2).ToList();
            if (before.Count == 0 || !(before[0].Is("SELECT") || before[0].Is("DISTINCT") && before.Count > 1 && before[1].Is("SELECT"))) continue;
            int end = i + 1;
            while (end < toks.Count && !toks[end].Sig) end++;
            string count;
            if (end < toks.Count && toks[end].IsSym("("))
            {
                int close = toks.FindIndex(end, t => t.IsSym(")"));
                count = Text(toks.GetRange(end + 1, close - end - 1)).Trim();
                end = close + 1;
            }
            else count = toks[end++].Text;
            toks.RemoveRange(i, end - i);
            int depth = 0, at = i;
            for (; at < toks.Count; at++)
            {
                if (toks[at].IsSym("(")) depth++;
                else if (toks[at].IsSym(")") && --depth < 0) break;
            }
            toks.Insert(at, new Tok(TokKind.Symbol, " LIMIT " + count + " "));
        }
    }

    private sealed record Identity(string Column, long Seed, long Increment);

    /// <summary>CREATE TABLE: character columns compare without case (as SQL Server's default collation does);
    /// an IDENTITY primary key becomes INTEGER PRIMARY KEY AUTOINCREMENT, any other IDENTITY column is numbered by a trigger.</summary>
    private static List<string> CreateTable(List<Tok> toks)
    {
        int open = toks.FindIndex(t => t.IsSym("("));
        if (open < 0) return new List<string> { Text(toks) };
        string table = toks.Take(open).Last(t => t.Sig).Text;
        var defs = new List<List<Tok>> { new() };
        int depth = 0, close = toks.Count;
        for (int i = open + 1; i < toks.Count; i++)
        {
            var t = toks[i];
            if (t.IsSym("(")) depth++;
            if (t.IsSym(")") && depth-- == 0) { close = i; break; }
            if (t.IsSym(",") && depth == 0) defs.Add(new List<Tok>());
            else defs[^1].Add(t);
        }
        var identities = new List<Identity>();
        var parts = defs.Select(d =>
        {
            var first = d.FirstOrDefault(t => t.Sig);
            if (first == null || first.Upper is "CONSTRAINT" or "PRIMARY" or "UNIQUE" or "CHECK" or "FOREIGN") return Text(d);
            string def = ColumnDefinition(d, out var identity);
            if (identity != null) identities.Add(identity);
            return def;
        });
        var result = new List<string> { Text(toks.Take(open + 1)) + string.Join(",", parts) + Text(toks.Skip(close)) };
        // The trigger numbers a row as MAX of the column plus the increment, so once the highest
        // rows are deleted, their values are handed out again. SQL Server keeps its identity
        // counter and does not reuse them. Example: IDENTITY(100, 5) on an empty table gives
        // IFNULL(NULL, 95) + 5 = 100, then 105.
        foreach (var id in identities)
            result.Add($"CREATE TRIGGER [{Unquote(table)}_identity_{id.Column}] AFTER INSERT ON {table} WHEN NEW.[{id.Column}] IS NULL BEGIN " +
                       $"UPDATE {table} SET [{id.Column}] = (SELECT IFNULL(MAX([{id.Column}]), {id.Seed - id.Increment}) + {id.Increment} FROM {table}) WHERE rowid = NEW.rowid; END");
        return result;
    }

    private static string Unquote(string name) => name.TrimStart('[', '"').TrimEnd(']', '"');

    /// <summary>One column definition; identity is set when it is a non-key IDENTITY column (numbered by a trigger).</summary>
    private static string ColumnDefinition(List<Tok> def, out Identity identity)
    {
        identity = null;
        var d = new List<Tok>(def);
        var sig = d.Where(t => t.Sig).ToList();
        if (sig.Count < 2) return Text(d);
        string column = Unquote(sig[0].Text);
        int type = d.IndexOf(sig[1]);
        int afterType = type + 1;
        if (afterType < d.Count && d.Skip(afterType).FirstOrDefault(t => t.Sig)?.IsSym("(") == true)
        {
            int close = d.FindIndex(afterType, t => t.IsSym(")"));
            if (d.Skip(afterType).Take(close - afterType).Any(t => t.Is("MAX"))) d.RemoveRange(afterType, close + 1 - afterType);
            else afterType = close + 1;
        }
        // SQLite's NOCASE folds only the ASCII letters A to Z, so non-ASCII text such as 'É' and
        // 'é' still compares with case here, unlike SQL Server's case-insensitive collation.
        if (CharTypes.Contains(sig[1].Upper)) d.Insert(afterType, new Tok(TokKind.Word, " COLLATE NOCASE"));

        int idx = d.FindIndex(t => t.Is("IDENTITY"));
        if (idx < 0) return Text(d);
        long seed = 1, increment = 1;
        int end = idx + 1;
        while (end < d.Count && !d[end].Sig) end++;
        if (end < d.Count && d[end].IsSym("("))
        {
            int close = d.FindIndex(end, t => t.IsSym(")"));
            var nums = d.GetRange(end + 1, close - end - 1).Where(t => t.Kind == TokKind.Number).ToList();
            if (nums.Count == 2) { seed = long.Parse(nums[0].Text); increment = long.Parse(nums[1].Text); }
            end = close + 1;
        }
        d.RemoveRange(idx, end - idx);
        int key = d.FindIndex(t => t.Is("KEY"));
        if (key > 0 && d.Take(key).Any(t => t.Is("PRIMARY")))
        {
            // AUTOINCREMENT counts from one above the highest key used so far. The seed and
            // increment read above are therefore not applied to a key column, unlike SQL Server's
            // IDENTITY(seed, increment).
            d[type] = new Tok(TokKind.Word, "INTEGER");
            d.Insert(key + 1, new Tok(TokKind.Word, " AUTOINCREMENT"));
            return Text(d);
        }
        int not = d.FindIndex(t => t.Is("NOT"));
        if (not >= 0 && Peek(d, not, 1)?.Is("NULL") == true) d.RemoveRange(not, SkipTo(d, not, 1) + 1 - not);
        identity = new Identity(column, seed, increment);
        return Text(d);
    }
}
