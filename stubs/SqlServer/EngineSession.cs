// Stands in for SQL Server: one login's session on one database, T-SQL parsed with ScriptDom and run on a SQLite file.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Microsoft.Data.Sqlite;
using Microsoft.SqlServer.TransactSql.ScriptDom;

namespace SqlServerStandIn
{
    public sealed partial class EngineSession : IEngineSession
    {
        readonly SqliteConnection _db;
        readonly string _dbName;
        SqliteTransaction? _tx;
        decimal? _identity;                                   // @@IDENTITY: last identity made by this session
        int _rowCount;
        readonly HashSet<string> _identityInsert = new(StringComparer.OrdinalIgnoreCase);
        IReadOnlyDictionary<string, object?> _params = new Dictionary<string, object?>();
        readonly Dictionary<string, object?> _used = new();  // parameters the current statement binds

        EngineSession(SqliteConnection db, string name) { _db = db; _dbName = name; }

        public static EngineSession Open(string dataFolder, string databaseName)
        {
            Directory.CreateDirectory(dataFolder);
            var db = new SqliteConnection(new SqliteConnectionStringBuilder
            { DataSource = Path.Combine(dataFolder, databaseName + ".db"), Pooling = false, DefaultTimeout = 30 }.ToString());
            db.Open();
            var s = new EngineSession(db, databaseName);
            s.RegisterFunctions();
            s.NonQuery("PRAGMA journal_mode=WAL");
            s.NonQuery("CREATE TABLE IF NOT EXISTS __columns(tbl TEXT COLLATE NOCASE, ord INTEGER, name TEXT COLLATE NOCASE, type TEXT, len INTEGER, " +
                       "prec INTEGER, scale INTEGER, nullable INTEGER, dflt TEXT, seed INTEGER, pk INTEGER)");
            return s;
        }

        public bool InTransaction => _tx != null;
        public void BeginTransaction() { _tx ??= _db.BeginTransaction(); }
        /// <summary>
        /// With no open transaction, COMMIT and ROLLBACK do nothing in this stub, whereas SQL
        /// Server raises errors 3902 and 3903.
        /// </summary>
        public void Commit() { _tx?.Commit(); _tx = null; }
        public void Rollback() { _tx?.Rollback(); _tx = null; _cat = null; }
        public void Dispose() { _tx?.Dispose(); _db.Dispose(); }

        public void Execute(string sql, IReadOnlyDictionary<string, object?> parameters, Action<StatementResult> onResult)
        {
            var script = new TSql160Parser(false).Parse(new StringReader(sql), out var errors);
            if (errors.Count > 0) throw new SqlServerError(errors[0].Message, 102);
            _params = parameters;
            _fnError = null;
            foreach (var batch in ((TSqlScript)script).Batches)
                foreach (var st in batch.Statements)
                {
                    // Any error ends the whole call and skips the remaining statements. On SQL
                    // Server, errors such as 515 or 2627 end only the failing statement, and the
                    // batch goes on.
                    try { Run(st, onResult); }
                    catch (SqliteException e) { var f = _fnError; _fnError = null; throw f ?? SqliteError(e); }
                }
        }

        [ThreadStatic] static SqlServerError? _fnError;   // an error raised inside a SQLite function call
        static SqlServerError Err(string message, int number) => _fnError = new(message, number);

        SqlServerError SqliteError(SqliteException e)
        {
            var m = e.Message;
            int q = m.IndexOf(": '", StringComparison.Ordinal);
            if (m.StartsWith("SQLite Error") && q > 0 && m.EndsWith("'.")) m = m.Substring(q + 3, m.Length - q - 5);
            string After(string p) { var t = m.Substring(p.Length).Split('.'); return t.Length > 1 ? t[1] : t[0]; }
            string Tbl(string p) => m.Substring(p.Length).Split('.')[0];
            if (m.StartsWith("NOT NULL constraint failed: "))
                return new($"Cannot insert the value NULL into column '{After("NOT NULL constraint failed: ")}', table '{_dbName}.dbo.{Tbl("NOT NULL constraint failed: ")}'; column does not allow nulls. INSERT fails.", 515);
            if (m.StartsWith("UNIQUE constraint failed: "))
                return new($"Violation of PRIMARY KEY constraint. Cannot insert duplicate key in object 'dbo.{Tbl("UNIQUE constraint failed: ")}'.", 2627);
            return new(m, 50000);
        }

        // ---------------- statements ----------------

