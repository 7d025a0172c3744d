/*
 * xUnit tests that call the shared database helpers on a live gt_firma database and check their
 * return values and the rows they leave behind. Each test gets a fresh open connection from
 * Polacz. Tests that change data do it inside a transaction and roll it back at the end. If an
 * assertion fails first, the using block disposes the transaction, and SqlTransaction rolls back
 * on disposal when nothing was committed.
 */
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using Xunit;
using W = KorektyZbiorczeSGT_COM.Wspolne_RALSAZA;

// Na żywej bazie gt_firma (stubs/SqlServer/start.sh); zmiany w transakcji wycofywanej na końcu.
public class BazaTests
{
    static SqlConnection Polacz()
    {
        // Each test opens its own connection here, so a test fails at Open, rather than being
        // skipped, when no server is listening.
        var c = new SqlConnection("Data Source=127.0.0.1,1433;Initial Catalog=gt_firma;User ID=sa;Password=Sa_12345");
        c.Open();
        return c;
    }

    [Fact]
    public void SelectIExec()
    {
        using (var c = Polacz())
        {
            var dt = new DataTable(); // wykonaj = False: nic nie wykonane (łańcuch wywołań)
            Assert.False(W.sql_Select(c, false, dt, "SELECT 1 as A"));
            // The same DataTable is filled later in this test, so an empty column set here shows
            // the call added nothing.
            Assert.Empty(dt.Columns);
            // A missing table is expected to come back as false rather than as an exception
            // escaping the helper.
            Assert.False(W.sql_Select(c, true, dt, "SELECT nic FROM dbo.nie_ma_tabeli"));
            Assert.False(W.sql_Exec(c, true, "UPDATE dbo.nie_ma_tabeli SET nic=1"));
            object v = null;
            Assert.True(W.sql_Select_Value(c, true, ref v, "SELECT CAST (5 as int) as OK", "OK"));
            // Assert.Equal compares as object here, so a boxed long or decimal 5 would not match
            // the int 5; that is why the query casts to int.
            Assert.Equal(5, v);

            using (var tran = c.BeginTransaction())
            {
                // The null and empty entries are expected to be tolerated, since the call must
                // still return true. Dropping the view first lets the test be rerun.
                string[] s =
                {
                    "if exists (select * from sysobjects where id = object_id('dbo.test_widok') and xtype = 'V') drop view dbo.test_widok",
                    "CREATE VIEW dbo.test_widok AS SELECT pd_Id, pd_Wersja FROM dbo.pd_Podmiot", null, ""
                };
                Assert.True(W.sql_Exec(c, true, s, null, tran));
                Assert.True(W.sql_Select(c, true, dt, "SELECT pd_Wersja FROM dbo.test_widok", null, tran));
                // This assumes dbo.pd_Podmiot holds exactly one row in this database.
                Assert.Single(dt.Rows);
                tran.Rollback();
            }
        }
    }

    [Fact]
    public void NoweIdKolejne()
    {
        using (var c = Polacz())
        using (var tran = c.BeginTransaction())
        {
            var dt = new DataTable();
            W.sql_Select(c, true, dt, "SELECT ido_Wartosc FROM dbo.ins_ident WHERE ido_Nazwa='pw_Dane'", null, tran);
            // The (int) cast throws if the column does not come back as int.
            int ostatnie = (int)dt.Rows[0][0];
            // Worked example: if ostatnie is 100, a must be 101 and b must be 103. Asking for 2
            // ids moves the counter past 101 and 102.
            int a = W.tbl_insIdent_max_id(c, "pw_Dane", 2, tran), b = W.tbl_insIdent_max_id(c, "pw_Dane", 1, tran);
            Assert.Equal(ostatnie + 1, a);
            Assert.Equal(a + 2, b);
            // brak licznika: zakładany od MAX(mag_Id)
            W.sql_Exec(c, true, "DELETE FROM dbo.ins_ident WHERE ido_Nazwa='sl_Magazyn'", null, tran);
            var dtMax = new DataTable();
            W.sql_Select(c, true, dtMax, "SELECT MAX(mag_Id) as M FROM dbo.sl_Magazyn", null, tran);
            // The (int) cast needs sl_Magazyn to have at least one row, because MAX over an empty
            // table gives DBNull.
            Assert.Equal((int)dtMax.Rows[0][0] + 1, W.tbl_insIdent_max_id(c, "sl_Magazyn", 1, tran));
            tran.Rollback();
        }
    }

    [Fact]
    public void NipTylkoCyfry()
    {
        using (var c = Polacz())
        {
            // Dashes are expected to make no difference to the result, while changing only the
            // last digit flips it to false.
            Assert.True(W.SprawdzNip(c, "526-10-00-011", false, null));
            Assert.True(W.SprawdzNip(c, "5261000011", false, null));
            Assert.False(W.SprawdzNip(c, "526-10-00-012", false, null));
            Assert.False(W.SprawdzNip(c, "111-11-11-111", false, null));
        }
    }

    [Fact]
    public void PolaWlasne()
    {
        using (var c = Polacz())
        using (var tran = c.BeginTransaction())
        {
            int std = W.ZalozPoleWlasne(c, W.PolaWlasneTypEnum.StandardoweKontrahenci, "Test std", "Kontrahenta", new[] { -12 }, false, false, true, 0, -1, "", tran);
            int kw = W.ZalozPoleWlasne(c, W.PolaWlasneTypEnum.Kwota, "Test kwota", "Kontrahenta", new[] { -12 }, false, false, true, 3, -1, "", tran);
            Assert.True(std > 0 && kw > 0);
            Assert.True(W.CzyIstniejePoleWlase(c, W.PolaWlasneTypEnum.Kwota, "Test kwota", new[] { -12 }, tran));
            Assert.False(W.CzyIstniejePoleWlase(c, W.PolaWlasneTypEnum.Kwota, "Test kwota", new[] { -2 }, tran));

            var lista = W.ListaPolPolWlasnych(c, W.PolaWlasneTypEnum.StandardoweKontrahenci, W.PolaWlasneTypEnum.Kwota, -12, "brak", tran);
            // The first entry is expected to be a placeholder with id -10000, named by the last
            // string argument.
            Assert.Equal(-10000, lista[0].IDPola);
            Assert.Equal("brak", lista[0].NazwaPola);
            Assert.StartsWith("kh_Pole", lista.Single(p => p.IDPola == std).PoleSQL);
            // Fields of the Kwota kind are expected in the list under their negated id, while the
            // standard field keeps its positive one.
            Assert.StartsWith("pwd_Kwota", lista.Single(p => p.IDPola == -kw).PoleSQL);
            tran.Rollback();
        }
    }
}
