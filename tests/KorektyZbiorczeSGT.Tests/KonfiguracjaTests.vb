' Zadania 6 i 7: okno konfiguracji (zakładanie obiektów, wzorzec wydruku, zapis) i menu Pomoc; zasady: zapis/odczyt
' ustawień, pakowanie parametrów, okres próbny.
Imports System.Net
Imports System.Threading

''' <summary>
''' Checks the configuration window, the Help menu and how Konfiguracja_RALSAZA stores settings,
''' packs parameter lists and handles the trial period. The GUI tests start the program through
''' StartProgramu with an Odpowiedzi object. Its Przycisk and Inne callbacks answer the dialogs, and
''' its Komunikaty collect the messages shown. Private controls and handlers are reached through
''' Pole and Wywolaj. Each test works on its own database from NowaBaza and checks the outcome with
''' SQL through Wartosc. Zaloz clicks each "create" link twice, so the second round reaches the
''' already-exists branches, and Dymek reads the tooltip each click leaves.
''' </summary>
Public Class KonfiguracjaTests
    ' Ostatni tekst dymka (ToolTip Mono pokazuje go w swoim oknie tooltip_window).
    Private Shared Function Dymek(fm As Form) As String
        Return CType(Pole(Pole(fm, "ToolTip1"), "tooltip_window"), Control).Text
    End Function

    ' Klika każdy link "Załóż..." dwa razy; zwraca dymki po kliknięciach.
    Private Shared Function Zaloz(k As Form, linki As String()) As List(Of String)
        Zaloz = New List(Of String)
        ' Concatenating the array with itself gives two rounds. With six links the result has
        ' twelve entries: entries 1–6 are the first round and entries 7–12 the repeats.
        For Each l As String In linki.Concat(linki)
            ' The tooltip is cleared first, so a click that shows no tooltip yields "name: "
            ' rather than the previous link's text.
            CType(Pole(Pole(k, "ToolTip1"), "tooltip_window"), Control).Text = ""
            ' The handler is found by name, so each element of linki must be the middle part of an
            ' lk_Tworz..._LinkClicked handler.
            Wywolaj(k, "lk_Tworz" & l & "_LinkClicked", Nothing, Nothing)
            Zaloz.Add(l & ": " & Dymek(k))
        Next
    End Function

    <Fact>
    Public Sub ZalozenieObiektowIZapis()
        Dim pol As String = NowaBaza("test_konf")
        Dim poStarcie As Boolean = False
        Using odp As New Odpowiedzi With {.Baza = "test_konf"}
            ' Wzorzec wydruku przy starcie: "Nie" (doda go menu okna konfiguracji); licencja Plus: "Tak".
            odp.Przycisk = Function(t) If(t.Contains("Czy chcesz dodać taki wzorzec"), If(poStarcie, "Tak", "Nie"), If(t.Contains("licencję na Czerwony"), "Tak", Nothing))
            ' Only fm_WybierzFlage is handled: the row with ID 3 is selected and OK is clicked.
            ' This matches flg_Numer=3 in the later check. Any other form returns False.
            odp.Inne = Function(f)
                           If f.GetType() IsNot GetType(fm_WybierzFlage) Then Return False
                           Dim dgv As DataGridView = Pole(f, "dgv")
                           dgv.CurrentCell = dgv.Rows.Cast(Of DataGridViewRow)().First(Function(r) CInt(r.Cells("ID").Value) = 3).Cells("ID")
                           Return Odpowiedzi.Klik(f, "OK")
                       End Function
            StartProgramu(odp)
            ' Joining odp.Okna into the assertion message shows which windows appeared if start-up
            ' fails.
            Assert.True(PrgInit, String.Join(" | ", odp.Okna))
            poStarcie = True
            ' StartowyDir is set to the folder of the Form1 assembly, turning its CodeBase URI
            ' into a local path.
            Form1.StartowyDir = IO.Path.GetDirectoryName(New Uri(GetType(Form1).Assembly.CodeBase).LocalPath)

            Dim k As New fm_konfiguracja
            k.Show()
            Application.DoEvents()
            ' The six link names give 12 tooltip entries, in two rounds of six.
            Dim dymki As List(Of String) = Zaloz(k, {"UslugeKorekty", "PowodKorekty", "FlageWlasna", "Kategorie", "WlasneKhZwrot", "WlasneFS"})
            ' Take(7) covers the whole first round plus the first repeat. Second-round entries
            ' 8–10 are checked through messages instead, and Skip(10) keeps only the last two.
            Assert.Equal({"UslugeKorekty: Gotowe", "PowodKorekty: Gotowe", "FlageWlasna: Gotowe", "Kategorie: Gotowe", "WlasneKhZwrot: Gotowe",
                          "WlasneFS: Gotowe", "UslugeKorekty: Usługa już założona"}, dymki.Take(7))
            Assert.Equal({"WlasneKhZwrot: Pole własne już istnieje", "WlasneFS: Pole własne już istnieje"}, dymki.Skip(10))
            Assert.Contains(odp.Komunikaty, Function(m) m.Contains("Rabat za wykonany obrót jest już założona"))
            Assert.Contains(odp.Komunikaty, Function(m) m.Contains("Flagi oznaczające Wyeksportowany dokument są założone"))
            Assert.Contains(odp.Komunikaty, Function(m) m.Contains("Kategoria Wyeksportowany jest już założona"))
            Assert.True(CBool(Pole(k, "UruchomPonownie")))

            ' Baza bez domyślnego nagłówka wydruku: wzorzec bez nagłówka (NULL).
            Wartosc(pol, "DELETE FROM dbo.wy_Naglowek")
            CType(Pole(k, "DodajWzorzecWydrukuKorektyToolStripMenuItem"), ToolStripMenuItem).PerformClick()
            Assert.Contains(odp.Komunikaty, Function(m) m.Contains("Dodanow nowy wzorzec wydruku"))

            ' Brak wybranej cechy kontrahentów: dymek i okno zostaje; potem zapis.
            CType(Pole(k, "ch_Kh_Cecha_Wersja"), CheckBox).Checked = True
            ' With ch_Kh_Cecha_Wersja checked and no feature chosen, saving is refused with a
            ' tooltip and the form stays open.
            Wywolaj(k, "bt_Ogolne_Zapisz_Click", Nothing, Nothing)
            Assert.Equal("Wybierz cechy", Dymek(k))
            CType(Pole(k, "ch_Kh_Cecha_Wersja"), CheckBox).Checked = False
            CType(Pole(k, "ch_NumeryWuwagach"), CheckBox).Checked = True
            Wywolaj(k, "bt_Ogolne_Zapisz_Click", Nothing, Nothing)
            ' After a valid save the form may be either disposed or merely hidden; both are
            ' accepted.
            Assert.True(k.IsDisposed OrElse Not k.Visible)
        End Using
        ' The program is closed before the database assertions run.
        ZamknijProgram()

        Assert.Equal(1, CInt(Wartosc(pol, "SELECT COUNT(*) FROM dbo.tw__Towar WHERE tw_Symbol='USL_RABATOBR' AND tw_Nazwa='Rabat za wykonany obrót'")))
        ' Two rows are expected, one flag numbered 3 in each of groups 4 and 5.
        Assert.Equal(2, CInt(Wartosc(pol, "SELECT COUNT(*) FROM dbo.fl__Flagi WHERE flg_Numer=3 AND flg_IdGrupy IN (4,5) AND flg_Text='Skorygowany zbiorczo dokument'")))
        Assert.Equal(1, CInt(Wartosc(pol, "SELECT COUNT(*) FROM dbo.wy_Wzorzec W JOIN dbo.wy_WzPowiazany P ON P.wpw_IdWzorca=W.wzw_Id JOIN dbo.wy_Plik F ON F.wpl_WzorzecId=W.wzw_Id WHERE wzw_Nazwa='Korekta zbiorcza RALSAZA z dokumentami korygowanymi' AND wzw_NaglowekRaportuId IS NULL")))
        Assert.Equal(1, CInt(Wartosc(pol, "SELECT COUNT(*) FROM dbo.pw_Pole WHERE pwp_Nazwa='Nr korekty zbioczej' AND pwp_TypObiektu=-37")))
        Using c As New SqlConnection(pol)
            c.Open()
            Dim konf As New Konfiguracja_RALSAZA(c, 1, Form1.ProgramNumer, Nothing)
            Assert.Equal(CInt(Wartosc(pol, "SELECT tw_Id FROM dbo.tw__Towar WHERE tw_Symbol='USL_RABATOBR'")), konf.VInt1)
            Assert.Equal(CInt(Wartosc(pol, "SELECT pkr_Id FROM dbo.sl_PrzyczynaKorekty WHERE pkr_Nazwa='Rabat za wykonany obrót'")), konf.VInt2)
            Assert.Equal(CInt(Wartosc(pol, "SELECT kat_Id FROM dbo.sl_Kategoria WHERE kat_Nazwa='Skorygowany'")), konf.VInt4)
            Assert.Equal(CInt(Wartosc(pol, "SELECT flg_Id FROM dbo.fl__Flagi WHERE flg_Numer=3 AND flg_IdGrupy=4")), konf.VInt5)
            ' VInt6 and VInt7 hold custom-field ids negated. VInt6 takes the smallest matching id
            ' of object type -2.
            Assert.Equal(-CInt(Wartosc(pol, "SELECT MIN(pwp_Id) FROM dbo.pw_Pole WHERE pwp_Nazwa='Nr korekty zbioczej' AND pwp_TypObiektu=-2")), konf.VInt6)
            Assert.Equal(-CInt(Wartosc(pol, "SELECT pwp_Id FROM dbo.pw_Pole WHERE pwp_Nazwa='Wielkość zwortu % obrotu' AND pwp_TypObiektu=-12 AND pwp_Rodzaj=2")), konf.VInt7)
            Assert.True(konf.VBool1 AndAlso konf.VBool9)
        End Using
    End Sub

    <Fact>
    Public Sub MenuPomoc()
        NowaBaza("test_pomoc")
        Dim wersja As Integer = 123
        Dim port As Integer
        ' Binding to port 0 makes the OS pick a free port. The listener is stopped straight away
        ' so HttpListener can take that port.
        With New Sockets.TcpListener(IPAddress.Loopback, 0)
            .Start() : port = CType(.LocalEndpoint, IPEndPoint).Port : .Stop()
        End With
        Dim serwer As New HttpListener
        serwer.Prefixes.Add("http://127.0.0.1:" & port & "/")
        serwer.Start()
        ' The lambda reads wersja on each request, so changing it later changes what the server
        ' answers. The loop ends when serwer.Close makes GetContext throw, and the exception is
        ' swallowed.
        Dim watek As New Thread(Sub()
                                    Try
                                        While True
                                            Dim z As HttpListenerContext = serwer.GetContext()
                                            Dim b As Byte() = Text.Encoding.UTF8.GetBytes("<Programy><Program Nazwa=""KFSZbiorczeSGT"" Wersja=""" & wersja & """ /></Programy>")
                                            z.Response.OutputStream.Write(b, 0, b.Length)
                                            z.Response.Close()
                                        End While
                                    Catch ex As Exception
                                    End Try
                                End Sub) With {.IsBackground = True}
        watek.Start()
        ' The update check is pointed at the local server through this variable, which the Finally
        ' block clears.
        Environment.SetEnvironmentVariable("KOREKTY_UPDATE_URL", "http://127.0.0.1:" & port & "/KorektyZbiorcze.xml")
        Try
            Using odp As New Odpowiedzi With {.Baza = "test_pomoc"}
                Dim fm As Form1 = StartProgramu(odp)
                Assert.True(PrgInit, String.Join(" | ", odp.Okna))
                ' Wersja 1.23 na serwerze: obrazek nowej wersji.
                Dim pic As PictureBox = Pole(fm, "pic_NowaWersja")
                ' The picture can become visible after StartProgramu returns, so the loop pumps
                ' messages every 50 ms for at most 10 seconds.
                Dim koniec As Date = Now.AddSeconds(10)
                While Not pic.Visible AndAlso Now < koniec
                    Application.DoEvents() : Thread.Sleep(50)
                End While
                Assert.True(pic.Visible)

                ' Sprawdzenie z menu, wersja 1.21 na serwerze: aktualna.
                wersja = 121
                Dim menu As ToolStripMenuItem = Pole(fm, "PomocToolStripMenuItem")
                ' Menu texts are compared with "&" removed, because mnemonic ampersands are part
                ' of ToolStripItem.Text.
                Dim pozycja = Function(t As String) menu.DropDownItems.Cast(Of ToolStripItem)().First(Function(x) x.Text.Replace("&", "") = t)
                pozycja("Sprawdź dostępność nowej wersji").PerformClick()
                Assert.Contains(odp.Komunikaty, Function(m) m.Contains("Używana jest aktualna wersja programu: 1.22"))

                pozycja("O programie").PerformClick()
                Assert.Contains(odp.Komunikaty, Function(m) m.Contains(Form1.Reg_Proj) AndAlso m.Contains("Wersja: 1.22 27.02.2022") AndAlso m.Contains("Licencja: Wersja DEMO - brak licencji"))
                pozycja("Licencja").PerformClick()
                ' A fresh database gives a trial end 30 days from today, in dd.MM.yyyy format.
                Assert.Contains(odp.Komunikaty, Function(m) m.Contains("Licencja: Wersja DEMO - brak licencji") AndAlso m.Contains("Okres próbny do dnia: " & Date.Today.AddDays(30).ToString("dd.MM.yyyy")))
            End Using
        Finally
            ' Cleanup runs even when an assertion fails: the variable is cleared, the listener
            ' closed (which ends the thread) and the program shut down.
            Environment.SetEnvironmentVariable("KOREKTY_UPDATE_URL", Nothing)
            serwer.Close()
            ZamknijProgram()
        End Try
    End Sub

    ' Każde pole ustawień: zapis (INSERT), odczyt, zmiana i ponowny zapis (UPDATE), odczyt.
    <Fact>
    Public Sub ZapisIOdczytUstawien()
        Using c As New SqlConnection(NowaBaza("test_zasady"))
            c.Open()
            ' Every public field starting with "V" is collected. The count of 22 pins this set, so
            ' adding or removing such a field fails here first.
            Dim pola = GetType(Konfiguracja_RALSAZA).GetFields().Where(Function(f) f.Name.StartsWith("V")).ToList()
            Assert.Equal(22, pola.Count)
            ' Pass 1 writes into a database with no settings row; pass 2 overwrites it with
            ' different values (i*2 instead of i).
            For Each przebieg As Integer In {1, 2}
                Dim konf As New Konfiguracja_RALSAZA(c, 1, Form1.ProgramNumer, Nothing)
                ' ConfigurationExists is False on pass 1 and True on pass 2.
                Assert.Equal(przebieg = 2, konf.ConfigurationExists(Nothing))
                For i As Integer = 0 To pola.Count - 1
                    pola(i).SetValue(konf, Wzor(pola(i).FieldType, i * przebieg))
                Next
                Assert.True(konf.WriteConfig())
                ' A second instance built on the same connection proves the values come back from
                ' storage, not from memory.
                Dim odczyt As New Konfiguracja_RALSAZA(c, 1, Form1.ProgramNumer, Nothing)
                For i As Integer = 0 To pola.Count - 1
                    Assert.Equal(Wzor(pola(i).FieldType, i * przebieg), pola(i).GetValue(odczyt))
                Next
            Next
        End Using
    End Sub

    Private Shared Function Wzor(t As Type, i As Integer) As Object
        ' Values differ per field and per pass. Integers: i=0 gives -10000, i=4 gives -9852.
        ' Decimals: i=4 gives 2.5. Booleans: True for odd i.
        If t Is GetType(Integer) Then Return i * 37 - 10000
        If t Is GetType(Decimal) Then Return CDec(i) + 0.5D - 2
        If t Is GetType(Boolean) Then Return i Mod 2 = 1
        ' Remaining fields get a packed string of three parameters, with ChrW(253) inside the
        ' first, an empty middle and non-ASCII letters in the last.
        Return Konfiguracja_RALSAZA.ZakodujParametry({"1" & ChrW(253) & i, "", "ąę" & i})
    End Function

    <Fact>
    Public Sub PakowanieParametrow()
        ' The round trip must keep empty first and last elements and a ChrW(253) inside an
        ' element.
        Dim t As String = Konfiguracja_RALSAZA.ZakodujParametry({"", "3" & ChrW(253) & "4", ""})
        Assert.Equal({"", "3" & ChrW(253) & "4", ""}, Konfiguracja_RALSAZA.DekodujParametry(t))
        Assert.Equal({"", ""}, Konfiguracja_RALSAZA.DekodujParametry(Konfiguracja_RALSAZA.ZakodujParametry({"", ""})))
        ' An empty string decodes to an empty array, not to one empty element.
        Assert.Empty(Konfiguracja_RALSAZA.DekodujParametry(""))
    End Sub

    ' Okres próbny: pierwsze uruchomienie, w okresie, po nim (inna firma: koniec; firma DEMO: dalej).
    <Fact>
    Public Sub OkresProbny()
        Dim pol As String = NowaBaza("test_proba")
        Using odp As New Odpowiedzi, c As New SqlConnection(pol)
            c.Open()
            Dim demoData As Date
            ' Only the demo flag varies between calls. demoData receives the trial end date, and
            ' the three templates show which message appeared, with <RegProj> replaced by
            ' "Program".
            Dim sprawdz = Function(demo As Boolean) Konfiguracja_RALSAZA.SprawdzWersjaDemoCzasowa(Form1.ProgramNumer, demo, False, 0, c, "Program", demoData, 0, Nothing, "", False,
                                                                                                  "A <RegProj> <DemoData>", "P <DemoData>", "K <RegProj>")
            ' Outside demo mode the check passes without any message.
            Assert.True(sprawdz(False))
            Assert.Empty(odp.Komunikaty)
            Dim koniec As String = Date.Today.AddDays(30).ToString("dd.MM.yyyy")
            ' In demo mode the first call shows the "A" template and the second the "P" template,
            ' both with today plus 30 days.
            Assert.True(sprawdz(True))
            Assert.True(sprawdz(True))
            Assert.Equal({"A Program " & koniec, "P " & koniec}, odp.Komunikaty)
            Assert.Equal(Date.Today.AddDays(30), demoData)

            ' Moving kfg_DemoOd 31 days back puts today after the 30-day period, so the check
            ' returns False.
            Wartosc(pol, "UPDATE dbo.ralsaza_Konfiguracja SET kfg_DemoOd=@p0 WHERE kfg_PrgId=@p1 AND kfg_Nr=0", Date.Today.AddDays(-31), CInt(Form1.ProgramNumer))
            Assert.False(sprawdz(True))
            ' The check then passes again with the NIP of the type-7 address changed. Both
            ' post-period calls show the "K" template.
            Wartosc(pol, "UPDATE dbo.adr__Ewid SET adr_NIP='111-11-11-111' WHERE adr_TypAdresu=7")
            Assert.True(sprawdz(True))
            Assert.Equal({"K Program", "K Program"}, odp.Komunikaty.Skip(2))
        End Using
    End Sub
End Class
