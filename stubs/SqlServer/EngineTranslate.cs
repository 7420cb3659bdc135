// Stands in for SQL Server: turns T-SQL queries and expressions (ScriptDom trees) into SQLite SQL, keeping T-SQL's types and name rules.
using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.SqlServer.TransactSql.ScriptDom;

namespace SqlServerStandIn
{
    public sealed partial class EngineSession
    {
        /// <summary>A translated expression: SQLite text, T-SQL type name ("" = untyped NULL), and the column it reads, if any.</summary>
        internal readonly record struct X(string Sql, string T, Col? Src = null);

        internal sealed class Src
        {
            public string Alias = "";
            public List<Col> Cols = new();
            public Col? Find(string n) => Cols.FirstOrDefault(c => c.Name.Equals(n, StringComparison.OrdinalIgnoreCase));
        }

        internal sealed class Scope
        {
            public List<Src> Sources = new();
            public Scope? Outer;
            public List<(string Sql, string Name)>? Refs;   // columns read outside aggregates by the select item being translated
            public int Agg;                                  // depth of aggregate calls being translated
            public bool HasAgg;
        }

        internal sealed class Q { public string Sql = ""; public List<Col> Cols = new(); }

        static string Qi(string n) => "\"" + n.Replace("\"", "\"\"") + "\"";
        static string Lit(string s) => "'" + s.Replace("'", "''") + "'";

        // T-SQL data type precedence, highest first
        static readonly string[] Precedence = { "datetimeoffset", "datetime2", "datetime", "smalldatetime", "date", "time", "float", "real", "decimal", "numeric",
            "money", "smallmoney", "bigint", "int", "smallint", "tinyint", "bit", "ntext", "text", "uniqueidentifier", "nvarchar", "nchar", "varchar", "char" };
        static string Hi(string a, string b)
        {
            int ra = Array.IndexOf(Precedence, a), rb = Array.IndexOf(Precedence, b);
            return ra < 0 ? b : rb < 0 ? a : ra <= rb ? a : b;
        }
        static bool IsText(string t) => t is "nvarchar" or "varchar" or "nchar" or "char" or "text" or "ntext" or "xml" or "sysname" or "uniqueidentifier";
        static bool IsDate(string t) => t is "datetime" or "smalldatetime" or "date" or "datetime2" or "datetimeoffset" or "time";
        static bool IsInt(string t) => t is "int" or "bigint" or "smallint" or "tinyint" or "bit";
        static bool IsNum(string t) => t != "" && !IsText(t) && !IsDate(t);

        /// <summary>Implicit conversion of x to type 'to', as T-SQL does it.</summary>
        static string Conv(X x, string to)
        {
            if (to == "" || x.T == "" || x.T == to) return x.Sql;
            if (IsText(to)) return IsText(x.T) ? x.Sql : IsDate(x.T) ? $"__fmtdate({x.Sql}, 0)" : $"CAST({x.Sql} AS TEXT)";
            if (IsDate(to)) return IsDate(x.T) ? x.Sql : $"__date({x.Sql}, 0)";
            if (to == "bit") return $"(CAST({x.Sql} AS REAL) <> 0)";
            if (IsText(x.T)) return $"__num({x.Sql}, {(IsInt(to) ? 0 : 1)})";
            if (IsInt(to)) return IsInt(x.T) ? x.Sql : $"CAST({x.Sql} AS INTEGER)";
            return IsInt(x.T) || !IsNum(x.T) ? $"CAST({x.Sql} AS REAL)" : x.Sql;
        }

        static string Txt(X x) => Conv(x, "nvarchar");

        // ---------------- queries ----------------

        /// <summary>Translates a query; target: types its output columns are converted to (UNION members, INSERT ... SELECT).</summary>
        Q Query(QueryExpression qe, Scope? outer, List<string>? target)
        {
            switch (qe)
            {
                case QuerySpecification s: return Spec(s, outer, target);
                case QueryParenthesisExpression p: return Query(p.QueryExpression, outer, target);
                case BinaryQueryExpression b:
                    if (target == null)
                    {
                        var a0 = Query(b.FirstQueryExpression, outer, null).Cols;
                        var c0 = Query(b.SecondQueryExpression, outer, null).Cols;
                        if (a0.Count != c0.Count) throw Err("All queries combined using a UNION, INTERSECT or EXCEPT operator must have an equal number of expressions in their target lists.", 205);
                        target = a0.Select((c, i) => Hi(c.Type, c0[i].Type)).ToList();
                    }
                    var a = Query(b.FirstQueryExpression, outer, target);
                    var c = Query(b.SecondQueryExpression, outer, target);
                    if (a.Cols.Count != c.Cols.Count) throw Err("All queries combined using a UNION, INTERSECT or EXCEPT operator must have an equal number of expressions in their target lists.", 205);
                    string Member(QueryExpression e, Q q) =>
                        (e is QuerySpecification { TopRowFilter: null, OrderByClause: null } || e == b.FirstQueryExpression && e is BinaryQueryExpression { OrderByClause: null }) ? q.Sql : $"SELECT * FROM ({q.Sql})";
                    var op = b.BinaryQueryExpressionType switch
                    {
                        BinaryQueryExpressionType.Union => b.All ? "UNION ALL" : "UNION",
                        BinaryQueryExpressionType.Except => "EXCEPT",
                        _ => "INTERSECT",
                    };
                    return new Q { Sql = $"{Member(b.FirstQueryExpression, a)} {op} {Member(b.SecondQueryExpression, c)}{OrderBy(b.OrderByClause, a.Cols, null)}", Cols = a.Cols };
                default: throw Err($"The stand-in does not support the query form {qe.GetType().Name}.", 50000);
            }
        }

