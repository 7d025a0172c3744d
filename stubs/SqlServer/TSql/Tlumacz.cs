// Stand-in: replaces SQL Server with PostgreSQL for this project's tests and tries.
// Translates a T-SQL batch into PostgreSQL text: ScriptDom parses it, a visitor edits the token stream
// (each token's text can be replaced; a fragment can be replaced as a whole), statements are read back by range.
using Microsoft.SqlServer.TransactSql.ScriptDom;

namespace SqlServerStub;

/// <summary>
/// Turns a parsed T-SQL batch into PostgreSQL text. The constructor copies every token's text into
/// txt, the visitor overrides rewrite or blank ranges of it, and Tekst reads statements back by
/// token range. T-SQL that has no rewrite here reaches PostgreSQL unchanged.
/// </summary>
sealed class Tlumacz : TSqlFragmentVisitor
{
    public readonly TSqlScript Skrypt;
    /// <summary>Spelling of every identifier in the batch (first one wins), for result column names.</summary>
    public readonly Dictionary<string, string> Nazwy = new(StringComparer.OrdinalIgnoreCase);
    readonly IList<TSqlParserToken> tok;
    readonly string[] txt;
    readonly Func<string, bool> paramTekstowy;

    Tlumacz(TSqlScript skrypt, Func<string, bool> paramTekstowy)
    {
        Skrypt = skrypt;
        this.paramTekstowy = paramTekstowy;
        tok = skrypt.ScriptTokenStream;
        txt = new string[tok.Count];
        for (int i = 0; i < tok.Count; i++)
        {
            string t = tok[i].Text;
            switch (tok[i].TokenType)
            {
                case TSqlTokenType.QuotedIdentifier when t.StartsWith('['):
                    t = t[1..^1].Replace("]]", "]");
                    Nazwy.TryAdd(t, t);
                    wszystkieNazwy.TryAdd(t, t);
                    // A bracketed plain name like [Kwota] is unquoted, so PostgreSQL folds it to
                    // lower case while SQL Server keeps its case; other names are double-quoted
                    // and stay case-sensitive.
                    if (!System.Text.RegularExpressions.Regex.IsMatch(t, "^[A-Za-z_][A-Za-z0-9_]*$")) t = "\"" + t + "\"";
                    break;
                case TSqlTokenType.Identifier: Nazwy.TryAdd(t, t); wszystkieNazwy.TryAdd(t, t); break;
                case TSqlTokenType.UnicodeStringLiteral: t = t[1..]; break;
                case TSqlTokenType.Clustered or TSqlTokenType.NonClustered: t = " "; break;
            }
            txt[i] = t;
        }
    }

    public static Tlumacz Parsuj(string tsql, Func<string, bool> paramTekstowy)
    {
        var skrypt = (TSqlScript)new TSql160Parser(true).Parse(new StringReader(tsql), out var bledy);
        if (bledy.Count > 0) throw new SqlError(bledy[0].Message, 102);
        var t = new Tlumacz(skrypt, paramTekstowy);
        skrypt.Accept(t);
        return t;
    }

    /// <summary>PostgreSQL text of a fragment (with all edits), without a trailing semicolon.</summary>
    public string Tekst(TSqlFragment f) => Tekst(f.FirstTokenIndex, f.LastTokenIndex);
    /// <summary>The condition of IF (ScriptDom's predicate range leaves out a leading EXISTS).</summary>
    public string Warunek(IfStatement n) => Tekst(Nastepny(n.FirstTokenIndex), n.Predicate.LastTokenIndex);
    string Tekst(int od, int @do) => string.Concat(txt[od..(@do + 1)]).Trim().TrimEnd(';').Trim();

    /// <summary>Name of the temporary table standing for the table variable @nazwa.</summary>
    public static string Tymczasowa(string nazwa) => "tv_" + nazwa.TrimStart('@');

