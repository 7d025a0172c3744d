' Sets up the main window and marks the collective correction documents the program creates. For
' each correction document, ZapiszLogPoleWlasneFlaga can set a category, set a flag with a comment
' (UstawFlage) and append to a text own field (UstawPoleWlasne). It then writes a log row whose
' status adds 1, 2 and 4 for the steps that succeeded. CzyscLogSkasowaneKFS finds log rows whose
' glg_DokId is no longer in dbo.dok__Dokument, undoes the same three marks by testing those bit
' values in glg_iParam2, and deletes the rows. The setting konf.VInt6 becomes an SQL column
' through LsPolaFS, which ReloadPolaWlasne fills once Init_Form has read the dictionaries.
Imports Wspolne_RALSAZA
Imports KorektyZbiorczeSGT.Obroty
Imports KorektyZbiorczeSGT.Zbiorcze


Partial Public Class Form1
    Inherits Form

    ''' <summary>
    ''' Turns the bits of konf.VInt8 into strTwRodzajSplit, in ascending bit order and joined by
    ''' Chr(253). For example, VInt8 = 11 has bits 1, 2 and 8 set and gives "1", Chr(253), "2",
    ''' Chr(253), "8". It also loads the goods and contractor feature and group settings.
    ''' </summary>
    Friend Shared Sub ZrobDaneRodzajowTowarow()
        ' The lines below only append, so the shared field must be emptied first or a second call
        ' would extend the previous result.
        strTwRodzajSplit = ""
        ' The separator is added only once something is already in the string, so the result never
        ' starts with Chr(253).
        If (konf.VInt8 And 1) = 1 Then strTwRodzajSplit = strTwRodzajSplit & If(strTwRodzajSplit.Length = 0, "", Chr(253)) & "1"
        If (konf.VInt8 And 2) = 2 Then strTwRodzajSplit = strTwRodzajSplit & If(strTwRodzajSplit.Length = 0, "", Chr(253)) & "2"
        If (konf.VInt8 And 4) = 4 Then strTwRodzajSplit = strTwRodzajSplit & If(strTwRodzajSplit.Length = 0, "", Chr(253)) & "4"
        If (konf.VInt8 And 8) = 8 Then strTwRodzajSplit = strTwRodzajSplit & If(strTwRodzajSplit.Length = 0, "", Chr(253)) & "8"
        If (konf.VInt8 And 16) = 16 Then strTwRodzajSplit = strTwRodzajSplit & If(strTwRodzajSplit.Length = 0, "", Chr(253)) & "16"
        If (konf.VInt8 And 128) = 128 Then strTwRodzajSplit = strTwRodzajSplit & If(strTwRodzajSplit.Length = 0, "", Chr(253)) & "128"

        ' The goods feature and group are taken only when the decoded setting has exactly two
        ' parts; otherwise strTwCecha and strTwGrupa keep their previous values.
        Dim sVal As String() = Konfiguracja_RALSAZA.DekodujParametry(konf.VStrL9)
        If sVal.Length = 2 Then
            strTwCecha = sVal(0)
            strTwGrupa = sVal(1)
        End If

        ' Same rule for the contractor feature and group, read from VStrL10.
        sVal = Konfiguracja_RALSAZA.DekodujParametry(konf.VStrL10)
        If sVal.Length = 2 Then
            strKhCecha = sVal(0)
            strKhGrupa = sVal(1)
        End If
    End Sub

    ''' <summary>
    ''' Undoes the marks left by corrections that have since been deleted, then removes their log
    ''' rows. The work runs as one batch of statements built from the enabled settings.
    ''' </summary>
    Private Sub CzyscLogSkasowaneKFS()
        Dim DT As New DataTable
        Dim SQLstr, StatusPoprzedni As String
        Dim bBlad As Boolean
        ' The current status text is saved so it can be put back at the end, whatever the outcome.
        StatusPoprzedni = lb_status.Text
        lb_status.Text = "Czyszczenie logu korekt..."
        ' DoEvents lets the label repaint before the blocking SQL calls.
        SS1.Refresh() : Application.DoEvents()
        Dim PoleSQL As String = ""

        ' Finds the column of the configured own field. When VInt6 is -10000 or less, or no entry
        ' of LsPolaFS matches it, PoleSQL stays empty and the own-field step is left out of the
        ' batch.
        If konf.VInt6 > -10000 Then
            For Each Pw As Wspolne_RALSAZA.PolaWlasne In Form1.LsPolaFS
                If Pw.IDPola = konf.VInt6 Then
                    PoleSQL = Pw.PoleSQL
                    Exit For
                End If
            Next
        End If
        ' This query only checks whether any orphaned log rows exist; their contents are not read
        ' here.
        SQLstr = "SELECT * FROM dbo.ralsaza_LogKomunikacji WHERE glg_PrgId=50 AND glg_Rodzaj=1 AND glg_Status=1 AND glg_DokId NOT IN (SELECT dok_id FROM dbo.dok__Dokument)"
        bBlad = Not sql_Select(Myconn.SqlConn, True, DT, SQLstr, "Błąd sprawdzenie skasowanych korekt zbiorczych", Nothing, 1500)
        ' When the check fails or finds nothing, nothing is changed and only the status label is
        ' restored.
        If Not bBlad AndAlso DT.Rows.Count > 0 Then
            SQLstr = ""
            If Not String.IsNullOrEmpty(PoleSQL) Then
                ' For log rows with bit 4, the logged number glg_sParam2 is removed from the own
                ' field, double spaces are collapsed and the ends trimmed; an empty result becomes
                ' NULL. Example: "FS 1 FS 2" minus "FS 1" leaves " FS 2", stored as "FS 2".
                SQLstr = "UPDATE dbo.pw_Dane SET " & PoleSQL & " =  CASE WHEN LEN (LTRIM (RTRIM (REPLACE (REPLACE (" & PoleSQL & ",glg_sParam2,''),'  ',' '))))=0 THEN NULL ELSE LTRIM (RTRIM (REPLACE (REPLACE (" & PoleSQL & ",glg_sParam2,''),'  ',' '))) END FROM dbo.ralsaza_LogKomunikacji L LEFT JOIN dbo.pw_Dane P ON (P.pwd_IdObiektu=glg_iParam1 AND P.pwd_TypObiektu IN (-2, -26, -32, -33, -34, -37)) " & NewLine(1)
                SQLstr &= " WHERE glg_PrgId=50 AND glg_Rodzaj=1 AND glg_Status=1 AND glg_DokId NOT IN (SELECT dok_id FROM dbo.dok__Dokument) AND (glg_iParam2 & 4)=4" & NewLine(1)
            End If
            ' The flag step covers log rows with bit 2 whose document still carries flag VInt5. It
            ' first strips the logged number from the flag comment, then deletes the flag rows.
            If konf.VInt5 > 0 Then
                SQLstr &= "UPDATE dbo.fl_Wartosc SET " &
                                   "flw_Komentarz = LTRIM (RTRIM (REPLACE (REPLACE (flw_Komentarz,glg_sParam2,''),'  ',' '))) " &
                                "FROM dbo.ralsaza_LogKomunikacji L LEFT JOIN dbo.fl_Wartosc F ON (F.flw_IdObiektu=glg_iParam1 AND F.flw_IdGrupyFlag IN (4,5)) " & NewLine(1) &
                                " WHERE L.glg_PrgId=50 AND L.glg_Rodzaj=1 AND L.glg_Status=1 AND L.glg_DokId NOT IN (SELECT dok_id FROM dbo.dok__Dokument) AND (glg_iParam2 & 2)=2 AND F.flw_IdFlagi=" & konf.VInt5.ToString() & NewLine(1)
                ' A flag row is deleted only when its document has no log row from a correction
                ' that still exists, so a document marked by several corrections keeps its flag.
                SQLstr &= "DELETE FROM dbo.fl_Wartosc WHERE flw_IdFlagi=" & konf.VInt5.ToString() & " AND flw_IdGrupyFlag IN (4,5) AND flw_IdObiektu IN (SELECT flw_IdObiektu FROM dbo.ralsaza_LogKomunikacji L LEFT JOIN dbo.fl_Wartosc F ON (F.flw_IdObiektu=glg_iParam1 AND F.flw_IdGrupyFlag IN (4,5)) " & NewLine(1) &
                                " WHERE L.glg_PrgId=50 AND L.glg_Rodzaj=1 AND L.glg_Status=1 AND L.glg_DokId NOT IN (SELECT dok_id FROM dbo.dok__Dokument) AND (glg_iParam2 & 2)=2 AND F.flw_IdFlagi=" & konf.VInt5.ToString() & NewLine(1)
                ' ISNULL turns NULL into -1 because a NULL in a NOT IN list makes the whole
                ' condition return no rows.
                SQLstr &= "    AND L.glg_iParam1 NOT IN (SELECT ISNULL (glg_iParam1,-1) FROM dbo.ralsaza_LogKomunikacji O WHERE glg_DokId IN (SELECT dok_id FROM dbo.dok__Dokument))) " & NewLine(1)
            End If
            ' For log rows with bit 1, documents still in category VInt4 get back the default
            ' dkp_KatId for their type and subtype. Documents still referenced by an existing
            ' correction are excluded by the same NOT IN rule.
            If konf.VInt4 > 0 Then
                SQLstr &= "UPDATE dbo.dok__Dokument SET dok_KatId=dkp_KatId " &
                    "FROM dbo.ralsaza_LogKomunikacji L LEFT JOIN dbo.dok__dokument D ON (D.dok_id=L.glg_iParam1) LEFT JOIN dbo.dok_Parametr P ON (P.dkp_Typ=D.dok_Typ AND P.dkp_Podtyp=D.dok_PodTyp) " & NewLine(1) &
                    "  WHERE L.glg_PrgId=50 AND L.glg_Rodzaj=1 AND L.glg_Status=1 AND L.glg_DokId NOT IN (SELECT dok_id FROM dbo.dok__Dokument) AND (glg_iParam2 & 1)=1 AND D.dok_KatId=" & konf.VInt4.ToString() & NewLine(1)
                SQLstr &= "    AND L.glg_iParam1 NOT IN (SELECT ISNULL (glg_iParam1,-1) FROM dbo.ralsaza_LogKomunikacji O WHERE glg_DokId IN (SELECT dok_id FROM dbo.dok__Dokument)) " & NewLine(1)
            End If
            ' The log rows are deleted last because every earlier statement in the batch selects
            ' through them. The statements are joined with NewLine and sent in one sql_Exec call.
            SQLstr &= "DELETE FROM dbo.ralsaza_LogKomunikacji WHERE glg_PrgId=50 AND glg_Rodzaj=1 AND glg_Status=1 AND glg_DokId NOT IN (SELECT dok_id FROM dbo.dok__Dokument)"
            sql_Exec(Myconn.SqlConn, True, SQLstr, "Błąd sprzątania po skasowanych korektach zbiorczych", Nothing, Nothing, 1500)
        End If
        lb_status.Text = StatusPoprzedni
        SS1.Refresh() : Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Sets flag FlagaId on document DokId with DokNr as the comment. It returns False when the
    ''' read fails, the document is missing, or its dok_Typ is neither 2 nor 6. Type 2 uses flag
    ''' group 4 and type 6 uses group 5.
    ''' </summary>
    Private Function UstawFlage(DokId As Integer, FlagaId As Integer, DokNr As String) As Boolean
        Dim SQLstr As String
        Dim ObiektId As Integer = -1
        Dim bKorekta As Boolean
        Dim blad As Boolean
        Dim czyFlaga As Boolean = False
        Dim DT2 As New DataTable
        blad = Not sql_Select(Myconn.SqlConn, True, DT2, "Select dok_id, dok_Typ, flw_IdObiektu, flw_IdFlagi FROM dbo.dok__dokument D LEFT JOIN dbo.fl_Wartosc F On (D.dok_id=F.flw_IdObiektu And F.flw_IdGrupyFlag In (4,5)) WHERE D.dok_id=" & DokId.ToString)
        If blad OrElse DT2.Rows.Count = 0 Then Return False
        ' ObiektId stays -1 unless the document already has a flag row in group 4 or 5; czyFlaga
        ' records whether that row already holds FlagaId.
        If Not IsDBNull(DT2.Rows(0)("flw_IdObiektu")) Then
            ObiektId = DT2.Rows(0)("flw_IdObiektu")
            If Not IsDBNull(DT2.Rows(0)("flw_IdFlagi")) AndAlso DT2.Rows(0)("flw_IdFlagi") = FlagaId Then czyFlaga = True
        End If
        If Not IsDBNull(DT2.Rows(0)("dok_Typ")) Then
            If DT2.Rows(0)("dok_typ") = 6 Then
                bKorekta = False
            ElseIf DT2.Rows(0)("dok_typ") = 2 Then
                bKorekta = True
            Else
                Return False
            End If
        Else
            Return False
        End If
        If ObiektId > 0 Then
            ' An existing row keeps its comment and appends DokNr after a space only when it
            ' already had the same flag; otherwise the comment is replaced. The result is cut to
            ' 1000 characters. Example: "FS 1" plus "FS 2" gives "FS 1 FS 2".
            SQLstr = "UPDATE dbo.fl_Wartosc Set flw_IdFlagi=" & FlagaId.ToString & ", flw_IdUzytkownika=" & Myconn.GTUserId.ToString() & ", flw_CzasOstatniejZmiany=GETDATE(), " &
                        "flw_Komentarz=LEFT (" & If(czyFlaga, "flw_Komentarz+' ", "'") & str2sql(DokNr) & "',1000) WHERE flw_IdGrupyFlag=" & IIf(bKorekta, "4", "5") &
                        " AND flw_IdObiektu=" & DokId.ToString()
        Else
            ' A document without a flag row gets a new one with flw_TypObiektu 0 and DokNr as the
            ' whole comment.
            SQLstr = "INSERT INTO dbo.fl_Wartosc (flw_IdGrupyFlag,flw_TypObiektu,flw_IdObiektu,flw_IdFlagi,flw_Komentarz,flw_IdUzytkownika,flw_CzasOstatniejZmiany) VALUES (" &
                    If(bKorekta, "4", "5") & ",0," & DokId.ToString() & "," & FlagaId.ToString()
            SQLstr &= ",'" & str2sql(DokNr) & "'," & Myconn.GTUserId.ToString & ",GETDATE())"
        End If
        Return sql_Exec(Myconn.SqlConn, True, SQLstr, Nothing, Nothing, Nothing, 1500)
    End Function

    ''' <summary>
    ''' Appends DokNr to the own-field column PoleWSQL of document DokId. It updates the document's
    ''' pw_Dane row, or inserts one when none exists. An empty column name returns False before any
    ''' database access.
    ''' </summary>
    Private Function UstawPoleWlasne(DokId As Integer, DokNr As String, PoleWSQL As String) As Boolean

        Dim TypObiektu As Integer
        Dim ObiektId As Integer = -1

        Dim blad As Boolean
        Dim SQLstr As String
        Dim DT As New DataTable
        If String.IsNullOrEmpty(PoleWSQL) Then Return False
        blad = Not sql_Select(Myconn.SqlConn, True, DT, "SELECT dok_id, dbo.fnMAKE_DOKPARAM(dok_Typ, dok_Podtyp) as dok_Long, dok_Typ, pwd_Id FROM dbo.dok__dokument D LEFT JOIN dbo.pw_Dane P ON (D.dok_id=P.pwd_IdObiektu AND P.pwd_TypObiektu IN (-2, -26, -32, -33, -34, -37)) WHERE D.dok_id=" & DokId.ToString)
        If blad OrElse DT.Rows.Count = 0 Then Return False
        ' pwd_Id is filled only when the document already has a pw_Dane row of one of the listed
        ' object types.
        If Not IsDBNull(DT.Rows(0)("pwd_Id")) Then ObiektId = DT.Rows(0)("pwd_Id")
        If Not IsDBNull(DT.Rows(0)("dok_Typ")) Then
            ' The object type is needed only for a new row. Document kinds not listed return
            ' False; 131077 and 131075 both map to -34.
            Select Case DT.Rows(0)("dok_Long")
                Case 131072 ' Faktury
                    TypObiektu = -2
                Case 131073 ' Faktury KP
                    TypObiektu = -32
                Case 131074 ' Rachunki
                    TypObiektu = -33
                Case 131077 ' Krajowa faktura zaliczkowa
                    TypObiektu = -34
                Case 131075 ' Paragony
                    TypObiektu = -34
                Case 393216 ' zamówienia klienta
                    TypObiektu = -26
                Case 393217 ' zamówienie dostawcy
                    TypObiektu = -37
                Case Else
                    Return False
            End Select
        Else
            Return False
        End If
        If ObiektId > 0 Then
            ' Existing text gets a space and DokNr appended, then is trimmed and cut to 50
            ' characters. Example: NULL becomes "" and then "FS 2"; "FS 1" becomes "FS 1 FS 2".
            SQLstr = "UPDATE dbo.pw_Dane SET " & PoleWSQL & " =LEFT (LTRIM (RTRIM (ISNULL (" & PoleWSQL & ",'')+' " & str2sql(DokNr) &
                                     "')),50) WHERE pwd_id=" & ObiektId.ToString()
        Else
            ' A new key comes from tbl_insIdent_max_id; a value of 0 or less stops with False.
            ' DokNr is cut to 50 characters to match the update path.
            ObiektId = tbl_insIdent_max_id(Myconn.SqlConn, "pw_Dane", 1, Nothing)
            If ObiektId > 0 Then
                SQLstr = "INSERT INTO dbo.pw_Dane (pwd_Id,pwd_TypObiektu,pwd_IdObiektu," & PoleWSQL & ") VALUES " &
                        "(" & ObiektId.ToString & "," & TypObiektu.ToString & "," & DokId.ToString() & ",'" & str2sql(Strings.Left(DokNr, 50)) & "')"
            Else
                Return False
            End If
        End If
        Return Not String.IsNullOrEmpty(SQLstr) AndAlso sql_Exec(Myconn.SqlConn, True, SQLstr, Nothing, Nothing, Nothing, 1500)
    End Function

    ''' <summary>
    ''' Marks each listed document with the correction KFSNrPelny and logs it against the correction
    ''' KFSDokId and contractor KhId.
    ''' </summary>
    Private Function ZapiszLogPoleWlasneFlaga(DokIds As List(Of cNumeryDok), KFSDokId As Integer, KFSNrPelny As String, KhId As Integer) As Boolean
        Dim bStatus As Boolean = True
        Dim Status As Integer
        Dim SQLstr As String = ""
        ' Same own-field lookup as in CzyscLogSkasowaneKFS, so both methods resolve VInt6 to the
        ' same column.
        If konf.VInt6 > -10000 Then
            For Each Pw As Wspolne_RALSAZA.PolaWlasne In Form1.LsPolaFS
                If Pw.IDPola = konf.VInt6 Then
                    SQLstr = Pw.PoleSQL
                    Exit For
                End If
            Next
        End If

        For Each KFS As cNumeryDok In DokIds
            ' Status is a per-document bit sum. For example, category set, flag failed and own
            ' field set gives 1 + 4 = 5.
            Status = 0
            If konf.VInt4 > 0 Then
                ' The category is overwritten with VInt4 whatever it was before; only a successful
                ' statement adds 1.
                If sql_Exec(Myconn.SqlConn, True, "UPDATE dbo.dok__Dokument SET dok_KatId=" & konf.VInt4.ToString & " WHERE dok_id=" & KFS.DokId, "Błąd wykonania skryptu SQL.", Nothing, Nothing, 1500) Then Status = Status + 1
            End If
            If konf.VInt5 > 0 AndAlso UstawFlage(KFS.DokId, konf.VInt5, KFSNrPelny) Then Status = Status + 2
            If konf.VInt6 > -10000 AndAlso Not String.IsNullOrEmpty(SQLstr) Then
                If UstawPoleWlasne(KFS.DokId, KFSNrPelny, SQLstr) Then Status = Status + 4
            End If
            ' A log row is written for every document, even when Status is 0. It records the
            ' document's own number KFS.DokNr and the correction number.
            LogDB.DodajZapisLog(1, KFSDokId, 1, KhId, "", KFS.DokId, Status, -1, KFS.DokNr, KFSNrPelny, "", DateTime.Now, Nothing)
        Next
        Return bStatus
    End Function

    ''' <summary>
    ''' Shows the document, brings the window forward when ComRun is set, and clears watektrwa.
    ''' </summary>
    Private Sub wyswietl_dok()
        oDok.Wyswietl()
        If ComRun Then OSF.SetActiveWindowsSfera(False, Me)
        watektrwa = False
    End Sub

    Private Sub WyjscieToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles WyjscieToolStripMenuItem.Click
        ' End terminates the process right after the form closes, so nothing after this line runs.
        Me.Close() : Application.DoEvents() : End
    End Sub

    Private Sub Form1_close(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.FormClosed
        ' When OSF exists, closing goes through it; otherwise the SQL connection is closed
        ' directly.
        If Not OSF Is Nothing Then
            OSF.ZamknijSfera(True)
        Else
            ZamknijSQL(Myconn.SqlConn)
        End If
    End Sub

    Private Sub Form1_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Dim bStatus As Boolean = True

        ' StartowyDir is the directory of the executable path in the first argument. Any exception
        ' is ignored and the field keeps its previous value.
        If Environment.GetCommandLineArgs().Length > 0 Then
            Try
                StartowyDir = System.IO.Path.GetDirectoryName(Environment.GetCommandLineArgs()(0))
            Catch ex As Exception
            End Try
        End If

        Dim aktualny_ekran As Rectangle = Screen.GetWorkingArea(Me.Location)
        Dim ekran_80Szerokosc As Integer
        Dim ekran_80Wysokosc As Integer

        ' The form is raised to at least 80% of the work area and centred, or maximised if it is
        ' already larger. Example: a 1920x1040 area gives 1536x832; a 1000x700 form becomes
        ' 1536x832 at X + 192, Y + 104.
        ekran_80Szerokosc = CInt(Int(aktualny_ekran.Width * 0.8))
        ekran_80Wysokosc = CInt(Int(aktualny_ekran.Height * 0.8))

        If (Me.Size.Width > ekran_80Szerokosc) Or (Me.Size.Height > ekran_80Wysokosc) Then
            Me.WindowState = FormWindowState.Maximized
        Else
            Me.Size = New Drawing.Size(If(Me.Size.Width < ekran_80Szerokosc, ekran_80Szerokosc, Me.Size.Width), If(Me.Size.Height < ekran_80Wysokosc, ekran_80Wysokosc, Me.Size.Height))
            Me.Location = New Drawing.Point(aktualny_ekran.X + CInt(Int((aktualny_ekran.Width - Me.Size.Width) / 2)), aktualny_ekran.Y + CInt(Int((aktualny_ekran.Height - Me.Size.Height) / 2)))
        End If

        'Aktualizacja
        NowaWersja.Init(Reg_Proj_Update_Url, Reg_Proj_XML, 7, True, PomocToolStripMenuItem, pg1, pic_NowaWersja, lb_status, WersjaUprawenien, Reg_Proj_Wersja_Int, "Subiekt", LicInfo)

        ' Each Init or Dodaj runs only while every earlier one succeeded; the first failure leads
        ' to the error and End below.
        If bStatus Then bStatus = cmbD_CechaKh.Init(lk_Kh_Cecha_Wersja, False, "")
        If bStatus Then bStatus = cmbD_CechaKh.Dodaj(New String() {"Wybierz kontrahentów zawierających cechę", "Wybierz kontrahentów NIE zawierających cechy"})
        If bStatus Then bStatus = cmbD_GrupaKh.Init(lk_Kh_Grupa_Wersja, False, "")
        If bStatus Then bStatus = cmbD_GrupaKh.Dodaj(New String() {"Wybierz kontrahentów przypisanych do grupy", "Wybierz kontrahentów NIE przypisanych do grupy"})

        If bStatus Then bStatus = cmbD_CechaTw.Init(lk_Tw_Cecha_Wersja, False, "")
        If bStatus Then bStatus = cmbD_CechaTw.Dodaj(New String() {"Wybierz towary zawierające cechę", "Wybierz towary NIE zawierające cechy"})
        If bStatus Then bStatus = cmbD_GrupaTw.Init(lk_Tw_Grupa_Wersja, False, "")
        If bStatus Then bStatus = cmbD_GrupaTw.Dodaj(New String() {"Wybierz towary przypisane do grupy", "Wybierz towary NIE przypisane do grupy"})

        If bStatus Then bStatus = cmbD_PojTw.Init(lk_Tw_Poj_wybor, False, "")
        If bStatus Then bStatus = cmbD_PojTw.Dodaj(New String() {"Wybrane pojedyncze towary", "Pomiń te towary przy wyliczeniach"}, 1, 2)
        If bStatus Then bStatus = cmbD_PojKh.Init(lk_Kh_Poj_wybor, False, "")
        If bStatus Then bStatus = cmbD_PojKh.Dodaj(New String() {"Wybrani pojedynczy kontrahenci", "Pomiń tych kontrahentów przy wyliczeniach"}, 1, 2)
        ' The option values 1, 2, 128 and 8 are bit values that ZrobDaneRodzajowTowarow tests in
        ' konf.VInt8.
        If bStatus Then bStatus = opc_RodzajTw.Init(lk_RodzajTowarow, "Wybierz rodzaj towarów do korekty", New Wybor_Opcji.StrDaneOpcjiPozycje() {New Wybor_Opcji.StrDaneOpcjiPozycje(1, "Towary", ""),
                                                    New Wybor_Opcji.StrDaneOpcjiPozycje(2, "Usługi", ""), New Wybor_Opcji.StrDaneOpcjiPozycje(128, "Usługi jednorazowe", ""),
                                                    New Wybor_Opcji.StrDaneOpcjiPozycje(8, "Komplety", "")}, True, "wszystkie", False, ToolTip1, False)
        If bStatus Then bStatus = GT_Okres.Init(lk_Okres, enumWyborDatyOkresy.Ostatnie30Dni)
        If bStatus Then bStatus = cmbD_Waluta.Init(lk_Waluta, True, "(dowolna)", False, "", False)
        lk_Tw_Poj_Lista.Text = "Wybierz towary ▼"
        lk_Kh_Poj_Lista.Text = "Wybierz kontrahentów ▼"

        If Not bStatus Then
            blad("Wystąpił błąd w inicjalizacji komponentów startowych")
            Application.DoEvents()
            End
        End If

        LicInfo.SetUpMenu(PomocToolStripMenuItem)
        ' When the licence check finds an old program version, NowaWersja.SzukajInternetWersjaNet
        ' is run.
        LicInfo.DodajUruchomienieProceduryPoWykryciuStarejWersjiProgramu(AddressOf NowaWersja.SzukajInternetWersjaNet)
        NowaWersja.SetUpPictureNewVersion()
        If CBool(WersjaDoPisania) Then blad("Wersja testowa. Nie używać w środowisku produkcyjnym")

    End Sub

    Private Sub Form1_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Activate()
        Refresh() : Application.DoEvents()

        ' OrElse skips WyborBazy when the images fail to load. Either failure closes the
        ' connection and ends the program.
        If Not LoadImagesFlagaStatus() OrElse Not WyborBazy(False) Then
            ' zamykanie programu
            If Not OSF Is Nothing Then
                OSF.ZamknijSfera(True)
            Else
                ZamknijSQL(Myconn.SqlConn)
            End If
            Application.DoEvents()
            End
        End If

    End Sub

    Private Sub SprawdzenieWykasowanychKorektToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles SprawdzenieWykasowanychKorektToolStripMenuItem.Click
        ' Runs the cleanup on demand and then shows a short "Gotowe" tip.
        CzyscLogSkasowaneKFS()
        TipShowUni(lb_UslugaKorekta, ToolTip1, "Gotowe", True, 1.5D)
    End Sub

    Private Sub ch_KorektaGrupyTwarowe_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles ch_KorektaGrupyTwarowe.CheckedChanged
        ' Both turnover tables are emptied before PrzeliczNettoRabat recalculates with the changed
        ' option.
        DTVObroty.Rows.Clear()
        DTObroty.Rows.Clear()
        PrzeliczNettoRabat()
    End Sub

    ''' <summary>
    ''' LsPolaFS holds the text own fields that ZapiszLogPoleWlasneFlaga and CzyscLogSkasowaneKFS
    ''' search by konf.VInt6.
    ''' </summary>
    Friend Shared Sub ReloadPolaWlasne()
        LSPolaKH = ListaPolPolWlasnych(Myconn.SqlConn, PolaWlasneTypEnum.StandardoweKontrahenci, PolaWlasneTypEnum.Kwota, -12, "Nie używaj pola własnego", Nothing)
        LsPolaFS = ListaPolPolWlasnych(Myconn.SqlConn, PolaWlasneTypEnum.BrakWyboru, PolaWlasneTypEnum.Tekst, -2, "", Nothing)
    End Sub


    ''' <summary>
    ''' Reads the flag and dictionary tables into shared DataTables, passing each call's result into
    ''' the next sql_Select. ReloadPolaWlasne runs only when the final result is True, and that
    ''' result is returned.
    ''' </summary>
    Private Shared Function Init_Form() As Boolean
        Dim bStatus As Boolean

        bStatus = sql_Select(Myconn.SqlConn, True, DTFlagiFS, "SELECT flg_Id, flg_Numer, flg_Text FROM dbo.fl__Flagi WHERE flg_IdGrupy=4 ORDER BY flg_Text", "Błąd odczytu flag FS")
        bStatus = sql_Select(Myconn.SqlConn, bStatus, DtKhCecha, "SELECT ckh_id, ckh_nazwa FROM dbo.sl_CechaKh ORDER BY ckh_nazwa", "Błąd odczytu cech kontrahentów")
        bStatus = sql_Select(Myconn.SqlConn, bStatus, DTKhGrupa, "SELECT grk_id, grk_nazwa FROM dbo.sl_GrupaKh ORDER BY grk_nazwa", "Błąd odczytu grup kontrahentów")
        bStatus = sql_Select(Myconn.SqlConn, bStatus, DtTwCecha, "SELECT ctw_id, ctw_nazwa FROM dbo.sl_CechaTw ORDER BY ctw_nazwa", "Błąd odczytu cech towarów")
        bStatus = sql_Select(Myconn.SqlConn, bStatus, DtTwGrupa, "SELECT grt_id, grt_nazwa FROM dbo.sl_GrupaTw ORDER BY grt_nazwa", "Błąd odczytu grup towarów")
        bStatus = sql_Select(Myconn.SqlConn, bStatus, DTPrzyczynaKorekty, "SELECT pkr_Id, pkr_nazwa FROM dbo.sl_PrzyczynaKorekty ORDER BY pkr_nazwa", "Bład odczytu przyczyn korekty")
        bStatus = sql_Select(Myconn.SqlConn, bStatus, DtKategorie, "SELECT kat_Id, kat_Nazwa FROM dbo.sl_Kategoria ORDER BY kat_nazwa", "Błąd odczytu kategorii")
        If bStatus Then ReloadPolaWlasne()
        Return bStatus
    End Function

    Private Sub InstrukcjaObsługiToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles InstrukcjaObsługiToolStripMenuItem.Click
        Dim PlikPomocy As String

        ' Quotes are stripped from the first argument before taking its directory; an empty result
        ' falls back to the current directory.
        PlikPomocy = System.IO.Path.GetDirectoryName(Environment.GetCommandLineArgs()(0).Replace("""", "").Trim)
        If String.IsNullOrEmpty(PlikPomocy) Then PlikPomocy = Environment.CurrentDirectory
        PlikPomocy = IO.Path.Combine(PlikPomocy, "Instrukcja_do_KorektyZbiorczeSGT.pdf") ' Mono: "\" nie jest separatorem ścieżki
        ' Paths of 250 characters or more are reported instead of being opened.
        If PlikPomocy.Length < 250 Then
            Try
                If IO.File.Exists(PlikPomocy) Then
                    ' On Unix the PDF is opened with xdg-open and the path is quoted; elsewhere
                    ' the file is opened directly with Process.Start.
                    If Environment.OSVersion.Platform = PlatformID.Unix Then Process.Start("xdg-open", """" & PlikPomocy & """") Else Process.Start(PlikPomocy) ' Mono nie otwiera dokumentów przez Process.Start(plik)
                Else
                    blad("Brak pliku z pomocą")
                End If
            Catch ex As Exception
                blad("Błąd uruchomienia opisu", ex)
            End Try
        Else
            blad("Zbyt długa ścieżka-katalog dostępu do pliku pomocy" & ControlChars.NewLine & PlikPomocy)
        End If
    End Sub

End Class