        Q Spec(QuerySpecification s, Scope? outer, List<string>? target)
        {
            var sc = new Scope { Outer = outer };
            var from = s.FromClause == null ? "" : " FROM " + string.Join(", ", s.FromClause.TableReferences.Select(t => From(t, sc)));
            var items = new List<(string Sql, Col C)>();
            var refs = new List<(string Sql, List<(string Sql, string Name)> Refs)>();
            foreach (var el in s.SelectElements)
                if (el is SelectStarExpression st)
                {
                    var srcs = st.Qualifier == null ? sc.Sources : new List<Src> { FindSrc(sc, st.Qualifier) };
                    if (srcs.Count == 0) throw Err("Must specify table to select from.", 263);
                    foreach (var src in srcs)
                        foreach (var col in src.Cols)
                        {
                            items.Add(($"{Qi(src.Alias)}.{Qi(col.Name)}", Plain(col)));
                            refs.Add((items[^1].Sql, new() { (items[^1].Sql, src.Alias + "." + col.Name) }));
                        }
                }
                else if (el is SelectScalarExpression se)
                {
                    sc.Refs = new();
                    var x = E(se.Expression, sc);
                    refs.Add((x.Sql, sc.Refs));
                    sc.Refs = null;
                    var c = x.Src != null ? Plain(x.Src) : new Col { Prec = 38, Scale = (byte)(x.T is "money" or "smallmoney" ? 4 : 6) };
                    c.Name = se.ColumnName?.Value ?? (x.Src != null && se.Expression is ColumnReferenceExpression ? x.Src.Name : "");
                    c.Type = x.T;
                    items.Add((x.Sql, c));
                }
                else throw Err("Assigning variables in SELECT is not supported by the stand-in.", 50000);
            if (target != null)
                for (int i = 0; i < items.Count && i < target.Count; i++)
                    if (target[i] != "") { var c = items[i].C; items[i] = (Conv(new X(items[i].Sql, c.Type), target[i]), c); if (c.Type != target[i]) { c.Type = target[i]; c.Scale = (byte)(target[i] is "money" ? 4 : c.Scale); } }
            var cols = items.Select(i => i.C).ToList();
            var groups = s.GroupByClause == null ? new List<string>() : s.GroupByClause.GroupingSpecifications.Select(g =>
                E((g as ExpressionGroupingSpecification ?? throw Err("Only plain GROUP BY is supported by the stand-in.", 50000)).Expression, sc).Sql).ToList();
            if (groups.Count > 0 || sc.HasAgg)
                foreach (var r in refs.Where(r => !groups.Contains(r.Sql)).SelectMany(r => r.Refs).Where(r => !groups.Contains(r.Sql)))
                    throw Err($"Column '{r.Name}' is invalid in the select list because it is not contained in either an aggregate function or the GROUP BY clause.", 8120);
            var rest = from
                + (s.WhereClause?.SearchCondition == null ? "" : " WHERE " + B(s.WhereClause.SearchCondition, sc))
                + (groups.Count == 0 ? "" : " GROUP BY " + string.Join(", ", groups))
                + (s.HavingClause == null ? "" : " HAVING " + B(s.HavingClause.SearchCondition, sc))
                + OrderBy(s.OrderByClause, cols, sc)
                + (s.TopRowFilter == null ? "" : " LIMIT " + E(s.TopRowFilter.Expression, sc).Sql);
            var distinct = s.UniqueRowFilter == UniqueRowFilter.Distinct ? "DISTINCT " : "";
            if (s.ForClause is XmlForClause xf)
            {
                // Only the PATH option is looked for; ROOT and TYPE are passed over without effect
                // here, unlike SQL Server, which wraps the result in a root element or returns it
                // typed as xml.
                var path = xf.Options.FirstOrDefault(o => o.OptionKind == XmlForClauseOptions.Path) ?? throw Err("Only FOR XML PATH is supported by the stand-in.", 50000);
                var elem = path.Value?.Value ?? "row";
                var row = string.Join(" || ", items.Select(i => i.C.Name == "" ? $"ifnull(__xml({Txt(new X(i.Sql, i.C.Type))}), '')"
                                                                            : $"ifnull('<{i.C.Name}>' || __xml({Txt(new X(i.Sql, i.C.Type))}) || '</{i.C.Name}>', '')"));
                if (elem != "") row = $"'<{elem}>' || {row} || '</{elem}>'";
                return new Q { Sql = $"SELECT group_concat(x, '') FROM (SELECT {distinct}{row} AS x{rest})", Cols = { new Col { Name = "XML_F52E2B61-18A1-11d1-B105-00805F49916B" } } };
            }
            if (s.ForClause != null) throw Err("Only FOR XML PATH is supported by the stand-in.", 50000);
            var list = string.Join(", ", items.Select((it, i) => $"{it.Sql} AS {Qi(it.C.Name == "" ? "c" + i : it.C.Name)}"));
            return new Q { Sql = $"SELECT {distinct}{list}{rest}", Cols = cols };
        }