    void Ustaw(int od, int @do, string s) { txt[od] = s; for (int i = od + 1; i <= @do; i++) txt[i] = ""; }
    void Ustaw(TSqlFragment f, string s) => Ustaw(f.FirstTokenIndex, f.LastTokenIndex, s);
    int Poprzedni(int i) { do i--; while (i > 0 && Pusty(i)); return i; }
    int Nastepny(int i) { do i++; while (i < tok.Count - 1 && Pusty(i)); return i; }
    bool Pusty(int i) => tok[i].TokenType is TSqlTokenType.WhiteSpace or TSqlTokenType.SingleLineComment or TSqlTokenType.MultilineComment;

    // ---- types ----
    public override void ExplicitVisit(SqlDataTypeReference n)
    {
        bool max = n.Parameters.Any(p => p is MaxLiteral);
        string dl = n.Parameters.Count > 0 && !max ? "(" + string.Join(",", n.Parameters.Select(p => p.Value)) + ")" : "";
        // Unlike SQL Server, char and nchar lose their space padding, tinyint also takes negatives
        // and values over 255, and the datetime types become timestamp with microsecond precision.
        Ustaw(n, n.SqlDataTypeOption switch
        {
            SqlDataTypeOption.Int => "integer",
            SqlDataTypeOption.SmallInt or SqlDataTypeOption.TinyInt => "smallint",
            SqlDataTypeOption.BigInt => "bigint",
            SqlDataTypeOption.Bit => "boolean",
            SqlDataTypeOption.Money or SqlDataTypeOption.SmallMoney => "numeric(19,4)",
            SqlDataTypeOption.Decimal or SqlDataTypeOption.Numeric => "numeric" + dl,
            SqlDataTypeOption.Float => "double precision",
            SqlDataTypeOption.Real => "real",
            SqlDataTypeOption.VarChar or SqlDataTypeOption.NVarChar or SqlDataTypeOption.Char or SqlDataTypeOption.NChar => max ? "text" : "varchar" + dl,
            SqlDataTypeOption.Text or SqlDataTypeOption.NText => "text",
            SqlDataTypeOption.DateTime or SqlDataTypeOption.DateTime2 or SqlDataTypeOption.SmallDateTime => "timestamp",
            SqlDataTypeOption.Date => "date",
            SqlDataTypeOption.Time => "time",
            SqlDataTypeOption.Image or SqlDataTypeOption.VarBinary or SqlDataTypeOption.Binary => "bytea",
            SqlDataTypeOption.UniqueIdentifier => "uuid",
            var x => x.ToString().ToLowerInvariant(),
        });
    }

    // ---- expressions ----
    public override void ExplicitVisit(BinaryExpression n)
    {
        base.ExplicitVisit(n);
        // + turns into || only when one side is recognized as text; two text columns or untyped
        // variables keep +, which PostgreSQL does not treat as concatenation, unlike SQL Server.
        if (n.BinaryExpressionType == BinaryExpressionType.Add && (Tekstowe(n.FirstExpression) || Tekstowe(n.SecondExpression)))
            for (int i = n.FirstExpression.LastTokenIndex + 1; i < n.SecondExpression.FirstTokenIndex; i++)
                if (tok[i].TokenType == TSqlTokenType.Plus) txt[i] = "||";
    }

    /// <summary>Is the expression a string, so that + means concatenation?</summary>
    bool Tekstowe(ScalarExpression e) => e switch
    {
        StringLiteral => true,
        ParenthesisExpression p => Tekstowe(p.Expression),
        BinaryExpression b => b.BinaryExpressionType == BinaryExpressionType.Add && (Tekstowe(b.FirstExpression) || Tekstowe(b.SecondExpression)),
        LeftFunctionCall or RightFunctionCall => true,
        FunctionCall f => f.FunctionName.Value.ToUpperInvariant() switch
        {
            "LTRIM" or "RTRIM" or "REPLACE" or "STUFF" or "SUBSTRING" or "UPPER" or "LOWER" or "CONCAT" => true,
            "ISNULL" => f.Parameters.Any(Tekstowe),
            _ => false,
        },
        CoalesceExpression c => c.Expressions.Any(Tekstowe),
        CastCall c => Znakowy(c.DataType),
        ConvertCall c => Znakowy(c.DataType),
        SearchedCaseExpression c => c.WhenClauses.Any(w => Tekstowe(w.ThenExpression)) || c.ElseExpression != null && Tekstowe(c.ElseExpression),
        SimpleCaseExpression c => c.WhenClauses.Any(w => Tekstowe(w.ThenExpression)) || c.ElseExpression != null && Tekstowe(c.ElseExpression),
        ScalarSubquery s => s.QueryExpression is QuerySpecification q
                            && (q.ForClause is XmlForClause || q.SelectElements.FirstOrDefault() is SelectScalarExpression se && Tekstowe(se.Expression)),
        VariableReference v => paramTekstowy(v.Name),
        _ => false,
    };