        void Run(TSqlStatement st, Action<StatementResult> onResult)
        {
            _used.Clear();
            switch (st)
            {
                case SelectStatement s:
                    if (s.Into != null) throw Err("SELECT ... INTO is not supported by the stand-in.", 50000);
                    var q = Query(s.QueryExpression, null, null);
                    onResult(RunQuery(q.Sql, q.Cols));
                    break;
                case InsertStatement s: Count(Insert(s.InsertSpecification), onResult); break;
                case UpdateStatement s: Count(Update(s.UpdateSpecification), onResult); break;
                case DeleteStatement s: Count(Delete(s.DeleteSpecification), onResult); break;
                case IfStatement s:
                    var cond = B(s.Predicate, new Scope());
                    if (Convert.ToInt64(Scalar($"SELECT CASE WHEN {cond} THEN 1 ELSE 0 END")) == 1) Run(s.ThenStatement, onResult);
                    else if (s.ElseStatement != null) Run(s.ElseStatement, onResult);
                    break;
                case BeginEndBlockStatement s: foreach (var x in s.StatementList.Statements) Run(x, onResult); break;
                case CreateTableStatement s: CreateTable(s); break;
                case AlterTableAddTableElementStatement s: AlterAdd(s); break;
                case CreateViewStatement s: CreateView(s); break;
                case DropViewStatement s: Drop(s.Objects, s.IsIfExists, 'V'); break;
                case DropTableStatement s: Drop(s.Objects, s.IsIfExists, 'U'); break;
                case TruncateTableStatement s: Truncate(s.TableName); break;
                case CreateIndexStatement s:
                    var t = Lookup(s.OnName, 'U');
                    NonQuery($"CREATE {(s.Unique ? "UNIQUE " : "")}INDEX {Qi(t.Name + "." + s.Name.Value)} ON {Qi(t.Name)} (" +
                             string.Join(", ", s.Columns.Select(c => Qi((t.Find(c.Column.MultiPartIdentifier.Identifiers.Last().Value) ?? throw InvalidColumn(c.Column)).Name))) + ")");
                    break;
                case SetIdentityInsertStatement s:
                    var o = Lookup(s.Table);
                    // Any number of tables may have IDENTITY_INSERT ON at once here. SQL Server
                    // allows one table per session and raises error 8107 for a second.
                    if (s.IsOn) _identityInsert.Add(o.Name); else _identityInsert.Remove(o.Name);
                    break;
                case BeginTransactionStatement: BeginTransaction(); break;
                case CommitTransactionStatement: Commit(); break;
                case RollbackTransactionStatement: Rollback(); break;
                // These SET statements are accepted and ignored, unlike on SQL Server. So SET
                // NOCOUNT ON still reports rows affected, and SET ROWCOUNT limits nothing.
                case SetOnOffStatement: case SetCommandStatement: case SetRowCountStatement: case SetTransactionIsolationLevelStatement: break;
                default: throw Err($"The stand-in does not support the statement {st.GetType().Name}.", 50000);
            }
        }

        void Count(int n, Action<StatementResult> onResult) { _rowCount = n; onResult(new StatementResult { RowsAffected = n }); }

        int Insert(InsertSpecification s)
        {
            var o = Lookup(((NamedTableReference)s.Target).SchemaObject, 'U');
            var cols = s.InsertSource is ValuesInsertSource { IsDefaultValues: true } ? new List<Col>()
                : s.Columns.Count > 0 ? s.Columns.Select(c => o.Find(c.MultiPartIdentifier.Identifiers.Last().Value) ?? throw InvalidColumn(c)).ToList()
                : o.Cols.Where(c => c.Seed == null).ToList();
            if (cols.Any(c => c.Seed != null) && !_identityInsert.Contains(o.Name))
                throw Err($"Cannot insert explicit value for identity column in table '{o.Name}' when IDENTITY_INSERT is set to OFF.", 544);
            var missing = o.Cols.Where(c => !cols.Contains(c) && c.Seed == null && c.Dflt != null).ToList();
            var names = string.Join(", ", cols.Concat(missing).Select(c => Qi(c.Name)));
            string sql;
            if (s.InsertSource is ValuesInsertSource v)
            {
                if (v.IsDefaultValues) sql = missing.Count == 0 ? $"INSERT INTO {Qi(o.Name)} DEFAULT VALUES"
                                                                : $"INSERT INTO {Qi(o.Name)} ({names}) VALUES ({string.Join(", ", missing.Select(c => c.Dflt))})";
                else sql = $"INSERT INTO {Qi(o.Name)} ({names}) VALUES " + string.Join(", ", v.RowValues.Select(r =>
                {
                    if (r.ColumnValues.Count != cols.Count)
                        throw Err(r.ColumnValues.Count < cols.Count ? "There are more columns in the INSERT statement than values specified in the VALUES clause. The number of values in the VALUES clause must match the number of columns specified in the INSERT statement."
                                                                    : "There are fewer columns in the INSERT statement than values specified in the VALUES clause. The number of values in the VALUES clause must match the number of columns specified in the INSERT statement.", 109);
                    var vals = r.ColumnValues.Select((e, i) => e is DefaultLiteral ? cols[i].Dflt ?? "NULL" : Chk(Conv(E(e, new Scope()), cols[i].Type), cols[i], o.Name));
                    return "(" + string.Join(", ", vals.Concat(missing.Select(c => c.Dflt!))) + ")";
                }));
            }
            else if (s.InsertSource is SelectInsertSource sel)
            {
                var q = Query(sel.Select, null, cols.Select(c => c.Type).ToList());
                if (q.Cols.Count != cols.Count) throw Err("The select list for the INSERT statement contains a different number of items than the insert list.", 121);
                sql = $"INSERT INTO {Qi(o.Name)} ({names}) " + (missing.Count == 0 ? q.Sql : $"SELECT *, {string.Join(", ", missing.Select(c => c.Dflt))} FROM ({q.Sql})");
            }
            else throw Err("This INSERT form is not supported by the stand-in.", 50000);
            int n = NonQuery(sql);
            if (n > 0 && o.Cols.Any(c => c.Seed != null)) _identity = Convert.ToDecimal(Scalar("SELECT last_insert_rowid()"));
            return n;
        }

