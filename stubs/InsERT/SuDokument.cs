// Stand-in for Subiekt GT's automation layer (Sfera) for this project's tests and tries; it writes through the same database.
using System;
using System.Collections.Generic;
using System.Data.SqlClient;

namespace InsERT
{
    /// <summary>
    /// Imitates a sales-invoice correction document by building it in memory and writing it
    /// straight into dok__Dokument, dok_Pozycja and dok_OznaczeniaJpkVat. SuPozycje.Dodaj looks up
    /// the item's tw_Rodzaj and throws for an unknown id. Each SuPozycjaKorekty resolves its VAT
    /// rates by vat_Id when given an int, short or long, and by symbol otherwise; the
    /// after-correction rate falls back to VatId. Each item keeps only the rounded
    /// after-minus-before difference: quantity 2 raised to 3 at 10.00 net, 23% and no discount
    /// gives net 30.00 - 20.00 = 10.00 and VAT 6.90 - 4.60 = 2.30. Zapisz does nothing once
    /// Identyfikator is set and refuses an empty item list. Otherwise it recalculates, then in one
    /// transaction takes a new dok_Id and numbers the document as the next dok_Nr of type 14 within
    /// the issue year. It inserts the items under consecutive ids reserved in one call and stores
    /// each set JPK flag as 1 in the column KolumnaJpk derives from the enum name.
    /// </summary>
    public enum OznaczenieJpkVatEnum
    {
        gtaOznaczJpkVatSW, gtaOznaczJpkVatEE, gtaOznaczJpkVatTP, gtaOznaczJpkVatTT_WNT, gtaOznaczJpkVatTT_D,
        gtaOznaczJpkVatMR_T, gtaOznaczJpkVatMR_UZ, gtaOznaczJpkVatI_42, gtaOznaczJpkVatI_63, gtaOznaczJpkVatB_SPV,
        gtaOznaczJpkVatB_SPV_DOSTAWA, gtaOznaczJpkVatB_MPV_PROWIZJA,
        gtaOznaczJpkVat01_NapojeAlk, gtaOznaczJpkVat02_Paliwa, gtaOznaczJpkVat03_OlejeOpal, gtaOznaczJpkVat04_Tyton,
        gtaOznaczJpkVat05_Odpady, gtaOznaczJpkVat06_UrzElektr, gtaOznaczJpkVat07_Pojazdy, gtaOznaczJpkVat08_MetSzla,
        gtaOznaczJpkVat09_Leki, gtaOznaczJpkVat10_Budynki, gtaOznaczJpkVat11_UslPrzenoUprGaz, gtaOznaczJpkVat12_UslNiemat,
        gtaOznaczJpkVat13_UslTransIMag
    }

    public class SuDokumentyManager
    {
        private readonly Sfera _sfera;
        internal SuDokumentyManager(Sfera sfera) { _sfera = sfera; }

        /// <summary>Nowa korekta faktury sprzedaży (KFS, dok_Typ 14) w bieżącym magazynie.</summary>
        public SuDokument DodajKFSn()
        {
            return new SuDokument(_sfera);
        }
    }

    /// <summary>Korekta faktury sprzedaży; zapisywana dopiero przez Zapisz (albo Wyswietl).</summary>
    public class SuDokument
    {
        internal const int TypKFS = 14;
        private readonly Sfera _sfera;
        private readonly int _magazynId;
        private readonly HashSet<OznaczenieJpkVatEnum> _oznaczeniaJpk = new HashSet<OznaczenieJpkVatEnum>();

        internal SuDokument(Sfera sfera)
        {
            _sfera = sfera;
            _magazynId = sfera.MagazynId;
            Pozycje = new SuPozycje(this);
        }