    static bool Znakowy(DataTypeReference t) => t is SqlDataTypeReference s && s.SqlDataTypeOption is SqlDataTypeOption.VarChar
        or SqlDataTypeOption.NVarChar or SqlDataTypeOption.Char or SqlDataTypeOption.NChar or SqlDataTypeOption.Text or SqlDataTypeOption.NText;

    public override void ExplicitVisit(FunctionCall n)
    {
        base.ExplicitVisit(n);
        // COALESCE types its result from all its arguments, while SQL Server's ISNULL uses the
        // first argument's type.
        if (n.FunctionName.Value.Equals("ISNULL", StringComparison.OrdinalIgnoreCase)) Ustaw(n.FunctionName, "COALESCE");
    }

    public override void ExplicitVisit(ConvertCall n)
    {
        base.ExplicitVisit(n);
        Ustaw(n, "CAST((" + Tekst(n.Parameter) + ") AS " + Tekst(n.DataType) + ")");
    }

    public override void ExplicitVisit(IIfCall n)
    {
        base.ExplicitVisit(n);
        Ustaw(n, "CASE WHEN " + Tekst(n.Predicate) + " THEN " + Tekst(n.ThenExpression) + " ELSE " + Tekst(n.ElseExpression) + " END");
    }

    // ---- queries: TOP n -> LIMIT n, (SELECT x ... FOR XML PATH('')) -> string_agg ----
    public override void ExplicitVisit(QuerySpecification n)
    {
        base.ExplicitVisit(n);
        if (n.ForClause is XmlForClause && n.SelectElements[0] is SelectScalarExpression el)
        {
            string kolejnosc = n.OrderByClause != null ? " " + Tekst(n.OrderByClause) : "";
            if (n.OrderByClause != null) Ustaw(n.OrderByClause, " ");
            // string_agg leaves &, < and > as they are, where FOR XML PATH('') escapes them.
            Ustaw(el, "string_agg(CAST((" + Tekst(el.Expression) + ") AS text), ''" + kolejnosc + ")");
            Ustaw(Poprzedni(Poprzedni(n.ForClause.FirstTokenIndex)), n.ForClause.LastTokenIndex, " ");   // FOR XML PATH('')
        }
        if (n.TopRowFilter is { } top)
        {
            string ile = Tekst(top.Expression);
            Ustaw(top, " ");
            txt[n.LastTokenIndex] += " LIMIT " + ile;
        }
    }

    public override void ExplicitVisit(BinaryQueryExpression n)   // (SELECT ... LIMIT n) UNION ...
    {
        base.ExplicitVisit(n);
        foreach (var q in new[] { n.FirstQueryExpression, n.SecondQueryExpression })
            if (q is QuerySpecification { TopRowFilter: not null })
            {
                txt[q.FirstTokenIndex] = "(" + txt[q.FirstTokenIndex];
                txt[q.LastTokenIndex] += ")";
            }
    }

    public override void ExplicitVisit(VariableTableReference n)
    {
        base.ExplicitVisit(n);
        Ustaw(n.Variable, Tymczasowa(n.Variable.Name));
    }

