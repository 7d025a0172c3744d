' Runs the program's startup against a Subiekt GT database and installs a print template into it.
' WyborBazy gets connection settings from a configuration dialog or from user data handed over by
' a COM caller, fills the shared Myconn, and opens SQL. It then checks the license, logs the user
' in, starts Sfera, and writes default settings when the configuration is missing. After it opens
' the session, the form and the log, and works out demo status, it loads the filter controls and
' an empty operations table from konf. InsertWzorzezKFS reads through Myconn.SqlConn, so it needs
' WyborBazy to have filled and opened Myconn first.
Imports System.Data.SqlClient
Imports System.IO
Imports Wspolne_RALSAZA
Imports Insert_Messages
Imports Subiekt_GT
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "Informacje o aplikacji"
#End Region

#Region "Deklaracje Ogólne"

#End Region

#Region "Inicjalizacja programu"
    ''' <summary>
    ''' Returns True only when every step succeeds. ZmianaBazy True always shows the database dialog
    ''' and the login dialog, even if a COM caller supplied user data. Some failures end the whole
    ''' process with End instead of returning False.
    ''' </summary>
    Private Function WyborBazy(ZmianaBazy As Boolean) As Boolean
        Dim Baza_OK As Boolean = True

        Dim DialogBazy As New fm_konfiguracja_bazy
        Dim fmLogowanie As GT_Login

        With DialogBazy
            ' A failed Init ends the process at once; DoEvents first lets pending window messages
            ' run.
            If .Init(Me,
                 0, Reg_Proj,
                 Reg_Proj_XML, 1, "", "", "", False, fm_konfiguracja_bazy.ZapiszWybranaBazeEnum.NieZapisujWybranejBazy) = False Then
                Application.DoEvents()
                End
            End If
            ' Myconn is recreated on every call, so nothing carries over from a previous database.
            ' The dialog fills it later through UstawSQLDaneBaza.
            Myconn = New StructBazaSQL_NonCOM ' moze przyda sie do innych dzialan 
            If ZmianaBazy = True Then
                .ShowDialog(Me)
            Else
                ' Without COM data, the dialog appears only when no database was chosen before.
                ' With COM data, the user id, name, password and magazyn come from the dialog, and
                ' a positive user id lets the later login check skip the login window.
                If .com_dll = False Then
                    ComRun = False
                    If String.IsNullOrEmpty(.SQLWybranaBaza) Then .ShowDialog(Me)
                Else
                    Myconn.GTUserId = .com_GTUserID
                    Myconn.GTUserNazwiskoImie = .com_GTUserNazwiskoImie
                    GT_Login.UstawGTUserHaslo(.com_GTUserPasswd, Myconn, True)
                    Myconn.GTMagazynId = .com_GTMagId
                    ComRun = True
                End If
            End If
        End With
        With DialogBazy
            ' A False fmResult skips everything up to GTIns.Init and leaves Baza_OK False. The
            ' control teardown and the currency list clearing further down still run in that case.
            If .fmResult Then
                ' The settings must be copied into Myconn before Dispose, because the dialog's
                ' properties are read here.
                .UstawSQLDaneBaza(Myconn)
                .Dispose()
                If Not UstawSQL(Myconn, Reg_Proj, Me) Then
                    ZamknijSQL(Myconn.SqlConn)
                    Return False
                End If
                ' When the license check fails, the connection is closed. If the license was
                ' updated and needs a restart, the process ends; otherwise the function returns
                ' False.
                If Not LicInfo.ReadLicenseDB(Myconn.SqlConn, False, "", False) Then
                    ZamknijSQL(Myconn.SqlConn)
                    If LicInfo.LicencjaZaktualizowanaWymaganyRestart = True Then
                        Application.DoEvents()
                        End
                    Else
                        Return False
                    End If
                End If

                ' The login dialog runs when no GT user is known yet or the database was changed.
                ' A negative fmResult counts as a failed login and closes the connection.
                If Myconn.GTUserId <= 0 Or ZmianaBazy = True Then
                    'jesli ustalono login do bazy to znaczy ze ustalono to w SGTO - autoryzacja odbyla sie przy podawaniu loginu do bazy gdzie korzystano z danych uzytkownika w SGT ( w bazie )
                    fmLogowanie = New GT_Login
                    If fmLogowanie.Init(Myconn.SqlConn, Reg_Proj_XML, False, -1, "") Then
                        fmLogowanie.ShowDialog(Me)
                        If fmLogowanie.fmResult >= 0 Then
                            fmLogowanie.UstawUzytkownikGT(Myconn)
                        Else
                            ZamknijSQL(Myconn.SqlConn)
                            Return False
                        End If
                    Else
                        ZamknijSQL(Myconn.SqlConn)
                        Return False
                    End If
                End If

                OSF = New GT_SferaGT
                ' A Sfera start failure is fatal: an error is shown above other windows, Sfera is
                ' closed and the process ends.
                If Not OSF.SferaStart(Myconn, InsERT.ProduktEnum.gtaProduktSubiekt, Me, True, True) Then
                    MeTopMost(Me)
                    blad("Błąd Sfery uruchomienia Insert GT", Nothing, Nothing, Nothing)
                    OSF.ZamknijSfera(True)
                    Application.DoEvents()
                    End
                End If
                ' The magazyn id from Sfera replaces any value taken from the COM data earlier.
                Myconn.GTMagazynId = OSF.MagazynId()
                check_program_version()
                Me.Show()
                ' These selection strings are reset on every call, so a database change does not
                ' keep the previous database's selections.
                strKhCecha = "" : strTwCecha = "" : strKhGrupa = "" : strTwGrupa = ""

                ' Defaults are written only when this program number has no stored configuration,
                ' so existing settings are never overwritten. VMoney1 to VMoney4 set to -1 keep
                ' the feature and group selections below switched off, because those run only for
                ' values above 0 or exactly 1 or 2. VBool9 False makes the configuration window
                ' open on start.
                konf = New Konfiguracja_RALSAZA(Myconn.SqlConn, 1, ProgramNumer, Nothing)
                If konf.ConfigurationExists(Nothing) = False Then
                    konf.VInt1 = 0
                    konf.VInt2 = 0
                    konf.VInt3 = 0
                    konf.VInt4 = 0
                    konf.VInt5 = -1
                    konf.VInt6 = -10000 ' wybrano wszystkich 
                    konf.VInt7 = -10000 ' wybrano wszystkich 
                    konf.VInt8 = 139     ' cena dostawy

                    konf.VMoney1 = -1
                    konf.VMoney2 = -1
                    konf.VMoney3 = -1
                    konf.VMoney4 = -1

                    konf.VBool1 = False
                    konf.VBool2 = True  ' dwa dokumenty
                    konf.VBool3 = True  ' po wystawieniu edytuj
                    konf.VBool4 = False
                    konf.VBool5 = False
                    konf.VBool9 = False
                    konf.VStr1 = "-1"
                    konf.VStrL8 = "-1"

                    konf.VStrL9 = Konfiguracja_RALSAZA.ZakodujParametry({"", ""})
                    konf.VStrL10 = Konfiguracja_RALSAZA.ZakodujParametry({"", ""})
                    konf.WriteConfig(Nothing, Nothing)

                End If
                ZrobDaneRodzajowTowarow()

                ' A failed session setup lets the user continue. Answering No ends the process,
                ' and No is the default button.
                If SetInsertGT_pd_Sesja(Myconn.GTUserId, pdSesjaApplicationId.Subiekt, Myconn.SqlConn) = False Then
                    If MsgBox("Nie udało się poprawnie sesji połączeniowej z Subiektem GT. Niektóre obliczenia mogą nie być poprawne. Kontynuować ?", _
                              vbQuestion + vbYesNo + vbDefaultButton2, "Pytanie") = vbNo Then
                        End
                    End If
                End If
                ' From here on, a failure closes Sfera when it exists, which otherwise leaves only
                ' the SQL connection to close.
                If Not Init_Form() Then
                    If OSF IsNot Nothing Then OSF.ZamknijSfera(True) Else ZamknijSQL(Myconn.SqlConn)
                    Return False
                End If
                LogDB = New GTLogDB(Myconn.SqlConn, ProgramNumer, "ralsaza_LogKomunikacji")
                If LogDB.LogInited = False Then
                    If OSF IsNot Nothing Then OSF.ZamknijSfera(True) Else ZamknijSQL(Myconn.SqlConn)
                    Return False
                End If

                OSF.SetActiveWindowsSfera(False, Me)
                If Baza_OK = False Then
                    If OSF IsNot Nothing Then OSF.ZamknijSfera(True) Else ZamknijSQL(Myconn.SqlConn)
                    Return False
                End If
                lb_status.Text = "Zalogowano: " & Myconn.GTUserNazwiskoImie
                ' przyjmij ze korzysta user z nie znalezionym numerem NIP - tylko demo 
                If SprawdzNip(Myconn.SqlConn, okNip, False, Nothing) = False Then demo = True

                ' Jesli znaleziony nip to DEMO to uruchom liczenie szczegołówe przy sprzedaży zes znikneło 
                If (demo = False AndAlso SprawdzNip(Myconn.SqlConn, "111-11-11-111", False, Nothing) = True) Then
                    lb_Demo.Visible = True
                    WersjaUprawenien = 999
                    demo = True
                End If

                ' The three message templates carry the placeholders <RegProj> and <DemoData>; the
                ' split "<" + "RegProj>" still builds the same text. Only a False result stops
                ' startup, so the Then branch is empty on purpose.
                If Konfiguracja_RALSAZA.SprawdzWersjaDemoCzasowa(ProgramNumer, demo, WersjaDoPisania, WersjaUprawenien, Myconn.SqlConn, Reg_Proj, DemoData, Licencja_Numer, lb_Demo, okNip, False,
                    "<c><b>Aktywowano czasową wersję próbną programu <" + "RegProj></b><cr>Wersja DEMO aktywna do dnia: <" + "DemoData><cr>" +
                    "Po minięciu okresu testowego funkcjonalność programu zostanie ograniczona do pracy z podmiotem DEMO o NIP 111-11-11-111",
                    "<c><b>Uruchomiono wersję testową programu.</b><cr>Program będzie działał bez ograniczeń do dnia: <DemoData>",
                     "<c><b>Uruchomiono wersję DEMO programu. Minął czas testowy.</b><cr>Program bez ograniczeń działa tylko z podmiotem DEMO o numerze NIP 111-11-11-111") = True Then
                Else
                    If OSF IsNot Nothing Then OSF.ZamknijSfera(True) Else ZamknijSQL(Myconn.SqlConn)
                    Return False
                End If
            Else
                Baza_OK = False
            End If
        End With

        ' GTIns gets its Sfera object from Navireo or Subiekt according to Myconn.Navireo, so it
        ' needs a started OSF.
        If Baza_OK Then GTIns.Init(tx_GTnazwa, lb_symbol, Myconn.SqlConn, Subiekt_GT.GT_KhInstynkt.GTTypDok.FS, 500, 9)
        If Baza_OK Then
            If Myconn.Navireo Then
                GTIns.InitSfera(OSF.oNav)
            Else
                GTIns.InitSfera(OSF.oSGT)
            End If
            ' VBool9 is False in a freshly written configuration. The user is told to configure,
            ' and the configuration menu handler is called directly.
            If konf.VBool9 = False Then
                blad("Proszę przeprowadzić konfigurację programu", Nothing, Nothing, Nothing)

                KonfiguracjaToolStripMenuItem_Click(Nothing, Nothing)
            End If
        End If

        ' This runs even when the database step failed, so the new-contractor fields are always
        ' empty after the call.
        GTIns.NazwaNowegoKontrahenta = ""
        GTIns.SymbolNowegoKontrahenta = ""

        ' Controls left initialized by an earlier call are ended first, so a database change
        ' re-initializes them against the new connection.
        If opc_CechaTw.Zainicjowany Then opc_CechaTw.Zakoncz()
        If opc_GrupaTw.Zainicjowany Then opc_GrupaTw.Zakoncz()
        If opc_GrupaKh.Zainicjowany Then opc_GrupaKh.Zakoncz()
        If opc_CechaKh.Zainicjowany Then opc_CechaKh.Zakoncz()
        If cmbd_MagDst.Zainicjowany Then cmbd_MagDst.Zakoncz()
        If cmdD_PrzyczynaKorekty.Zainicjowany Then cmdD_PrzyczynaKorekty.Zakoncz()

        ' Each Init runs only while all earlier steps succeeded. The first failure skips the rest
        ' and becomes the return value.
        If Baza_OK Then Baza_OK = opc_CechaTw.Init(lk_Tw_Cecha_Lista, "Wybierz cechy towarów", DtTwCecha, "ctw_Id", "ctw_Nazwa", False, "dowolna", False, ToolTip1, False)
        If Baza_OK Then Baza_OK = opc_GrupaTw.Init(lk_Tw_Grupa_Lista, "Wybierz grupy towarów", DtTwGrupa, "grt_Id", "grt_Nazwa", False, "dowolna", False, ToolTip1, False)

        If Baza_OK Then Baza_OK = opc_CechaKh.Init(lk_Kh_Cecha_Lista, "Wybierz cechy kontrahentów", DtKhCecha, "ckh_Id", "ckh_Nazwa", False, "dowolna", False, ToolTip1, False)
        If Baza_OK Then Baza_OK = opc_GrupaKh.Init(lk_Kh_Grupa_Lista, "Wybierz grupy kontrahentów", DTKhGrupa, "grk_Id", "grk_Nazwa", False, "dowolna", False, ToolTip1, False)
        ' The magazyn list is loaded straight from sl_magazyn. The display text joins the symbol
        ' and name as "symbol - name".
        If Baza_OK Then Baza_OK = opc_Magazyny.Init(lk_MagazynySRC, "Wybierz magazyny z których liczyć dane Do korekty", Myconn.SqlConn, "Select mag_id, mag_symbol + ' - ' + mag_nazwa as Nazwa, mag_symbol FROM dbo.sl_magazyn", True, True, "dowolny", False, ToolTip1, "mag_symbol", False)
        cmbD_Waluta.Czysc()
        ' Only active currencies are offered, after which WybierzDowolny picks the "any" entry.
        If Baza_OK Then Baza_OK = cmbD_Waluta.Dodaj(Myconn.SqlConn, "SELECT wl_id, wl_Symbol FROM dbo.sl_Waluta WHERE wl_Aktywna=1", "wl_id", "wl_Symbol", -2, Nothing)
        If Baza_OK Then cmbD_Waluta.WybierzDowolny()
        If Baza_OK Then Baza_OK = cmdD_PrzyczynaKorekty.Init(lk_PowodKorekty, False, "", False, "", False)
        If Baza_OK Then Baza_OK = cmdD_PrzyczynaKorekty.Dodaj(DTPrzyczynaKorekty, "pkr_Id", "pkr_nazwa", -2)
        ' The destination magazyn list starts from the stored konf.VInt3.
        If Baza_OK Then Baza_OK = cmbd_MagDst.Init(lk_MagazynDST, Myconn.SqlConn, konf.VInt3, False)

        ' Stored ids are applied only when positive, so the default 0 leaves the service and the
        ' correction reason unselected.
        If Baza_OK AndAlso konf.VInt1 > 0 Then fm_konfiguracja.PokazUslugeKorekta(konf.VInt1, UslTwId, lk_UslugaKorekta)
        If Baza_OK AndAlso konf.VInt2 > 0 Then cmdD_PrzyczynaKorekty.WybierzOpcjeID(konf.VInt2)
        If Baza_OK AndAlso konf.VMoney1 > 0 Then Baza_OK = opc_CechaTw.ZaznaczID(strTwCecha)
        If Baza_OK AndAlso konf.VMoney2 > 0 Then Baza_OK = opc_GrupaTw.ZaznaczID(strTwGrupa)
        If Baza_OK AndAlso konf.VMoney3 > 0 Then Baza_OK = opc_CechaKh.ZaznaczID(strKhCecha)
        If Baza_OK AndAlso konf.VMoney4 > 0 Then Baza_OK = opc_GrupaKh.ZaznaczID(strKhGrupa)
        ' The product kind and the magazyn selections are applied unconditionally. The magazyn
        ' selection comes from VStrL8, which defaults to "-1".
        If Baza_OK Then Baza_OK = opc_RodzajTw.ZaznaczID(strTwRodzajSplit)
        If Baza_OK Then Baza_OK = opc_Magazyny.ZaznaczID(konf.VStrL8)
        If Baza_OK Then
            ' Values 1 and 2 tick the "version" box and select that option in the combo; any other
            ' value, such as the default -1, leaves both unchanged. For example, VMoney2 = 2 ticks
            ' ch_Tw_Grupa_Wersja and selects option 2 in cmbD_GrupaTw. The same rule repeats for
            ' the other three.
            Select Case konf.VMoney1
                Case 1
                    ch_Tw_Cecha_Wersja.Checked = True
                    cmbD_CechaTw.WybierzOpcjeID(1)
                Case 2
                    ch_Tw_Cecha_Wersja.Checked = True
                    cmbD_CechaTw.WybierzOpcjeID(2)
            End Select
            Select Case konf.VMoney2
                Case 1
                    ch_Tw_Grupa_Wersja.Checked = True
                    cmbD_GrupaTw.WybierzOpcjeID(1)
                Case 2
                    ch_Tw_Grupa_Wersja.Checked = True
                    cmbD_GrupaTw.WybierzOpcjeID(2)
            End Select
            Select Case konf.VMoney3
                Case 1
                    ch_Kh_Cecha_Wersja.Checked = True
                    cmbD_CechaKh.WybierzOpcjeID(1)
                Case 2
                    ch_Kh_Cecha_Wersja.Checked = True
                    cmbD_CechaKh.WybierzOpcjeID(2)
            End Select
            Select Case konf.VMoney4
                Case 1
                    ch_Kh_Grupa_Wersja.Checked = True
                    cmbD_GrupaKh.WybierzOpcjeID(1)
                Case 2
                    ch_Kh_Grupa_Wersja.Checked = True
                    cmbD_GrupaKh.WybierzOpcjeID(2)
            End Select

            ch_EdytujKorektePoWystawieniu.Checked = konf.VBool3
            ch_KorektaGrupyTwarowe.Checked = konf.VBool4

            ' The text uses a comma as the decimal separator.
            tx_prc.Text = "0,000"
            tx_Adres.Text = ""

            ' The grid is detached before the table is cleared. Rows and columns are both removed
            ' so the query below rebuilds the schema from scratch.
            dgv_dok.DataSource = Nothing
            DTVObroty.Clear()
            DTVObroty.Rows.Clear()
            DTVObroty.Columns.Clear()
            If Baza_OK Then
                ' WHERE 1=0 returns no rows, only columns. The aliases reuse dok__Dokument
                ' columns, plus the bit and image casts, so that each column gets the wanted data
                ' type.
                Baza_OK = sql_Select(Myconn.SqlConn, True, DTVObroty, "SELECT CAST (0 as bit) as Zaznacz, dok_Nr as Id, dok_Nr as IdO, dok_NrPelny as Symbol, dok_NrPelny as Nazwa, dok_NrPelny as Odbiorca, dok_DataWyst as Data, dok_NrPelny as Dokum, dok_WartNetto as WartN, dok_WartNetto as WartB, dok_WartNetto as WartR, dok_WartNetto as WartNP, dok_WartNetto as WartBP, dok_WartNetto as WartRP, dok_WartNetto as Rabat, CAST (0 as bit) as WalutaKonv, dok_NrPelny as Waluta, dok_NrPelny as kat_nazwa, dok_Uwagi, CAST (null as image) as flw, dok_nr as flg_Numer, dok_NrPelny as flg_Text FROM dbo.dok__Dokument WHERE 1=0", "Błąd inicjalizacji tabeli obrotów", Nothing, 1500, Nothing)

            End If
            ' PrgInit records success up to this point. Failures in the print view or log cleanup
            ' steps below change the return value but not PrgInit.
            PrgInit = Baza_OK
            If Baza_OK Then
                UstawDGV(rb_KFSPoj.Checked())
                PrzeliczNettoRabat()
            End If
            If Baza_OK Then DodajWydrukKFSWidok(False)
            If Baza_OK Then CzyscLogSkasowaneKFS()

        End If
        Return Baza_OK
    End Function
#End Region
#Region "Utworzenie lub uaktualnienie wzorca wydruku w bazie danych na potrzeby KFZ"
    ''' <summary>
    ''' Returns True only when the template file was read in full and all three inserts were
    ''' committed. Konfiguracja True adds a message when the file is missing; otherwise that case
    ''' returns False silently.
    ''' </summary>
    Friend Shared Function InsertWzorzezKFS(ByVal Konfiguracja As Boolean) As Boolean
        Dim Baza_OK As Boolean = True
        Dim NaglowekId, WzorzecKWId, WzorzecKPId As Integer
        Dim WzorzecPZId, WzorzecWZId As Integer

        Dim SqlParams(8) As SqlParameter
        Dim IDPliku, IDP, IDW As Integer
        Dim DtWzorzec As New DataTable

        Dim tran As SqlTransaction = Nothing
        Dim NazwaPliku As String

        Dim Plik As FileInfo
        Dim RptBin(4096) As Byte
        Dim PlikSciezkaProgramu As String

        NazwaPliku = "2014_KFS_zbiorcza_ralsaza_bez_MPP_JPK.rptcmp"
        ' The file is chosen by GT version: below 5800 the first name is used, from 5800 to 6399
        ' the MPP file, and from 6400 the JPK file. For example, GTWersja 6000 selects
        ' "2014_KFS_zbiorcza_ralsaza_MPP_od_GT158.rptcmp".
        If Myconn.GTWersja >= 5800 AndAlso Myconn.GTWersja < 6400 Then NazwaPliku = "2014_KFS_zbiorcza_ralsaza_MPP_od_GT158.rptcmp"
        If Myconn.GTWersja >= 6400 Then NazwaPliku = "2014_KFS_zbiorcza_ralsaza_JPK_od_GT164.rptcmp"
        PlikSciezkaProgramu = Path.Combine(StartowyDir, NazwaPliku)
        Try
            If File.Exists(PlikSciezkaProgramu) = False Then
                If Konfiguracja Then blad("Brak pliku ze wzorcem wydruku...Dodanie nie jest możliwe.", Nothing, Nothing, Nothing)
                Return False
            End If
        Catch ex As Exception
            blad("~Bład sprawdzania obecności pliku wzorca wydruku", ex, Nothing, Nothing)
            Return False
        End Try
        Try
            Plik = New FileInfo(PlikSciezkaProgramu)
            Dim st As FileStream = Plik.OpenRead   ' mamy teraz zainicjowany plik wzorca 
            ' The buffer is resized to the exact file length. A shorter read marks failure, but
            ' the stream is still closed.
            Array.Resize(RptBin, CInt(Plik.Length))
            Dim Przeczytano As Integer = st.Read(RptBin, 0, CInt(Plik.Length))
            If Plik.Length <> Przeczytano Then
                blad("Błąd odczytu pliku wzorca wydruków", Nothing, Nothing, Nothing)
                Baza_OK = False
            End If
            st.Close()
        Catch ex As Exception
            blad("Błąd odczytu pliku wzorca wydruków", ex, Nothing, Nothing)
            Baza_OK = False
        End Try

        If Baza_OK Then
            Try
                ' Przypisanie domyslnego naglowka oraz wzorcow wydruków

                NaglowekId = -1 : WzorzecKPId = 0 : WzorzecKWId = 0 : WzorzecPZId = 0 : WzorzecWZId = 0
                Dim SQLW As String
                ' One row of five scalar subqueries comes back. A subquery with no match returns
                ' DBNull, which keeps the default -1 or 0 set above, and the values are taken only
                ' when exactly one row arrives.
                SQLW = "SELECT (SELECT TOP 1 wngl_id FROM dbo.wy_Naglowek WHERE wngl_TypNaglowka=1) as Naglowek, " + _
                        "(SELECT TOP 1wzd_WzorzecId FROM dbo.wy_WzDomyslny WHERE wzd_Typ=131) as KP, " + _
                           "(SELECT TOP 1 wzd_WzorzecId FROM dbo.wy_WzDomyslny WHERE wzd_Typ=132) as KW, " + NewLine(1)
                SQLW += "(SELECT TOP 1 wzd_WzorzecId FROM dbo.wy_WzDomyslny WHERE wzd_Typ=128) As PZ, " + _
                           "(SELECT TOP 1 wzd_WzorzecId FROM dbo.wy_WzDomyslny WHERE wzd_Typ=121) As WZ"
                If sql_Select(Myconn.SqlConn, True, DtWzorzec, SQLW, "Błąd odczytu danych domyślnych wzorców wydruku", Nothing, 1500, Nothing) AndAlso DtWzorzec.Rows.Count = 1 Then
                    If Not IsDBNull(DtWzorzec.Rows(0)("Naglowek")) Then NaglowekId = CInt(DtWzorzec.Rows(0)("Naglowek"))
                    If Not IsDBNull(DtWzorzec.Rows(0)("KP")) Then WzorzecKPId = CInt(DtWzorzec.Rows(0)("KP"))
                    If Not IsDBNull(DtWzorzec.Rows(0)("KW")) Then WzorzecKWId = CInt(DtWzorzec.Rows(0)("KW"))
                    If Not IsDBNull(DtWzorzec.Rows(0)("PZ")) Then WzorzecPZId = CInt(DtWzorzec.Rows(0)("PZ"))
                    If Not IsDBNull(DtWzorzec.Rows(0)("WZ")) Then WzorzecWZId = CInt(DtWzorzec.Rows(0)("WZ"))
                End If

                ' The new ids are obtained under the same transaction as the inserts. The
                ' wy_WzPowiazany and wy_Plik rows both point to the template through @ID1.
                tran = Myconn.SqlConn.BeginTransaction
                ' ID1 - WzID, ID2 - wwzID, NzWz - Typ wydruku ( nazwa ) , WZI - zawartosc pliku, ID3 - plik id 
                IDW = tbl_insIdent_max_id(Myconn.SqlConn, "wy_Wzorzec", 1, tran)
                IDP = tbl_insIdent_max_id(Myconn.SqlConn, "wy_WzPowiazany", 1, tran)
                IDPliku = tbl_insIdent_max_id(Myconn.SqlConn, "wy_Plik", 1, tran)
                SqlParams(0) = New System.Data.SqlClient.SqlParameter("@ID1", IDW)
                SqlParams(0).SqlDbType = SqlDbType.Int
                SqlParams(1) = New System.Data.SqlClient.SqlParameter("@ID2", IDP)
                SqlParams(1).SqlDbType = SqlDbType.Int
                SqlParams(2) = New System.Data.SqlClient.SqlParameter("@NzWz", "Korekta zbiorcza RALSAZA z dokumentami korygowanymi")
                SqlParams(2).SqlDbType = SqlDbType.VarChar
                ' The image parameter's size is the buffer length, which matches the file length
                ' after the resize.
                SqlParams(3) = New System.Data.SqlClient.SqlParameter("@WZI", SqlDbType.Image, RptBin.Length)
                SqlParams(3).Value = RptBin
                SqlParams(4) = New System.Data.SqlClient.SqlParameter("@ID3", IDPliku)
                SqlParams(4).SqlDbType = SqlDbType.Int
                SqlParams(5) = New System.Data.SqlClient.SqlParameter("@KP", WzorzecKPId)
                SqlParams(5).SqlDbType = SqlDbType.Int
                SqlParams(6) = New System.Data.SqlClient.SqlParameter("@KW", WzorzecKWId)
                SqlParams(6).SqlDbType = SqlDbType.Int
                SqlParams(7) = New System.Data.SqlClient.SqlParameter("@WZ", WzorzecWZId)
                SqlParams(7).SqlDbType = SqlDbType.Int
                SqlParams(8) = New System.Data.SqlClient.SqlParameter("@PZ", WzorzecPZId)
                SqlParams(8).SqlDbType = SqlDbType.Int

                SQLW = "INSERT INTO dbo.[wy_Wzorzec] (wzw_Id,wzw_Typ,wzw_Zrodlo,wzw_Nazwa,wzw_TypPliku,wzw_IloscKopii,wzw_NaglowekRaportuId,wzw_UkladStrony) " + NewLine(1)
                ' With no default header (NaglowekId -1 or 0), NULL is written instead of an id.
                SQLW += "   VALUES(@ID1,107,3,@NzWz,0,2," + If(NaglowekId > 0, NaglowekId.ToString, "NULL") + ",0) " + NewLine(1)
                SQLW += "INSERT INTO dbo.[wy_WzPowiazany] (wpw_Id,wpw_IdWzorca,wpw_DrukujKP,wpw_DrukujKW,wpw_DrukujPZ,wpw_DrukujWZ,wpw_LiczbaKopiiKP,wpw_LiczbaKopiiKW,wpw_LiczbaKopiiPZ,wpw_LiczbaKopiiWZ,wpw_IdWzorcaKP,wpw_IdWzorcaKW,wpw_IdWzorcaPZ,wpw_IdWzorcaWZ,wpw_DrukujPrzelew,wpw_LiczbaKopiiPrzelewu) " + NewLine(1)
                SQLW += "    VALUES (@ID2,@ID1,0,0,0,0,2,2,1,1,@KP,@KW,@PZ,@WZ,0,1) " + NewLine(1)
                SQLW += "INSERT INTO dbo.[wy_Plik] (wpl_Id,wpl_WzorzecId,wpl_PlikRaportu,wpl_NrStrony,wpl_NazwaPliku) VALUES (@ID3,@ID1,@WZI,0,'2014_KFS_zbiorcza_ralsaza.rpt')"
                ' All three INSERTs are sent as one batch sharing the parameter array, so they
                ' succeed or fail together within the transaction.
                Baza_OK = sql_Exec(Myconn.SqlConn, True, SQLW, Nothing, tran, SqlParams, 1500)

            Catch ex As Exception
                blad("Błąd wgrania wzorca wydruku do bazy danych", ex, Nothing, Nothing)
                Baza_OK = False
            End Try

            ' The transaction commits only when every step succeeded and rolls back otherwise. It
            ' is Nothing when a failure came before BeginTransaction. Exceptions from Commit or
            ' Rollback are caught without changing the returned value.
            Try
                If tran IsNot Nothing Then
                    If Baza_OK Then
                        tran.Commit()
                    Else
                        tran.Rollback()
                    End If
                End If
            Catch ex As Exception

            End Try
        End If
        Return Baza_OK
    End Function

#End Region

End Class