        public DateTime DataWystawienia { get; set; } = DateTime.Today;
        public DateTime DoDokumentuDataWystawienia { get; set; } = DateTime.Today;
        public string DoDokumentuNumerPelny { get; set; } = "";
        public int KontrahentId { get; set; }
        public int OdbiorcaId { get; set; }
        public string WalutaSymbol { get; set; } = "PLN";
        public decimal WalutaKurs { get; private set; } = 1m;
        public string Uwagi { get; set; } = "";
        public bool PodzielonaPlatnosc { get; set; }
        public object Identyfikator { get; private set; } = DBNull.Value;
        public object NumerPelny { get; private set; } = DBNull.Value;
        public SuPozycje Pozycje { get; private set; }
        public decimal WartoscNetto { get; private set; }
        public decimal WartoscVat { get; private set; }
        public decimal WartoscBrutto { get; private set; }

        internal Sfera Sfera { get { return _sfera; } }

        /// <summary>Kurs waluty z tabeli kursów: ostatni z dnia wystawienia lub wcześniejszy; brak -> wyjątek.</summary>
        public void PobierzKursWalutyWgParametrow()
        {
            if (string.Equals(WalutaSymbol, "PLN", StringComparison.OrdinalIgnoreCase)) { WalutaKurs = 1m; return; }
            object kurs = _sfera.Skalar("SELECT TOP 1 wk_Kurs FROM dbo.sl_WalutaKurs WHERE wk_Symbol=@w AND wk_Data<=@d ORDER BY wk_Data DESC", null,
                "@w", WalutaSymbol, "@d", DataWystawienia);
            if (kurs == null || kurs is DBNull)
                throw new Exception("Brak kursu waluty " + WalutaSymbol + " na dzień " + DataWystawienia.ToString("yyyy-MM-dd"));
            WalutaKurs = Convert.ToDecimal(kurs);
        }

        public void UstawOznaczenieJpkVat(OznaczenieJpkVatEnum oznaczenie, bool wartosc)
        {
            if (wartosc) _oznaczeniaJpk.Add(oznaczenie); else _oznaczeniaJpk.Remove(oznaczenie);
        }

        /// <summary>Różnice netto (po korekcie minus przed), VAT ze stawek i sumy dokumentu.</summary>
        public void Przelicz()
        {
            decimal netto = 0, vat = 0;
            foreach (SuPozycjaKorekty p in Pozycje.Lista)
            {
                p.Przelicz();
                netto += p.WartoscNetto;
                vat += p.WartoscVat;
            }
            WartoscNetto = netto;
            WartoscVat = vat;
            WartoscBrutto = netto + vat;
        }