    public override void ExplicitVisit(NamedTableReference n)
    {
        base.ExplicitVisit(n);
        if (n.TableHints.Count > 0)   // WITH (NOLOCK)
        {
            int od = Poprzedni(n.TableHints[0].FirstTokenIndex), @do = Nastepny(n.TableHints[^1].LastTokenIndex);
            if (tok[Poprzedni(od)].TokenType == TSqlTokenType.With) od = Poprzedni(od);
            Ustaw(od, @do, " ");
        }
        // Only a name column exists and the postgres and template databases are hidden, while SQL
        // Server's sys.databases has many columns and lists master and the other system databases.
        if (n.SchemaObject.SchemaIdentifier?.Value.Equals("sys", StringComparison.OrdinalIgnoreCase) == true
            && n.SchemaObject.BaseIdentifier.Value.Equals("databases", StringComparison.OrdinalIgnoreCase))
            Ustaw(n.SchemaObject, "(SELECT datname::varchar AS name FROM pg_catalog.pg_database WHERE NOT datistemplate AND datname <> 'postgres'"
                                  + " AND has_database_privilege(datname, 'CONNECT'))" + (n.Alias == null ? " AS databases" : ""));
    }

    // ---- INSERT [INTO] ... OUTPUT Inserted.x [INTO @t] ----
    public override void ExplicitVisit(InsertStatement n)
    {
        base.ExplicitVisit(n);
        var s = n.InsertSpecification;
        if (tok[Nastepny(s.FirstTokenIndex)].TokenType != TSqlTokenType.Into) txt[s.FirstTokenIndex] += " INTO";
        var kolumny = s.OutputIntoClause?.SelectColumns ?? s.OutputClause?.SelectColumns;
        if (kolumny == null) return;
        foreach (var k in kolumny)
            if (k is SelectScalarExpression { Expression: ColumnReferenceExpression c } && c.MultiPartIdentifier.Count == 2)
                Ustaw(c, Tekst(c.MultiPartIdentifier[1]));   // Inserted.col -> col
        string zwroc = " RETURNING " + string.Join(", ", kolumny.Select(Tekst));
        if (s.OutputIntoClause is { } oi)
        {
            string cel = Tekst(oi.IntoTable) + (oi.IntoTableColumns.Count > 0 ? " (" + string.Join(", ", oi.IntoTableColumns.Select(Tekst)) + ")" : "");
            Ustaw(oi, " ");
            Ustaw(n, "WITH wstawione__ AS (" + Tekst(s) + zwroc + ") INSERT INTO " + cel + " SELECT * FROM wstawione__");
        }
        else
        {
            Ustaw(s.OutputClause, " ");
            txt[s.LastTokenIndex] += zwroc;
        }
    }

    // ---- UPDATE t SET ... FROM x JOIN t P ... / DELETE t FROM ...: the target is its instance in FROM ----
    public override void ExplicitVisit(UpdateStatement n)
    {
        base.ExplicitVisit(n);
        var s = n.UpdateSpecification;
        var set = s.SetClauses.OfType<AssignmentSetClause>().Where(a => a.Column != null).ToList();
        foreach (var a in set.Where(a => a.Column.MultiPartIdentifier.Count > 1))
            Ustaw(a.Column, Tekst(a.Column.MultiPartIdentifier.Identifiers[^1]));   // SET P.col = -> SET col =
        if (Instancja(s.Target, s.FromClause) is not { } inst || set.Count != s.SetClauses.Count) return;
        Ustaw(n, "UPDATE " + Tekst(inst.SchemaObject) + " AS cel__ SET " + string.Join(", ", set.Select((a, i) => Tekst(a.Column) + " = z__.w" + i))
                 + " FROM (SELECT " + Alias(inst) + ".ctid AS ctid__" + string.Concat(set.Select((a, i) => ", " + Tekst(a.NewValue) + " AS w" + i))
                 + " " + Tekst(s.FromClause) + (s.WhereClause != null ? " " + Tekst(s.WhereClause) : "") + ") z__ WHERE cel__.ctid = z__.ctid__");
    }

    public override void ExplicitVisit(DeleteStatement n)
    {
        base.ExplicitVisit(n);
        var s = n.DeleteSpecification;
        if (Instancja(s.Target, s.FromClause) is not { } inst) return;
        Ustaw(n, "DELETE FROM " + Tekst(inst.SchemaObject) + " AS cel__ USING (SELECT " + Alias(inst) + ".ctid AS ctid__ " + Tekst(s.FromClause)
                 + (s.WhereClause != null ? " " + Tekst(s.WhereClause) : "") + ") z__ WHERE cel__.ctid = z__.ctid__");
    }