        int Update(UpdateSpecification s)
        {
            if (s.FromClause != null) throw Err("UPDATE ... FROM is not supported by the stand-in.", 50000);
            var t = (NamedTableReference)s.Target;
            var o = Lookup(t.SchemaObject, 'U');
            var sc = new Scope();
            sc.Sources.Add(new Src { Alias = t.Alias?.Value ?? o.Name, Cols = o.Cols });
            var sets = s.SetClauses.Select(c =>
            {
                var a = c as AssignmentSetClause ?? throw Err("This SET form is not supported by the stand-in.", 50000);
                var col = o.Find(a.Column.MultiPartIdentifier.Identifiers.Last().Value) ?? throw InvalidColumn(a.Column);
                var val = E(a.NewValue, sc);
                if (a.AssignmentKind != AssignmentKind.Equals) val = new X($"({Qi(col.Name)} {Op(a.AssignmentKind)} {val.Sql})", col.Type);
                return $"{Qi(col.Name)} = {Chk(Conv(val, col.Type), col, o.Name)}";
            }).ToList();
            var where = s.WhereClause?.SearchCondition == null ? "" : " WHERE " + B(s.WhereClause.SearchCondition, sc);
            return NonQuery($"UPDATE {Qi(o.Name)}{(t.Alias != null ? " AS " + Qi(t.Alias.Value) : "")} SET {string.Join(", ", sets)}{where}");
        }

        /// <summary>Text longer than its column fails, as on SQL Server.</summary>
        string Chk(string sql, Col c, string table) => IsText(c.Type) && c.Len > 0 ? $"__chk({sql}, {c.Len}, {Lit($"{_dbName}.dbo.{table}', column '{c.Name}")})" : sql;

        static string Op(AssignmentKind k) => k switch
        {
            AssignmentKind.AddEquals => "+", AssignmentKind.SubtractEquals => "-", AssignmentKind.MultiplyEquals => "*",
            AssignmentKind.DivideEquals => "/", _ => throw Err("This SET form is not supported by the stand-in.", 50000),
        };

        int Delete(DeleteSpecification s)
        {
            if (s.FromClause != null) throw Err("DELETE ... FROM is not supported by the stand-in.", 50000);
            var t = (NamedTableReference)s.Target;
            var o = Lookup(t.SchemaObject, 'U');
            var sc = new Scope();
            sc.Sources.Add(new Src { Alias = t.Alias?.Value ?? o.Name, Cols = o.Cols });
            var where = s.WhereClause?.SearchCondition == null ? "" : " WHERE " + B(s.WhereClause.SearchCondition, sc);
            return NonQuery($"DELETE FROM {Qi(o.Name)}{(t.Alias != null ? " AS " + Qi(t.Alias.Value) : "")}{where}");
        }