        static Col Plain(Col c) { var p = c.Copy(); p.Seed = null; p.Dflt = null; p.Pk = false; return p; }

        /// <summary>ORDER BY: an output column's name or position becomes its position; sc null (UNION) allows only those.</summary>
        string OrderBy(OrderByClause? ob, List<Col> cols, Scope? sc)
        {
            if (ob == null) return "";
            return " ORDER BY " + string.Join(", ", ob.OrderByElements.Select(o =>
            {
                string term;
                int i = o.Expression is ColumnReferenceExpression c && (sc == null || c.MultiPartIdentifier.Count == 1)
                    ? cols.FindIndex(x => x.Name.Equals(c.MultiPartIdentifier.Identifiers.Last().Value, StringComparison.OrdinalIgnoreCase)) : -1;
                if (o.Expression is IntegerLiteral il) term = il.Value;
                else if (i >= 0) term = (i + 1).ToString();
                else if (sc == null) throw Err("ORDER BY items must appear in the select list if the statement contains a UNION, INTERSECT or EXCEPT operator.", 104);
                else { var x = E(o.Expression, sc); term = x.Sql + (IsText(x.T) && o.Expression is not ColumnReferenceExpression ? " COLLATE NOCASE" : ""); }
                return term + (o.SortOrder == SortOrder.Descending ? " DESC" : "");
            }));
        }

        string From(TableReference t, Scope sc)
        {
            switch (t)
            {
                case NamedTableReference n:
                    var name = n.SchemaObject.BaseIdentifier.Value;
                    if (string.Equals(n.SchemaObject.SchemaIdentifier?.Value, "INFORMATION_SCHEMA", StringComparison.OrdinalIgnoreCase))
                    {
                        var (sql, cols) = InfoSchema(name) ?? throw Err($"Invalid object name 'INFORMATION_SCHEMA.{name}'.", 208);
                        sc.Sources.Add(new Src { Alias = n.Alias?.Value ?? name, Cols = cols });
                        return $"({sql}) AS {Qi(n.Alias?.Value ?? name)}";
                    }
                    var o = Lookup(n.SchemaObject);
                    sc.Sources.Add(new Src { Alias = n.Alias?.Value ?? o.Name, Cols = o.Cols });
                    return Qi(o.Name) + (n.Alias != null ? " AS " + Qi(n.Alias.Value) : "");
                case QueryDerivedTable d:
                    if (d.Columns.Count > 0) throw Err("Column lists on derived tables are not supported by the stand-in.", 50000);
                    var q = Query(d.QueryExpression, sc.Outer, null);
                    for (int i = 0; i < q.Cols.Count; i++)
                    {
                        if (q.Cols[i].Name == "") throw Err($"No column name was specified for column {i + 1} of '{d.Alias.Value}'.", 8155);
                        if (q.Cols.Take(i).Any(c => c.Name.Equals(q.Cols[i].Name, StringComparison.OrdinalIgnoreCase)))
                            throw Err($"The column '{q.Cols[i].Name}' was specified multiple times for '{d.Alias.Value}'.", 8156);
                    }
                    sc.Sources.Add(new Src { Alias = d.Alias.Value, Cols = q.Cols });
                    return $"({q.Sql}) AS {Qi(d.Alias.Value)}";
                case QualifiedJoin j:
                    var l = From(j.FirstTableReference, sc);
                    var r = From(j.SecondTableReference, sc);
                    var kw = j.QualifiedJoinType switch
                    {
                        QualifiedJoinType.LeftOuter => "LEFT JOIN", QualifiedJoinType.RightOuter => "RIGHT JOIN",
                        QualifiedJoinType.FullOuter => "FULL JOIN", _ => "JOIN",
                    };
                    return $"{l} {kw} {r} ON {B(j.SearchCondition, sc)}";
                case UnqualifiedJoin u when u.UnqualifiedJoinType == UnqualifiedJoinType.CrossJoin:
                    return $"{From(u.FirstTableReference, sc)} CROSS JOIN {From(u.SecondTableReference, sc)}";
                case JoinParenthesisTableReference p: return $"({From(p.Join, sc)})";
                default: throw Err($"The stand-in does not support the table source {t.GetType().Name}.", 50000);
            }
        }