    string Alias(NamedTableReference t) => t.Alias != null ? Tekst(t.Alias) : Tekst(t.SchemaObject.BaseIdentifier);

    static NamedTableReference Instancja(TableReference cel, FromClause from)
    {
        if (from == null || cel is not NamedTableReference c) return null;
        string nazwa = c.SchemaObject.BaseIdentifier.Value;
        return from.TableReferences.SelectMany(Tabele).FirstOrDefault(t =>
            t.Alias?.Value.Equals(nazwa, StringComparison.OrdinalIgnoreCase) == true
            || t.SchemaObject.BaseIdentifier.Value.Equals(nazwa, StringComparison.OrdinalIgnoreCase));
    }

    static IEnumerable<NamedTableReference> Tabele(TableReference r) => r switch
    {
        NamedTableReference t => [t],
        JoinTableReference j => Tabele(j.FirstTableReference).Concat(Tabele(j.SecondTableReference)),
        JoinParenthesisTableReference p => Tabele(p.Join),
        _ => [],
    };

    // ---- CREATE TABLE / INDEX, ALTER TABLE: IDENTITY, COLLATE, ON [PRIMARY] ----
    public override void ExplicitVisit(ColumnDefinition n)
    {
        base.ExplicitVisit(n);
        // Seed and increment are dropped, and explicit values are accepted, which SQL Server
        // refuses unless IDENTITY_INSERT is ON.
        if (n.IdentityOptions != null) Ustaw(n.IdentityOptions, "GENERATED BY DEFAULT AS IDENTITY");
        // COLLATE is dropped, so the column takes the database's default collation.
        if (n.Collation != null) Ustaw(Poprzedni(n.Collation.FirstTokenIndex), n.Collation.LastTokenIndex, " ");
    }

    public override void ExplicitVisit(FileGroupOrPartitionScheme n)
    {
        base.ExplicitVisit(n);
        int on = Poprzedni(n.FirstTokenIndex);
        Ustaw(tok[on].TokenType == TSqlTokenType.On ? on : n.FirstTokenIndex, n.LastTokenIndex, " ");
    }

    /// <summary>Per column of a top-level SELECT: with SUM/COUNT (PostgreSQL gives bigint where SQL Server gives int) and
    /// unnamed expressions (SQL Server gives them no name). Null when the columns can't be told (SELECT *).</summary>
    public static List<(bool Int, bool BezNazwy)> Kolumny(TSqlStatement st)
    {
        var q = (st as SelectStatement)?.QueryExpression;
        while (q is QueryParenthesisExpression or BinaryQueryExpression)
            q = q is QueryParenthesisExpression p ? p.QueryExpression : ((BinaryQueryExpression)q).FirstQueryExpression;
        if (q is not QuerySpecification qs || qs.SelectElements.Any(e => e is not SelectScalarExpression)) return null;
        return qs.SelectElements.Cast<SelectScalarExpression>().Select(e => (
            Agregat.W(e.Expression),
            e.ColumnName == null && e.Expression is not ColumnReferenceExpression)).ToList();
    }

    /// <summary>Finds SUM or COUNT in an expression.</summary>
    sealed class Agregat : TSqlFragmentVisitor
    {
        bool jest;
        public static bool W(ScalarExpression e) { var a = new Agregat(); e.Accept(a); return a.jest; }
        public override void Visit(FunctionCall f) => jest |= f.FunctionName.Value.ToUpperInvariant() is "SUM" or "COUNT";
    }

    /// <summary>Result column name as spelled in this batch (or an earlier one).</summary>
    public string Nazwa(string pg) => Nazwy.TryGetValue(pg, out var n) || wszystkieNazwy.TryGetValue(pg, out n) ? n : pg;
    static readonly System.Collections.Concurrent.ConcurrentDictionary<string, string> wszystkieNazwy = new(StringComparer.OrdinalIgnoreCase);
}
