// Stand-in: replaces SQL Server with PostgreSQL for this project's tests and tries.
// One client connection's SQL work: runs T-SQL batches (translated by Tlumacz) on PostgreSQL through Npgsql.
using System.Globalization;
using Microsoft.SqlServer.TransactSql.ScriptDom;
using Npgsql;
using NpgsqlTypes;

namespace SqlServerStub;

/// <summary>
/// Runs a connection's T-SQL on PostgreSQL. Execute has Tlumacz translate the batch and handles
/// control, table-variable, SET, transaction and USE statements itself. It sends every other
/// statement through Polecenie, whose rows Czytaj maps to a few CLR types. Unlike SQL Server, most
/// failures get error number 50000; only failed logins, unknown databases, duplicate keys and parse
/// errors keep their SQL Server numbers.
/// </summary>
public sealed class SqlError : Exception
{
    public SqlError(string message, int number = 50000) : base(message) { Number = number; }
    public int Number;
}

public sealed class ResultColumn { public string Name; public Type ClrType; public int Precision; public int Scale; }

public sealed class StatementResult { public List<ResultColumn> Columns; public List<object[]> Rows; public long RowsAffected = -1; }

public sealed class SqlParam { public string Name; public object Value; public bool IsOutput; }

public sealed class Session : IDisposable
{
    readonly string login, haslo;
    NpgsqlConnection con;
    NpgsqlTransaction tran;
    volatile NpgsqlCommand biezace;

    public Session(string login, string password, string database)
    {
        this.login = login;
        haslo = password;
        Polacz(database);
    }

    public string Database { get; private set; }
    public bool InTransaction => tran != null;

    void Polacz(string baza)
    {
        // master (or no database) -> the maintenance database; the list of databases works from any database
        string pgBaza = string.IsNullOrEmpty(baza) || baza.Equals("master", StringComparison.OrdinalIgnoreCase) ? "postgres" : baza;
        var csb = new NpgsqlConnectionStringBuilder
        {
            Host = "127.0.0.1",
            Port = int.TryParse(Environment.GetEnvironmentVariable("KOREKTY_PGPORT"), out var p) ? p : 54320,
            Username = login, Password = haslo, Database = pgBaza,
            Pooling = false, CommandTimeout = 0, IncludeErrorDetail = true,
        };
        var c = new NpgsqlConnection(csb.ConnectionString);
        try { c.Open(); }
        catch (PostgresException e) when (e.SqlState is "28P01" or "28000")
        { c.Dispose(); throw new SqlError($"Login failed for user '{login}'.", 18456); }
        catch (PostgresException e) when (e.SqlState == "3D000")
        { c.Dispose(); throw new SqlError($"Cannot open database \"{baza}\" requested by the login. The login failed.", 4060); }
        catch (Exception e) when (e is NpgsqlException or TimeoutException)
        { c.Dispose(); throw new SqlError(e.Message, 18456); }
        con?.Dispose();
        con = c;
        Database = string.IsNullOrEmpty(baza) ? "master" : baza;
    }

    /// <summary>
    /// A nested BEGIN TRANSACTION is ignored and the first COMMIT ends the whole transaction, where
    /// SQL Server commits only at the outermost COMMIT; isolation is always read committed.
    /// </summary>
    public void BeginTransaction() { tran ??= con.BeginTransaction(System.Data.IsolationLevel.ReadCommitted); }
    public void Commit() => Zakoncz(true);
    public void Rollback() => Zakoncz(false);

    void Zakoncz(bool zatwierdz)
    {
        // With no open transaction, COMMIT or ROLLBACK does nothing here, where SQL Server raises
        // an error.
        if (tran == null) return;
        try { if (zatwierdz) tran.Commit(); else tran.Rollback(); }
        catch (PostgresException e) { throw new SqlError(e.MessageText); }
        finally { tran.Dispose(); tran = null; }
    }

    public void Cancel() => biezace?.Cancel();

    public void Dispose() { tran?.Dispose(); con?.Dispose(); }

    public List<StatementResult> Execute(string tsql, IList<SqlParam> parameters)
    {
        var par = parameters ?? [];
        var t = Tlumacz.Parsuj(tsql, nazwa => par.Any(p => p.Value is string && string.Equals(p.Name, nazwa, StringComparison.OrdinalIgnoreCase)));
        var wyniki = new List<StatementResult>();
        var tymczasowe = new List<string>();
        try
        {
            foreach (var b in t.Skrypt.Batches)
                foreach (var st in b.Statements) Wykonaj(st, t, par, wyniki, tymczasowe);
        }
        finally
        {
            foreach (var tt in tymczasowe)
                try { Polecenie("DROP TABLE IF EXISTS " + tt, par); } catch (SqlError) { }
        }
        return wyniki;
    }