        (string, List<Col>)? InfoSchema(string view)
        {
            Col C(string n, string t = "nvarchar") => new() { Name = n, Type = t };
            // Every row reports TABLE_SCHEMA 'dbo', and NUMERIC_PRECISION and NUMERIC_SCALE are
            // filled only for decimal, numeric and the money types; SQL Server also fills them for
            // the integer and float types, for example precision 10 and scale 0 for int.
            if (view.Equals("COLUMNS", StringComparison.OrdinalIgnoreCase))
                return ($"SELECT {Lit(_dbName)} AS TABLE_CATALOG, 'dbo' AS TABLE_SCHEMA, tbl AS TABLE_NAME, name AS COLUMN_NAME, ord AS ORDINAL_POSITION, dflt AS COLUMN_DEFAULT, " +
                        "CASE WHEN nullable THEN 'YES' ELSE 'NO' END AS IS_NULLABLE, type AS DATA_TYPE, CASE WHEN len <> 0 THEN len END AS CHARACTER_MAXIMUM_LENGTH, " +
                        "CASE WHEN type IN ('decimal','numeric','money','smallmoney') THEN prec END AS NUMERIC_PRECISION, CASE WHEN type IN ('decimal','numeric','money','smallmoney') THEN scale END AS NUMERIC_SCALE FROM __columns",
                        new List<Col> { C("TABLE_CATALOG"), C("TABLE_SCHEMA"), C("TABLE_NAME"), C("COLUMN_NAME"), C("ORDINAL_POSITION", "int"), C("COLUMN_DEFAULT"), C("IS_NULLABLE"),
                                        C("DATA_TYPE"), C("CHARACTER_MAXIMUM_LENGTH", "int"), C("NUMERIC_PRECISION", "tinyint"), C("NUMERIC_SCALE", "int") });
            if (view.Equals("TABLES", StringComparison.OrdinalIgnoreCase))
                return ($"SELECT {Lit(_dbName)} AS TABLE_CATALOG, 'dbo' AS TABLE_SCHEMA, name AS TABLE_NAME, CASE type WHEN 'view' THEN 'VIEW' ELSE 'BASE TABLE' END AS TABLE_TYPE " +
                        "FROM sqlite_master WHERE type IN ('table','view') AND name NOT LIKE 'sqlite%' AND name NOT LIKE '\\_\\_%' ESCAPE '\\'",
                        new List<Col> { C("TABLE_CATALOG"), C("TABLE_SCHEMA"), C("TABLE_NAME"), C("TABLE_TYPE") });
            return null;
        }

        static Src FindSrc(Scope sc, MultiPartIdentifier q)
        {
            var n = q.Identifiers.Last().Value;
            return sc.Sources.LastOrDefault(s => s.Alias.Equals(n, StringComparison.OrdinalIgnoreCase))
                ?? throw Err($"The column prefix '{string.Join(".", q.Identifiers.Select(i => i.Value))}' does not match with a table name or alias name used in the query.", 107);
        }

        // ---------------- expressions ----------------

        X Column(ColumnReferenceExpression c, Scope sc)
        {
            var ids = c.MultiPartIdentifier.Identifiers.Select(i => i.Value).ToList();
            string col = ids[^1], q = ids.Count > 1 ? ids[^2] : "";
            for (Scope? s = sc; s != null; s = s.Outer)
            {
                if (q == "")
                {
                    var hits = s.Sources.Select(src => (src, c: src.Find(col))).Where(h => h.c != null).ToList();
                    if (hits.Count > 1) throw Err($"Ambiguous column name '{col}'.", 209);
                    if (hits.Count == 1) return Ref(s, hits[0].src, hits[0].c!);
                }
                else
                {
                    var src = s.Sources.LastOrDefault(x => x.Alias.Equals(q, StringComparison.OrdinalIgnoreCase));
                    if (src == null) continue;
                    return Ref(s, src, src.Find(col) ?? throw Err($"Invalid column name '{col}'.", 207));
                }
            }
            if (q != "") throw Err($"The multi-part identifier \"{string.Join(".", ids)}\" could not be bound.", 4104);
            throw Err($"Invalid column name '{col}'.", 207);
        }

