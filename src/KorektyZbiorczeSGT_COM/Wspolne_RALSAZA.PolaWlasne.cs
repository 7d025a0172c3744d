// Składowe Wspolne_RALSAZA: pola własne (pw_Pole; kolumny kh__Kontrahent albo pw_Dane).
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;

namespace KorektyZbiorczeSGT_COM
{
    public partial class Wspolne_RALSAZA
    {
        /// <summary>Rodzaj pola; wartość = pwp_Rodzaj (BrakWyboru nie wybiera niczego).</summary>
        public enum PolaWlasneTypEnum
        {
            /// <summary>
            /// ZalozPoleWlasne returns 0 for this value before running any query.
            /// </summary>
            BrakWyboru = -1,
            StandardoweKontrahenci = 0,
            Tekst = 1,
            Kwota = 2
        }

        /// <summary>IDPola: +pwp_Id dla kolumn kh__Kontrahent, -pwp_Id dla kolumn pw_Dane, -10000 brak.</summary>
        public class PolaWlasne
        {
            public int IDPola;
            public string PoleSQL = "";   // sama nazwa kolumny
            public string NazwaPola = "";
        }

        /// <summary>Pola własne dwóch rodzajów dla typu obiektu; niepusty tekstBrak dodaje na początku pozycję "brak".</summary>
        public static List<PolaWlasne> ListaPolPolWlasnych(SqlConnection conn, PolaWlasneTypEnum typ1, PolaWlasneTypEnum typ2,
            int typObiektu, string tekstBrak, SqlTransaction tran)
        {
            List<PolaWlasne> lista = new List<PolaWlasne>();
            if (!string.IsNullOrEmpty(tekstBrak))
                lista.Add(new PolaWlasne { IDPola = -10000, NazwaPola = tekstBrak });
            DataTable dt = new DataTable();
            // typ1 and typ2 may be equal, in which case the IN list simply repeats one value.
            SqlParameter[] par = { new SqlParameter("@typ", typObiektu), new SqlParameter("@r1", (int)typ1), new SqlParameter("@r2", (int)typ2) };
            // If the query fails, an error message is shown and the list keeps only the optional
            // "brak" entry.
            if (sql_Select(conn, true, dt, "SELECT pwp_Id, pwp_Pole, pwp_Nazwa, pwp_Rodzaj FROM dbo.pw_Pole WHERE pwp_TypObiektu=@typ AND pwp_Rodzaj IN (@r1, @r2) ORDER BY pwp_Rodzaj, pwp_Nazwa",
                "Błąd odczytu pól własnych", tran, 30, par))
            {
                foreach (DataRow r in dt.Rows)
                {
                    int id = Convert.ToInt32(r["pwp_Id"]);
                    lista.Add(new PolaWlasne
                    {
                        IDPola = Convert.ToInt32(r["pwp_Rodzaj"]) == (int)PolaWlasneTypEnum.StandardoweKontrahenci ? id : -id,
                        PoleSQL = Convert.ToString(r["pwp_Pole"]),
                        NazwaPola = Convert.ToString(r["pwp_Nazwa"])
                    });
                }
            }
            return lista;
        }

        // Warunek pwp_TypObiektu IN (...) z parametrami @o0, @o1...; pusta lista: bez warunku.
        private static string WarunekTypow(int[] typyObiektow, List<SqlParameter> par)
        {
            // Leaves par unchanged and adds no filter, which lets callers match every object type.
            if (typyObiektow == null || typyObiektow.Length == 0) return "";
            List<string> nazwy = new List<string>();
            for (int i = 0; i < typyObiektow.Length; i++)
            {
                // Parameters are numbered by position. For example, {3, 5} gives " AND
                // pwp_TypObiektu IN (@o0, @o1)" with @o0 = 3 and @o1 = 5, and the values travel
                // only as parameters.
                nazwy.Add("@o" + i);
                par.Add(new SqlParameter("@o" + i, typyObiektow[i]));
            }
            return " AND pwp_TypObiektu IN (" + string.Join(", ", nazwy) + ")";
        }

        /// <summary>Czy jest pole tego rodzaju o tej nazwie (dla podanych typów obiektów; pusta lista: dowolnych).</summary>
        public static bool CzyIstniejePoleWlase(SqlConnection conn, PolaWlasneTypEnum typ, string nazwa, int[] typyObiektow, SqlTransaction tran)
        {
            List<SqlParameter> par = new List<SqlParameter> { new SqlParameter("@n", nazwa), new SqlParameter("@r", (int)typ) };
            string sql = "SELECT pwp_Id FROM dbo.pw_Pole WHERE pwp_Nazwa=@n AND pwp_Rodzaj=@r" + WarunekTypow(typyObiektow, par);
            DataTable dt = new DataTable();
            // A failed query shows a message and returns false, just as if no such field existed.
            return sql_Select(conn, true, dt, sql, "Błąd sprawdzenia pola własnego", tran, 30, par.ToArray()) && dt.Rows.Count > 0;
        }