        void CreateTable(CreateTableStatement s)
        {
            var name = s.SchemaObjectName.BaseIdentifier.Value;
            if (FindObj(name) != null) throw Err($"There is already an object named '{name}' in the database.", 2714);
            var cols = new List<Col>();
            var uniques = new List<string>();
            foreach (var cd in s.Definition.ColumnDefinitions)
            {
                if (cd.DataType == null) throw Err("Computed columns are not supported by the stand-in.", 50000);
                var c = TypeOf(cd.DataType);
                c.Name = cd.ColumnIdentifier.Value;
                // The identity increment is ignored, because AUTOINCREMENT always steps by 1.
                // IDENTITY(1,2) gives 1, 2, 3 here, not 1, 3, 5 as on SQL Server.
                if (cd.IdentityOptions != null) { c.Seed = cd.IdentityOptions.IdentitySeed == null ? 1 : long.Parse(((Literal)cd.IdentityOptions.IdentitySeed).Value); c.Nullable = false; }
                foreach (var k in cd.Constraints)
                    if (k is NullableConstraintDefinition n) c.Nullable = n.Nullable;
                    else if (k is UniqueConstraintDefinition u) { if (u.IsPrimaryKey) { c.Pk = true; c.Nullable = false; } else uniques.Add(Qi(c.Name)); }
                cols.Add(c);
                if (cd.DefaultConstraint != null) c.Dflt = DefaultSql(cd.DefaultConstraint.Expression, c);
            }
            foreach (var k in s.Definition.TableConstraints)
                if (k is UniqueConstraintDefinition u)
                {
                    var ks = u.Columns.Select(x => cols.FirstOrDefault(c => c.Name.Equals(x.Column.MultiPartIdentifier.Identifiers.Last().Value, StringComparison.OrdinalIgnoreCase)) ?? throw InvalidColumn(x.Column)).ToList();
                    if (u.IsPrimaryKey) ks.ForEach(c => { c.Pk = true; c.Nullable = false; });
                    else uniques.Add(string.Join(", ", ks.Select(c => Qi(c.Name))));
                }
                else if (k is DefaultConstraintDefinition d)
                {
                    var c = cols.FirstOrDefault(x => x.Name.Equals(d.Column.Value, StringComparison.OrdinalIgnoreCase)) ?? throw Err($"Invalid column name '{d.Column.Value}'.", 207);
                    c.Dflt = DefaultSql(d.Expression, c);
                }
            var ident = cols.FirstOrDefault(c => c.Seed != null);
            var pk = cols.Where(c => c.Pk && c != ident).Select(c => Qi(c.Name)).ToList();
            var defs = cols.Select(c => $"{Qi(c.Name)} {(c != ident && IsInt(c.Type) ? "INT" : Affinity(c.Type))}" + (c == ident ? " PRIMARY KEY AUTOINCREMENT" : c.Nullable ? "" : " NOT NULL")).ToList();
            if (pk.Count > 0) defs.Add((ident == null ? "PRIMARY KEY (" : "UNIQUE (") + string.Join(", ", pk) + ")");
            defs.AddRange(uniques.Select(u => $"UNIQUE ({u})"));
            NonQuery($"CREATE TABLE {Qi(name)} ({string.Join(", ", defs)})");
            SaveCatalog(name, cols);
            if (ident != null && ident.Seed != 1) NonQuery($"INSERT INTO sqlite_sequence(name, seq) VALUES ({Lit(name)}, {ident.Seed - 1})");
        }

        /// <summary>
        /// NOCASE folds case only for ASCII letters, so 'É' and 'é' compare unequal here. A
        /// case-insensitive SQL Server collation treats them as equal.
        /// </summary>
        static string Affinity(string t) => IsText(t) ? "TEXT COLLATE NOCASE" : IsDate(t) ? "TEXT" : IsInt(t) ? "INTEGER" : "REAL";

        string DefaultSql(ScalarExpression e, Col c) => Conv(E(e, new Scope()), c.Type);

        void AlterAdd(AlterTableAddTableElementStatement s)
        {
            var o = Lookup(s.SchemaObjectName, 'U');
            foreach (var cd in s.Definition.ColumnDefinitions)
            {
                if (o.Find(cd.ColumnIdentifier.Value) != null)
                    throw Err($"Column names in each table must be unique. Column name '{cd.ColumnIdentifier.Value}' in table '{o.Name}' is specified more than once.", 2705);
                var c = TypeOf(cd.DataType);
                c.Name = cd.ColumnIdentifier.Value;
                c.Nullable = !cd.Constraints.OfType<NullableConstraintDefinition>().Any(n => !n.Nullable);
                if (cd.DefaultConstraint != null) c.Dflt = DefaultSql(cd.DefaultConstraint.Expression, c);
                // The SQLite column gets no NOT NULL, so later NULLs are accepted. SQL Server
                // enforces NOT NULL, and it refuses to add a NOT NULL column without a default to
                // a table that has rows.
                NonQuery($"ALTER TABLE {Qi(o.Name)} ADD COLUMN {Qi(c.Name)} {Affinity(c.Type)}");
                if (c.Dflt != null && !c.Nullable) NonQuery($"UPDATE {Qi(o.Name)} SET {Qi(c.Name)} = {c.Dflt}");
                o.Cols.Add(c);
                SaveCatalog(o.Name, o.Cols);
            }
            foreach (var k in s.Definition.TableConstraints)
                if (k is DefaultConstraintDefinition d)
                {
                    var c = o.Find(d.Column.Value) ?? throw Err($"Invalid column name '{d.Column.Value}'.", 207);
                    if (c.Dflt != null) throw Err($"Column already has a DEFAULT bound to it.", 1781);
                    c.Dflt = DefaultSql(d.Expression, c);
                    SaveCatalog(o.Name, o.Cols);
                }
                else if (k is UniqueConstraintDefinition u)
                    NonQuery($"CREATE UNIQUE INDEX {Qi((u.ConstraintIdentifier?.Value ?? "UQ_" + o.Name + "_" + Guid.NewGuid().ToString("N")))} ON {Qi(o.Name)} (" +
                             string.Join(", ", u.Columns.Select(x => Qi((o.Find(x.Column.MultiPartIdentifier.Identifiers.Last().Value) ?? throw InvalidColumn(x.Column)).Name))) + ")");
        }