        static X Ref(Scope s, Src src, Col c)
        {
            var sql = $"{Qi(src.Alias)}.{Qi(c.Name)}";
            if (s.Agg == 0) s.Refs?.Add((sql, src.Alias + "." + c.Name));
            return new X(sql, c.Type, c);
        }

        X Param(string name)
        {
            var key = _params.Keys.FirstOrDefault(k => k.Equals(name, StringComparison.OrdinalIgnoreCase)) ?? throw Err($"Must declare the scalar variable \"{name}\".", 137);
            var v = _params[key];
            _used[key] = v;
            return new X(key, v switch
            {
                string => "nvarchar", int => "int", long => "bigint", short => "smallint", byte => "tinyint", bool => "bit",
                double or float => "float", decimal => "decimal", DateTime => "datetime", _ => "",
            });
        }

        X Identity() => new(_identity?.ToString(Inv) ?? "NULL", "decimal", new Col { Type = "decimal", Prec = 38, Scale = 0 });

        X E(ScalarExpression e, Scope sc)
        {
            switch (e)
            {
                case ColumnReferenceExpression c: return Column(c, sc);
                // Integer literals above int.MaxValue are typed bigint here, whereas SQL Server
                // types them as numeric, so 3000000000 is numeric(10,0) there.
                case IntegerLiteral l: return new(l.Value, long.Parse(l.Value) > int.MaxValue ? "bigint" : "int");
                case NumericLiteral l: return new(l.Value, "decimal");
                case RealLiteral l: return new(l.Value, "float");
                case MoneyLiteral l: return new(l.Value.TrimStart('$'), "money");
                case StringLiteral l: return new(Lit(l.Value), l.IsNational ? "nvarchar" : "varchar");
                case NullLiteral: return new("NULL", "");
                case VariableReference v: return Param(v.Name);
                case GlobalVariableExpression g:
                    // @@VERSION yields a fixed text in this stub instead of SQL Server's version
                    // banner.
                    return g.Name.TrimStart('@').ToUpperInvariant() switch
                    {
                        "IDENTITY" => Identity(),
                        "ROWCOUNT" => new(_rowCount.ToString(), "int"),
                        "VERSION" => new(Lit("Microsoft SQL Server stand-in on SQLite"), "nvarchar"),
                        _ => throw Err($"The stand-in does not support {g.Name}.", 50000),
                    };
                case ParenthesisExpression p: { var x = E(p.Expression, sc); return x with { Sql = $"({x.Sql})" }; }
                case UnaryExpression u:
                {
                    var x = E(u.Expression, sc);
                    return u.UnaryExpressionType switch
                    {
                        UnaryExpressionType.Negative => x with { Sql = $"(-{x.Sql})", Src = null },
                        UnaryExpressionType.BitwiseNot => x with { Sql = $"(~{x.Sql})", Src = null },
                        _ => x,
                    };
                }
                case BinaryExpression b: return Binary(b, sc);
                case FunctionCall f: return Fn(f, sc);
                case LeftFunctionCall f when f.Parameters.Count == 2: return new($"substr({Txt(E(f.Parameters[0], sc))}, 1, {E(f.Parameters[1], sc).Sql})", "nvarchar");
                case RightFunctionCall f when f.Parameters.Count == 2: return new($"__right({Txt(E(f.Parameters[0], sc))}, {E(f.Parameters[1], sc).Sql})", "nvarchar");
                case ConvertCall c: return Cast(c.DataType, E(c.Parameter, sc), c.Style);
                case CastCall c: return Cast(c.DataType, E(c.Parameter, sc), null);
                case SearchedCaseExpression c:
                    return Case(c.WhenClauses.Select(w => (B(w.WhenExpression, sc), E(w.ThenExpression, sc))).ToList(), c.ElseExpression == null ? null : E(c.ElseExpression, sc));
                case SimpleCaseExpression c:
                {
                    var input = E(c.InputExpression, sc);
                    return Case(c.WhenClauses.Select(w => (Cmp(input, "=", E(w.WhenExpression, sc)), E(w.ThenExpression, sc))).ToList(), c.ElseExpression == null ? null : E(c.ElseExpression, sc));
                }
                case IIfCall c: return Case(new() { (B(c.Predicate, sc), E(c.ThenExpression, sc)) }, E(c.ElseExpression, sc));
                case CoalesceExpression c:
                {
                    var xs = c.Expressions.Select(x => E(x, sc)).ToList();
                    var t = xs.Aggregate("", (a, x) => Hi(a, x.T));
                    return new($"coalesce({string.Join(", ", xs.Select(x => Conv(x, t)))})", t);
                }
                case NullIfExpression n: { var a = E(n.FirstExpression, sc); return new($"nullif({a.Sql}, {Conv(E(n.SecondExpression, sc), a.T)})", a.T, a.Src); }
                case ScalarSubquery s:
                {
                    var q = Query(s.QueryExpression, sc, null);
                    if (q.Cols.Count != 1) throw Err("Only one expression can be specified in the select list when the subquery is not introduced with EXISTS.", 116);
                    return new($"({q.Sql})", q.Cols[0].Type, q.Cols[0]);
                }
                case ParameterlessCall p:
                    // CURRENT_TIMESTAMP gives datetime; every other parameterless call, such as
                    // USER, CURRENT_USER, SESSION_USER or SYSTEM_USER, gives the fixed text 'dbo',
                    // while SQL Server returns the actual user or login name.
                    return p.ParameterlessCallType == ParameterlessCallType.CurrentTimestamp ? new("__now()", "datetime") : new("'dbo'", "nvarchar");
                default: throw Err($"The stand-in does not support the expression {e.GetType().Name}.", 50000);
            }
        }