    void Wykonaj(TSqlStatement st, Tlumacz t, IList<SqlParam> par, List<StatementResult> wyniki, List<string> tymczasowe)
    {
        switch (st)
        {
            case IfStatement i:
                var warunek = Polecenie("SELECT CASE WHEN " + t.Warunek(i) + " THEN 1 ELSE 0 END", par);
                var galaz = Convert.ToInt32(warunek.Rows[0][0]) == 1 ? i.ThenStatement : i.ElseStatement;
                if (galaz != null) Wykonaj(galaz, t, par, wyniki, tymczasowe);
                break;
            case BeginEndBlockStatement blok:
                foreach (var s in blok.StatementList.Statements) Wykonaj(s, t, par, wyniki, tymczasowe);
                break;
            case DeclareTableVariableStatement d:
                string nazwa = Tlumacz.Tymczasowa(d.Body.VariableName.Value);
                Polecenie("DROP TABLE IF EXISTS " + nazwa, par);
                Polecenie("CREATE TEMP TABLE " + nazwa + " (" + t.Tekst(d.Body.Definition) + ")", par);
                tymczasowe.Add(nazwa);
                break;
            // SET options, the isolation level included, have no effect here, unlike SQL Server.
            case PredicateSetStatement or SetTransactionIsolationLevelStatement or SetOnOffStatement:
                break;
            case BeginTransactionStatement: BeginTransaction(); break;
            case CommitTransactionStatement: Commit(); break;
            case RollbackTransactionStatement: Rollback(); break;
            case UseStatement u:
                if (InTransaction) throw new SqlError("USE is not allowed inside a transaction.");
                Polacz(u.DatabaseName.Value);
                break;
            default:
                wyniki.Add(Polecenie(t.Tekst(st), par, t.Nazwa, Tlumacz.Kolumny(st)));
                break;
        }
    }

    /// <summary>Runs one PostgreSQL statement; inside a transaction behind a savepoint, so a failure leaves the transaction usable.</summary>
    StatementResult Polecenie(string sql, IList<SqlParam> par, Func<string, string> nazwa = null, List<(bool Int, bool BezNazwy)> kolumny = null)
    {
        using var cmd = new NpgsqlCommand(sql, con, tran) { CommandTimeout = 0 };
        foreach (var p in par) cmd.Parameters.Add(Parametr(p));
        tran?.Save("s__");
        biezace = cmd;
        try
        {
            StatementResult w;
            using (var rd = cmd.ExecuteReader()) w = Czytaj(rd, nazwa, kolumny);
            tran?.Release("s__");
            return w;
        }
        catch (Exception e) when (e is NpgsqlException or OperationCanceledException or InvalidCastException or OverflowException or InvalidOperationException)
        {
            if (tran != null) try { tran.Rollback("s__"); } catch (NpgsqlException) { }
            var pe = e as PostgresException ?? e.InnerException as PostgresException;   // a cancel comes as OperationCanceledException
            throw new SqlError(pe?.MessageText ?? e.Message, pe?.SqlState == "23505" ? 2627 : 50000);
        }
        finally { biezace = null; }
    }

    static NpgsqlParameter Parametr(SqlParam p)
    {
        var np = new NpgsqlParameter { ParameterName = p.Name, Value = p.Value ?? DBNull.Value };
        if (p.Value is DateTime d) { np.Value = DateTime.SpecifyKind(d, DateTimeKind.Unspecified); np.NpgsqlDbType = NpgsqlDbType.Timestamp; }
        else if (p.Value is null or DBNull) np.NpgsqlDbType = NpgsqlDbType.Unknown;
        return np;
    }

    static StatementResult Czytaj(NpgsqlDataReader rd, Func<string, string> nazwa, List<(bool Int, bool BezNazwy)> kolumny)
    {
        if (rd.FieldCount == 0) return new StatementResult { RowsAffected = rd.RecordsAffected };
        var schemat = rd.GetColumnSchema();
        var kol = new List<ResultColumn>();
        for (int i = 0; i < rd.FieldCount; i++)
        {
            string n = rd.GetName(i);
            var typ = Typ(rd.GetFieldType(i));
            var k = kolumny != null && i < kolumny.Count ? kolumny[i] : default;
            if (typ == typeof(long) && k.Int) typ = typeof(int);
            kol.Add(new ResultColumn
            {
                Name = k.BezNazwy || n == "?column?" ? "" : nazwa != null ? nazwa(n) : n,
                ClrType = typ,
                Precision = typ == typeof(decimal) ? schemat[i].NumericPrecision ?? 38 : 0,
                Scale = typ == typeof(decimal) ? schemat[i].NumericScale ?? -1 : 0,
            });
        }
        var wiersze = new List<object[]>();
        while (rd.Read())
        {
            var w = new object[kol.Count];
            for (int i = 0; i < w.Length; i++) w[i] = rd.IsDBNull(i) ? DBNull.Value : Wartosc(rd.GetValue(i), kol[i].ClrType);
            wiersze.Add(w);
        }
        // Unlike SQL Server, such a column's scale comes from the data, so values 1.5 and 2.25
        // give scale 2.
        for (int i = 0; i < kol.Count; i++)   // numeric without a declared scale: the largest scale found
            if (kol[i].Scale < 0)
            {
                kol[i].Precision = 38;
                kol[i].Scale = wiersze.Select(w => w[i] is decimal d ? d.Scale : 0).DefaultIfEmpty(0).Max();
            }
        return new StatementResult { Columns = kol, Rows = wiersze, RowsAffected = wiersze.Count };
    }

    static Type Typ(Type t) =>
        t == typeof(short) || t == typeof(int) || t == typeof(long) || t == typeof(bool) || t == typeof(decimal) || t == typeof(string)
        || t == typeof(DateTime) || t == typeof(byte[]) || t == typeof(double) || t == typeof(Guid) ? t
        : t == typeof(float) ? typeof(double)
        : t == typeof(uint) ? typeof(long)
        : t == typeof(DateOnly) ? typeof(DateTime)
        : typeof(string);

    static object Wartosc(object v, Type typ) => v switch
    {
        _ when v.GetType() == typ => v,
        DateOnly d => d.ToDateTime(TimeOnly.MinValue),
        _ when typ == typeof(string) => Convert.ToString(v, CultureInfo.InvariantCulture),
        _ => Convert.ChangeType(v, typ, CultureInfo.InvariantCulture),
    };
}
