/*
 * Checks the Wspolne_RALSAZA helpers: NewLine repeats Environment.NewLine n times, blad returns
 * empty text for a null description, and a description starting with a tilde keeps the exception
 * message but drops the server and database names taken from the connection.
 */
using System;
using System.Data.SqlClient;
using System.Windows.Forms;
using KorektyZbiorczeSGT_COM;
using Xunit;

public class WspolneTests
{
    [Fact]
    public void BladBezOpisuINewLine()
    {
        Assert.Equal("", Wspolne_RALSAZA.blad(null));
        Assert.Equal(Environment.NewLine + Environment.NewLine + Environment.NewLine, Wspolne_RALSAZA.NewLine(3));
        Assert.Equal("", Wspolne_RALSAZA.NewLine(0));
    }

    // blad pokazuje okno modalne: zegar w tym samym wątku zamyka je w jego pętli komunikatów
    // (gdyby okna nie było na liście, po 5 s wysyła Escape).
    static string BladZamknij(string opis, SqlConnection conn)
    {
        int ileOkien = 0, ileTykniec = 0;
        using (var zegar = new Timer { Interval = 200 })
        {
            zegar.Tick += (s, e) =>
            {
                // Each tick closes at most the first open form and counts it, so the assertion
                // below can confirm that blad really showed a window.
                foreach (Form f in Application.OpenForms) { ileOkien++; f.Close(); return; }
                if (++ileTykniec > 25) SendKeys.Send("{ESC}");
            };
            zegar.Start();
            string wynik = Wspolne_RALSAZA.blad(opis, new Exception("komunikat"), conn);
            Assert.True(ileOkien > 0);
            return wynik;
        }
    }

    [Fact]
    public void TyldaUkrywaDaneBazy()
    {
        var conn = new SqlConnection("Data Source=serwerX;Initial Catalog=bazaY;User ID=sa;Password=x");
        string z = BladZamknij("Opis", conn), bez = BladZamknij("~Opis", conn);
        Assert.StartsWith("Opis", z);
        Assert.Contains("komunikat", z);
        Assert.Contains("serwerX", z);
        Assert.Contains("bazaY", z);
        // The tilde itself is removed, since "~Opis" still gives text beginning with "Opis".
        Assert.StartsWith("Opis", bez);
        Assert.Contains("komunikat", bez);
        Assert.DoesNotContain("serwerX", bez);
        Assert.DoesNotContain("bazaY", bez);
    }
}