        /// <summary>
        /// Zakłada pole na pierwszej wolnej kolumnie (kh_Pole1..8, pwd_Tekst01..10, pwd_Kwota01..10),
        /// jeden wiersz pw_Pole na typ obiektu; zwraca pwp_Id pierwszego (0 przy błędzie).
        /// pw_Pole trzyma tylko nazwę, kolumnę i rodzaj: pozostałe argumenty nie mają gdzie trafić.
        /// </summary>
        public static int ZalozPoleWlasne(SqlConnection conn, PolaWlasneTypEnum typ, string nazwa, string opisObiektu, int[] typyObiektow,
            bool wymagane, bool unikalne, bool widoczne, int miejscaPoPrzecinku, int slownikId, string wartoscDomyslna, SqlTransaction tran)
        {
            string przedrostek; int ileKolumn; string format;
            switch (typ)
            {
                // Format "0" gives kh_Pole1 to kh_Pole8. For the two pw_Dane kinds, "00" gives
                // two-digit suffixes from 01 to 10.
                case PolaWlasneTypEnum.StandardoweKontrahenci: przedrostek = "kh_Pole"; ileKolumn = 8; format = "0"; break;
                case PolaWlasneTypEnum.Tekst: przedrostek = "pwd_Tekst"; ileKolumn = 10; format = "00"; break;
                case PolaWlasneTypEnum.Kwota: przedrostek = "pwd_Kwota"; ileKolumn = 10; format = "00"; break;
                default: return 0;
            }
            // At least one object type is required, since one pw_Pole row is written per type.
            if (typyObiektow == null || typyObiektow.Length == 0) return 0;

            List<SqlParameter> par = new List<SqlParameter> { new SqlParameter("@r", (int)typ) };
            DataTable dt = new DataTable();
            // This reads the columns already used by fields of this kind for the listed types. The
            // null error text keeps a failure silent, and the method returns 0.
            if (!sql_Select(conn, true, dt, "SELECT pwp_Pole FROM dbo.pw_Pole WHERE pwp_Rodzaj=@r" + WarunekTypow(typyObiektow, par), null, tran, 30, par.ToArray()))
                return 0;
            string kolumna = null;
            // Each candidate is tried in order and reset to null when it is taken, comparing names
            // case-insensitively. The loop stops at the first free one. For example, with
            // pwd_Tekst01 and pwd_Tekst03 taken, it picks pwd_Tekst02.
            for (int i = 1; i <= ileKolumn && kolumna == null; i++)
            {
                kolumna = przedrostek + i.ToString(format);
                foreach (DataRow r in dt.Rows)
                    if (string.Equals(Convert.ToString(r["pwp_Pole"]), kolumna, StringComparison.OrdinalIgnoreCase)) { kolumna = null; break; }
            }
            // When every column of this kind is taken, nothing is written and the method returns
            // 0.
            if (kolumna == null) return 0;

            // With a caller's transaction, the rows join it and the caller decides whether to
            // commit. Otherwise the method opens its own transaction on conn.
            SqlTransaction t = tran ?? conn.BeginTransaction();
            try
            {
                // Reserves one consecutive id per object type, so the rows get pierwszy, pierwszy
                // + 1, and so on. A result of -1 stops all inserts.
                int pierwszy = tbl_insIdent_max_id(conn, "pw_Pole", typyObiektow.Length, t);
                bool ok = pierwszy > 0;
                // The loop stops at the first failed insert.
                for (int i = 0; ok && i < typyObiektow.Length; i++)
                {
                    SqlParameter[] p =
                    {
                        new SqlParameter("@id", pierwszy + i), new SqlParameter("@typ", typyObiektow[i]), new SqlParameter("@pole", kolumna),
                        new SqlParameter("@n", nazwa), new SqlParameter("@r", (int)typ)
                    };
                    // Every row gets the same column, name and kind; only the id and the object
                    // type differ.
                    ok = sql_Exec(conn, true, "INSERT INTO dbo.pw_Pole (pwp_Id, pwp_TypObiektu, pwp_Pole, pwp_Nazwa, pwp_Rodzaj) VALUES (@id, @typ, @pole, @n, @r)", null, t, p);
                }
                // Only a transaction opened here is committed or rolled back. With the caller's
                // transaction, a failure returns 0 and leaves rows already inserted in it for the
                // caller to handle.
                if (tran == null)
                {
                    if (ok) t.Commit(); else t.Rollback();
                }
                return ok ? pierwszy : 0;
            }
            catch (Exception)
            {
                // Rolls back only a transaction opened here, and ignores any error from the
                // rollback itself.
                if (tran == null) try { t.Rollback(); } catch (Exception) { }
                return 0;
            }
        }
    }
}