        void CreateView(CreateViewStatement s)
        {
            var name = s.SchemaObjectName.BaseIdentifier.Value;
            if (FindObj(name) != null) throw Err($"There is already an object named '{name}' in the database.", 2714);
            var q = Query(s.SelectStatement.QueryExpression, null, null);
            for (int i = 0; i < s.Columns.Count && i < q.Cols.Count; i++) q.Cols[i].Name = s.Columns[i].Value;
            for (int i = 0; i < q.Cols.Count; i++)
            {
                if (q.Cols[i].Name == "") throw Err($"Create View or Function failed because no column name was specified for column {i + 1}.", 4511);
                if (q.Cols.Take(i).Any(c => c.Name.Equals(q.Cols[i].Name, StringComparison.OrdinalIgnoreCase)))
                    throw Err($"Column names in each view or function must be unique. Column name '{q.Cols[i].Name}' in view or function '{name}' is specified more than once.", 4506);
            }
            NonQuery($"CREATE VIEW {Qi(name)} ({string.Join(", ", q.Cols.Select(c => Qi(c.Name)))}) AS {q.Sql}");
            SaveCatalog(name, q.Cols);
        }

        void Drop(IList<SchemaObjectName> names, bool ifExists, char kind)
        {
            foreach (var n in names)
            {
                var o = FindObj(n.BaseIdentifier.Value);
                if (o == null || o.Kind != kind)
                {
                    if (ifExists) continue;
                    throw Err($"Cannot drop the {(kind == 'V' ? "view" : "table")} '{n.BaseIdentifier.Value}', because it does not exist or you do not have permission.", 3701);
                }
                NonQuery($"DROP {(kind == 'V' ? "VIEW" : "TABLE")} {Qi(o.Name)}");
                SaveCatalog(o.Name, null);
            }
        }

        void Truncate(SchemaObjectName n)
        {
            var o = Lookup(n, 'U');
            NonQuery($"DELETE FROM {Qi(o.Name)}");
            var ident = o.Cols.FirstOrDefault(c => c.Seed != null);
            if (ident == null) return;
            NonQuery($"DELETE FROM sqlite_sequence WHERE name = {Lit(o.Name)}");
            if (ident.Seed != 1) NonQuery($"INSERT INTO sqlite_sequence(name, seq) VALUES ({Lit(o.Name)}, {ident.Seed - 1})");
        }

        // ---------------- catalog: declared T-SQL types of every table and view column, kept in __columns ----------------

        internal sealed class Col
        {
            public string Name = "", Type = "nvarchar";
            public int Len;
            public byte Prec = 18, Scale;
            public bool Nullable = true, Pk;
            public long? Seed;        // identity seed; null: not an identity column
            public string? Dflt;      // default as SQLite expression text
            public Col Copy() => (Col)MemberwiseClone();
        }

        internal sealed class Obj
        {
            public string Name = "";
            public char Kind;         // 'U' table, 'V' view
            public long Id;
            public List<Col> Cols = new();
            public Col? Find(string n) => Cols.FirstOrDefault(c => c.Name.Equals(n, StringComparison.OrdinalIgnoreCase));
        }

        Dictionary<string, Obj>? _cat;
        long _catVersion = -1;

        Dictionary<string, Obj> Catalog()
        {
            long v = Convert.ToInt64(Scalar("PRAGMA schema_version")) * 1_000_000 + Convert.ToInt64(Scalar("PRAGMA data_version"));
            if (_cat != null && v == _catVersion) return _cat;
            var cat = new Dictionary<string, Obj>(StringComparer.OrdinalIgnoreCase);
            foreach (var r in Rows("SELECT rowid, type, name FROM sqlite_master WHERE type IN ('table','view') AND name NOT LIKE 'sqlite%' AND name NOT LIKE '\\_\\_%' ESCAPE '\\'"))
                cat[r[2]!.ToString()!] = new Obj { Id = Convert.ToInt64(r[0]), Kind = r[1]!.ToString() == "view" ? 'V' : 'U', Name = r[2]!.ToString()! };
            foreach (var r in Rows("SELECT tbl, name, type, len, prec, scale, nullable, dflt, seed, pk FROM __columns ORDER BY tbl, ord"))
                if (cat.TryGetValue(r[0]!.ToString()!, out var o))
                    o.Cols.Add(new Col
                    {
                        Name = r[1]!.ToString()!, Type = r[2]!.ToString()!, Len = Convert.ToInt32(r[3]), Prec = Convert.ToByte(r[4]), Scale = Convert.ToByte(r[5]),
                        Nullable = Convert.ToInt64(r[6]) != 0, Dflt = r[7] as string, Seed = r[8] == null ? null : Convert.ToInt64(r[8]), Pk = Convert.ToInt64(r[9]) != 0,
                    });
            foreach (var o in cat.Values.Where(o => o.Cols.Count == 0))   // made outside the stand-in: guess from SQLite's declared types
                foreach (var r in Rows($"PRAGMA table_info({Qi(o.Name)})"))
                    o.Cols.Add(new Col { Name = r[1]!.ToString()!, Type = GuessType(r[2]?.ToString() ?? "") });
            _catVersion = v;
            return _cat = cat;
        }

