/*
 * Shared helpers for user messages: blad builds error text through blad_opis and shows it in a
 * critical message box, info shows an informational box, and NewLine repeats the environment line
 * break.
 */
using System;
using System.Data.SqlClient;
using Microsoft.VisualBasic;
namespace KorektyZbiorczeSGT_COM
{
    public partial class Wspolne_RALSAZA
    {
        public static short[] relacja_dok_typ_fl_grupy = new short[] { -1, 10, 4, 10, 4, 11, 5, -1, -1, 12, 13, 12, 13, 12, 7, 9, 8, -1, -1, -1, -1, 6 };
        public Wspolne_RALSAZA() { }
        public static string blad(string opis_par,
  Exception ex = null,
  SqlConnection mycon = null,
  string db = null)
        {
            string komunikat = "";
            bool pokaz_sql = true;
            if (opis_par != null)
            {
                // A leading "~" on a longer text is stripped and turns off SQL details, so "~Brak"
                // is shown as "Brak"; a lone "~" is kept and SQL details stay on.
                if (opis_par.Length > 1 & Strings.Left(opis_par, 1) == "~")
                {
                    opis_par = opis_par.Substring(1);
                    pokaz_sql = false;
                }
                komunikat = blad_opis(opis_par, ex, mycon, db, pokaz_sql);
                Interaction.MsgBox(komunikat, MsgBoxStyle.Critical, "Eksport Dokumentów w formacie XML dla Fabrikam".Replace("_", " ").Trim());
            }
            // With a null opis_par nothing is shown and an empty string is returned.
            return komunikat;
        }
        public static void info(string opis_par)
        {
            Interaction.MsgBox(opis_par, MsgBoxStyle.Information, "Eksport Dokumentów w formacie XML dla Fabrikam".Replace("_", " ").Trim());
        }
        public static string NewLine(int IleRazy = 1)
        {
            string result = "";
            // A zero or negative count gives an empty string.
            for (int i = 0; i < IleRazy; i++)
                result = result + System.Environment.NewLine;
            return result;
        }
    }
}
