' Zadania 2 i 3: wyliczenie obrotów (wszyscy kontrahenci, jeden z pola wyszukiwania, filtr grup, dymek) i zaznaczanie
' wierszy z sumami pod siatką; zasady: waluty mieszane -> PLN i WalutaKonv, klucze wg odbiorcy, upust z pola własnego.
Imports System.Globalization

Public Class ObrotyTests
    Private Shared Pol As String

    ' Świeża baza: ALFA, BETA, GAMMA (adres z NIP), T1 (towar, grupa G1), T2 (usługa), usługa korekty (3), przyczyna,
    ' pole własne kontrahenta z upustem (pwd_Kwota01, IDPola -1) i ustawienia jak po konfiguracji; start programu.
    Private Shared Function Start(odp As Odpowiedzi) As Form1
        Pol = NowaBaza(odp.Baza)
        For Each k As String() In {"1|ALFA|Alfa Sp. z o.o.|111-222-33-44", "2|BETA|Beta S.A.|555-666-77-88", "3|GAMMA|Gamma Sp. j.|999-888-77-66"}.Select(Function(x) x.Split("|"c))
            Wartosc(Pol, "INSERT INTO dbo.kh__Kontrahent (kh_Id, kh_Symbol) VALUES (@p0, @p1)", CInt(k(0)), k(1))
            Wartosc(Pol, "INSERT INTO dbo.adr__Ewid (adr_Id, adr_IdObiektu, adr_TypAdresu, adr_Nazwa, adr_Adres, adr_Miejscowosc, adr_NIP) VALUES (@p0, @p1, 1, @p2, @p3, @p4, @p5)",
                    10 + CInt(k(0)), CInt(k(0)), k(2), "ul. Polna " & k(0), "Kraków", k(3))
        Next
        Wartosc(Pol, "INSERT INTO dbo.sl_GrupaTw (grt_Id, grt_Nazwa) VALUES (@p0, @p1)", 1, "G1")
        For Each t As Object() In {New Object() {1, "T1", 1, 1}, New Object() {2, "T2", 2, DBNull.Value}, New Object() {3, "USL", 2, DBNull.Value}}
            Wartosc(Pol, "INSERT INTO dbo.tw__Towar (tw_Id, tw_Symbol, tw_Nazwa, tw_Rodzaj, tw_IdGrupa) VALUES (@p0, @p1, @p1, @p2, @p3)", t)
        Next
        Wartosc(Pol, "INSERT INTO dbo.sl_PrzyczynaKorekty (pkr_Id, pkr_Nazwa) VALUES (@p0, @p1)", 1, "Rabat")
        Wartosc(Pol, "INSERT INTO dbo.pw_Pole (pwp_Id, pwp_TypObiektu, pwp_Pole, pwp_Nazwa, pwp_Rodzaj) VALUES (@p0, @p1, @p2, @p3, @p4)", 1, -12, "pwd_Kwota01", "Upust %", 2)
        Using c As New SqlConnection(Pol)
            c.Open()
            Dim konf As New Konfiguracja_RALSAZA(c, 1, Form1.ProgramNumer, Nothing) With {
                .VInt1 = 3, .VInt2 = 1, .VInt3 = 1, .VInt5 = -1, .VInt6 = -10000, .VInt7 = -1, .VInt8 = 139, .VMoney1 = -1, .VMoney2 = -1, .VMoney3 = -1, .VMoney4 = -1,
                .VBool5 = True, .VBool9 = True, .VStr1 = "-1", .VStrL8 = "-1", .VStrL9 = Konfiguracja_RALSAZA.ZakodujParametry({"", ""}), .VStrL10 = Konfiguracja_RALSAZA.ZakodujParametry({"", ""})}
            Assert.True(konf.WriteConfig(c, Nothing))
        End Using
        Dim fm As Form1 = StartProgramu(odp)
        Assert.True(PrgInit, String.Join(" | ", odp.Okna))
        Return fm
    End Function

    ' Faktura sprzedaży (dok_Typ 2) z jedną pozycją; netto w PLN, data: dziś - id dni.
    Private Shared Sub Faktura(id As Integer, platnik As Integer, odbiorca As Integer, towar As Integer, netto As Decimal, Optional waluta As String = "PLN", Optional kurs As Decimal = 1)
        Dim vat As Decimal = If(towar = 1, 23, 8)
        Wartosc(Pol, "INSERT INTO dbo.dok__Dokument (dok_Id, dok_Typ, dok_Podtyp, dok_Nr, dok_NrPelny, dok_DataWyst, dok_PlatnikId, dok_OdbiorcaId, dok_MagId, dok_Status, dok_Waluta, dok_WalutaKurs) " &
                "VALUES (@p0, 2, 0, @p0, @p1, @p2, @p3, @p4, 1, 1, @p5, @p6)", id, "FS " & id & "/2026", Date.Today.AddDays(-id), platnik, odbiorca, waluta, kurs)
        Wartosc(Pol, "INSERT INTO dbo.dok_Pozycja (ob_Id, ob_DokHanId, ob_TowId, ob_TowRodzaj, ob_Znak, ob_Ilosc, ob_WartNetto, ob_WartVat, ob_WartBrutto, ob_VatId, ob_VatProc) " &
                "VALUES (@p0, @p0, @p1, @p2, 1, 1, @p3, @p4, @p5, @p6, @p7)", id, towar, If(towar = 1, 1, 2), netto, netto * vat / 100, netto * (1 + vat / 100), If(towar = 1, 1, 2), vat)
    End Sub

    ' ALFA: 1000 (T1, 23 %) i 200 (T2, 8 %) na dwóch fakturach; BETA: 500 (T1, 23 %).
    Private Shared Sub FakturyPrzykladu()
        Faktura(1, 1, 1, 1, 1000) : Faktura(2, 1, 1, 2, 200) : Faktura(3, 2, 2, 1, 500)
    End Sub

    ' Korekta dla wielu kontrahentów, stawka 5 %, Wylicz.
    Private Shared Sub Wylicz(fm As Form1)
        CType(Pole(fm, "rb_KFSWieleKh"), RadioButton).Checked = True
        CType(Pole(fm, "tx_prc"), TextBox).Text = "5"
        CType(Pole(fm, "bt_Wylicz"), Button).PerformClick()
    End Sub

    ' Wiersze wyliczenia: "symbol/dokument idO netto brutto rabat waluta WalutaKonv".
    Private Shared Function Wiersze() As String
        Dim l As Func(Of Object, String) = Function(v) CDec(v).ToString("0.00", CultureInfo.InvariantCulture)
        Return String.Join("; ", Form1.DTVObroty.Rows.Cast(Of DataRow)().Select(Function(r) If(r("Dokum").ToString <> "", r("Dokum"), r("Symbol")) & " " & r("idO") & " " &
                                 l(r("WartN")) & " " & l(r("WartB")) & " " & l(r("WartR")) & " " & r("Waluta") & " " & r("WalutaKonv")))
    End Function

    ' Sumy zaznaczonych pod siatką.
    Private Shared Function Sumy(fm As Form1) As String
        Return CType(Pole(fm, "lb_SumaWart"), Label).Text.Split(" "c).Last() & " " & CType(Pole(fm, "lb_SumaRabat"), Label).Text.Split(" "c).Last()
    End Function

    Private Shared Function Dymek(fm As Form) As String
        Return CType(Pole(Pole(fm, "ToolTip1"), "tooltip_window"), Control).Text
    End Function

    <Fact>
    Public Sub WyliczenieWszystkichIJednego()
        Using odp As New Odpowiedzi With {.Baza = "test_obroty"}
            Dim fm As Form1 = Start(odp)
            FakturyPrzykladu()
            Wylicz(fm)
            Assert.Equal("ALFA -20 1200.00 1446.00 60.00 PLN False; BETA -20 500.00 615.00 25.00 PLN False", Wiersze())
            Assert.Equal("1700,00 85,00", Sumy(fm))

            ' Grupa towarów: bez wybranej grupy dymek; G1 "w grupie" i "nie w grupie".
            CType(Pole(fm, "ch_Tw_Grupa_Wersja"), CheckBox).Checked = True
            CType(Pole(fm, "bt_Wylicz"), Button).PerformClick()
            Assert.Equal("Wybierz grupy", Dymek(fm))
            Assert.True(CType(Pole(fm, "opc_GrupaTw"), Wybor_Opcji).ZaznaczID("1"))
            CType(Pole(fm, "bt_Wylicz"), Button).PerformClick()
            Assert.Equal("ALFA -20 1000.00 1230.00 50.00 PLN False; BETA -20 500.00 615.00 25.00 PLN False", Wiersze())
            CType(Pole(fm, "cmbD_GrupaTw"), ComboMenuBox).WybierzOpcjeID(2)
            CType(Pole(fm, "bt_Wylicz"), Button).PerformClick()
            Assert.Equal("ALFA -20 200.00 216.00 10.00 PLN False", Wiersze())
            CType(Pole(fm, "ch_Tw_Grupa_Wersja"), CheckBox).Checked = False

            ' Jeden kontrahent: "ALF" w polu wyszukiwania i Enter; adres z NIP, potem jego dokumenty.
            CType(Pole(fm, "rb_KFSPoj"), RadioButton).Checked = True
            CType(Pole(fm, "tx_GTnazwa"), TextBox).Text = "ALF"
            Wywolaj(Pole(fm, "GTIns"), "Zatwierdz")
            Assert.Equal("ul. Polna 1 Kraków NIP: 111-222-33-44", CType(Pole(fm, "tx_Adres"), TextBox).Text)
            Assert.Equal("FS 2/2026 -20 200.00 216.00 10.00 PLN False; FS 1/2026 -20 1000.00 1230.00 50.00 PLN False", Wiersze())
        End Using
        ZamknijProgram()
    End Sub

    <Fact>
    Public Sub ZaznaczanieWierszy()
        Using odp As New Odpowiedzi With {.Baza = "test_zaznacz"}
            Dim fm As Form1 = Start(odp)
            FakturyPrzykladu()
            Wylicz(fm)
            Dim dgv As DataGridView = Pole(fm, "dgv_dok")
            ' Klik w kolumnę zaznaczenia (BETA) komunikatami myszy okna siatki, jak od użytkownika: wybiera wiersz i odznacza.
            Dim r As Rectangle = dgv.GetCellDisplayRectangle(dgv.Columns("Zaznacz").Index, 1, False)
            For Each k As Integer In {&H201, &H202} ' WM_LBUTTONDOWN, WM_LBUTTONUP
                Wywolaj(dgv, "WndProc", Message.Create(dgv.Handle, k, New IntPtr(1), New IntPtr((r.Y + r.Height \ 2) << 16 Or (r.X + r.Width \ 2))))
            Next
            Assert.Equal("1200,00 60,00", Sumy(fm))
            CType(Pole(fm, "OdwrocZaznacznieToolStripMenuItem"), ToolStripMenuItem).PerformClick()
            Assert.Equal("500,00 25,00", Sumy(fm))
            Wywolaj(fm, "dgv_dok_DblClick", dgv, New DataGridViewCellMouseEventArgs(3, 1, 5, 5, New MouseEventArgs(MouseButtons.Left, 2, 5, 5, 0)))
            Assert.Equal("0,00 0,00", Sumy(fm))
            Wywolaj(fm, "dgv_dok_KeyDown", dgv, New KeyEventArgs(Keys.Space))
            Assert.Equal("500,00 25,00", Sumy(fm))
            CType(Pole(fm, "ZaznaczWszystkieToolStripMenuItem"), ToolStripMenuItem).PerformClick()
            Assert.Equal("1700,00 85,00", Sumy(fm))
            CType(Pole(fm, "OdznaczWszystkieToolStripMenuItem"), ToolStripMenuItem).PerformClick()
            Assert.Equal("0,00 0,00", Sumy(fm))
        End Using
        ZamknijProgram()
    End Sub

    ' ALFA w EUR (ten wiersz pierwszy) i w PLN: wiersz w PLN (sumy PLN) z WalutaKonv; BETA tylko w EUR (kurs 4): sumy w PLN.
    <Fact>
    Public Sub WalutyMieszaneNaPLN()
        Using odp As New Odpowiedzi With {.Baza = "test_waluty"}
            Dim fm As Form1 = Start(odp)
            Faktura(1, 1, 1, 1, 400, "EUR", 4) : Faktura(2, 1, 1, 1, 1000) : Faktura(3, 2, 2, 1, 200, "EUR", 4)
            Wylicz(fm)
            Assert.Equal("ALFA -20 1400.00 1722.00 70.00 PLN True; BETA -20 50.00 61.50 2.50 EUR False", Wiersze())
            Assert.True(CType(Pole(fm, "lb_RozneWaluty"), Label).Visible)
            Assert.Equal("1600,00 80,00", Sumy(fm))
        End Using
        ZamknijProgram()
    End Sub

    ' Wg odbiorcy wiersze mają klucz płatnik + odbiorca; bez tego jeden wiersz płatnika.
    <Fact>
    Public Sub KluczeWgOdbiorcy()
        Using odp As New Odpowiedzi With {.Baza = "test_odbiorcy"}
            Dim fm As Form1 = Start(odp)
            Faktura(1, 2, 2, 1, 500) : Faktura(2, 2, 3, 2, 300)
            CType(Pole(fm, "rb_KFSWieleKh"), RadioButton).Checked = True
            CType(Pole(fm, "ch_KorOdbiorca"), CheckBox).Checked = True
            Wylicz(fm)
            Assert.Equal("BETA 2 500.00 615.00 25.00 PLN False; BETA 3 300.00 324.00 15.00 PLN False", Wiersze())
            Assert.Equal("Gamma Sp. j. (GAMMA)", Form1.DTVObroty.Rows(1)("Odbiorca"))
            CType(Pole(fm, "ch_KorOdbiorca"), CheckBox).Checked = False
            Wylicz(fm)
            Assert.Equal("BETA -20 800.00 939.00 40.00 PLN False", Wiersze())
        End Using
        ZamknijProgram()
    End Sub

    ' Upust z pola własnego kontrahenta (BETA 10 %); bez wartości stawka z formularza (ALFA 5 %).
    <Fact>
    Public Sub UpustZPolaWlasnego()
        Using odp As New Odpowiedzi With {.Baza = "test_upust"}
            Dim fm As Form1 = Start(odp)
            FakturyPrzykladu()
            Wartosc(Pol, "INSERT INTO dbo.pw_Dane (pwd_Id, pwd_TypObiektu, pwd_IdObiektu, pwd_Kwota01) VALUES (@p0, @p1, @p2, @p3)", 1, -12, 2, 10D)
            Wylicz(fm)
            Assert.Equal("ALFA -20 1200.00 1446.00 60.00 PLN False; BETA -20 500.00 615.00 50.00 PLN False", Wiersze())
            Assert.Equal(10D, CDec(Form1.DTVObroty.Rows(1)("Rabat")))

            ' Jeden kontrahent: stawka z pola trafia do formularza.
            CType(Pole(fm, "rb_KFSPoj"), RadioButton).Checked = True
            CType(Pole(fm, "tx_GTnazwa"), TextBox).Text = "BETA"
            Wywolaj(Pole(fm, "GTIns"), "Zatwierdz")
            Assert.Equal("10,000", CType(Pole(fm, "tx_prc"), TextBox).Text)
            Assert.Equal("FS 3/2026 -20 500.00 615.00 50.00 PLN False", Wiersze())
        End Using
        ZamknijProgram()
    End Sub
End Class