        void SaveCatalog(string table, List<Col>? cols)
        {
            NonQuery($"DELETE FROM __columns WHERE tbl = {Lit(table)}");
            for (int i = 0; cols != null && i < cols.Count; i++)
            {
                var c = cols[i];
                NonQuery($"INSERT INTO __columns VALUES ({Lit(table)}, {i + 1}, {Lit(c.Name)}, {Lit(c.Type)}, {c.Len}, {c.Prec}, {c.Scale}, {(c.Nullable ? 1 : 0)}, " +
                         $"{(c.Dflt == null ? "NULL" : Lit(c.Dflt))}, {(c.Seed == null ? "NULL" : c.Seed.ToString())}, {(c.Pk ? 1 : 0)})");
            }
            _cat = null;
        }

        Obj? FindObj(string name) => Catalog().TryGetValue(name, out var o) ? o : null;

        Obj Lookup(SchemaObjectName n, char kind = ' ')
        {
            // Only the last part of the name is used, so a database or schema prefix is ignored.
            // Unlike on SQL Server, other.dbo.t resolves to t in this database.
            var o = FindObj(n.BaseIdentifier.Value);
            if (o == null || (kind != ' ' && o.Kind != kind))
                throw Err($"Invalid object name '{string.Join(".", n.Identifiers.Select(i => i.Value))}'.", 208);
            return o;
        }

        static SqlServerError InvalidColumn(ColumnReferenceExpression c) => Err($"Invalid column name '{c.MultiPartIdentifier.Identifiers.Last().Value}'.", 207);

        static Col TypeOf(DataTypeReference dt)
        {
            var c = new Col();
            if (dt is SqlDataTypeReference s)
            {
                c.Type = s.SqlDataTypeOption.ToString().ToLowerInvariant();
                var p = s.Parameters.Select(x => x is MaxLiteral ? -1 : int.Parse(x.Value)).ToList();
                // A text type written without a length gets Len 0, which Chk treats as unbounded.
                // SQL Server gives a column declared that way a length of 1.
                if (IsText(c.Type)) c.Len = p.Count > 0 ? p[0] : 0;
                else if (c.Type is "decimal" or "numeric") { c.Prec = (byte)(p.Count > 0 ? p[0] : 18); c.Scale = (byte)(p.Count > 1 ? p[1] : 0); }
                else if (c.Type is "money" or "smallmoney") { c.Prec = 19; c.Scale = 4; }
            }
            else c.Type = GuessType(dt.Name.BaseIdentifier.Value);
            return c;
        }

        static string GuessType(string declared)
        {
            var d = declared.ToLowerInvariant();
            if (d.Contains("bigint")) return "bigint";
            if (d.Contains("int")) return "int";
            if (d.Contains("bit")) return "bit";
            if (d.Contains("smalldatetime")) return "smalldatetime";
            if (d.Contains("date")) return "datetime";
            if (d.Contains("money")) return "money";
            if (d.Contains("dec") || d.Contains("numeric")) return "decimal";
            if (d.Contains("real") || d.Contains("float") || d.Contains("double")) return "float";
            return "nvarchar";
        }

        // ---------------- running SQLite ----------------

        SqliteCommand Command(string sql)
        {
            var cmd = _db.CreateCommand();
            cmd.Transaction = _tx;
            cmd.CommandText = sql;
            foreach (var p in _used) if (sql.Contains(p.Key)) cmd.Parameters.AddWithValue(p.Key, ToSqlite(p.Value));
            return cmd;
        }

        int NonQuery(string sql) { using var cmd = Command(sql); return cmd.ExecuteNonQuery(); }

        object? Scalar(string sql) { using var cmd = Command(sql); var v = cmd.ExecuteScalar(); return v is DBNull ? null : v; }

        List<object?[]> Rows(string sql)
        {
            using var cmd = Command(sql);
            using var rd = cmd.ExecuteReader();
            var rows = new List<object?[]>();
            while (rd.Read())
            {
                var row = new object?[rd.FieldCount];
                for (int i = 0; i < row.Length; i++) row[i] = rd.IsDBNull(i) ? null : rd.GetValue(i);
                rows.Add(row);
            }
            return rows;
        }

        StatementResult RunQuery(string sql, List<Col> cols)
        {
            var res = new StatementResult { Columns = cols.Select(c => new ResultColumn { Name = c.Name, SqlType = WireType(c.Type), Precision = c.Prec, Scale = c.Scale }).ToList() };
            foreach (var r in Rows(sql))
                res.Rows.Add(r.Select((v, i) => v == null ? null : ToClr(v, res.Columns[i])).ToArray());
            _rowCount = res.Rows.Count;
            return res;
        }

        static string WireType(string t) => t switch
        {
            "int" or "bigint" or "smallint" or "tinyint" or "bit" or "datetime" or "smalldatetime" or "money" or "float" or "decimal" => t,
            "numeric" => "decimal", "smallmoney" => "money", "real" => "float", "date" or "datetime2" => "datetime", "" => "int",
            _ => "nvarchar",
        };

