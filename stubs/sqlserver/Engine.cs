// SQL Server stand-in: the SQL side. Runs T-SQL batches, procedures (db/procedures/<name>.sql), sp_executesql,
// transactions and bulk loads on SQLite, with only the translations DESIGN "Database" lists; calls of the project's
// own SQL functions (db/functions/<name>.sql) become subqueries.
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using Microsoft.Data.Sqlite;

namespace SqlServerStandIn
{
    enum K { Word, Var, Sys, Str, Num, Op }

    class Tok
    {
        public K Kind; public string S;
        public Tok(K k, string s) { Kind = k; S = s; }
        public string Up => S.ToUpperInvariant();
        public bool Is(string w) => Kind == K.Word && string.Equals(S, w, StringComparison.OrdinalIgnoreCase);
        public override string ToString() => S;
    }

    class Stmt { public List<Tok> Toks; public List<Stmt> Block; public Stmt Then, Else; }

    class SqlError : Exception { public int Number; public SqlError(string m, int n = 50000) : base(m) { Number = n; } }
    class ReturnSignal : Exception { }

    class Engine
    {
        public SqliteConnection Db;
        readonly string procDir;
        // The project's own SQL functions, db/functions/<name>.sql: one SELECT, the first line naming the parameters.
        readonly Dictionary<string, (List<string> Params, List<Tok> Body)> funcs = new Dictionary<string, (List<string>, List<Tok>)>(StringComparer.OrdinalIgnoreCase);
        Dictionary<string, object> vars = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        readonly HashSet<string> tableVars = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
        W w; bool inProc, noCount, fmtOnly; int tranCount; long tranId, rowCount; string bulkTable;
        static readonly CultureInfo Inv = CultureInfo.InvariantCulture;

        public Engine(string file, string procedures)
        {
            procDir = procedures;
            Db = new SqliteConnection("Data Source=" + file + ";Default Timeout=30;Pooling=False");
            Db.Open();
            Functions.Register(Db);
            var funcDir = Path.Combine(Path.GetDirectoryName(procedures), "functions");
            if (Directory.Exists(funcDir))
                foreach (var f in Directory.GetFiles(funcDir, "*.sql"))
                    funcs[Path.GetFileNameWithoutExtension(f)] = (ProcParams(f).Select(p => p.Name).ToList(), Lex(File.ReadAllText(f)).Where(x => x.S != ";").ToList());
            // INFORMATION_SCHEMA.PARAMETERS, which the SqlHelper stand-in asks for a procedure's parameters, from the procedure files.
            Raw("ATTACH DATABASE ':memory:' AS INFORMATION_SCHEMA; CREATE TABLE INFORMATION_SCHEMA.PARAMETERS (SPECIFIC_NAME nvarchar, ORDINAL_POSITION int, PARAMETER_NAME nvarchar, PARAMETER_MODE nvarchar)");
            // The catalog views that the given SQL asks for (005 UtilCommon: sys.objects, INFORMATION_SCHEMA.COLUMNS, OBJECT_ID;
            // 012 DatabaseManager: sys.columns, the columns' type and length), over the tables of the database as they are now.
            const string cols = "SELECT t.name AS TABLE_NAME, p.name AS COLUMN_NAME, replace(lower(trim(substr(p.type, 1, instr(p.type || '(', '(') - 1))), 'integer', 'int') AS DATA_TYPE, "
                + "CASE WHEN instr(p.type, '(') > 0 THEN CAST(substr(p.type, instr(p.type, '(') + 1) AS INTEGER) END AS CHARACTER_MAXIMUM_LENGTH, p.pk AS is_identity "
                + "FROM pragma_table_list t, pragma_table_info(t.name, t.schema) p WHERE t.schema = 'main' AND t.type = 'table'";
            // sys.objects stays empty, and sys.columns gives NULL for every object_id and puts
            // each primary-key column's key position in is_identity. SQL Server lists every
            // object, gives the table's id and marks only IDENTITY columns.
            Raw("ATTACH DATABASE ':memory:' AS sys; CREATE TABLE sys.objects (object_id int, name nvarchar, type nvarchar); "
                + "CREATE VIEW INFORMATION_SCHEMA.COLUMNS AS " + cols + "; CREATE VIEW sys.columns AS SELECT NULL AS object_id, COLUMN_NAME AS name, is_identity FROM (" + cols + ")");
            // OBJECT_ID gives NULL for every name, an existing table's included, where SQL Server
            // returns the object's id. So a test such as OBJECT_ID('T') IS NULL holds here for
            // every T.
            Db.CreateFunction("OBJECT_ID", (object n) => (object)null);
            if (!Directory.Exists(procDir)) return;
            using (var c = Db.CreateCommand())
            {
                // This view has only these four columns, one row per parameter named on a
                // procedure file's first line. SQL Server's also carries each parameter's type,
                // length and more.
                c.CommandText = "INSERT INTO INFORMATION_SCHEMA.PARAMETERS VALUES (@s, @o, @n, @m)";
                foreach (var f in Directory.GetFiles(procDir, "*.sql"))
                {
                    int o = 0;
                    foreach (var p in ProcParams(f))
                    {
                        c.Parameters.Clear();
                        c.Parameters.AddWithValue("@s", Path.GetFileNameWithoutExtension(f)); c.Parameters.AddWithValue("@o", ++o);
                        c.Parameters.AddWithValue("@n", p.Name); c.Parameters.AddWithValue("@m", p.Out ? "INOUT" : "IN");
                        c.ExecuteNonQuery();
                    }
                }
            }
        }

        public void Close() { try { if (tranCount > 0) Raw("ROLLBACK"); Db.Close(); } catch { } }
        public void Reset() { if (tranCount > 0) { Raw("ROLLBACK"); tranCount = 0; } noCount = fmtOnly = false; }
        void Raw(string sql) { using (var c = Db.CreateCommand()) { c.CommandText = sql; c.ExecuteNonQuery(); } }

        /// <summary>A whole SQLite script (db/tables, db/seed.sql), translated, run as it is.</summary>
        public void Script(string sql) => Raw(Render(Translate(Lex(sql))));

        // ---------- requests ----------

        public void Batch(string sql, W w)
        {
            this.w = w; inProc = false; vars.Clear();
            var m = Regex.Match(sql, @"^\s*insert\s+bulk\s+(\S+)", RegexOptions.IgnoreCase);
            if (m.Success) { bulkTable = Render(Translate(Lex(m.Groups[1].Value))); w.Done(0xFD, 0, 0, 0); return; }
            var toks = Lex(sql);
            // The first failing statement ends the whole batch. For many errors, a key violation
            // among them, SQL Server ends only that statement and goes on with the rest of the
            // batch unless XACT_ABORT is on.
            try { Run(Parse(ExecIfProcedure(toks))); w.Done(0xFD, 0, 0, 0); }
            catch (ReturnSignal) { w.Done(0xFD, 0, 0, 0); }
            catch (Exception ex) { Fail(ex, 0xFD); }
        }