        /// <summary>Zapisuje dokument, pozycje i oznaczenia JPK w jednej transakcji; ustawia Identyfikator i NumerPelny.</summary>
        public void Zapisz()
        {
            if (!(Identyfikator is DBNull)) return;
            if (Pozycje.Lista.Count == 0) throw new Exception("Dokument nie zawiera pozycji");
            Przelicz();
            int rok = DataWystawienia.Year;
            using (SqlTransaction tran = _sfera.Polaczenie.BeginTransaction())
            {
                int id = _sfera.NoweId("dok__Dokument", "dok_Id", 1, tran);
                int nr = Convert.ToInt32(_sfera.Skalar("SELECT ISNULL(MAX(dok_Nr),0)+1 FROM dbo.dok__Dokument WHERE dok_Typ=@typ AND dok_DataWyst>=@od AND dok_DataWyst<@do", tran,
                    "@typ", TypKFS, "@od", new DateTime(rok, 1, 1), "@do", new DateTime(rok + 1, 1, 1)));
                string nrPelny = "KFS " + nr + "/" + rok;
                _sfera.Wykonaj("INSERT INTO dbo.dok__Dokument (dok_Id, dok_Typ, dok_Podtyp, dok_MagId, dok_Nr, dok_NrPelny, dok_DataWyst, dok_PlatnikId, dok_OdbiorcaId, " +
                    "dok_Waluta, dok_WalutaKurs, dok_WartNetto, dok_WartVat, dok_WartBrutto, dok_Uwagi, dok_Status, dok_MechanizmPodzielonejPlatnosci, dok_DoDokNrPelny, dok_DoDokDataWyst) " +
                    "VALUES (@id, @typ, 0, @mag, @nr, @nrp, @data, @platnik, @odbiorca, @wal, @kurs, @netto, @vat, @brutto, @uwagi, 0, @mpp, @dodok, @dodokdata)", tran,
                    "@id", id, "@typ", TypKFS, "@mag", _magazynId > 0 ? (object)_magazynId : DBNull.Value, "@nr", nr, "@nrp", nrPelny, "@data", DataWystawienia,
                    "@platnik", KontrahentId, "@odbiorca", OdbiorcaId > 0 ? OdbiorcaId : KontrahentId, "@wal", WalutaSymbol, "@kurs", WalutaKurs,
                    "@netto", WartoscNetto, "@vat", WartoscVat, "@brutto", WartoscBrutto, "@uwagi", Uwagi ?? "", "@mpp", PodzielonaPlatnosc,
                    "@dodok", DoDokumentuNumerPelny ?? "", "@dodokdata", DoDokumentuDataWystawienia);
                int obId = _sfera.NoweId("dok_Pozycja", "ob_Id", Pozycje.Lista.Count, tran);
                int lp = 0;
                foreach (SuPozycjaKorekty p in Pozycje.Lista)
                {
                    lp++;
                    _sfera.Wykonaj("INSERT INTO dbo.dok_Pozycja (ob_Id, ob_DokHanId, ob_Lp, ob_TowId, ob_TowRodzaj, ob_Opis, ob_Ilosc, ob_CenaNetto, ob_Rabat, ob_VatId, ob_VatProc, " +
                        "ob_WartNetto, ob_WartVat, ob_WartBrutto, ob_Znak, ob_PrzyczynaKorektyId) " +
                        "VALUES (@id, @dok, @lp, @tw, @rodzaj, @opis, @ilosc, @cena, @rabat, @vatid, @vatproc, @netto, @vat, @brutto, 1, @przyczyna)", tran,
                        "@id", obId++, "@dok", id, "@lp", lp, "@tw", p.TowarId, "@rodzaj", p.TowarRodzaj, "@opis", p.Opis ?? "",
                        "@ilosc", p.IloscJmPoKorekcie, "@cena", p.CenaNettoPrzedRabatemPoKorekcie, "@rabat", p.RabatProcentPoKorekcie,
                        "@vatid", p.StawkaIdPo, "@vatproc", p.StawkaProcPo, "@netto", p.WartoscNetto, "@vat", p.WartoscVat, "@brutto", p.WartoscBrutto,
                        "@przyczyna", p.PrzyczynaKorektyId > 0 ? (object)p.PrzyczynaKorektyId : DBNull.Value);
                }
                if (_oznaczeniaJpk.Count > 0)
                {
                    string kolumny = "doj_IdDokumentu", wartosci = "@id";
                    foreach (OznaczenieJpkVatEnum o in _oznaczeniaJpk)
                    {
                        kolumny += ", " + KolumnaJpk(o);
                        wartosci += ", 1";
                    }
                    _sfera.Wykonaj("INSERT INTO dbo.dok_OznaczeniaJpkVat (" + kolumny + ") VALUES (" + wartosci + ")", tran, "@id", id);
                }
                tran.Commit();
                Identyfikator = id;
                NumerPelny = nrPelny;
            }
        }

        /// <summary>Okno dokumentu Subiekta: tu bez okna, jak użytkownik, który je zatwierdza - zapis.</summary>
        public void Wyswietl()
        {
            Zapisz();
        }

        public void Zamknij() { }

        // gtaOznaczJpkVatTT_WNT -> doj_TT_WNT, gtaOznaczJpkVat01_NapojeAlk -> doj_GTU1
        private static string KolumnaJpk(OznaczenieJpkVatEnum o)
        {
            string s = o.ToString().Substring("gtaOznaczJpkVat".Length);
            return char.IsDigit(s[0]) ? "doj_GTU" + int.Parse(s.Substring(0, 2)) : "doj_" + s;
        }
    }

    public class SuPozycje
    {
        private readonly SuDokument _dok;
        internal readonly List<SuPozycjaKorekty> Lista = new List<SuPozycjaKorekty>();
        internal SuPozycje(SuDokument dok) { _dok = dok; }

