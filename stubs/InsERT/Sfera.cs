// Stand-in for Subiekt GT's automation layer (Sfera) for this project's tests and tries; it writes through the same database.
using System;
using System.Data.SqlClient;

namespace InsERT
{
    /// <summary>
    /// Imitates the automation entry point over one SQL Server connection. The constructor opens
    /// nothing; Uruchom must run first, since it opens the connection, checks the user's uz_Haslo
    /// against the given password, takes the lowest mag_Id as MagazynId and only then creates the
    /// managers, which share this connection. Polecenie, Skalar and Wykonaj read their params as
    /// name/value pairs, with nulls becoming DBNull. NoweId raises the ins_ident counter by ile,
    /// seeding a missing counter from the table's MAX id, and returns the first reserved id, which
    /// Towar.Zapisz uses inside a transaction.
    /// </summary>
    public enum ProduktEnum
    {
        gtaProduktSubiekt = 1,
        gtaProduktNavireo = 2
    }

    /// <summary>Wejście do stand-ina: własne połączenie z bazą GT, zalogowany użytkownik GT, menedżery.</summary>
    public class Sfera
    {
        private readonly string _connStr;
        private readonly int _uzytkownikId;
        private readonly string _uzytkownikHaslo;

        public Sfera(string serwer, string baza, string login, string haslo, int uzytkownikId, string uzytkownikHaslo, ProduktEnum produkt)
        {
            var b = new SqlConnectionStringBuilder { DataSource = serwer, InitialCatalog = baza, UserID = login, Password = haslo };
            _connStr = b.ConnectionString;
            _uzytkownikId = uzytkownikId;
            _uzytkownikHaslo = uzytkownikHaslo ?? "";
        }

        internal SqlConnection Polaczenie { get; private set; }
        public int MagazynId { get; set; }
        public TowaryManager TowaryManager { get; private set; }
        public KontrahenciManager KontrahenciManager { get; private set; }
        public SuDokumentyManager SuDokumentyManager { get; private set; }

        /// <summary>Otwiera połączenie i sprawdza hasło użytkownika GT; błędne hasło -> wyjątek.</summary>
        public void Uruchom()
        {
            Polaczenie = new SqlConnection(_connStr);
            Polaczenie.Open();
            try
            {
                object haslo = Skalar("SELECT uz_Haslo FROM dbo.pd_Uzytkownik WHERE uz_Id=@id", null, "@id", _uzytkownikId);
                if (haslo == null || haslo is DBNull || (string)haslo != _uzytkownikHaslo)
                    throw new Exception("Nieprawidłowe hasło użytkownika");
                object mag = Skalar("SELECT MIN(mag_Id) FROM dbo.sl_Magazyn", null);
                MagazynId = (mag == null || mag is DBNull) ? 0 : Convert.ToInt32(mag);
            }
            catch
            {
                Polaczenie.Dispose();
                Polaczenie = null;
                throw;
            }
            TowaryManager = new TowaryManager(this);
            KontrahenciManager = new KontrahenciManager(this);
            SuDokumentyManager = new SuDokumentyManager(this);
        }

        public void Zakoncz()
        {
            if (Polaczenie != null) Polaczenie.Dispose();
            Polaczenie = null;
        }

        internal SqlCommand Polecenie(string sql, SqlTransaction tran, params object[] parametry)
        {
            if (Polaczenie == null) throw new InvalidOperationException("Sfera nie jest uruchomiona");
            var cmd = new SqlCommand(sql, Polaczenie, tran);
            for (int i = 0; i + 1 < parametry.Length; i += 2)
                cmd.Parameters.AddWithValue((string)parametry[i], parametry[i + 1] ?? DBNull.Value);
            return cmd;
        }

        internal object Skalar(string sql, SqlTransaction tran, params object[] parametry)
        {
            using (var cmd = Polecenie(sql, tran, parametry)) return cmd.ExecuteScalar();
        }

        internal int Wykonaj(string sql, SqlTransaction tran, params object[] parametry)
        {
            using (var cmd = Polecenie(sql, tran, parametry)) return cmd.ExecuteNonQuery();
        }

        /// <summary>Nowe identyfikatory z liczników ins_ident (jak tbl_insIdent_max_id): zwraca pierwszy z 'ile'.</summary>
        internal int NoweId(string tabela, string kolumnaId, int ile, SqlTransaction tran)
        {
            if (Wykonaj("UPDATE dbo.ins_ident SET ido_Wartosc=ido_Wartosc+@ile WHERE ido_Nazwa=@t", tran, "@ile", ile, "@t", tabela) == 0)
                Wykonaj("INSERT INTO dbo.ins_ident (ido_Nazwa, ido_Wartosc) SELECT @t, ISNULL(MAX(" + kolumnaId + "),0)+@ile FROM dbo." + tabela, tran, "@t", tabela, "@ile", ile);
            return Convert.ToInt32(Skalar("SELECT ido_Wartosc FROM dbo.ins_ident WHERE ido_Nazwa=@t", tran, "@t", tabela)) - ile + 1;
        }
    }

    public class TowaryManager
    {
        private readonly Sfera _sfera;
        internal TowaryManager(Sfera sfera) { _sfera = sfera; }

        public bool Istnieje(int id)
        {
            return _sfera.Skalar("SELECT tw_Id FROM dbo.tw__Towar WHERE tw_Id=@id", null, "@id", id) != null;
        }

        public bool Istnieje(string symbol)
        {
            return _sfera.Skalar("SELECT tw_Id FROM dbo.tw__Towar WHERE tw_Symbol=@s", null, "@s", symbol) != null;
        }

        public Towar DodajUsluge()
        {
            return new Towar(_sfera, 2);
        }
    }

    /// <summary>Nowy towar / usługa; zapisany dopiero przez Zapisz.</summary>
    public class Towar
    {
        private readonly Sfera _sfera;
        private readonly int _rodzaj;
        internal Towar(Sfera sfera, int rodzaj) { _sfera = sfera; _rodzaj = rodzaj; }

        public string Symbol { get; set; }
        public string Nazwa { get; set; }
        public int Identyfikator { get; private set; }

        public void Zapisz()
        {
            if (string.IsNullOrEmpty(Symbol)) throw new Exception("Symbol towaru jest wymagany");
            using (var tran = _sfera.Polaczenie.BeginTransaction())
            {
                int id = _sfera.NoweId("tw__Towar", "tw_Id", 1, tran);
                _sfera.Wykonaj("INSERT INTO dbo.tw__Towar (tw_Id, tw_Symbol, tw_Nazwa, tw_Rodzaj) VALUES (@id, @s, @n, @r)", tran,
                    "@id", id, "@s", Symbol, "@n", Nazwa ?? Symbol, "@r", _rodzaj);
                tran.Commit();
                Identyfikator = id;
            }
        }

        public void Zamknij() { }
    }

    public class KontrahenciManager
    {
        private readonly Sfera _sfera;
        internal KontrahenciManager(Sfera sfera) { _sfera = sfera; }

        public bool Istnieje(int id)
        {
            return _sfera.Skalar("SELECT kh_Id FROM dbo.kh__Kontrahent WHERE kh_Id=@id", null, "@id", id) != null;
        }
    }
}
