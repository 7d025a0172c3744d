' Zadania 4 i 5: wystawienie korekt zbiorczych (oznaczenie faktur kategorią, flagą, polem własnym i logiem)
' i sprawdzenie wykasowanych korekt (zdjęcie tych oznaczeń).
Imports System.Collections

''' <summary>
''' Covers issuing collective corrections and the cleanup after corrections that have been deleted.
''' Baza builds a database with fixed ids and saves a Konfiguracja_RALSAZA pointing at them.
''' Dokument inserts an invoice dated two days ago with its lines. Oznaczenia reads an invoice's
''' four marks: category, flag comment, custom-field text and log status. Each test starts the
''' program, calls its private handlers through Wywolaj, and compares these marks before and after
''' cleanup.
''' </summary>
Public Class KorektyTests

    Private Shared Sub Wstaw(pol As String, tabela As String, kolumny As String, ParamArray w() As Object)
        ' Parameters are named @p0, @p1… by position, so the values must follow the order of
        ' kolumny. The table and column names are concatenated into the SQL text.
        Wartosc(pol, "INSERT INTO dbo." & tabela & " (" & kolumny & ") VALUES (" & String.Join(",", w.Select(Function(x, i) "@p" & i)) & ")", w)
    End Sub

    ' Nowa baza z kontrahentami ALFA (1) i BETA (2), towarem T1 (1), usługą T2 (2), usługą korekty (3), przyczyną,
    ' kategorią (1), flagą (1: grupa 4, 2: grupa 5), polem własnym FS (pwd_Tekst01) i konfiguracją, która je wskazuje.
    Private Shared Function Baza(nazwa As String) As String
        Dim pol As String = NowaBaza(nazwa)
        ' Contractors get ids 1 and 2, and their type-1 addresses get ids 11 and 12 (id + 10).
        For Each k In {(1, "ALFA"), (2, "BETA")}
            Wstaw(pol, "kh__Kontrahent", "kh_Id, kh_Symbol", k.Item1, k.Item2)
            Wstaw(pol, "adr__Ewid", "adr_Id, adr_IdObiektu, adr_TypAdresu, adr_Nazwa", k.Item1 + 10, k.Item1, 1, k.Item2 & " Sp. z o.o.")
        Next
        ' tw_Rodzaj is 1 for the goods item and 2 for both services. Id 3 is the correction
        ' service that VInt1 points to.
        For Each t In {(1, "T1", 1), (2, "T2", 2), (3, "USL_RABATOBR", 2)}
            Wstaw(pol, "tw__Towar", "tw_Id, tw_Symbol, tw_Nazwa, tw_Rodzaj", t.Item1, t.Item2, t.Item2, t.Item3)
        Next
        Wstaw(pol, "sl_PrzyczynaKorekty", "pkr_Id, pkr_Nazwa", 1, "Rabat za wykonany obrót")
        Wstaw(pol, "sl_Kategoria", "kat_Id, kat_Nazwa, kat_Typ", 1, "Skorygowany", 2)
        For Each g In {4, 5}
            ' flg_Id = g - 3 gives flag 1 in group 4 and flag 2 in group 5, both numbered 3.
            Wstaw(pol, "fl__Flagi", "flg_Id, flg_Numer, flg_Text, flg_IdGrupy", g - 3, 3, "Skorygowany zbiorczo dokument", g)
        Next
        Wstaw(pol, "pw_Pole", "pwp_Id, pwp_TypObiektu, pwp_Pole, pwp_Nazwa, pwp_Rodzaj", 1, -2, "pwd_Tekst01", "Nr korekty zbioczej", 1)
        Using c As New SqlConnection(pol)
            c.Open()
            ' VInt1=3, VInt2=1, VInt4=1 and VInt5=1 point at the service, reason, category and
            ' flag inserted above. VInt6=-1 is custom field 1 negated, as in the configuration
            ' test.
            Dim konf As New Konfiguracja_RALSAZA(c, 1, Form1.ProgramNumer, Nothing) With {
                .VInt1 = 3, .VInt2 = 1, .VInt3 = 1, .VInt4 = 1, .VInt5 = 1, .VInt6 = -1, .VInt7 = -10000, .VInt8 = 139,
                .VMoney1 = -1, .VMoney2 = -1, .VMoney3 = -1, .VMoney4 = -1, .VBool2 = True, .VBool9 = True, .VStr1 = "-1", .VStrL8 = "-1",
                .VStrL9 = Konfiguracja_RALSAZA.ZakodujParametry({"", ""}), .VStrL10 = Konfiguracja_RALSAZA.ZakodujParametry({"", ""})}
            Assert.True(konf.WriteConfig(c, Nothing))
        End Using
        Return pol
    End Function

    ' Dokument sprzed dwóch dni (w domyślnym okresie: ostatnie 30 dni) z pozycjami (towar, vat_Id, stawka, netto).
    Private Shared Sub Dokument(pol As String, id As Integer, typ As Integer, khId As Integer, ParamArray poz() As (Tw As Integer, Vat As Integer, Proc As Decimal, Netto As Decimal))
        ' dok_WartNetto is the sum of the line nets. The payer and the recipient are the same
        ' contractor.
        Wstaw(pol, "dok__Dokument", "dok_Id, dok_Typ, dok_Podtyp, dok_Nr, dok_NrPelny, dok_DataWyst, dok_PlatnikId, dok_OdbiorcaId, dok_MagId, dok_WartNetto",
              id, typ, 0, id, "FS " & id, Date.Today.AddDays(-2), khId, khId, 1, poz.Sum(Function(p) p.Netto))
        For i As Integer = 0 To poz.Length - 1
            ' Line ids are id*10+i, so invoice 101 gets 1010 and 1011. A 1000 net line at 23%
            ' stores VAT 230 and gross 1230.
            Wstaw(pol, "dok_Pozycja", "ob_Id, ob_DokHanId, ob_Lp, ob_TowId, ob_TowRodzaj, ob_Ilosc, ob_CenaNetto, ob_WartNetto, ob_WartVat, ob_WartBrutto, ob_VatId, ob_VatProc",
                  id * 10 + i, id, i + 1, poz(i).Tw, poz(i).Tw, 1D, poz(i).Netto, poz(i).Netto, poz(i).Netto * poz(i).Proc / 100, poz(i).Netto * (1 + poz(i).Proc / 100), poz(i).Vat, poz(i).Proc)
        Next
    End Sub

    ' Oznaczenia faktury: kategoria, komentarz flagi (grupa 4 lub 5), tekst pola własnego, Status logu (glg_iParam2) korekty.
    Private Shared Function Oznaczenia(pol As String, dokId As Integer, Optional kfsId As Integer = 0) As Object()
        ' When kfsId is 0, the @p1=0 condition lets log rows of any correction match.
        Return {Wartosc(pol, "SELECT dok_KatId FROM dbo.dok__Dokument WHERE dok_Id=@p0", dokId),
                Wartosc(pol, "SELECT flw_Komentarz FROM dbo.fl_Wartosc WHERE flw_IdObiektu=@p0 AND flw_IdFlagi=1 AND flw_IdGrupyFlag IN (4,5)", dokId),
                Wartosc(pol, "SELECT pwd_Tekst01 FROM dbo.pw_Dane WHERE pwd_IdObiektu=@p0", dokId),
                Wartosc(pol, "SELECT glg_iParam2 FROM dbo.ralsaza_LogKomunikacji WHERE glg_iParam1=@p0 AND (glg_DokId=@p1 OR @p1=0)", dokId, kfsId)}
    End Function

    <Fact>
    Public Sub WystawienieDlaWszystkichISprawdzenieWykasowanych()
        Dim pol As String = Baza("test_korekty")
        Dokument(pol, 101, 2, 1, (1, 1, 23D, 1000D), (2, 2, 8D, 200D))
        Dokument(pol, 102, 2, 2, (1, 1, 23D, 500D))
        Using odp As New Odpowiedzi With {.Baza = "test_korekty"}
            Dim fm As Form1 = StartProgramu(odp)
            Assert.True(PrgInit, String.Join(" | ", odp.Okna))
            CType(Pole(fm, "rb_KFSWieleKh"), RadioButton).Checked = True
            CType(Pole(fm, "tx_prc"), TextBox).Text = "5"
            Wywolaj(fm, "bt_wylicz_Click", Nothing, EventArgs.Empty)
            ' Each of the two invoices belongs to its own contractor, giving two rows.
            Assert.Equal(2, Form1.DTVObroty.Rows.Count)

            Wywolaj(fm, "bt_Wystaw_Click", Nothing, EventArgs.Empty)
            ' Po wystawieniu siatka liczy się od nowa: skorygowane faktury z niej znikają.
            Assert.Equal(0, Form1.DTVObroty.Rows.Count)
            Dim kfs As New Dictionary(Of Integer, Integer), nr As New Dictionary(Of Integer, String)
            ' 5% of each VAT-rate total, negated. For invoice 101: 1000 → -50 (rate 1) and 200 →
            ' -10 (rate 2). For invoice 102: 500 → -25. Each correction (type 14) is found through
            ' its payer.
            For Each f In {(101, 1, New Decimal() {-50D, -10D}), (102, 2, New Decimal() {-25D})}
                kfs(f.Item1) = CInt(Wartosc(pol, "SELECT dok_Id FROM dbo.dok__Dokument WHERE dok_Typ=14 AND dok_PlatnikId=@p0", f.Item2))
                Assert.Equal(f.Item3, Enumerable.Range(1, f.Item3.Length).Select(Function(v) CDec(Wartosc(pol, "SELECT ob_WartNetto FROM dbo.dok_Pozycja WHERE ob_DokHanId=@p0 AND ob_VatId=@p1", kfs(f.Item1), v))).ToArray())
                nr(f.Item1) = CStr(Wartosc(pol, "SELECT dok_NrPelny FROM dbo.dok__Dokument WHERE dok_Id=@p0", kfs(f.Item1)))
                ' Expected marks: category 1, the correction's full number in both the flag
                ' comment and the custom field, and status 7 (1+2+4).
                Assert.Equal(New Object() {1, nr(f.Item1), nr(f.Item1), 7}, Oznaczenia(pol, f.Item1))
            Next

            ' Korekta ALFA skasowana w Subiekcie: jej faktura traci oznaczenia i log, BETA je zachowuje.
            Wartosc(pol, "DELETE FROM dbo.dok_Pozycja WHERE ob_DokHanId=@p0", kfs(101))
            Wartosc(pol, "DELETE FROM dbo.dok__Dokument WHERE dok_Id=@p0", kfs(101))
            Wywolaj(fm, "SprawdzenieWykasowanychKorektToolStripMenuItem_Click", Nothing, EventArgs.Empty)
            ' After cleanup the category and custom-field columns read DBNull, while the flag and
            ' log queries return Nothing.
            Assert.Equal(New Object() {DBNull.Value, Nothing, DBNull.Value, Nothing}, Oznaczenia(pol, 101))
            Assert.Equal(New Object() {1, nr(102), nr(102), 7}, Oznaczenia(pol, 102))
            Wywolaj(fm, "bt_wylicz_Click", Nothing, EventArgs.Empty)
            ' After recomputing, only the row with id 1 is listed again.
            Assert.Equal({1}, Form1.DTVObroty.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("id"))).ToArray())
            ' Both spellings of the error word are rejected.
            Assert.DoesNotContain(odp.Komunikaty, Function(k) k.Contains("Błąd") OrElse k.Contains("Bład"))
        End Using
        ZamknijProgram()
    End Sub

    ' Status logu sumuje bity 1 (kategoria), 2 (flaga), 4 (pole własne); flaga grupy 4 (typ 2) lub 5 (typ 6): ta sama
    ' dopisuje numer korekty do komentarza, inna ustępuje nowej; sprzątanie po skasowanej korekcie zostawia oznaczenia
    ' faktury, do której odnosi się jeszcze istniejąca korekta, i usuwa z nich tylko numer skasowanej.
    <Fact>
    Public Sub OznaczeniaISprzatanie()
        Dim pol As String = Baza("test_korekty_zasady")
        Dokument(pol, 201, 2, 1, (1, 1, 23D, 100D))
        Dokument(pol, 202, 6, 1, (1, 1, 23D, 100D))
        Dokument(pol, 203, 16, 1, (1, 1, 23D, 100D))
        ' Correction 300 (type 14, service 3, net -5) exists in the database; correction 299 is
        ' never inserted.
        Dokument(pol, 300, 14, 1, (3, 1, 23D, -5D))
        ' Invoice 202 already carries a different flag (9) in group 5, commented "inna".
        Wstaw(pol, "fl_Wartosc", "flw_IdGrupyFlag, flw_TypObiektu, flw_IdObiektu, flw_IdFlagi, flw_Komentarz", 5, 0, 202, 9, "inna")
        Using odp As New Odpowiedzi With {.Baza = "test_korekty_zasady"}
            Dim fm As Form1 = StartProgramu(odp)
            Assert.True(PrgInit, String.Join(" | ", odp.Okna))
            ' cNumeryDok is a nested, non-public type. Its instances and a List(Of cNumeryDok) are
            ' built by reflection from (id, "FS id") for ZapiszLogPoleWlasneFlaga.
            Dim typNr As Type = GetType(Form1).GetNestedType("cNumeryDok", Wszystko)
            Dim Zapisz = Sub(kfsId As Integer, nr As String, dokIds As Integer())
                             Dim lista As IList = Activator.CreateInstance(GetType(List(Of )).MakeGenericType(typNr))
                             For Each d In dokIds : lista.Add(Activator.CreateInstance(typNr, d, "FS " & d)) : Next
                             Wywolaj(fm, "ZapiszLogPoleWlasneFlaga", lista, kfsId, nr, 1)
                         End Sub
            ' 299: korekta, której już nie ma; 300: istniejąca.
            Zapisz(299, "KFS 1/2026", {201, 202, 203})
            Assert.Equal(New Object() {1, "KFS 1/2026", "KFS 1/2026", 7}, Oznaczenia(pol, 201, 299))
            ' Invoice 202's flag 9 is replaced by flag 1, so its comment holds only the new
            ' number.
            Assert.Equal(New Object() {1, "KFS 1/2026", "KFS 1/2026", 7}, Oznaczenia(pol, 202, 299))
            ' A type-16 document gets only the category, giving status 1.
            Assert.Equal(New Object() {1, Nothing, Nothing, 1}, Oznaczenia(pol, 203, 299))
            Zapisz(300, "KFS 2/2026", {201})
            ' Flag 1 is already set on invoice 201, so the second number is appended after a space
            ' in both the flag comment and the custom field.
            Assert.Equal(New Object() {1, "KFS 1/2026 KFS 2/2026", "KFS 1/2026 KFS 2/2026", 7}, Oznaczenia(pol, 201, 300))

            Wywolaj(fm, "CzyscLogSkasowaneKFS")
            ' Invoice 201 keeps its marks because correction 300 still exists; only "KFS 1/2026"
            ' is removed.
            Assert.Equal(New Object() {1, "KFS 2/2026", "KFS 2/2026", 7}, Oznaczenia(pol, 201, 300))
            ' Invoice 202 was referenced only by the missing correction 299, so all its marks,
            ' flag rows and 299's log rows are gone.
            Assert.Equal(New Object() {DBNull.Value, Nothing, DBNull.Value, Nothing}, Oznaczenia(pol, 202))
            Assert.Equal(0, CInt(Wartosc(pol, "SELECT COUNT(*) FROM dbo.fl_Wartosc WHERE flw_IdObiektu=@p0", 202)))
            Assert.Equal(0, CInt(Wartosc(pol, "SELECT COUNT(*) FROM dbo.ralsaza_LogKomunikacji WHERE glg_DokId=@p0", 299)))
        End Using
        ZamknijProgram()
    End Sub
End Class
