// Składowe Wspolne_RALSAZA do pracy z bazą SQL: zapytania, polecenia, liczniki id, teksty do SQL.
using System;
using System.Data;
using System.Data.SqlClient;
using System.Globalization;

namespace KorektyZbiorczeSGT_COM
{
    public partial class Wspolne_RALSAZA
    {
        public enum Daty2StrEnum
        {
            Dt2StrPolska,
            Dt2StrSQLCast
        }

        // Tworzy polecenie z transakcją, czasem i parametrami (pozycje Nothing pomija).
        private static SqlCommand NowePolecenie(SqlConnection conn, string sql, SqlTransaction tran, int timeout, SqlParameter[] parametry)
        {
            SqlCommand cmd = new SqlCommand(sql, conn, tran);
            cmd.CommandTimeout = timeout;
            if (parametry != null)
                foreach (SqlParameter p in parametry)
                    if (p != null) cmd.Parameters.Add(p);
            return cmd;
        }

        /// <summary>
        /// Wypełnia dt od nowa. Przy wykonaj = False nic nie robi i zwraca False (do łańcuchów wywołań).
        /// Błąd: okno blad tylko gdy podano opisBledu; wynik False.
        /// </summary>
        public static bool sql_Select(SqlConnection conn, bool wykonaj, DataTable dt, string sql, string opisBledu = null,
            SqlTransaction tran = null, int timeout = 30, SqlParameter[] parametry = null)
        {
            if (!wykonaj) return false;
            SqlCommand cmd = NowePolecenie(conn, sql, tran, timeout, parametry);
            try
            {
                using (SqlDataAdapter da = new SqlDataAdapter(cmd))
                {
                    dt.Clear();
                    da.Fill(dt);
                }
                return true;
            }
            catch (Exception ex)
            {
                if (opisBledu != null) blad(opisBledu, ex, conn);
                return false;
            }
            finally
            {
                cmd.Parameters.Clear(); // parametry wracają do wołającego
                cmd.Dispose();
            }
        }

        /// <summary>Wykonuje polecenie (lub wsad); błąd jak w sql_Select.</summary>
        public static bool sql_Exec(SqlConnection conn, bool wykonaj, string sql, string opisBledu = null,
            SqlTransaction tran = null, SqlParameter[] parametry = null, int timeout = 30)
        {
            if (!wykonaj) return false;
            SqlCommand cmd = NowePolecenie(conn, sql, tran, timeout, parametry);
            try
            {
                cmd.ExecuteNonQuery();
                return true;
            }
            catch (Exception ex)
            {
                if (opisBledu != null) blad(opisBledu, ex, conn);
                return false;
            }
            finally
            {
                cmd.Parameters.Clear();
                cmd.Dispose();
            }
        }

        /// <summary>Każdy niepusty element osobno (CREATE VIEW musi stać sam); staje na pierwszym błędzie.</summary>
        public static bool sql_Exec(SqlConnection conn, bool wykonaj, string[] sql, string opisBledu = null,
            SqlTransaction tran = null, SqlParameter[] parametry = null, int timeout = 30)
        {
            if (!wykonaj || sql == null) return false;
            foreach (string s in sql)
                if (!string.IsNullOrWhiteSpace(s) && !sql_Exec(conn, true, s, opisBledu, tran, parametry, timeout))
                    return false;
            return true;
        }

        /// <summary>Wartość kolumny z pierwszego wiersza; False gdy błąd, brak wiersza lub NULL.</summary>
        public static bool sql_Select_Value(SqlConnection conn, bool wykonaj, ref object wartosc, string sql, string kolumna)
        {
            DataTable dt = new DataTable();
            if (!sql_Select(conn, wykonaj, dt, sql) || dt.Rows.Count == 0 || dt.Rows[0][kolumna] == DBNull.Value)
                return false;
            wartosc = dt.Rows[0][kolumna];
            return true;
        }

        /// <summary>
        /// Rezerwuje ile nowych id tabeli w ins_ident; zwraca pierwsze (-1 przy błędzie).
        /// Brakujący licznik zakłada od MAX pierwszej kolumny (id) tabeli.
        /// </summary>
        public static int tbl_insIdent_max_id(SqlConnection conn, string tabela, int ile, SqlTransaction tran)
        {
            try
            {
                SqlParameter[] par = { new SqlParameter("@t", tabela), new SqlParameter("@ile", ile) };
                using (SqlCommand cmd = NowePolecenie(conn, "UPDATE dbo.ins_ident SET ido_Wartosc=ido_Wartosc+@ile WHERE ido_Nazwa=@t", tran, 30, par))
                {
                    if (cmd.ExecuteNonQuery() == 0)
                    {
                        string nazwa = "dbo.[" + tabela.Replace("]", "]]") + "]";
                        string kolumnaId;
                        cmd.CommandText = "SELECT * FROM " + nazwa + " WHERE 1=0";
                        using (SqlDataReader r = cmd.ExecuteReader())
                            kolumnaId = r.GetName(0);
                        cmd.CommandText = "SELECT ISNULL(MAX([" + kolumnaId + "]),0) FROM " + nazwa;
                        int max = Convert.ToInt32(cmd.ExecuteScalar());
                        cmd.Parameters.Add(new SqlParameter("@max", max));
                        cmd.CommandText = "INSERT INTO dbo.ins_ident (ido_Nazwa, ido_Wartosc) VALUES (@t, @max+@ile)";
                        cmd.ExecuteNonQuery();
                    }
                    cmd.CommandText = "SELECT ido_Wartosc FROM dbo.ins_ident WHERE ido_Nazwa=@t";
                    int wynik = Convert.ToInt32(cmd.ExecuteScalar()) - ile + 1;
                    cmd.Parameters.Clear();
                    return wynik;
                }
            }
            catch (Exception)
            {
                return -1;
            }
        }

        /// <summary>Podwaja apostrofy (tekst do wnętrza literału SQL).</summary>
        public static string str2sql(string s)
        {
            return (s ?? "").Replace("'", "''");
        }

        /// <summary>Literał SQL w apostrofach; unicode dodaje przedrostek N.</summary>
        public static string str2sqlQuot(string s, bool unicode)
        {
            return (unicode ? "N'" : "'") + str2sql(s) + "'";
        }

        /// <summary>Data po polsku (z godziną, gdy nie jest północ) albo CAST do datetime dla SQL.</summary>
        public static string dt2str(DateTime d, Daty2StrEnum typ)
        {
            if (typ == Daty2StrEnum.Dt2StrSQLCast)
                return "CAST ('" + d.ToString("yyyy-MM-ddTHH:mm:ss", CultureInfo.InvariantCulture) + "' as datetime)";
            return d.ToString(d.TimeOfDay == TimeSpan.Zero ? "dd.MM.yyyy" : "dd.MM.yyyy HH:mm:ss", CultureInfo.InvariantCulture);
        }
    }
}
