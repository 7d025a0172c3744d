// Składowe Wspolne_RALSAZA: dane połączenia z bazą GT, opis błędu, połączenie, sesja GT, NIP firmy.
using System;
using System.Data;
using System.Data.SqlClient;
using System.Windows.Forms;

namespace KorektyZbiorczeSGT_COM
{
    public partial class Wspolne_RALSAZA
    {
        /// <summary>Dane połączenia z bazą i zalogowanego użytkownika GT (wypełniane w miejscu).</summary>
        public class StructBazaSQL_NonCOM
        {
            /// <summary>
            /// UstawSQL builds a connection from server, database, login and password only while
            /// this field is null. Once it is set, changing those four fields has no effect on the
            /// existing connection.
            /// </summary>
            public SqlConnection SqlConn;
            public string server = "";
            public string database = "";
            public string login = "";       // login SQL
            public string password = "";    // hasło SQL
            public int GTUserId;
            public string GTUserNazwiskoImie = "";
            public string GTUserHaslo = "";
            public int GTMagazynId;
            /// <summary>
            /// UstawSQL fills this from pd_Wersja in the first pd_Podmiot row by pd_Id.
            /// </summary>
            public int GTWersja;            // np. 5700 = 1.57
            /// <summary>
            /// Set by UstawSQL only when pd_Produkt equals "Navireo" exactly. The comparison is
            /// ordinal and case-sensitive, so any other text gives false.
            /// </summary>
            public bool Navireo;
        }

        /// <summary>
        /// SetInsertGT_pd_Sesja writes the numeric value of this enum into ses_Aplikacja.
        /// </summary>
        public enum pdSesjaApplicationId
        {
            Subiekt = 1
        }

        /// <summary>Opis, komunikat wyjątku i (gdy pokaz_sql) serwer i baza połączenia / db.</summary>
        public static string blad_opis(string opis, Exception ex, SqlConnection mycon, string db, bool pokaz_sql)
        {
            // A null opis becomes an empty string, so the result is never null.
            string wynik = opis ?? "";
            if (ex != null)
                wynik += NewLine(2) + ex.Message;
            // The server and database block is added only when pokaz_sql is set and there is
            // something to name. For example, with mycon null and db "X" the text ends with a
            // blank line and "Baza: X", with no server line.
            if (pokaz_sql && (mycon != null || !string.IsNullOrEmpty(db)))
            {
                wynik += NewLine(2);
                if (mycon != null) wynik += "Serwer: " + mycon.DataSource + NewLine(1);
                // A non-empty db wins over the connection's own database. The guard above ensures
                // that mycon is not null whenever db is empty.
                wynik += "Baza: " + (string.IsNullOrEmpty(db) && mycon != null ? mycon.Database : db);
            }
            return wynik;
        }

        /// <summary>Otwiera Myconn.SqlConn (tworzy z danych Myconn, gdy brak) i czyta wersję GT oraz produkt z pd_Podmiot.</summary>
        public static bool UstawSQL(StructBazaSQL_NonCOM Myconn, string RegProj, Form form)
        {
            try
            {
                if (Myconn.SqlConn == null)
                {
                    SqlConnectionStringBuilder csb = new SqlConnectionStringBuilder();
                    csb.DataSource = Myconn.server;
                    csb.InitialCatalog = Myconn.database;
                    csb.UserID = Myconn.login;
                    csb.Password = Myconn.password;
                    Myconn.SqlConn = new SqlConnection(csb.ConnectionString);
                }
                // An already open connection is reused as it is, so repeated calls do not reopen
                // it.
                if (Myconn.SqlConn.State != ConnectionState.Open)
                    Myconn.SqlConn.Open();
                DataTable dt = new DataTable();
                // The error text makes sql_Select show its own message on a query failure. An
                // empty pd_Podmiot also gives false, but with no message.
                if (!sql_Select(Myconn.SqlConn, true, dt, "SELECT TOP 1 pd_Wersja, pd_Produkt FROM dbo.pd_Podmiot ORDER BY pd_Id", "Błąd odczytu wersji Subiekta GT") || dt.Rows.Count == 0)
                    return false;
                // A NULL pd_Wersja makes Convert throw. The catch below then reports it as a
                // connection error.
                Myconn.GTWersja = Convert.ToInt32(dt.Rows[0]["pd_Wersja"]);
                Myconn.Navireo = Convert.ToString(dt.Rows[0]["pd_Produkt"]) == "Navireo";
                return true;
            }
            catch (Exception ex)
            {
                // This catch covers building the connection, opening it and converting the values.
                // The message includes the connection and the database name.
                blad("Błąd połączenia z bazą danych", ex, Myconn.SqlConn, Myconn.database);
                return false;
            }
        }

        public static void ZamknijSQL(SqlConnection conn)
        {
            try
            {
                // Closing is skipped for a null or already closed connection, and any exception is
                // swallowed, so this can be called freely during cleanup.
                if (conn != null && conn.State != ConnectionState.Closed) conn.Close();
            }
            catch (Exception) { }
        }

        /// <summary>Czy NIP firmy (adres typu 7) ma te same cyfry co nip.</summary>
        public static bool SprawdzNip(SqlConnection conn, string nip, bool pokazBlad, SqlTransaction tran)
        {
            DataTable dt = new DataTable();
            // With pokazBlad false the error text is null, so a failed query silently gives false.
            // Several company addresses may come back, and a match on any one of them is enough.
            if (!sql_Select(conn, true, dt, "SELECT adr_NIP FROM dbo.adr__Ewid WHERE adr_TypAdresu=7", pokazBlad ? "Błąd odczytu NIP firmy" : null, tran))
                return false;
            string cyfry = TylkoCyfry(nip);
            foreach (DataRow r in dt.Rows)
                if (cyfry.Length > 0 && TylkoCyfry(Convert.ToString(r["adr_NIP"])) == cyfry) return true;
            return false;
        }

        private static string TylkoCyfry(string s)
        {
            string wynik = "";
            foreach (char c in s ?? "")
                if (c >= '0' && c <= '9') wynik += c;
            return wynik;
        }

        /// <summary>Rejestruje sesję programu w pd_Sesja.</summary>
        public static bool SetInsertGT_pd_Sesja(int uzytkownikId, pdSesjaApplicationId aplikacja, SqlConnection conn)
        {
            // Reserves a single new id in the ins_ident counter; -1 means the reservation failed.
            int id = tbl_insIdent_max_id(conn, "pd_Sesja", 1, null);
            if (id <= 0) return false;
            string host = Environment.MachineName;
            SqlParameter[] par =
            {
                new SqlParameter("@id", id), new SqlParameter("@uz", uzytkownikId), new SqlParameter("@apl", (int)aplikacja),
                new SqlParameter("@host", host.Length > 50 ? host.Substring(0, 50) : host)
            };
            // ses_Start comes from the server clock through GETDATE(). No error text is passed, so
            // a failed insert only returns false.
            return sql_Exec(conn, true, "INSERT INTO dbo.pd_Sesja (ses_Id, ses_UzytkownikId, ses_Aplikacja, ses_Start, ses_Host) VALUES (@id, @uz, @apl, GETDATE(), @host)", null, null, par);
        }
    }
}