        X Case(List<(string When, X Then)> whens, X? els)
        {
            var t = whens.Aggregate(els?.T ?? "", (a, w) => Hi(a, w.Then.T));
            return new("(CASE " + string.Join(" ", whens.Select(w => $"WHEN {w.When} THEN {Conv(w.Then, t)}")) + (els is X x ? $" ELSE {Conv(x, t)}" : "") + " END)", t);
        }

        X Binary(BinaryExpression b, Scope sc)
        {
            var a = E(b.FirstExpression, sc);
            var c = E(b.SecondExpression, sc);
            if (b.BinaryExpressionType == BinaryExpressionType.Add && (IsText(a.T) || a.T == "") && (IsText(c.T) || c.T == "") && a.T + c.T != "")
                return new($"({a.Sql} || {c.Sql})", Hi(a.T, c.T));
            var t = Hi(a.T, c.T);
            if (IsText(t)) t = "float";
            var op = b.BinaryExpressionType switch
            {
                BinaryExpressionType.Add => "+", BinaryExpressionType.Subtract => "-", BinaryExpressionType.Multiply => "*",
                BinaryExpressionType.Divide => "/", BinaryExpressionType.Modulo => "%", BinaryExpressionType.BitwiseAnd => "&",
                BinaryExpressionType.BitwiseOr => "|", _ => throw Err($"The stand-in does not support the operator {b.BinaryExpressionType}.", 50000),
            };
            if (IsDate(t) && op is "+" or "-")   // datetime arithmetic counts days from 1900-01-01
            {
                string Days(X x) => IsDate(x.T) || IsText(x.T) ? $"(julianday({Conv(x, t)}) - julianday('1900-01-01'))" : x.Sql;
                return new($"__date({Days(a)} {op} {Days(c)}, 0)", t);
            }
            return new($"({Conv(a, t)} {op} {(op is "/" or "%" ? $"__nz({Conv(c, t)})" : Conv(c, t))})", t);
        }

        X Cast(DataTypeReference dt, X x, ScalarExpression? style)
        {
            var c = TypeOf(dt);
            int st = style == null ? 0 : int.Parse((style as Literal ?? throw Err("CONVERT styles must be literal numbers in the stand-in.", 50000)).Value);
            string sql;
            if (IsDate(c.Type))
            {
                sql = IsDate(x.T) ? x.Sql : $"__date({x.Sql}, {st})";
                // A date keeps a midnight time of day in its text here, whereas SQL Server's date
                // type holds no time part at all.
                if (c.Type == "date") sql = $"(substr({sql}, 1, 10) || ' 00:00:00')";
            }
            else if (IsText(c.Type))
            {
                sql = IsDate(x.T) ? $"__fmtdate({x.Sql}, {st})" : Txt(x);
                if (c.Len > 0) sql = $"substr({sql}, 1, {c.Len})";
            }
            else if (c.Type is "decimal" or "numeric") sql = $"__round(CAST({x.Sql} AS REAL), {c.Scale})";
            else sql = Conv(x, c.Type);
            return new(sql, c.Type, c);
        }

        X Fn(FunctionCall f, Scope sc)
        {
            if (f.FunctionName.Value.ToUpperInvariant() is not ("COUNT" or "COUNT_BIG" or "SUM" or "AVG" or "MIN" or "MAX" or "STRING_AGG")) return Fn2(f, sc);
            sc.Agg++;
            sc.HasAgg = true;
            try { return Fn2(f, sc); } finally { sc.Agg--; }
        }