        /// <summary>
        /// Decimal values travel as double, so digits beyond about 15 significant places are lost.
        /// SQL Server's decimal holds up to 38 digits.
        /// </summary>
        internal static object ToSqlite(object? v) => v switch
        {
            null => DBNull.Value,
            DateTime d => DateText(d),
            bool b => b ? 1 : 0,
            decimal m => (double)m,
            _ => v,
        };

        static readonly System.Globalization.CultureInfo Inv = System.Globalization.CultureInfo.InvariantCulture;

        internal static string DateText(DateTime d) => d.ToString(d.Millisecond != 0 ? "yyyy-MM-dd HH:mm:ss.fff" : "yyyy-MM-dd HH:mm:ss", Inv);

        /// <summary>Converts a SQLite value to the CLR type the TDS front end sends for the SQL Server type.</summary>
        static object? ToClr(object v, ResultColumn c)
        {
            try
            {
                double D() => v is string s ? double.Parse(s, Inv) : Convert.ToDouble(v, Inv);
                switch (c.SqlType)
                {
                    case "int": return checked((int)Math.Truncate(D()));
                    case "bigint": return v is long l ? l : checked((long)Math.Truncate(D()));
                    case "smallint": return checked((short)Math.Truncate(D()));
                    case "tinyint": return checked((byte)Math.Truncate(D()));
                    case "bit": return D() != 0;
                    // This case and the decimal case below round half to even, so 0.125 at scale 2
                    // gives 0.12. SQL Server rounds half away from zero, to 0.13.
                    case "money": return Math.Round(v is string s4 ? decimal.Parse(s4, Inv) : Convert.ToDecimal(v, Inv), 4);
                    case "decimal": return Math.Round(v is string s5 ? decimal.Parse(s5, Inv) : Convert.ToDecimal(v, Inv), c.Scale);
                    case "float": return D();
                    case "datetime": case "smalldatetime": return v is string s6 ? ParseDate(s6, 0) : new DateTime(1900, 1, 1).AddDays(D());
                    default: return v is byte[] ? v : Convert.ToString(v, Inv);
                }
            }
            catch (Exception e) when (e is FormatException || e is OverflowException || e is InvalidCastException)
            {
                throw Err($"Conversion failed when converting the value '{v}' to data type {c.SqlType}.", 245);
            }
        }

        // ---------------- SQLite functions standing in for T-SQL ones ----------------