        /// <summary>A text that begins with a procedure's (dotted) name without EXEC ("[objectproperties] 1, 2, 3, 'x'")
        /// calls that procedure.</summary>
        List<Tok> ExecIfProcedure(List<Tok> toks)
        {
            var first = string.Concat(toks.TakeWhile((x, i) => i % 2 == 0 ? x.Kind == K.Word : x.S == ".").Select(x => x.S));
            if (first.Length > 0 && !Starts.Contains(first) && ProcFile(ProcName(first)) != null) toks.Insert(0, new Tok(K.Word, "EXEC"));
            return toks;
        }

        void Fail(Exception ex, byte done)
        {
            var msg = ex is SqliteException se ? se.Message : ex.Message;
            // Apart from the numbers a SqlError carries and 2627 for SQLite's unique-constraint
            // failures, every error reaches the client as 50000 with SQLite's own message. SQL
            // Server sends its specific number, such as 208 for an unknown table.
            int number = ex is SqlError e ? e.Number : msg.Contains("UNIQUE constraint failed") ? 2627 : 50000;
            // what db/ lacks (a procedure, function, table or column) shows in the stand-in's log
            if (number == 2812 || msg.Contains("no such ") || msg.Contains("has no column")) Console.Error.WriteLine("missing: " + msg);
            w.Error(number, msg); w.Done(done, 0x02, 0, 0);
        }

        public void Rpc(R r, W w)
        {
            this.w = w; r.SkipAllHeaders();
            try { Rpcs(r); } catch (Exception ex) { Fail(ex, 0xFE); }
        }

        void Rpcs(R r)
        {
            while (r.More)
            {
                // Of the numbered system procedures only 10, sp_executesql, is known. Any other,
                // such as sp_prepare, sp_execute or the cursor procedures, ends as a missing
                // procedure with error 2812.
                int nl = r.U16(); string name = nl == 0xFFFF ? (r.U16() == 10 ? "sp_executesql" : "sp_unknown") : r.Chars(nl);
                r.U16();
                var ps = new List<(string Name, bool Out, T Type, object Value)>();
                while (r.More && r.B[r.Pos] != 0xFF && r.B[r.Pos] != 0x80 && r.B[r.Pos] != 0xFE)
                {
                    var pn = r.BVarChar(); bool output = (r.U8() & 1) != 0; var t = T.ReadInfo(r);
                    ps.Add((pn, output, t, t.ReadValue(r)));
                }
                if (r.More) r.U8();
                Call(name, ps, r.More ? 1 : 0);
            }
        }