        /// <summary>Dodaje pozycję korekty z towarem/usługą twId (musi istnieć w tw__Towar).</summary>
        public SuPozycjaKorekty Dodaj(int twId)
        {
            object rodzaj = _dok.Sfera.Skalar("SELECT tw_Rodzaj FROM dbo.tw__Towar WHERE tw_Id=@id", null, "@id", twId);
            if (rodzaj == null || rodzaj is DBNull) throw new Exception("Nie znaleziono towaru o identyfikatorze " + twId);
            var p = new SuPozycjaKorekty(_dok.Sfera, twId, Convert.ToInt32(rodzaj));
            Lista.Add(p);
            return p;
        }
    }

    /// <summary>Pozycja korekty: stan przed i po korekcie; wartości to różnica (po minus przed).</summary>
    public class SuPozycjaKorekty
    {
        private readonly Sfera _sfera;
        internal SuPozycjaKorekty(Sfera sfera, int twId, int rodzaj) { _sfera = sfera; TowarId = twId; TowarRodzaj = rodzaj; }

        internal int TowarId { get; private set; }
        internal int TowarRodzaj { get; private set; }
        public decimal IloscJm { get; set; }
        public decimal IloscJmPoKorekcie { get; set; }
        /// <summary>Stawka VAT: symbol (np. "23") albo vat_Id.</summary>
        public object VatId { get; set; }
        public object VatIdPoKorekcie { get; set; }
        public decimal CenaNettoPrzedRabatem { get; set; }
        public decimal CenaNettoPrzedRabatemPoKorekcie { get; set; }
        public decimal RabatProcent { get; set; }
        public decimal RabatProcentPoKorekcie { get; set; }
        public string Opis { get; set; }
        public int PrzyczynaKorektyId { get; set; }
        public decimal WartoscNetto { get; private set; }
        public decimal WartoscVat { get; private set; }
        public decimal WartoscBrutto { get; private set; }
        internal int StawkaIdPo { get; private set; }
        internal decimal StawkaProcPo { get; private set; }

        internal void Przelicz()
        {
            int idPrzed; decimal procPrzed; int idPo; decimal procPo;
            Stawka(VatId, out idPrzed, out procPrzed);
            Stawka(VatIdPoKorekcie ?? VatId, out idPo, out procPo);
            decimal nettoPrzed = Math.Round(IloscJm * CenaNettoPrzedRabatem * (1 - RabatProcent / 100m), 2, MidpointRounding.AwayFromZero);
            decimal nettoPo = Math.Round(IloscJmPoKorekcie * CenaNettoPrzedRabatemPoKorekcie * (1 - RabatProcentPoKorekcie / 100m), 2, MidpointRounding.AwayFromZero);
            decimal vatPrzed = Math.Round(nettoPrzed * procPrzed / 100m, 2, MidpointRounding.AwayFromZero);
            decimal vatPo = Math.Round(nettoPo * procPo / 100m, 2, MidpointRounding.AwayFromZero);
            StawkaIdPo = idPo;
            StawkaProcPo = procPo;
            WartoscNetto = nettoPo - nettoPrzed;
            WartoscVat = vatPo - vatPrzed;
            WartoscBrutto = WartoscNetto + WartoscVat;
        }

        private void Stawka(object vat, out int id, out decimal proc)
        {
            string sql = vat is int || vat is short || vat is long
                ? "SELECT vat_Id, vat_Stawka FROM dbo.sl_StawkaVAT WHERE vat_Id=@v"
                : "SELECT vat_Id, vat_Stawka FROM dbo.sl_StawkaVAT WHERE vat_Symbol=@v";
            using (SqlCommand cmd = _sfera.Polecenie(sql, null, "@v", vat is string ? ((string)vat).Trim() : vat))
            using (SqlDataReader r = cmd.ExecuteReader())
            {
                if (!r.Read()) throw new Exception("Nieznana stawka VAT: " + Convert.ToString(vat));
                id = Convert.ToInt32(r[0]);
                proc = Convert.ToDecimal(r[1]);
            }
        }
    }
}