        void RegisterFunctions()
        {
            _db.CreateFunction("__date", (object? x, long style) => x == null || x is DBNull ? null : DateText(x is string s ? ParseDate(s, (int)style) : new DateTime(1900, 1, 1).AddDays(Convert.ToDouble(x))), true);
            _db.CreateFunction("__fmtdate", (string? x, long style) => x == null ? null : FormatDate(ParseDate(x, 0), (int)style), true);
            _db.CreateFunction("__now", () => DateText(DateTime.Now), false);
            _db.CreateFunction("__str", (object? x, long len, long dec) =>
            {
                if (x == null || x is DBNull) return null;
                var s = Math.Round(Convert.ToDecimal(x is string t ? double.Parse(t, Inv) : Convert.ToDouble(x), Inv), (int)Math.Min(dec, 16), MidpointRounding.AwayFromZero).ToString("F" + Math.Min(dec, 16), Inv);
                return s.Length > len ? new string('*', (int)len) : s.PadLeft((int)len);
            }, true);
            // A negative length returns an empty string here, whereas SQL Server's RIGHT raises
            // error 536 for it.
            _db.CreateFunction("__right", (string? s, long n) => s == null ? null : n <= 0 ? "" : n >= s.Length ? s : s.Substring(s.Length - (int)n), true);
            _db.CreateFunction("__replicate", (string? s, long n) => s == null || n < 0 ? null : string.Concat(Enumerable.Repeat(s, (int)n)), true);
            _db.CreateFunction("__round", (object? x, long n) =>
            {
                if (x == null || x is DBNull) return (object?)null;
                if (x is long l) return n >= 0 ? l : (long)(Math.Round(l / Math.Pow(10, -n), MidpointRounding.AwayFromZero) * Math.Pow(10, -n));
                var d = Convert.ToDouble(x, Inv);
                try { return (double)(n >= 0 ? Math.Round((decimal)d, (int)Math.Min(n, 28), MidpointRounding.AwayFromZero) : Math.Round((decimal)d / (decimal)Math.Pow(10, -n), MidpointRounding.AwayFromZero) * (decimal)Math.Pow(10, -n)); }
                catch (OverflowException) { return Math.Round(d, (int)Math.Clamp(n, 0, 15), MidpointRounding.AwayFromZero); }
            }, true);
            _db.CreateFunction("__num", (object? x, long real) => x is not string s ? x : (s = s.Trim()) == "" ? (real == 0 ? 0L : 0.0)
                : real == 0 && long.TryParse(s, System.Globalization.NumberStyles.AllowLeadingSign, Inv, out var l) ? l
                : real != 0 && double.TryParse(s, System.Globalization.NumberStyles.Float, Inv, out var d) ? d
                : throw Err(real == 0 ? $"Conversion failed when converting the nvarchar value '{s}' to data type int." : "Error converting data type nvarchar to float.", real == 0 ? 245 : 8114), true);
            _db.CreateFunction("__chk", (string? s, long len, string where) => s == null || s.Length <= len ? s
                : throw Err($"String or binary data would be truncated in table '{where}'. Truncated value: '{s.Substring(0, (int)len)}'.", 2628), true);
            _db.CreateFunction("__nz", (object? x) => x is long l && l == 0 || x is double d && d == 0 ? throw Err("Divide by zero error encountered.", 8134) : x, true);
            _db.CreateFunction("__xml", (string? s) => s?.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;"), true);
        }

        /// <summary>Reads date text as CONVERT does: a 4-digit year first is year-month-day whatever the style;
        /// otherwise style 103/3/104/105 is day-month-year and the rest month-day-year; one-digit parts, a time and AM/PM allowed.</summary>
        internal static DateTime ParseDate(string s, int style)
        {
            s = System.Text.RegularExpressions.Regex.Replace(s.Trim(), @"\s+", " ");
            if (s.Length == 0) return new DateTime(1900, 1, 1);
            const string time = @"(?:[ T](\d{1,2}):(\d{1,2})(?::(\d{1,2})(?:[.:](\d{1,7}))?)? ?([AaPp][Mm])?)?$";
            var m = System.Text.RegularExpressions.Regex.Match(s, @"^(\d{4})[-/.]?(\d{1,2})[-/.]?(\d{1,2})" + time);
            int y, mo, d;
            if (m.Success && (m.Groups[1].Length + m.Groups[2].Length + m.Groups[3].Length == 8 || s.Length > 4 && !char.IsDigit(s[4])))
                (y, mo, d) = (int.Parse(m.Groups[1].Value), int.Parse(m.Groups[2].Value), int.Parse(m.Groups[3].Value));
            else if ((m = System.Text.RegularExpressions.Regex.Match(s, @"^(\d{1,2})[-/.](\d{1,2})[-/.](\d{4}|\d{2})" + time)).Success)
            {
                int a = int.Parse(m.Groups[1].Value), b = int.Parse(m.Groups[2].Value);
                (d, mo) = style is 103 or 3 or 104 or 4 or 105 or 5 ? (a, b) : (b, a);
                y = int.Parse(m.Groups[3].Value);
                if (m.Groups[3].Length == 2) y += y < 50 ? 2000 : 1900;
            }
            else if (DateTime.TryParse(s, Inv, System.Globalization.DateTimeStyles.AllowWhiteSpaces, out var any)) return any;
            else throw Err("Conversion failed when converting date and/or time from character string.", 241);
            try
            {
                int G(int i) => m.Groups[i].Success ? int.Parse(m.Groups[i].Value) : 0;
                int h = G(4), ms = m.Groups[7].Success ? int.Parse(m.Groups[7].Value.PadRight(3, '0').Substring(0, 3)) : 0;
                if (m.Groups[8].Success) h = h % 12 + (char.ToUpperInvariant(m.Groups[8].Value[0]) == 'P' ? 12 : 0);
                return new DateTime(y, mo, d, h, G(5), G(6), ms);
            }
            catch (ArgumentOutOfRangeException) { throw Err("The conversion of a varchar data type to a datetime data type resulted in an out-of-range value.", 242); }
        }

        /// <summary>
        /// Styles not listed fall to the default "mon dd yyyy" form here. Examples are 102 and 111,
        /// which SQL Server writes as yyyy.mm.dd and yyyy/mm/dd.
        /// </summary>
        static string FormatDate(DateTime d, int style) => style switch
        {
            103 => d.ToString("dd/MM/yyyy", Inv), 3 => d.ToString("dd/MM/yy", Inv),
            101 => d.ToString("MM/dd/yyyy", Inv), 1 => d.ToString("MM/dd/yy", Inv),
            104 => d.ToString("dd.MM.yyyy", Inv), 105 => d.ToString("dd-MM-yyyy", Inv),
            20 or 120 => d.ToString("yyyy-MM-dd HH:mm:ss", Inv), 21 or 121 => d.ToString("yyyy-MM-dd HH:mm:ss.fff", Inv),
            23 => d.ToString("yyyy-MM-dd", Inv), 112 => d.ToString("yyyyMMdd", Inv), 108 or 8 => d.ToString("HH:mm:ss", Inv),
            126 => d.ToString("yyyy-MM-ddTHH:mm:ss.FFF", Inv),
            _ => d.ToString("MMM ", Inv) + d.Day.ToString(Inv).PadLeft(2) + d.ToString(" yyyy h:mmtt", Inv),
        };
    }
}
