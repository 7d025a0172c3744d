' Sets up and drives the bulk sales-correction screen. It installs a SQL view in the database and
' can offer to add a print template. It binds and lays out the results grid and cuts flag images
' from an embedded bitmap. It also checks the user's filter choices before any turnover
' calculation starts. Calculation is reached through bt_wylicz_Click, which is also called by F5
' and by the contractor-picker handler PoEnter. Both picker handlers store the chosen contractor
' in the shared ZnalezionyKh fields, which the single-contractor path then reads.
Option Explicit On

Imports System.Data.SqlClient
Imports System.Xml
Imports System.IO
Imports KorektyZbiorczeSGT.libSpecjalneGT_RALSAZA
Imports System.Threading.Thread
Imports SGT
Imports Wspolne_RALSAZA
Imports Wspolne_RALSAZA.PisemkoBLL


Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Ensures the view exists, creating it when the existence check reports 0. Then, when the view
    ''' is known to be present and the template offer has not been made yet (or Konfiguracja is
    ''' True), it looks up the print template and asks whether to add it.
    ''' </summary>
    Friend Shared Sub DodajWydrukKFSWidok(Konfiguracja As Boolean)

        Dim Zapytania(2) As String

        ' Starts at -1. The template step runs only when ile ends at 1, either because the check
        ' below returned 1 or because the drop-and-create batch succeeded.
        Dim ile As Integer = -1
        Dim dt As New DataTable
        ' Used only in the message that tells the user which file to add by hand.
        Dim wzr As String = System.IO.Path.Combine(StartowyDir, "2014_KFS_zbiorcza_ralsaza.rpt")
        ' Returns a single OK column: 1 when a view with this name exists, otherwise 0.
        Zapytania(0) = "If exists (Select * from sysobjects where id = object_id('dbo.ralsaza_KFSzbiorcze') and xtype = 'V') SELECT cast (1 as int) as OK ELSE SELECT cast (0 as int) as OK"
        ' A missing view is created only when the check itself succeeds and reports 0. When the
        ' view already exists, ile is already 1 here and nothing is executed.
        If sql_Select_Value(Myconn.SqlConn, True, ile, Zapytania(0), "OK") AndAlso ile < 1 Then
            Zapytania(0) = "if exists (select * from sysobjects where id = object_id('dbo.ralsaza_KFSzbiorcze') and xtype = 'V') drop view dbo.ralsaza_KFSzbiorcze"
            Zapytania(1) = "CREATE VIEW dbo.ralsaza_KFSzbiorcze AS " + NewLine(1)
            ' For each document K, the view lists the distinct numbers of the documents linked to
            ' it in ralsaza_LogKomunikacji. FOR XML PATH('') joins those rows into one string,
            ' and STUFF removes its leading ", " separator.
            Zapytania(1) += "SELECT dok_id, (SELECT DISTINCT STUFF ((SELECT ', '+dok_NrPelny FROM (SELECT DISTINCT dok_NrPelny FROM dbo.ralsaza_LogKomunikacji G LEFT JOIN dbo.dok__Dokument D ON D.dok_id=G.glg_iParam1 WHERE G.glg_PrgId=50 AND G.glg_Rodzaj=1 AND G.glg_Status=1 AND G.glg_DokId=K.dok_id) as B " + NewLine(1)
            Zapytania(1) += "						  FOR XML PATH('')),1,2,''))  as SKorygowane  FROM dbo.dok__Dokument K"
            ' ile becomes 1 only when the whole batch in Zapytania succeeds. The drop runs before
            ' the create because CREATE VIEW fails if the name is already taken.
            If sql_Exec(Myconn.SqlConn, True, Zapytania, "Błąd dodania widoku wydruku do bazy danych") Then ile = 1
        End If
        Try
            If ile = 1 Then
                ' VBool5 is set and saved before the template lookup, so the question is asked
                ' once. A later call with Konfiguracja = True bypasses the flag and asks again.
                If Not Form1.konf.VBool5 OrElse Konfiguracja = True Then
                    Form1.konf.VBool5 = True
                    Form1.konf.WriteConfig()
                    ' The template is found by its exact name, so a renamed copy counts as missing
                    ' and the offer would be repeated.
                    If sql_Select(Myconn.SqlConn, True, dt, "SELECT wzw_id FROM dbo.wy_Wzorzec WHERE wzw_Nazwa='Korekta zbiorcza RALSAZA z dokumentami korygowanymi'", "Bład sprawdzania obecności wzorca wydruku") Then
                        ' No row means no template yet. The question defaults to No (Button2).
                        If dt.Rows.Count = 0 Then
                            If JR.Utils.GUI.Forms.FlexibleMessageBox.Show("<c>Aby wydrukować korektę zbiorczą zalecane jest użycie specjalnie<cr>przygotowanego wzorca wydruku Korekty Faktury Sprzedaży<cr><cr><b>Czy chcesz dodać taki wzorzec ?</b>", "Pytanie", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                                If InsertWzorzezKFS(Konfiguracja) Then
                                    JR.Utils.GUI.Forms.FlexibleMessageBox.Show("<c>Dodanow nowy wzorzec wydruku zbiorczej korekty faktury sprzedazy<cr>pod nazwą: <b>Korekta zbiorcza RALSAZA z dokumentami korygowanymi<b><cr><cr>Prosze przejść do wzorców wydruków i <b>Poprawić</b> wzorzec - ustawić prawidłowy nagłówek, a następnie<cr>koniecznie kliknąć przycisk <b>WYPRÓBUJ</b>, a potem <b>OK</b><cr>Wzorzec może być dowolnie modyfikowany", "Informacja", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                End If
                            Else
                                JR.Utils.GUI.Forms.FlexibleMessageBox.Show("<c>Wzorzec może być później dodany z poziomu okna konfiguracji programu z MENU Konfiguracja<cr>lub też ręcznie dodać z Poziomu Subiekta GT. Należy dodać wzorzec wydruku Korekty faktury sprzedaży z pliku:<cr>" + wzr, "Informacja", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            End If
                        Else
                            ' Reached when the template already exists, for example on a repeated
                            ' call with Konfiguracja = True.
                            blad("Wzorzec jest już dodany pod nazwą:" + NewLine(1) + "Korekta zbiorcza RALSAZA z dokumentami korygowanymi")
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            ' Exceptions from the config write, the lookup or the insert are only reported, not
            ' rethrown.
            blad("Błąd kofngiuracji wzorca wydruku", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Binds the grid to DTVObroty and hides and locks every column, then re-shows a chosen set.
    ''' Pojedynczy True gives the per-document layout (date, document, category, notes); False gives
    ''' the per-contractor layout (symbol, name, recipient, PLN conversion). Every column named
    ''' below is looked up by name, so it must exist in DTVObroty.
    ''' </summary>
    Private Sub UstawDGV(Pojedynczy As Boolean)

        dgv_dok.DataSource = DTVObroty

        ' The label wording follows the mode, while the count is the number of rows in DTVObroty
        ' either way.
        lb_IloscDok.Text = If(Pojedynczy, "Ilość dokumentów: ", "Ilość kontrahentów:") + DTVObroty.Rows.Count.ToString("### ### ### ### ##0")

        ' Hiding and locking everything first means any column of DTVObroty not configured below
        ' stays invisible and read-only.
        For Each col As DataColumn In DTVObroty.Columns
            dgv_dok.Columns(col.ColumnName).Visible = False
            dgv_dok.Columns(col.ColumnName).ReadOnly = True
        Next
        dgv_dok.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

        ' The only column set back to editable, so the selection checkbox is the one thing a user
        ' can change in the grid.
        With dgv_dok.Columns("Zaznacz")
            .Visible = True
            .HeaderText = "Wybierz"
            .DisplayIndex = 0
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Resizable = DataGridViewTriState.NotSet
            .Width = 60
            .ReadOnly = False
        End With
        With dgv_dok.Columns("Data")
            .Visible = Pojedynczy
            .HeaderText = "Data"
            .DisplayIndex = 1
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Resizable = DataGridViewTriState.NotSet
            .Width = 75
        End With

        With dgv_dok.Columns("Dokum")
            .Visible = Pojedynczy
            .HeaderText = "Dokumument"
            .FillWeight = 50
            .DisplayIndex = 2
        End With

        With dgv_dok.Columns("Symbol")
            .Visible = Not Pojedynczy
            .HeaderText = "Symbol"
            .FillWeight = 80
            .DisplayIndex = 3
        End With
        With dgv_dok.Columns("Nazwa")
            .Visible = Not Pojedynczy
            ' With recipient correction on, this column is plain "Nazwa" beside a separate
            ' Odbiorca column; otherwise it is labelled as the payer.
            .HeaderText = If(ch_KorOdbiorca.Checked, "Nazwa", "Płatnik (Kontrahent)")
            .FillWeight = 150
            .DisplayIndex = 4
        End With
        With dgv_dok.Columns("Odbiorca")
            .Visible = Not Pojedynczy
            .HeaderText = "Odbiorca"
            .FillWeight = 150
            .DisplayIndex = 5
            ' This later assignment overrides the one above. Odbiorca visibility therefore depends
            ' only on ch_KorOdbiorca, in both modes.
            .Visible = ch_KorOdbiorca.Checked
        End With

        With dgv_dok.Columns("WartN")
            .Visible = True
            .HeaderText = "Wart. Netto"
            .DisplayIndex = 6
            ' Two decimals with thousands grouping. The group and decimal separators come from the
            ' current culture.
            .DefaultCellStyle.Format = "###,###,###,##0.00"
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            .Resizable = DataGridViewTriState.NotSet
            .Width = 110
        End With

        With dgv_dok.Columns("WartB")
            .Visible = True
            .HeaderText = "Wart. Brutto"
            .DisplayIndex = 7
            .DefaultCellStyle.Format = "###,###,###,##0.00"
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            .Resizable = DataGridViewTriState.NotSet
            .Width = 110
        End With

        With dgv_dok.Columns("WartR")
            .Visible = True
            .HeaderText = "Wart. Rabatu"
            .DisplayIndex = 8
            .DefaultCellStyle.Format = "###,###,###,##0.00"
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            .Resizable = DataGridViewTriState.NotSet
            .Width = 110
        End With
        With dgv_dok.Columns("Waluta")
            .DisplayIndex = 9
            .Visible = True
            .HeaderText = "Waluta"
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            .Resizable = DataGridViewTriState.NotSet
            .Width = 45
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        End With
        ' Shown only in the per-contractor layout.
        With dgv_dok.Columns("WalutaKonv")
            .DisplayIndex = 10
            .Visible = Not Pojedynczy
            .HeaderText = "->PLN"
            .ToolTipText = "Konwersja waluty na PLN. W danych są waluty"
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            .Resizable = DataGridViewTriState.NotSet
            .Width = 55
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        End With

        With dgv_dok.Columns("kat_nazwa")
            .Visible = Pojedynczy
            .HeaderText = "Kategoria"
            .FillWeight = 60
            .DisplayIndex = 11
        End With

        With dgv_dok.Columns("dok_Uwagi")
            .Visible = Pojedynczy
            .HeaderText = "Uwagi"
            .FillWeight = 70
            .DisplayIndex = 12
        End With

        With dgv_dok.Columns("flw")
            .Visible = True
            .HeaderText = "FW"
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            ' Null cells render empty instead of the column type's default null display.
            .DefaultCellStyle.NullValue = Nothing
            .Resizable = DataGridViewTriState.NotSet
            .DisplayIndex = 13
            .Width = 30
        End With
    End Sub

    ''' <summary>
    ''' Compares the connected Subiekt GT version with the required minimum. If it is older, the
    ''' user is told, the SQL connection is closed, and End terminates the process at once.
    ''' </summary>
    Private Sub check_program_version()
        If Myconn.GTWersja < GTWersjaMin Then
            blad("Zbyt stara wersja Subiekta GT. Minimalna wymagana wersja to " & TxWersjaMin)
            ZamknijSQL(Myconn.SqlConn)
            End
        End If
    End Sub

    ''' <summary>
    ''' F5 reruns the calculation only after PrgInit is True, so key presses during startup are
    ''' ignored.
    ''' </summary>
    Private Sub Form1_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If PrgInit = True Then
            If e.KeyCode = Keys.F5 Then
                bt_wylicz_Click(Nothing, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Cuts the embedded strip into 20×15 tiles. Slot 0 is a blank white tile, and slot i copies
    ''' the strip at x = i*20 (i = 3 takes pixels 60–79). The strip's first tile is therefore never
    ''' copied. Returns False only on an exception; a missing resource is reported but still returns
    ''' True.
    ''' </summary>
    Friend Function LoadImagesFlagaStatus() As Boolean
        Dim bStatus As Boolean = True
        Dim ObrazFlag As Bitmap
        Try
            ObrazFlag = BitmapFromResource("flagi.bmp")
            If Not ObrazFlag Is Nothing Then
                ' Magenta is made transparent before copying, so the copied tiles carry that
                ' transparency into each new 32-bit bitmap.
                ObrazFlag.MakeTransparent(Color.Magenta)
                FlagaImage(0) = New Bitmap(20, 15)
                Dim Lg As Graphics = Graphics.FromImage(FlagaImage(0))
                Lg.FillRectangle(New SolidBrush(Color.White), 0, 0, 20, 15)
                Lg.Dispose()
                ' FlagaImage needs at least 101 slots (0 to 100).
                For i As Integer = 1 To 100
                    FlagaImage(i) = New Bitmap(20, 15)
                    Dim g As Graphics = Graphics.FromImage(FlagaImage(i))
                    Dim clone As New Rectangle(i * 20, 0, 20, 15)
                    g.DrawImage(ObrazFlag, 0, 0, clone, GraphicsUnit.Pixel)
                    g.Dispose()
                Next
            Else
                blad("Błąd ładowania obrazków flagi.bmp")
            End If
        Catch ex As Exception
            blad("Błąd ładowania obrazków statusów/flag", ex)
            bStatus = False
        End Try


        Return bStatus
    End Function
    ''' <summary>
    ''' Manifest resource names carry the assembly name as prefix, so "flagi.bmp" is looked up as
    ''' AssemblyName + ".flagi.bmp". Returns Nothing when the resource is missing or cannot be read.
    ''' The stream stays open because a GDI+ image from Image.FromStream needs its stream for its
    ''' lifetime.
    ''' </summary>
    Private Function BitmapFromResource(nazwa As String) As Bitmap
        Dim BM As Bitmap = Nothing
        nazwa = System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & nazwa
        Dim resourceStream As Stream
        Try
            resourceStream = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream(nazwa)
            If Not resourceStream Is Nothing Then
                BM = Image.FromStream(resourceStream)
            End If
        Catch ex As Exception
            BM = Nothing
        End Try
        Return BM
    End Function


    ''' <summary>
    ''' Final contractor pick. It stores the id, the displayed name and the symbol for the
    ''' single-contractor path, then runs the full calculation. An unknown id only shows a
    ''' 1.5-second tooltip.
    ''' </summary>
    Friend Sub PoEnter(oKh As String, KhId_Wybranego As Integer) Handles GTIns.PoWybraniuKhEnter
        If KhId_Wybranego > 0 AndAlso OSF.KhManager.Istnieje(KhId_Wybranego) Then
            ZnalezionyKhId = KhId_Wybranego
            ZnalezionyKhNazwa = tx_GTnazwa.Text
            ZnalezionyKhSymbol = oKh
            bt_wylicz_Click(Nothing, Nothing)
        Else
            TipShowUni(tx_GTnazwa, ToolTip1, "Nie ma takiego kontrahenta", True, 1.5D)
        End If
    End Sub

    ''' <summary>
    ''' Preliminary contractor pick. It stores the contractor, clears earlier results, and fills the
    ''' discount and address from the database when a discount custom field is configured. The
    ''' net/discount figures are then recalculated.
    ''' </summary>
    Friend Sub WstepnyEnter(oKh As String, KhId_Wybranego As Integer) Handles GTIns.PoWstepnymWybraniuKhEnter
        Dim prc As Decimal = -1, dt As New DataTable, SQLstr As String = ""
        If KhId_Wybranego > 0 AndAlso OSF.KhManager.Istnieje(KhId_Wybranego) Then
            ZnalezionyKhId = KhId_Wybranego
            ZnalezionyKhNazwa = tx_GTnazwa.Text
            ZnalezionyKhSymbol = oKh

            ' Both result tables are emptied so rows from a previous contractor do not stay in the
            ' grid.
            DTVObroty.Rows.Clear()
            DTObroty.Rows.Clear()
            ' The custom-field lookup is skipped when VInt7 is 0 or at most -10000. The contractor
            ' is still stored and PrzeliczNettoRabat still runs.
            If konf.VInt7 > -10000 AndAlso konf.VInt7 <> 0 Then
                For Each Pw As PolaWlasne In LSPolaKH
                    If Pw.IDPola = konf.VInt7 Then
                        ' The field's SQL expression is placed in the select list. Joins bring in
                        ' the address of type 1 and the custom-field data of object type -12 for
                        ' this contractor.
                        SQLstr = "SELECT " & Pw.PoleSQL & " as PolePrc, ISNULL (adr_Adres,'') as Adres, ISNULL (adr_Miejscowosc,'') as Miasto, ISNULL (adr_NIP,'') as NIP " & _
                             "FROM dbo.kh__kontrahent K LEFT JOIN dbo.adr__Ewid A ON (A.adr_IdObiektu=K.kh_id AND A.adr_TypAdresu=1) " & _
                             "LEFT JOIN dbo.pw_Dane P ON (P.pwd_IdObiektu=K.kh_id AND P.pwd_TypObiektu=-12) " & _
                             "WHERE K.kh_id=" & ZnalezionyKhId.ToString
                        Exit For
                    End If
                Next
                If Not String.IsNullOrEmpty(SQLstr) Then
                    If sql_Select(Myconn.SqlConn, True, dt, SQLstr, "Błąd odczytu pola własnego kontrahenta z wielkością upustu") Then
                        If dt.Rows.Count > 0 Then
                            Dim Prc_str As String = ""
                            If Not IsDBNull(dt.Rows(0).Item("PolePrc")) Then
                                ' Replacing the dot lets a stored "7.5" parse as 7.5 under a
                                ' culture with a comma decimal separator. The box would then show
                                ' it with three decimals, e.g. "7,500".
                                Prc_str = dt.Rows(0).Item("PolePrc").ToString.Replace(".", ",")
                            End If
                            ' An empty, unparsable or out-of-range value (below 0 or above 100)
                            ' leaves tx_prc unchanged.
                            If Not String.IsNullOrEmpty(Prc_str) AndAlso Decimal.TryParse(Prc_str, prc) AndAlso prc >= 0 AndAlso prc <= 100 Then
                                tx_prc.Text = prc.ToString("0.000")
                            End If

                            tx_Adres.Text = dt.Rows(0).Item("Adres").ToString + " " + dt.Rows(0).Item("Miasto").ToString + " NIP: " + dt.Rows(0).Item("NIP").ToString

                        End If
                    End If
                End If
            End If
            PrzeliczNettoRabat()

        End If
        ' Runs for valid and invalid ids alike, letting the form repaint the updated boxes or the
        ' tooltip before returning.
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Runs the input checks in a fixed order and stops at the first failure, showing a tooltip on
    ''' the related control. Only when all pass does it start WyliczKhObroty.
    ''' </summary>
    Private Sub bt_wylicz_Click(sender As Object, e As EventArgs) Handles bt_Wylicz.Click
        Dim prc As Decimal = 0
        ' The contractor-filter checks apply only in the many-contractor mode.
        If rb_KFSWieleKh.Checked AndAlso ch_Kh_Cecha_Wersja.Checked AndAlso opc_CechaKh.ZaznaczoneID.Length = 0 Then
            TipShowUni(lk_Kh_Cecha_Lista, ToolTip1, "Wybierz cechy", True, 1.5D)
            Exit Sub
        End If
        If rb_KFSWieleKh.Checked AndAlso ch_Kh_Grupa_Wersja.Checked AndAlso opc_GrupaKh.ZaznaczoneID.Length = 0 Then
            TipShowUni(lk_Kh_Grupa_Lista, ToolTip1, "Wybierz grupy", True, 1.5D)
            Exit Sub
        End If
        If rb_KFSWieleKh.Checked AndAlso ch_Kh_Poj_Wersja.Checked AndAlso LWybraniKh.Count = 0 Then
            TipShowUni(lk_Kh_Poj_Lista, ToolTip1, "Wybierz kontrahentów", True, 1.5D)
            Exit Sub
        End If

        If ch_Tw_Cecha_Wersja.Checked AndAlso opc_CechaTw.ZaznaczoneID.Length = 0 Then
            TipShowUni(lk_Tw_Cecha_Lista, ToolTip1, "Wybierz cechy", True, 1.5D)
            Exit Sub
        End If
        ' Accepts either the "any" currency option or a concrete id of at least 1.
        If Not cmbD_Waluta.WybranaOpcjaDowolny AndAlso cmbD_Waluta.WybraneId < 1 Then
            TipShowUni(lk_Waluta, ToolTip1, "Wybierz walutę", True, 1.5D)
            Exit Sub
        End If
        If ch_Tw_Grupa_Wersja.Checked AndAlso opc_GrupaTw.ZaznaczoneID.Length = 0 Then
            TipShowUni(lk_Tw_Grupa_Lista, ToolTip1, "Wybierz grupy", True, 1.5D)
            Exit Sub
        End If
        If ch_Tw_Poj_Wersja.Checked AndAlso LWybraneTw.Count = 0 Then
            TipShowUni(lk_Tw_Poj_Lista, ToolTip1, "Wybierz towary", True, 1.5D)
            Exit Sub
        End If
        If opc_Magazyny.ZaznaczoneID.Length = 0 Then
            TipShowUni(lk_MagazynySRC, ToolTip1, "Wybierz magazyny", True, 1.5D)
            Exit Sub
        End If
        If opc_RodzajTw.ZaznaczoneID.Length = 0 Then
            TipShowUni(lk_RodzajTowarow, ToolTip1, "Wybierz rodzaje towarów", True, 1.5D)
            Exit Sub
        End If
        If cmdD_PrzyczynaKorekty.CzekaNaWybor Then
            TipShowUni(lk_PowodKorekty, ToolTip1, "Wybierz przyczynę korekty", True, 1.5D)
            Exit Sub
        End If

        ' The correction service must exist in Subiekt; an id of -1 passes the range test but must
        ' still pass Istnieje.
        If UslTwId < -1 OrElse Not OSF.TwManager.Istnieje(UslTwId) Then
            TipShowUni(lk_UslugaKorekta, ToolTip1, "Wybierz istniejącją usługę", True, 1.5D)
            Exit Sub
        End If
        ' Uses the same dot-to-comma normalisation as WstepnyEnter and also strips "%", so "5%" is
        ' read as 5. The rate must lie between 0 and 100 inclusive.
        If String.IsNullOrEmpty(tx_prc.Text.Trim) OrElse Not Decimal.TryParse(tx_prc.Text.Replace(".", ",").Replace("%", ""), prc) OrElse prc < 0 OrElse prc > 100 Then
            TipShowUni(tx_prc, ToolTip1, "Podaj prawidłową stawkę rabatu", True, 1.5D)
            Exit Sub
        End If
        ' Single mode relies on the contractor stored by PoEnter or WstepnyEnter, while
        ' many-contractor mode passes -1 instead of an id.
        If rb_KFSPoj.Checked Then
            If ZnalezionyKhId > 0 AndAlso OSF.KhManager.Istnieje(ZnalezionyKhId) Then
                WyliczKhObroty(ZnalezionyKhId, ch_KorOdbiorca.Checked)
            Else
                TipShowUni(tx_GTnazwa, ToolTip1, "Nie ma takiego kontrahenta", True, 1.5D)
            End If
        Else
            WyliczKhObroty(-1, ch_KorOdbiorca.Checked)
            Exit Sub
        End If

    End Sub
End Class