        X Fn2(FunctionCall f, Scope sc)
        {
            var n = f.FunctionName.Value.ToUpperInvariant();
            var a = f.Parameters;
            if (f.CallTarget != null) throw Err($"Cannot find either column \"{f.CallTarget}\" or the user-defined function \"{f.FunctionName.Value}\".", 4121);
            X P(int i) => i < a.Count ? E(a[i], sc) : throw Err($"The {f.FunctionName.Value} function requires {i + 1} argument(s).", 174);
            string D() => f.UniqueRowFilter == UniqueRowFilter.Distinct ? "DISTINCT " : "";
            X Str(string sql) => new(sql, "nvarchar");
            switch (n)
            {
                case "ISNULL": { var x = P(0); var y = P(1); var t = x.T != "" ? x.T : y.T; return new($"ifnull({x.Sql}, {Conv(y, t)})", t, x.Src); }
                case "LTRIM": return Str($"ltrim({Txt(P(0))}, ' ')");
                case "RTRIM": return Str($"rtrim({Txt(P(0))}, ' ')");
                case "STR": return Str($"__str({P(0).Sql}, {(a.Count > 1 ? P(1).Sql : "10")}, {(a.Count > 2 ? P(2).Sql : "0")})");
                case "LEN": return new($"length(rtrim({Txt(P(0))}, ' '))", "int");
                case "SUBSTRING": return Str($"substr({Txt(P(0))}, {P(1).Sql}, {P(2).Sql})");
                case "REPLICATE": return Str($"__replicate({Txt(P(0))}, {P(1).Sql})");
                case "UPPER": return Str($"upper({Txt(P(0))})");
                case "LOWER": return Str($"lower({Txt(P(0))})");
                case "REPLACE": return Str($"replace({Txt(P(0))}, {Txt(P(1))}, {Txt(P(2))})");
                // Matching is always case-insensitive and a third start-position argument is
                // ignored; SQL Server honours start_location and the case rules of the collation.
                case "CHARINDEX": return new($"instr(lower({Txt(P(1))}), lower({Txt(P(0))}))", "int");
                case "CONCAT": return Str("(" + string.Join(" || ", a.Select(x => $"ifnull({Txt(E(x, sc))}, '')")) + ")");
                case "ROUND": { var x = P(0); return new($"__round({x.Sql}, {P(1).Sql})", x.T, x.Src); }
                case "ABS": { var x = P(0); return new($"abs({x.Sql})", x.T, x.Src); }
                case "COUNT": case "COUNT_BIG":
                    return new($"count({D()}{(a.Count == 1 && a[0] is ColumnReferenceExpression { ColumnType: ColumnType.Wildcard } ? "*" : P(0).Sql)})", n == "COUNT" ? "int" : "bigint");
                case "SUM": { var x = P(0); return new($"sum({D()}{x.Sql})", x.T is "bit" or "tinyint" or "smallint" ? "int" : x.T, x.Src); }
                case "AVG": { var x = P(0); var s = $"avg({D()}{x.Sql})"; return new(IsInt(x.T) ? $"CAST({s} AS INTEGER)" : s, x.T is "bit" or "tinyint" or "smallint" ? "int" : x.T, x.Src); }
                case "MIN": case "MAX": { var x = P(0); return new($"{n.ToLowerInvariant()}({D()}{x.Sql})", x.T, x.Src); }
                case "STRING_AGG":
                    var order = f.WithinGroupClause?.OrderByClause == null ? "" : OrderBy(f.WithinGroupClause.OrderByClause, new(), sc);
                    return Str($"group_concat({Txt(P(0))}, {P(1).Sql}{order})");
                // SYSDATETIME is typed datetime here, whereas SQL Server returns datetime2 with
                // its finer fractional seconds.
                case "GETDATE": case "SYSDATETIME": case "CURRENT_TIMESTAMP": return new("__now()", "datetime");
                case "YEAR": return new($"CAST(strftime('%Y', {Conv(P(0), "datetime")}) AS INTEGER)", "int");
                case "MONTH": return new($"CAST(strftime('%m', {Conv(P(0), "datetime")}) AS INTEGER)", "int");
                case "DAY": return new($"CAST(strftime('%d', {Conv(P(0), "datetime")}) AS INTEGER)", "int");
                case "OBJECT_ID":
                {
                    string? Const(int i) => a[i] is StringLiteral s ? s.Value : a[i] is VariableReference v ? Convert.ToString(_params.FirstOrDefault(p => p.Key.Equals(v.Name, StringComparison.OrdinalIgnoreCase)).Value) : null;
                    var name = Const(0)?.Split('.').Last().Trim('[', ']', '"');
                    var kind = a.Count > 1 ? Const(1)?.Trim().ToUpperInvariant() : null;
                    var o = name == null ? null : FindObj(name);
                    return new(o == null || kind != null && kind != o.Kind.ToString() ? "NULL" : o.Id.ToString(), "int");
                }
                case "SCOPE_IDENTITY": return Identity();
                case "DB_NAME": return Str(Lit(_dbName));
                default: throw Err($"'{f.FunctionName.Value}' is not a recognized built-in function name.", 195);
            }
        }