        void Call(string name, List<(string Name, bool Out, T Type, object Value)> ps, int more)
        {
            vars = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase); inProc = true; bool nc = noCount;
            try
            {
                var proc = ProcName(name);
                if (proc.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase))
                {
                    // SQL Server compares names without trailing blanks ("@LessonID " is @LessonID)
                    foreach (var p in ps.Skip(2)) vars[p.Name.TrimEnd()] = Conv.ToDb(p.Value);
                    // The declaration list in the second parameter is never read, so each
                    // parameter keeps the type it was sent with rather than the type declared
                    // there, as SQL Server would apply.
                    var toks = Lex(ps[0].Value.ToString());
                    // a parameterized text that starts with a procedure name runs that procedure (EF's SqlQuery sends it so)
                    RunBody(Parse(ExecIfProcedure(toks)));
                }
                else
                {
                    foreach (var p in ps) vars[p.Name.TrimEnd()] = Conv.ToDb(p.Value);
                    RunProc(proc);
                }
                w.U8(0x79); w.I32(vars.TryGetValue("@RETURN_VALUE", out var rv) && !(rv is DBNull) ? (int)Conv.ToLong(rv) : 0);
                int ordinal = 0;
                foreach (var p in ps)
                {
                    ordinal++;
                    if (!p.Out) continue;
                    var t = p.Type.Returned();
                    w.U8(0xAC); w.U16(ordinal - 1); w.BVarChar(p.Name); w.U8(1); w.I32(0); w.U16(1); t.WriteInfo(w);
                    t.WriteValue(w, vars.TryGetValue(p.Name.TrimEnd(), out var v) ? v : DBNull.Value);
                }
                w.Done(0xFE, more, 0, 0);
            }
            catch (Exception ex) { Fail(ex, 0xFE); }
            finally { inProc = false; noCount = nc; }
        }

        static string ProcName(string name) => name.Split('.').Last().Trim('[', ']', ' ');

        void RunProc(string name)
        {
            var file = ProcFile(name);
            if (file == null) throw new SqlError("Could not find stored procedure '" + name + "'.", 2812);
            RunBody(Parse(Lex(File.ReadAllText(file))));
        }

        void RunBody(List<Stmt> body) { try { Run(body); } catch (ReturnSignal) { } }

        /// <summary>The parameters that a procedure file lists in its first line: "-- @a int, @b nvarchar(50) OUTPUT".</summary>
        static List<(string Name, bool Out)> ProcParams(string file)
        {
            // A default written after a parameter ("@a int = 0") is not taken. An argument left
            // out is simply absent and reads as NULL, where SQL Server uses the default or, with
            // none, fails with error 201.
            var first = file != null ? File.ReadLines(file).FirstOrDefault() ?? "" : "";
            return Regex.Matches(first.StartsWith("--") ? first : "", @"(@\w+)(\s+\w+(\s*\([^)]*\))?)?(\s+OUT(PUT)?\b)?", RegexOptions.IgnoreCase)
                .Cast<Match>().Select(x => (x.Groups[1].Value, x.Groups[4].Success)).ToList();
        }

        string ProcFile(string name)
        {
            var file = Path.Combine(procDir, name + ".sql");
            if (File.Exists(file)) return file;
            return Directory.Exists(procDir) ? Directory.GetFiles(procDir, "*.sql").FirstOrDefault(f =>
                Path.GetFileNameWithoutExtension(f).Equals(name, StringComparison.OrdinalIgnoreCase)) : null;
        }

        public void TransactionManager(R r, W w)
        {
            this.w = w; r.SkipAllHeaders();
            try
            {
                int req = r.U16();
                // The rest of a begin request, the isolation level the client asks for included,
                // is not read. Every transaction is SQLite's BEGIN IMMEDIATE, whatever level was
                // requested.
                if (req == 5) Begin();
                else if (req == 7 || req == 8)
                {
                    var save = r.BVarChar();
                    if (req == 8 && save.Length > 0) Raw("ROLLBACK TO \"" + save + "\"");
                    else End(req == 7);
                    if (r.More && (r.U8() & 1) != 0) Begin();
                }
                else if (req == 9) Raw("SAVEPOINT \"" + r.BVarChar() + "\"");
                else throw new SqlError("Distributed transactions are not supported.");
                w.Done(0xFD, 0, 0, 0);
            }
            catch (Exception ex) { Fail(ex, 0xFD); }
        }

        void Begin()
        {
            if (tranCount++ > 0) return;
            Raw("BEGIN IMMEDIATE"); tranId++;
            w.EnvChange(8, BitConverter.GetBytes(tranId), new byte[0]);
        }

        void End(bool commit)
        {
            if (tranCount == 0) throw new SqlError("The " + (commit ? "COMMIT" : "ROLLBACK") + " TRANSACTION request has no corresponding BEGIN TRANSACTION.", 3902);
            if (commit && --tranCount > 0) return;
            tranCount = 0; Raw(commit ? "COMMIT" : "ROLLBACK");
            w.EnvChange(commit ? 9 : 10, new byte[0], BitConverter.GetBytes(tranId));
        }

        /// <summary>The rows of SqlBulkCopy, after its INSERT BULK statement.</summary>
        public void BulkLoad(R r, W w)
        {
            this.w = w; long n = 0;
            try
            {
                if (r.U8() != 0x81) throw new SqlError("bulk load without COLMETADATA");
                var cols = new List<T>();
                for (int i = r.U16(); i > 0; i--)
                {
                    r.I32(); r.U16(); var t = T.ReadInfo(r);
                    if (t.Long) for (int p = r.U8(); p > 0; p--) r.Chars(r.U16());
                    t.Name = r.BVarChar(); cols.Add(t);
                }
                using (var c = Db.CreateCommand())
                {
                    c.CommandText = "INSERT INTO " + bulkTable + " (" + string.Join(",", cols.Select(x => "[" + x.Name + "]")) + ") VALUES ("
                        + string.Join(",", cols.Select((x, i) => "@p" + i)) + ")";
                    for (int i = 0; i < cols.Count; i++) c.Parameters.Add(new SqliteParameter("@p" + i, null));
                    while (r.More && r.U8() == 0xD1)
                    {
                        for (int i = 0; i < cols.Count; i++) c.Parameters[i].Value = Conv.ToDb(cols[i].ReadValue(r));
                        c.ExecuteNonQuery(); n++;
                    }
                }
                w.Done(0xFD, 0x10, 0, n);
            }
            catch (Exception ex) { Fail(ex, 0xFD); }
        }

        // ---------- lexer and translation ----------

        static List<Tok> Lex(string s)
        {
            var t = new List<Tok>(); int i = 0, n = s.Length;
            while (i < n)
            {
                char c = s[i]; int st = i;
                if (char.IsWhiteSpace(c)) { i++; continue; }
                if (c == '-' && i + 1 < n && s[i + 1] == '-') { while (i < n && s[i] != '\n') i++; continue; }
                if (c == '/' && i + 1 < n && s[i + 1] == '*') { i = s.IndexOf("*/", i + 2, StringComparison.Ordinal); i = i < 0 ? n : i + 2; continue; }
                if ((c == 'N' || c == 'n') && i + 1 < n && s[i + 1] == '\'') { i++; st = i; c = '\''; }
                if (c == '\'' || c == '"' || c == '[')
                {
                    char end = c == '[' ? ']' : c; i++;
                    while (i < n && (s[i] != end || (i + 1 < n && s[i + 1] == end && (i += 1) > 0))) i++;
                    i++; t.Add(new Tok(c == '\'' ? K.Str : K.Word, s.Substring(st, Math.Min(i, n) - st))); continue;
                }
                if (c == '0' && i + 1 < n && (s[i + 1] == 'x' || s[i + 1] == 'X'))
                {
                    i += 2; while (i < n && Uri.IsHexDigit(s[i])) i++;
                    t.Add(new Tok(K.Str, "X'" + s.Substring(st + 2, i - st - 2) + "'")); continue;
                }
                if (char.IsDigit(c) || c == '.' && i + 1 < n && char.IsDigit(s[i + 1]))
                {
                    while (i < n && (char.IsDigit(s[i]) || s[i] == '.')) i++;
                    if (i < n && (s[i] == 'e' || s[i] == 'E')) { i++; if (i < n && (s[i] == '+' || s[i] == '-')) i++; while (i < n && char.IsDigit(s[i])) i++; }
                    t.Add(new Tok(K.Num, s.Substring(st, i - st))); continue;
                }
                // $IDENTITY and IDENTITYCOL, the table's identity column, are SQLite's rowid (the INTEGER PRIMARY KEY).
                if (c == '$' && string.Compare(s, i + 1, "IDENTITY", 0, 8, StringComparison.OrdinalIgnoreCase) == 0 && (i + 9 >= n || !char.IsLetterOrDigit(s[i + 9])))
                { i += 9; t.Add(new Tok(K.Word, "rowid")); continue; }
                if (char.IsLetter(c) || c == '_' || c == '#' || c == '@')
                {
                    i++; while (i < n && (char.IsLetterOrDigit(s[i]) || s[i] == '_' || s[i] == '$' || s[i] == '#' || s[i] == '@')) i++;
                    var word = s.Substring(st, i - st);
                    if (word.Equals("IDENTITYCOL", StringComparison.OrdinalIgnoreCase)) word = "rowid";
                    t.Add(new Tok(word.StartsWith("@@") ? K.Sys : word[0] == '@' ? K.Var : K.Word, word)); continue;
                }
                var two = i + 1 < n ? s.Substring(i, 2) : "";
                if (two == "<>" || two == "<=" || two == ">=" || two == "!=" || two == "||" || two == "!<" || two == "!>") { i += 2; t.Add(new Tok(K.Op, two)); continue; }
                i++; t.Add(new Tok(K.Op, c.ToString()));
            }
            return t;
        }

        static string Render(List<Tok> t) => string.Join(" ", t.Select(x => x.S));

        static readonly HashSet<string> ChainBreak = new HashSet<string>(StringComparer.OrdinalIgnoreCase)
            { ",", "AS", "FROM", "WHERE", "AND", "OR", "THEN", "ELSE", "WHEN", "END", "SELECT", "SET", "VALUES", "ON", "ORDER", "GROUP", "=", "<", ">", "<>", "<=", ">=", "!=", ";", "LIKE", "IN", "BY", "CASE", "HAVING", "UNION" };

        /// <summary>SQL Server orders by a select-list column's name before the tables' columns ("SELECT a.id ... JOIN b ...
        /// ORDER BY id"); SQLite finds such a name ambiguous: an unaliased "x.name" of a select list is given "AS name".</summary>
        static List<Tok> SelectAliases(List<Tok> t)
        {
            if (!t.Any(x => x.Is("ORDER"))) return t;
            var o = new List<Tok>(); var inList = new Stack<bool>(); bool list = false;
            for (int i = 0; i < t.Count; i++)
            {
                var x = t[i]; o.Add(x);
                if (x.S == "(") { inList.Push(list); list = false; continue; }
                if (x.S == ")") { list = inList.Count > 0 && inList.Pop(); continue; }
                if (x.Is("SELECT")) list = true; else if (x.Is("FROM") || x.Is("INTO")) list = false;
                if (list && x.Kind == K.Word && i + 3 < t.Count && t[i + 1].S == "." && t[i + 2].Kind == K.Word && (t[i + 3].S == "," || t[i + 3].Is("FROM"))
                    && i > 0 && (t[i - 1].S == "," || t[i - 1].Is("SELECT") || t[i - 1].Is("DISTINCT")))
                { o.Add(t[i + 1]); o.Add(t[i + 2]); o.Add(new Tok(K.Word, "AS")); o.Add(t[i + 2]); i += 2; }
            }
            return o;
        }

        /// <summary>TOP n to LIMIT n, dbo. dropped, + beside a string literal to ||, T-SQL calls to SQLite functions, @@ variables.</summary>
        List<Tok> Translate(List<Tok> t)
        {
            t = SelectAliases(t);
            var o = new List<Tok>(); var limits = new Stack<(int Depth, List<Tok> Limit)>();
            var plus = new Dictionary<int, (List<int> At, bool Concat)>(); int depth = 0;
            void Flush(int d) { if (plus.TryGetValue(d, out var p)) { if (p.Concat) foreach (var k in p.At) o[k] = new Tok(K.Op, "||"); plus.Remove(d); } }
            var joins = new List<(int Depth, int At, bool Nested)>(); bool create = t.Count > 1 && t[0].Is("CREATE") && t[1].Is("TABLE");
            for (int i = 0; i < t.Count; i++)
            {
                var x = t[i]; Tok next = i + 1 < t.Count ? t[i + 1] : null;
                // CREATE TABLE as SQL Server writes it (012 ImportData): the IDENTITY column is INTEGER, so that its PRIMARY KEY
                // makes it the rowid; CLUSTERED, the key's WITH (...) and ON [PRIMARY] go.
                if (create && (x.Is("IDENTITY") || x.Is("WITH")) && next != null && next.S == "(")
                {
                    if (x.Is("IDENTITY") && o.Count > 0 && o[o.Count - 1].Kind == K.Word) o[o.Count - 1] = new Tok(K.Word, "INTEGER");
                    // IDENTITY's seed and increment are dropped with their parentheses. Rowids
                    // then follow SQLite's own numbering (1, 2, 3 in an empty table), whatever
                    // seed and step SQL Server would have used.
                    int d = 0; do d += t[++i].S == "(" ? 1 : t[i].S == ")" ? -1 : 0; while (d > 0); continue;
                }
                if (create && (x.Is("CLUSTERED") || x.Is("NONCLUSTERED"))) continue;
                if (create && x.Is("ON") && next != null && next.Is("[PRIMARY]")) { i++; continue; }
                // Nested joins "A JOIN B JOIN C ON c1 ON c2" (SQLite has no deferred ON): each ON belongs to the last open
                // JOIN; one whose JOIN has a joined ON after it takes those joins in parentheses, "A JOIN (B JOIN C ON c1) ON c2".
                if (x.Is("JOIN") && !(i > 0 && t[i - 1].Is("CROSS"))) joins.Add((depth, o.Count + 1, false));
                if (x.Is("ON"))
                {
                    Flush(depth); int k = joins.FindLastIndex(j => j.Depth == depth);
                    if (k >= 0)
                    {
                        if (joins[k].Nested) { o.Insert(joins[k].At, new Tok(K.Op, "(")); o.Add(new Tok(K.Op, ")")); }
                        joins.RemoveRange(k, joins.Count - k);
                        if (k > 0 && joins[k - 1].Depth == depth) joins[k - 1] = (depth, joins[k - 1].At, true);
                    }
                    o.Add(x); continue;
                }
                // CROSS APPLY of a one-column db/functions function: SQLite has no lateral join, but its table-valued
                // json_each takes the left tables' columns, so "JOIN json_each((SELECT json_group_array(value) FROM (f)))".
                if (x.Is("CROSS") && next != null && next.Is("APPLY"))
                {
                    int k = i + 2 + (i + 3 < t.Count && (t[i + 2].Is("dbo") || t[i + 2].Is("[dbo]")) && t[i + 3].S == "." ? 2 : 0);
                    if (k + 1 < t.Count && t[k + 1].S == "(" && funcs.TryGetValue(t[k].S.Trim('[', ']'), out var tf))
                    {
                        o.AddRange(Lex("JOIN json_each ( ( SELECT json_group_array ( value ) FROM"));
                        i = Inline(t, k, tf, o); o.AddRange(Lex(") )")); continue;
                    }
                }
                if ((x.Is("dbo") || x.Is("[dbo]")) && next != null && next.S == ".") { i++; continue; }
                // VARCHAR(MAX) and the like: SQLite's types take no MAX
                if (x.S == "(" && next != null && next.Is("MAX") && i + 2 < t.Count && t[i + 2].S == ")") { i += 2; continue; }
                if (x.Is("TOP") && o.Count > 0 && (o[o.Count - 1].Is("SELECT") || o[o.Count - 1].Is("DISTINCT")) && next != null)
                {
                    var lim = new List<Tok> { new Tok(K.Word, "LIMIT") };
                    if (next.S == "(") { int d = 0; do { lim.Add(t[++i]); d += t[i].S == "(" ? 1 : t[i].S == ")" ? -1 : 0; } while (d > 0); }
                    else lim.Add(t[++i]);
                    // PERCENT is dropped, so TOP 10 PERCENT returns ten rows, not SQL Server's
                    // tenth of the rows.
                    if (i + 1 < t.Count && t[i + 1].Is("PERCENT")) i++;
                    // TOP of one member of a UNION: SQLite limits only the whole compound, so the member becomes
                    // "SELECT * FROM (member LIMIT n)"
                    int sel = o[o.Count - 1].Is("SELECT") ? o.Count - 1 : o.Count - 2;
                    bool member = sel > 0 && (o[sel - 1].Is("UNION") || o[sel - 1].Is("ALL"));
                    for (int j = i + 1, d = 0; !member && j < t.Count && d >= 0 && t[j].S != ";"; j++)
                    { d += t[j].S == "(" ? 1 : t[j].S == ")" ? -1 : 0; member = d == 0 && t[j].Is("UNION"); }
                    if (member) { o.InsertRange(sel, Lex("SELECT * FROM (")); lim.Add(new Tok(K.Op, ")")); }
                    limits.Push((depth, lim)); continue;
                }
                if (x.Is("DELETE") && o.Count == 0 && next != null && !next.Is("FROM")) { o.Add(x); o.Add(new Tok(K.Word, "FROM")); continue; }
                if (x.Is("TRUNCATE") && o.Count == 0 && next != null && next.Is("TABLE")) { o.Add(new Tok(K.Word, "DELETE")); o.Add(new Tok(K.Word, "FROM")); i++; continue; }
                if (x.S == "(") depth++;
                if (x.S == ")")
                {
                    Flush(depth);
                    while (limits.Count > 0 && limits.Peek().Depth == depth) o.AddRange(limits.Pop().Limit);
                    depth--; o.Add(x); continue;
                }
                if (ChainBreak.Contains(x.S)) Flush(depth);
                if (x.Is("UNION")) while (limits.Count > 0 && limits.Peek().Depth == depth) o.AddRange(limits.Pop().Limit);
                // + becomes || only when one of the +'s at that level has a string literal, a CAST
                // to a text type or an IFNULL/COALESCE with a string fallback beside it. "a + b"
                // of two text columns stays SQLite's numeric addition, so 'ab' and 'cd' give 0,
                // where SQL Server joins the strings.
                if (x.S == "+")
                {
                    if (!plus.ContainsKey(depth)) plus[depth] = (new List<int>(), false);
                    var p = plus[depth]; p.At.Add(o.Count);
                    plus[depth] = (p.At, p.Concat || o.Count > 0 && o[o.Count - 1].Kind == K.Str || next != null && next.Kind == K.Str || CastToText(o) || NullToText(o));
                }
                else if (next != null && next.S == "(" && x.Kind == K.Word)
                {
                    var up = x.Up;
                    if (funcs.TryGetValue(x.S.Trim('[', ']'), out var fn)) { i = Inline(t, i, fn, o); continue; }
                    if (up == "ISNULL") x = new Tok(K.Word, "IFNULL");
                    else if (up == "SCOPE_IDENTITY") x = new Tok(K.Word, "last_insert_rowid");
                    else if (up == "LEFT" || up == "RIGHT") x = new Tok(K.Word, "T_" + up);
                    else if ((up == "DATEADD" || up == "DATEDIFF" || up == "DATEPART" || up == "DATENAME") && i + 2 < t.Count && t[i + 2].Kind == K.Word)
                    { o.Add(x); o.Add(next); o.Add(new Tok(K.Str, "'" + t[i + 2].S.Trim('[', ']') + "'")); i += 2; depth++; continue; }
                    else if (up == "CONVERT")
                    {
                        int j = i + 2, d = 0; var type = new List<string>();
                        for (; j < t.Count && !(d == 0 && (t[j].S == "," || t[j].S == ")")); j++) { d += t[j].S == "(" ? 1 : t[j].S == ")" ? -1 : 0; type.Add(t[j].S); }
                        o.Add(x); o.Add(next); o.Add(new Tok(K.Str, "'" + string.Join("", type) + "'")); i = j - 1; depth++; continue;
                    }
                }
                else if (x.Kind == K.Sys)
                {
                    // @@ROWCOUNT and @@TRANCOUNT are written in as numbers when the statement is
                    // translated, and every other @@ variable becomes 0. @@ERROR, for one, is
                    // always 0 here, where SQL Server gives the last error's number.
                    var up = x.Up;
                    if (up == "@@IDENTITY") { o.Add(new Tok(K.Word, "last_insert_rowid")); o.Add(new Tok(K.Op, "(")); x = new Tok(K.Op, ")"); }
                    else x = new Tok(K.Num, up == "@@ROWCOUNT" ? rowCount.ToString(Inv) : up == "@@TRANCOUNT" ? tranCount.ToString(Inv) : "0");
                }
                o.Add(x);
            }
            Flush(0);
            while (limits.Count > 0) o.AddRange(limits.Pop().Limit);
            return o;
        }

        static readonly Regex TextType = new Regex(@"^\[?N?(VAR)?CHAR\]?$|^\[?N?TEXT\]?$", RegexOptions.IgnoreCase);

        /// <summary>o ends with "CAST(.. AS [N]VARCHAR[(n)])" or another text type: a string, which + joins (DevLog.Append).</summary>
        static bool CastToText(List<Tok> o)
        {
            int k = o.Count - 2;
            if (k >= 2 && o[k].S == ")" && o[k - 2].S == "(") k -= 3;
            return k >= 1 && o[o.Count - 1].S == ")" && o[k].Kind == K.Word && TextType.IsMatch(o[k].S) && o[k - 1].Is("AS");
        }

        /// <summary>o ends with "ISNULL(.., 'text')" or COALESCE's: a string, which + joins (036 GetNewsletter's date and name).</summary>
        static bool NullToText(List<Tok> o)
        {
            int k = o.Count - 1, d = 0;
            if (k < 2 || o[k].S != ")" || o[k - 1].Kind != K.Str) return false;
            for (; k > 0 && (d += o[k].S == ")" ? 1 : o[k].S == "(" ? -1 : 0) > 0; k--) { }
            return k > 0 && (o[k - 1].Is("IFNULL") || o[k - 1].Is("COALESCE"));
        }

        static readonly Regex OnStop = new Regex(@"^(ON|JOIN|INNER|LEFT|RIGHT|FULL|CROSS|WHERE|GROUP|ORDER|HAVING|UNION|EXCEPT|INTERSECT|;)$", RegexOptions.IgnoreCase);

        /// <summary>Where the condition of the ON before s ends: the next join, clause or closing parenthesis at its level.</summary>
        static int OnEnd(List<Tok> t, int s)
        {
            int d = 0, j = s;
            for (; j < t.Count; j++)
            {
                if (t[j].S == "(") d++;
                else if (t[j].S == ")") { if (d == 0) break; d--; }
                else if (d == 0 && (t[j].Kind == K.Word || t[j].S == ";") && (OnStop.IsMatch(t[j].S) || Starts.Contains(t[j].S))) break;
            }
            return j;
        }

        /// <summary>"UPDATE T SET .. FROM T [AS] a [INNER] JOIN x ON c [WHERE w]": SQL Server updates each row of T through
        /// its alias a; SQLite would join T with a second copy of it (every row getting the same value), so it becomes
        /// "UPDATE T AS a SET .. FROM x WHERE (c) [AND (w)]".</summary>
        static List<Tok> UpdateFromSelf(List<Tok> t)
        {
            if (t.Count < 8 || !t[0].Is("UPDATE")) return t;
            int from = 2, d = 0;
            for (; from < t.Count; from++) { d += t[from].S == "(" ? 1 : t[from].S == ")" ? -1 : 0; if (d == 0 && t[from].Is("FROM")) break; }
            if (from + 3 >= t.Count || !t[from + 1].S.Trim('[', ']').Equals(t[1].S.Trim('[', ']'), StringComparison.OrdinalIgnoreCase)) return t;
            int k = from + 2 + (t[from + 2].Is("AS") ? 1 : 0); var alias = t[k];
            if (alias.Kind != K.Word || NotAlias.IsMatch(alias.S)) return t;
            k += k + 1 < t.Count && t[k + 1].Is("INNER") ? 2 : 1;
            if (k >= t.Count || !t[k].Is("JOIN")) return t;
            int on = k + 1;
            for (d = 0; on < t.Count; on++) { d += t[on].S == "(" ? 1 : t[on].S == ")" ? -1 : 0; if (d == 0 && t[on].Is("ON")) break; }
            if (on >= t.Count) return t;
            int end = OnEnd(t, on + 1);
            bool where = end < t.Count && t[end].Is("WHERE");
            if (end < t.Count && !where) return t;
            var o = new List<Tok> { t[0], t[1], new Tok(K.Word, "AS"), alias };
            o.AddRange(t.GetRange(2, from - 2)); o.Add(t[from]); o.AddRange(t.GetRange(k + 1, on - k - 1));
            o.Add(new Tok(K.Word, "WHERE")); o.Add(new Tok(K.Op, "(")); o.AddRange(t.GetRange(on + 1, end - on - 1)); o.Add(new Tok(K.Op, ")"));
            if (where) { o.Add(new Tok(K.Word, "AND")); o.Add(new Tok(K.Op, "(")); }
            o.AddRange(t.GetRange(where ? end + 1 : end, t.Count - (where ? end + 1 : end)));
            if (where) o.Add(new Tok(K.Op, ")"));
            return o;
        }

        static readonly Regex NotAlias = new Regex(@"^(WHERE|ON|INNER|LEFT|RIGHT|FULL|CROSS|OUTER|JOIN|ORDER|GROUP|HAVING|UNION|EXCEPT|INTERSECT)$", RegexOptions.IgnoreCase);

        /// <summary>A call name(args) of a db/functions function: its SELECT with each @parameter replaced by the
        /// parenthesized argument, as a scalar subquery, or after FROM/JOIN as a derived table (named after the function
        /// unless the call gives an alias). Returns the index of the call's closing parenthesis.</summary>
        int Inline(List<Tok> t, int i, (List<string> Params, List<Tok> Body) fn, List<Tok> o)
        {
            int j = i + 1, d = 0;
            do d += t[j].S == "(" ? 1 : t[j].S == ")" ? -1 : 0; while (d > 0 && ++j < t.Count);
            var args = SplitTop(t.GetRange(i + 2, Math.Max(0, j - i - 2)), ",");
            var body = new List<Tok>();
            foreach (var b in fn.Body)
            {
                int k = b.Kind == K.Var ? fn.Params.FindIndex(p => p.Equals(b.S, StringComparison.OrdinalIgnoreCase)) : -1;
                if (k < 0) { body.Add(b); continue; }
                body.Add(new Tok(K.Op, "(")); body.AddRange(k < args.Count && args[k].Count > 0 ? args[k] : Lex("NULL")); body.Add(new Tok(K.Op, ")"));
            }
            bool table = o.Count > 0 && (o[o.Count - 1].Is("FROM") || o[o.Count - 1].Is("JOIN"));
            o.Add(new Tok(K.Op, "(")); o.AddRange(Translate(body)); o.Add(new Tok(K.Op, ")"));
            var after = j + 1 < t.Count ? t[j + 1] : null;
            if (table && !(after != null && after.Kind == K.Word && !NotAlias.IsMatch(after.S))) { o.Add(new Tok(K.Word, "AS")); o.Add(new Tok(K.Word, t[i].S)); }
            return j;
        }

        // ---------- parser: statements without semicolons, IF/ELSE, BEGIN/END ----------

        static readonly HashSet<string> Starts = new HashSet<string>(StringComparer.OrdinalIgnoreCase)
            { "SELECT", "INSERT", "UPDATE", "DELETE", "SET", "DECLARE", "IF", "BEGIN", "RETURN", "EXEC", "EXECUTE", "PRINT", "WHILE", "COMMIT", "ROLLBACK", "CREATE", "DROP", "ALTER", "WITH", "REPLACE", "TRUNCATE", "SAVE" };

        static List<Stmt> Parse(List<Tok> t)
        {
            int i = 0; var list = new List<Stmt>();
            while (i < t.Count) { if (t[i].S == ";") { i++; continue; } list.Add(ParseOne(t, ref i)); }
            return list;
        }

        static Stmt ParseOne(List<Tok> t, ref int i)
        {
            while (i < t.Count && t[i].S == ";") i++;
            if (i >= t.Count) return new Stmt { Block = new List<Stmt>() };
            var x = t[i]; var next = i + 1 < t.Count ? t[i + 1] : null;
            if (x.Is("BEGIN") && !(next != null && (next.Is("TRAN") || next.Is("TRANSACTION") || next.Is("IMMEDIATE") || next.Is("DEFERRED") || next.S == ";")))
            {
                i++; var block = new List<Stmt>();
                while (i < t.Count && !t[i].Is("END")) { if (t[i].S == ";") { i++; continue; } block.Add(ParseOne(t, ref i)); }
                i++; return new Stmt { Block = block };
            }
            if (x.Is("IF"))
            {
                var cond = new List<Tok>(); int d = 0;
                for (i++; i < t.Count && !(d == 0 && Starts.Contains(t[i].S) && t[i].Kind == K.Word); i++) { d += t[i].S == "(" ? 1 : t[i].S == ")" ? -1 : 0; cond.Add(t[i]); }
                var s = new Stmt { Toks = cond, Then = ParseOne(t, ref i) };
                while (i < t.Count && t[i].S == ";") i++;
                if (i < t.Count && t[i].Is("ELSE")) { i++; s.Else = ParseOne(t, ref i); }
                return s;
            }
            var toks = new List<Tok> { x }; int depth = 0, cases = 0; var first = x.Up; bool sawSet = false, sawSelect = first == "SELECT", sawValues = false;
            for (i++; i < t.Count; i++)
            {
                var y = t[i]; var prev = toks[toks.Count - 1];
                if (y.S == "(") depth++; else if (y.S == ")") depth--;
                if (depth == 0 && y.Kind == K.Word)
                {
                    var u = y.Up;
                    if (u == "CASE") cases++;
                    else if (u == "END" && cases > 0) cases--;
                    else if (cases == 0 && (u == "END" || u == "ELSE")) break;
                    else if (cases == 0 && Starts.Contains(u))
                    {
                        bool cont = u == "SELECT" && ((first == "INSERT" || first == "CREATE" || first == "WITH" || first == "REPLACE") && !sawSelect && !sawValues
                                                      || prev.Is("UNION") || prev.Is("ALL") || prev.Is("EXCEPT") || prev.Is("INTERSECT"))
                                 || u == "SET" && first == "UPDATE" && !sawSet
                                 || (u == "DELETE" || u == "UPDATE") && (prev.Is("ON") || prev.Is("FOR") || prev.Is("OF"))
                                 || u == "IF" && (prev.Is("TABLE") || prev.Is("INDEX") || prev.Is("VIEW") || prev.Is("TRIGGER"))
                                 || u == "REPLACE" && (prev.Is("OR") || prev.S == "(" || prev.S == "," || i + 1 < t.Count && t[i + 1].S == "(")
                                 || (u == "WITH" || u == "SET" || u == "DELETE" || u == "INSERT") && first == "CREATE"
                                 || (u == "DELETE" || u == "INSERT") && first == "WITH" && !sawSelect && !toks.Any(k => k.Is("DELETE") || k.Is("INSERT"))
                                 || first == "BEGIN" && (u == "TRAN" || u == "TRANSACTION")
                                 || u == "WITH" && first != "WITH" || u == "CREATE" && first == "CREATE" || u == "DROP" && prev.Is("ON");
                        if (!cont) break;
                        sawSet |= u == "SET"; sawSelect |= u == "SELECT";
                    }
                    sawValues |= u == "VALUES";
                }
                if (depth == 0 && y.S == ";") { i++; break; }
                toks.Add(y);
            }
            return new Stmt { Toks = toks };
        }

        // ---------- execution ----------

        void Run(List<Stmt> list) { foreach (var s in list) Run(s); }

        void Run(Stmt s)
        {
            if (s.Block != null) { Run(s.Block); return; }
            if (s.Then != null) { if (Conv.ToLong(Eval(Sel("CASE WHEN", s.Toks, "THEN 1 ELSE 0 END")) ?? 0L) != 0) Run(s.Then); else if (s.Else != null) Run(s.Else); return; }
            var t = s.Toks; var u = t[0].Up;
            Tok at(int k) => k < t.Count ? t[k] : new Tok(K.Op, "");
            switch (u)
            {
                case "DECLARE":
                    // DECLARE @t [AS] TABLE (...): a temporary table named as the variable, which later statements name.
                    if (at(2).Is("TABLE") || at(3).Is("TABLE"))
                    {
                        tableVars.Add(t[1].S);
                        Raw("DROP TABLE IF EXISTS temp.\"" + t[1].S + "\"");
                        // Unlike a SQL Server table variable, this temporary table outlives its
                        // batch or procedure: a later @t anywhere on the connection still names
                        // it. A ROLLBACK also undoes its rows.
                        Raw("CREATE TEMP TABLE \"" + t[1].S + "\" " + Render(t.Skip(at(2).Is("TABLE") ? 3 : 4).ToList()));
                        return;
                    }
                    foreach (var part in SplitTop(t.Skip(1).ToList(), ","))
                    {
                        int eq = part.FindIndex(x => x.S == "=");
                        // The declared type is not kept, and a variable holds whatever value it is
                        // given. After DECLARE @n int; SET @n = '5' it holds the text '5', where
                        // SQL Server would convert it to 5.
                        vars[part[0].S] = eq < 0 ? DBNull.Value : Eval(Sel("", part.Skip(eq + 1).ToList(), ""));
                    }
                    return;
                case "SET":
                    if (at(1).Kind == K.Var) { vars[t[1].S] = Eval(Sel("", t.Skip(3).ToList(), "")); return; }
                    if (at(1).Is("NOCOUNT")) noCount = at(2).Is("ON");
                    if (at(1).Is("FMTONLY")) fmtOnly = at(2).Is("ON");
                    // Other options, such as XACT_ABORT, ANSI_NULLS or DATEFORMAT, are accepted
                    // and have no effect, where SQL Server applies them.
                    return;
                // PRINT sends nothing and its expression is not evaluated. SQL Server sends the
                // text to the client as an informational message.
                case "PRINT": return;
                case "RETURN":
                    if (t.Count > 1) vars["@RETURN_VALUE"] = Eval(Sel("", t.Skip(1).ToList(), ""));
                    throw new ReturnSignal();
                case "BEGIN": Begin(); return;
                case "COMMIT": End(true); return;
                case "ROLLBACK":
                    // Only SQLite's own "ROLLBACK [TRAN] TO name" form goes back to a savepoint.
                    // T-SQL's "ROLLBACK TRAN name" naming a savepoint reaches End(false) and rolls
                    // back the whole transaction, where SQL Server rolls back only to that
                    // savepoint.
                    if (at(1).Is("TO") || at(2).Is("TO")) { Raw(Render(t)); return; }
                    End(false); return;
                case "SAVE": Raw("SAVEPOINT \"" + t.Last().S.Trim('[', ']') + "\""); return;
                case "EXEC": case "EXECUTE": Exec(t); return;
                case "WHILE": throw new SqlError("WHILE is not supported by the SQL Server stand-in.");
            }
            // SELECT @v = expr, ... : the values of the last row go into the variables; "@v = @v + expr" adds up every row's.
            List<string> assign = null; var adds = new HashSet<int>();
            if (u == "SELECT")
            {
                var rest = new List<Tok> { t[0] }; int d = 0; bool itemStart = true;
                for (int k = 1; k < t.Count; k++)
                {
                    var x = t[k];
                    if (d == 0 && itemStart && x.Kind == K.Var && at(k + 1).S == "=")
                    {
                        (assign ?? (assign = new List<string>())).Add(x.S); k++; itemStart = false;
                        // Only the form @v = @v + expr adds up over the rows. With @v = expr + @v
                        // the last row alone decides, computed from @v's value before the query,
                        // where SQL Server assigns row by row, so every form accumulates.
                        if (at(k + 1).S == x.S && at(k + 2).S == "+") { adds.Add(assign.Count - 1); k += 2; }
                        continue;
                    }
                    d += x.S == "(" ? 1 : x.S == ")" ? -1 : 0;
                    itemStart = d == 0 && (x.S == "," || x.Is("TOP") || x.Is("DISTINCT") || rest.Last().Is("TOP") && x.Kind == K.Num);
                    rest.Add(x);
                }
                if (assign != null) t = rest;
            }
            // Under SET FMTONLY ON the statement still runs here and only its rows are withheld,
            // so an INSERT or UPDATE still changes the data. SQL Server only describes the result
            // and runs nothing.
            var q = Query(t);
            if (q.Names == null) { if (!noCount && (u == "INSERT" || u == "UPDATE" || u == "DELETE" || u == "REPLACE")) w.Done(inProc ? (byte)0xFF : (byte)0xFD, 0x11, u == "INSERT" ? 0xC3 : u == "DELETE" ? 0xC4 : 0xC5, q.Affected); return; }
            // A bare "SELECT @a, @b" returns its row; columns aliased "@out" set the variables (output parameters).
            bool bare = assign == null && t.Count % 2 == 0 && t.Skip(1).Select((x, k) => k % 2 == 0 ? x.Kind == K.Var : x.S == ",").All(b => b);
            // A result whose every column is named with @, such as SELECT 1 AS [@x], is not sent
            // but goes into those variables. SQL Server returns it as an ordinary result set.
            if (assign != null || !bare && q.Names.All(n => n.StartsWith("@")))
            {
                var names = assign ?? q.Names;
                foreach (var row in adds.Count > 0 ? q.Rows : q.Rows.Skip(q.Rows.Count - 1))
                    for (int k = 0; k < names.Count && k < q.Names.Count; k++) vars[names[k]] = adds.Contains(k) ? Add(vars.TryGetValue(names[k], out var a) ? a : null, row[k]) : row[k];
                return;
            }
            Result(q, fmtOnly ? IdentityColumns(t) : null);
        }

        // T-SQL's "+" of a variable and a row's value: NULL stays NULL, a string joins, numbers add up.
        static object Add(object a, object b)
        {
            if (a == null || a is DBNull || b == null || b is DBNull) return null;
            if (a is string || b is string) return Convert.ToString(a, CultureInfo.InvariantCulture) + Convert.ToString(b, CultureInfo.InvariantCulture);
            return a is double || b is double ? (object)(Convert.ToDouble(a) + Convert.ToDouble(b)) : Convert.ToInt64(a) + Convert.ToInt64(b);
        }

        class QR { public List<string> Names, Decl; public List<object[]> Rows; public int Affected; }

        QR Query(List<Tok> raw)
        {
            var t = Translate(UpdateFromSelf(raw)).Select(x => x.Kind == K.Var && tableVars.Contains(x.S) ? new Tok(K.Word, "temp.\"" + x.S + "\"") : x).ToList();
            using (var c = Db.CreateCommand())
            {
                c.CommandText = Render(t);
                // A variable that was never declared or set is bound as NULL, where SQL Server
                // rejects the batch with error 137.
                foreach (var v in t.Where(x => x.Kind == K.Var).Select(x => x.S).Distinct())
                    c.Parameters.AddWithValue(v, vars.TryGetValue(v, out var val) ? val ?? DBNull.Value : DBNull.Value);
                using (var rd = c.ExecuteReader())
                {
                    var q = new QR();
                    if (rd.FieldCount > 0)
                    {
                        q.Names = new List<string>(); q.Decl = new List<string>(); q.Rows = new List<object[]>();
                        for (int k = 0; k < rd.FieldCount; k++) { q.Names.Add(rd.GetName(k)); q.Decl.Add(rd.GetDataTypeName(k)); }
                        if (q.Decl.Any(d => Regex.IsMatch(d, @"^\s*(decimal|numeric)\s*$", RegexOptions.IgnoreCase)))
                        {
                            // Microsoft.Data.Sqlite drops "(p,s)" from the declared type; the scale is needed.
                            SQLitePCL.raw.sqlite3_prepare_v2(Db.Handle, c.CommandText, out var stmt);
                            for (int k = 0; k < rd.FieldCount; k++) q.Decl[k] = SQLitePCL.raw.sqlite3_column_decltype(stmt, k).utf8_to_string() ?? q.Decl[k];
                            stmt.Dispose();
                        }
                        while (rd.Read()) { var row = new object[rd.FieldCount]; rd.GetValues(row); q.Rows.Add(row); }
                        rowCount = q.Rows.Count;
                    }
                    else rowCount = q.Affected = rd.RecordsAffected;
                    return q;
                }
            }
        }

        static List<Tok> Sel(string pre, List<Tok> expr, string post)
        {
            var l = Lex("SELECT " + pre); l.AddRange(expr); l.AddRange(Lex(post)); return l;
        }

        object Eval(List<Tok> sel)
        {
            var q = Query(sel);
            return q.Rows != null && q.Rows.Count > 0 ? q.Rows[0][0] : DBNull.Value;
        }

        static List<List<Tok>> SplitTop(List<Tok> t, string sep)
        {
            var r = new List<List<Tok>> { new List<Tok>() }; int d = 0;
            foreach (var x in t)
            {
                d += x.S == "(" ? 1 : x.S == ")" ? -1 : 0;
                if (d == 0 && x.S == sep) r.Add(new List<Tok>()); else r.Last().Add(x);
            }
            return r;
        }

        void Result(QR q, HashSet<string> identity)
        {
            // SQLite names an expression column by its text: SQL Server leaves it unnamed (names are at most 128 characters).
            var cols = q.Names.Select((n, k) => { var c = T.FromDecl(q.Decl[k], q.Rows.Select(r => r[k])); c.Name = n.Length > 128 ? "" : n; return c; }).ToList();
            if (identity != null) foreach (var c in cols) if (identity.Contains(c.Name)) c.Flags = 0x10;
            w.U8(0x81); w.U16(cols.Count);
            foreach (var c in cols) { w.I32(0); w.U16(c.Flags); c.WriteInfo(w); w.BVarChar(c.Name); }
            if (!fmtOnly)
                foreach (var row in q.Rows) { w.U8(0xD1); for (int k = 0; k < cols.Count; k++) cols[k].WriteValue(w, row[k]); }
            w.Done(inProc ? (byte)0xFF : (byte)0xFD, noCount ? 0x01 : 0x11, 0xC1, fmtOnly ? 0 : q.Rows.Count);
        }

        /// <summary>SqlBulkCopy asks for "SET FMTONLY ON select * from T": its INTEGER PRIMARY KEY is the identity column.</summary>
        HashSet<string> IdentityColumns(List<Tok> t)
        {
            var r = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
            var from = t.FindIndex(x => x.Is("FROM"));
            if (from < 0) return r;
            var q = Query(Lex("SELECT name, type, pk FROM pragma_table_info('" + Translate(t.Skip(from + 1).ToList()).Last().S.Trim('[', ']') + "')"));
            foreach (var row in q.Rows) if (Conv.ToLong(row[2]) == 1 && row[1].ToString().Equals("INTEGER", StringComparison.OrdinalIgnoreCase)) r.Add(row[0].ToString());
            return r;
        }

        /// <summary>EXEC [@r =] proc args (named or positional, by the procedure file's first-line list), and sp_tablecollations_100.</summary>
        void Exec(List<Tok> t)
        {
            int k = 1; string retVar = null;
            if (t.Count > 2 && t[1].Kind == K.Var && t[2].S == "=") { retVar = t[1].S; k = 3; }
            var name = new StringBuilder();
            for (int n = k; k < t.Count && ((k - n) % 2 == 0 ? t[k].Kind == K.Word : t[k].S == "."); k++) name.Append(t[k].S);
            var proc = ProcName(name.ToString());
            var args = k < t.Count ? SplitTop(t.Skip(k).ToList(), ",") : new List<List<Tok>>();
            if (proc.Equals("sp_tablecollations_100", StringComparison.OrdinalIgnoreCase))
            {
                var table = Translate(Lex(args[0][0].S.Trim('\''))).Last().S.Trim('[', ']');
                // The collation columns are always NULL, where SQL Server reports each column's
                // collation.
                var q = Query(Lex("SELECT cid + 1 AS colid, name, CAST(NULL AS BLOB) AS tds_collation_28, CAST(NULL AS TEXT) AS collation_name FROM pragma_table_info('" + table + "')"));
                q.Decl = new List<string> { "int", "nvarchar", "varbinary", "nvarchar" };
                Result(q, null); return;
            }
            // EXEC sp_executesql @sql in a batch or procedure: the text runs with the variables in scope.
            if (proc.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase)) { Run(Parse(Lex(Conv.ToStr(Eval(Sel("", args[0], "")))))); return; }
            var names = ProcParams(ProcFile(proc)).Select(p => p.Name).ToList();
            var callee = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase); var outs = new List<(string Callee, string Caller)>();
            for (int a = 0; a < args.Count; a++)
            {
                var arg = args[a]; string pn = a < names.Count ? names[a] : "@p" + (a + 1);
                if (arg.Count > 1 && arg[0].Kind == K.Var && arg[1].S == "=") { pn = arg[0].S; arg = arg.Skip(2).ToList(); }
                if (arg.Count > 1 && (arg.Last().Is("OUTPUT") || arg.Last().Is("OUT"))) { arg = arg.Take(arg.Count - 1).ToList(); outs.Add((pn, arg[0].S)); }
                // as T-SQL takes it, a bare word as an argument is a string ("EXEC p NLCategories, 0")
                callee[pn] = arg.Count == 1 && arg[0].Kind == K.Word && !arg[0].Is("NULL") ? arg[0].S : Eval(Sel("", arg, ""));
            }
            var saved = vars; vars = callee; bool wasInProc = inProc, nc = noCount; inProc = true;
            try { RunProc(proc); }
            finally { vars = saved; inProc = wasInProc; noCount = nc; }
            foreach (var o in outs) vars[o.Caller] = callee.TryGetValue(o.Callee, out var v) ? v : DBNull.Value;
            if (retVar != null) vars[retVar] = callee.TryGetValue("@RETURN_VALUE", out var rv) ? rv : 0L;
        }
    }
}