        // ---------------- predicates ----------------

        string B(BooleanExpression b, Scope sc)
        {
            switch (b)
            {
                case BooleanBinaryExpression x: return $"({B(x.FirstExpression, sc)} {(x.BinaryExpressionType == BooleanBinaryExpressionType.And ? "AND" : "OR")} {B(x.SecondExpression, sc)})";
                case BooleanNotExpression x: return $"(NOT {B(x.Expression, sc)})";
                case BooleanParenthesisExpression x: return $"({B(x.Expression, sc)})";
                case BooleanComparisonExpression x:
                    var op = x.ComparisonType switch
                    {
                        BooleanComparisonType.Equals => "=", BooleanComparisonType.NotEqualToBrackets or BooleanComparisonType.NotEqualToExclamation => "<>",
                        BooleanComparisonType.GreaterThan => ">", BooleanComparisonType.LessThan => "<",
                        BooleanComparisonType.GreaterThanOrEqualTo or BooleanComparisonType.NotLessThan => ">=",
                        BooleanComparisonType.LessThanOrEqualTo or BooleanComparisonType.NotGreaterThan => "<=",
                        _ => throw Err($"The stand-in does not support the comparison {x.ComparisonType}.", 50000),
                    };
                    return Cmp(E(x.FirstExpression, sc), op, E(x.SecondExpression, sc));
                case BooleanIsNullExpression x: return $"({E(x.Expression, sc).Sql} IS {(x.IsNot ? "NOT " : "")}NULL)";
                case InPredicate x:
                {
                    var v = E(x.Expression, sc);
                    string list;
                    if (x.Subquery != null)
                    {
                        var q = Query(x.Subquery.QueryExpression, sc, null);
                        if (q.Cols.Count != 1) throw Err("Only one expression can be specified in the select list when the subquery is not introduced with EXISTS.", 116);
                        list = q.Sql;
                    }
                    else list = string.Join(", ", x.Values.Select(y => { var w = E(y, sc); return IsDate(v.T) || IsNum(v.T) && IsText(w.T) ? Conv(w, v.T) : w.Sql; }));
                    return $"({v.Sql}{(IsText(v.T) ? " COLLATE NOCASE" : "")} {(x.NotDefined ? "NOT " : "")}IN ({list}))";
                }
                case ExistsPredicate x: return $"(EXISTS ({Query(x.Subquery.QueryExpression, sc, null).Sql}))";
                case LikePredicate x:
                    // SQLite's LIKE knows only % and _, so T-SQL bracket patterns such as [a-c] or
                    // [^0-9] are matched as literal characters in this stub, unlike SQL Server.
                    return $"({Txt(E(x.FirstExpression, sc))} {(x.NotDefined ? "NOT " : "")}LIKE {Txt(E(x.SecondExpression, sc))}{(x.EscapeExpression != null ? " ESCAPE " + E(x.EscapeExpression, sc).Sql : "")})";
                case BooleanTernaryExpression x:
                {
                    var v = E(x.FirstExpression, sc);
                    var s = $"({Cmp(v, ">=", E(x.SecondExpression, sc))} AND {Cmp(v, "<=", E(x.ThirdExpression, sc))})";
                    return x.TernaryExpressionType == BooleanTernaryExpressionType.NotBetween ? $"(NOT {s})" : s;
                }
                default: throw Err($"The stand-in does not support the condition {b.GetType().Name}.", 50000);
            }
        }

        /// <summary>A comparison with T-SQL's implicit conversions; text compares case-insensitively.</summary>
        static string Cmp(X a, string op, X c)
        {
            string l = a.Sql, r = c.Sql;
            if (IsDate(a.T) && !IsDate(c.T)) r = Conv(c, a.T);
            else if (IsDate(c.T) && !IsDate(a.T)) l = Conv(a, c.T);
            else if (IsNum(a.T) && IsText(c.T)) r = Conv(c, a.T);
            else if (IsText(a.T) && IsNum(c.T)) l = Conv(a, c.T);
            else if (IsText(a.T) || IsText(c.T)) r += " COLLATE NOCASE";
            return $"({l} {op} {r})";
        }
    }
}
