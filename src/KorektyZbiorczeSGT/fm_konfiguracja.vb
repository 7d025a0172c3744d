' Edits and saves the settings for bulk sales corrections. The settings cover goods and customer
' filters, source and target warehouses, the correction service and reason, and the category, flag
' and custom-field marks. The Load handler builds every picker from Form1's cached tables and then
' restores their state from Form1.konf. The save handler checks every required choice first and
' writes to Form1.konf only after all checks pass. The Tworz* link handlers create missing
' dictionary entries or custom fields in the database and then refresh both Form1's cached tables
' and the matching picker.
Imports InsERT

Public Class fm_konfiguracja
    ''' <summary>
    ''' Set to True by a create-link handler once it has made a new reason, flag, category or custom
    ''' field. This class only sets the flag and never reads it.
    ''' </summary>
    Friend UruchomPonownie As Boolean = False

    ''' <summary>
    ''' Single-choice pickers. Each one is filled in Load and read through WybraneId or CzekaNaWybor
    ''' when saving.
    ''' </summary>
    Friend cmbD_Flaga As New ComboMenuBox
    Friend cmbD_Kategoria As New ComboMenuBox
    Friend cmbD_PoleWKh As New ComboMenuBox
    Friend cmdD_PoleWFS As New ComboMenuBox
    Friend cmdD_PrzyczynaKorekty As New ComboMenuBox

    ''' <summary>
    ''' The mode pickers for the group and feature filters offer two options with ids 1 and 2:
    ''' "containing / assigned" and "NOT containing / NOT assigned". The id selected is saved to
    ''' VMoney1..4.
    ''' </summary>
    Friend cmbD_GrupaTw As New ComboMenuBox
    Friend cmbD_CechaTw As New ComboMenuBox
    Friend cmbD_GrupaKh As New ComboMenuBox
    Friend cmbD_CechaKh As New ComboMenuBox

    ''' <summary>
    ''' Multi-choice lists. Save reads the selected ids through ZaznaczoneID and
    ''' ZaznaczoneIdStrToSplit, and Load restores them with ZaznaczID.
    ''' </summary>
    Friend opc_GrupaTw As New Wybor_Opcji
    Friend opc_CechaTw As New Wybor_Opcji
    Friend opc_GrupaKh As New Wybor_Opcji
    Friend opc_CechaKh As New Wybor_Opcji
    Friend opc_RodzajTw As New Wybor_Opcji
    Friend opc_Magazyny As New Wybor_Opcji
    ''' <summary>
    ''' Target warehouse picker. Its initial value comes from Form1.konf.VInt3 and its MagazynId is
    ''' written back to VInt3 on save.
    ''' </summary>
    Friend cmbd_MagDst As New GT_WyborMagazynu

    Public FormInited As Boolean = False

    ''' <summary>
    ''' Id of the chosen correction service; -1 means none is chosen. PokazUslugeKorekta updates it
    ''' through its ByRef argument.
    ''' </summary>
    Friend UslTwId As Integer = -1
    Private Sub lk_UslugaKorekta_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lk_UslugaKorekta.LinkClicked
        ' Opens the goods list limited to services. The choice is applied only when exactly one
        ' row comes back; any other count leaves the current service and link text unchanged.
        Dim lsUsluga As List(Of GT_TwList.StrTwResult) = GT_TwList.GTTwListInit(Me, Form1.Myconn.SqlConn, GT_TwList.RodzajTowarowEnum.Usługa, True, False, True, True, True, True, "", Nothing)
        If lsUsluga.Count = 1 Then
            PokazUslugeKorekta(lsUsluga(0).twId, UslTwId, lk_UslugaKorekta)
        End If
    End Sub

    Private Sub ch_Kh_Cecha_Wersja_CheckedChanged(sender As Object, e As EventArgs) Handles ch_Kh_Cecha_Wersja.CheckedChanged
        ' The two links that choose the mode and the list are usable only while their filter
        ' checkbox is ticked. Load ticks these boxes while restoring saved state, so this handler
        ' also runs then.
        lk_Kh_Cecha_Wersja.Enabled = ch_Kh_Cecha_Wersja.Checked
        lk_Kh_Cecha_Lista.Enabled = ch_Kh_Cecha_Wersja.Checked
    End Sub

    Private Sub ch_Kh_Grupa_Wersja_CheckedChanged(sender As Object, e As EventArgs) Handles ch_Kh_Grupa_Wersja.CheckedChanged
        lk_Kh_Grupa_Lista.Enabled = ch_Kh_Grupa_Wersja.Checked
        lk_Kh_Grupa_Wersja.Enabled = ch_Kh_Grupa_Wersja.Checked
    End Sub
    Private Sub ch_Tw_Cecha_Wersja_CheckedChanged(sender As Object, e As EventArgs) Handles ch_Tw_Cecha_Wersja.CheckedChanged
        lk_Tw_Cecha_Lista.Enabled = ch_Tw_Cecha_Wersja.Checked
        lk_Tw_Cecha_Wersja.Enabled = ch_Tw_Cecha_Wersja.Checked
    End Sub
    Private Sub ch_Tw_Grupa_Wersja_CheckedChanged(sender As Object, e As EventArgs) Handles ch_Tw_Grupa_Wersja.CheckedChanged
        lk_Tw_Grupa_Lista.Enabled = ch_Tw_Grupa_Wersja.Checked
        lk_Tw_Grupa_Wersja.Enabled = ch_Tw_Grupa_Wersja.Checked
    End Sub
    Private Sub ch_PoleWlasneFS_CheckedChanged(sender As Object, e As EventArgs) Handles ch_PoleWlasneFS.CheckedChanged
        lk_PoleWlasneFS.Enabled = ch_PoleWlasneFS.Checked
    End Sub
    Private Sub ch_OznaczFlagaWlasna_CheckedChanged(sender As Object, e As EventArgs) Handles ch_OznaczFlagaWlasna.CheckedChanged
        lk_OznaczFlagaWlasna.Enabled = ch_OznaczFlagaWlasna.Checked
    End Sub
    Private Sub ZapiszToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ZapiszToolStripMenuItem.Click
        ' The menu item runs the same validation and save path as the button.
        bt_Ogolne_Zapisz_Click(Nothing, Nothing)
    End Sub
    Private Sub DodajWzorzecWydrukuKorektyToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DodajWzorzecWydrukuKorektyToolStripMenuItem.Click
        Form1.DodajWydrukKFSWidok(True)
    End Sub

    Private Sub ch_OznaczKategoria_CheckedChanged(sender As Object, e As EventArgs) Handles ch_OznaczKategoria.CheckedChanged
        lk_OznaczKategoria.Enabled = ch_OznaczKategoria.Checked
    End Sub

    ''' <summary>
    ''' Bit-sum of the selected goods kinds, built below and stored in VInt8.
    ''' </summary>
    Private Sub bt_Ogolne_Zapisz_Click(sender As Object, e As EventArgs) Handles bt_Ogolne_Zapisz.Click
        Dim TwRodzaj As Integer = 0

        ' The checks run in a fixed order. The first one that fails shows a tooltip on the link to
        ' fix and returns, so Form1.konf is never partly updated. A ticked filter with an empty
        ' list is rejected, while an unticked filter skips its check.
        If ch_Kh_Cecha_Wersja.Checked AndAlso opc_CechaKh.ZaznaczoneID.Length = 0 Then
            Wspolne_RALSAZA.TipShowUni(lk_Kh_Cecha_Lista, ToolTip1, "Wybierz cechy", True, 1.5D)
            Exit Sub
        End If
        If ch_Kh_Grupa_Wersja.Checked AndAlso opc_GrupaKh.ZaznaczoneID.Length = 0 Then
            Wspolne_RALSAZA.TipShowUni(lk_Kh_Grupa_Lista, ToolTip1, "Wybierz grupy", True, 1.5D)
            Exit Sub
        End If

        If ch_Tw_Cecha_Wersja.Checked AndAlso opc_CechaTw.ZaznaczoneID.Length = 0 Then
            Wspolne_RALSAZA.TipShowUni(lk_Tw_Cecha_Lista, ToolTip1, "Wybierz cechy", True, 1.5D)
            Exit Sub
        End If
        If ch_Tw_Grupa_Wersja.Checked AndAlso opc_GrupaTw.ZaznaczoneID.Length = 0 Then
            Wspolne_RALSAZA.TipShowUni(lk_Tw_Grupa_Lista, ToolTip1, "Wybierz grupy", True, 1.5D)
            Exit Sub
        End If

        ' Source warehouses and goods kinds have no checkbox, so at least one item must always be
        ' selected in each.
        If opc_Magazyny.ZaznaczoneID.Length = 0 Then
            Wspolne_RALSAZA.TipShowUni(lk_MagazynySRC, ToolTip1, "Wybierz magazyny", True, 1.5D)
            Exit Sub
        End If

        If opc_RodzajTw.ZaznaczoneID.Length = 0 Then
            Wspolne_RALSAZA.TipShowUni(lk_RodzajTowarow, ToolTip1, "Wybierz rodzaje towarów", True, 1.5D)
            Exit Sub
        End If

        ' CzekaNaWybor is true while a picker still has no real selection. The FS field, the
        ' category and the flag are checked only when their checkbox is ticked. The customer field
        ' and the correction reason are always checked.
        If ch_PoleWlasneFS.Checked AndAlso cmdD_PoleWFS.CzekaNaWybor Then
            Wspolne_RALSAZA.TipShowUni(lk_PoleWlasneFS, ToolTip1, "Wybierz pole własne", True, 1.5D)
            Exit Sub
        End If

        If ch_OznaczKategoria.Checked AndAlso cmbD_Kategoria.CzekaNaWybor Then
            Wspolne_RALSAZA.TipShowUni(lk_OznaczKategoria, ToolTip1, "Wybierz kategorię", True, 1.5D)
            Exit Sub
        End If

        If ch_OznaczFlagaWlasna.Checked AndAlso cmbD_Flaga.CzekaNaWybor Then
            Wspolne_RALSAZA.TipShowUni(lk_OznaczFlagaWlasna, ToolTip1, "Wybierz flagę własną", True, 1.5D)
            Exit Sub
        End If

        If cmbD_PoleWKh.CzekaNaWybor Then
            Wspolne_RALSAZA.TipShowUni(lk_PoleWlasneKhZwrot, ToolTip1, "Wybierz pole własne", True, 1.5D)
            Exit Sub
        End If

        If cmdD_PrzyczynaKorekty.CzekaNaWybor Then
            Wspolne_RALSAZA.TipShowUni(lk_PowodKorekty, ToolTip1, "Wybierz przyczynę korekty", True, 1.5D)
            Exit Sub
        End If

        ' The service id is confirmed against the live goods manager so that a service deleted
        ' after it was chosen cannot be saved.
        If UslTwId < -1 OrElse Not Form1.OSF.TwManager.Istnieje(UslTwId) Then
            Wspolne_RALSAZA.TipShowUni(lk_UslugaKorekta, ToolTip1, "Wybierz istniejącją usługę", True, 1.5D)
            Exit Sub
        End If

        Form1.konf.VInt1 = UslTwId
        Form1.konf.VInt2 = cmdD_PrzyczynaKorekty.WybraneId
        Form1.konf.VInt3 = cmbd_MagDst.MagazynId

        ' Unticked options are stored as -1, which Load treats as off because it tests for values
        ' above 0.
        Form1.konf.VInt4 = If(ch_OznaczKategoria.Checked, cmbD_Kategoria.WybraneId, -1)
        Form1.konf.VInt5 = If(ch_OznaczFlagaWlasna.Checked, cmbD_Flaga.WybraneId, -1)
        ' The FS custom field uses -10000 as its off value instead of -1. Field ids can be
        ' negative (the create handlers below negate them), so Load tests this value with >
        ' -10000.
        Form1.konf.VInt6 = If(ch_PoleWlasneFS.Checked, cmdD_PoleWFS.WybraneId, -10000)
        Form1.konf.VInt7 = cmbD_PoleWKh.WybraneId

        ' Option ids are 1, 2, 128 and 8, each a different bit. The sum therefore works as a
        ' bitmask when each id appears once. For example, Towary+Usługi gives 3, and Towary+Usługi
        ' jednorazowe+Komplety gives 1+128+8 = 137.
        For Each bit As Integer In opc_RodzajTw.ZaznaczoneID
            TwRodzaj += bit
        Next
        Form1.konf.VInt8 = TwRodzaj

        ' Despite the VMoney name, these hold the mode option id (1 or 2) of each filter, or -1
        ' when the filter is off. Load's Select Case blocks read them back.
        Form1.konf.VMoney1 = If(ch_Tw_Cecha_Wersja.Checked, cmbD_CechaTw.WybraneId, -1)
        Form1.konf.VMoney2 = If(ch_Tw_Grupa_Wersja.Checked, cmbD_GrupaTw.WybraneId, -1)
        Form1.konf.VMoney3 = If(ch_Kh_Cecha_Wersja.Checked, cmbD_CechaKh.WybraneId, -1)
        Form1.konf.VMoney4 = If(ch_Kh_Grupa_Wersja.Checked, cmbD_GrupaKh.WybraneId, -1)

        Form1.konf.VBool1 = ch_NumeryWuwagach.Checked
        Form1.konf.VBool2 = ch_OpisPozycjiZakresDat.Checked
        Form1.konf.VBool3 = ch_EdytujKorektePoWystawieniu.Checked
        Form1.konf.VBool4 = ch_KorektaWrozbiciuGrupy.Checked

        Form1.konf.VStrL8 = opc_Magazyny.ZaznaczoneIdStrToSplit

        ' The goods feature list and goods group list are packed into one config string, and the
        ' customer pair into VStrL10. A filter that is off contributes an empty string so both
        ' positions stay present.
        Form1.konf.VStrL9 = Konfiguracja_RALSAZA.ZakodujParametry(New String() {If(ch_Tw_Cecha_Wersja.Checked, opc_CechaTw.ZaznaczoneIdStrToSplit, ""), If(ch_Tw_Grupa_Wersja.Checked, opc_GrupaTw.ZaznaczoneIdStrToSplit, "")})
        Form1.konf.VStrL10 = Konfiguracja_RALSAZA.ZakodujParametry(New String() {If(ch_Kh_Cecha_Wersja.Checked, opc_CechaKh.ZaznaczoneIdStrToSplit, ""), If(ch_Kh_Grupa_Wersja.Checked, opc_GrupaKh.ZaznaczoneIdStrToSplit, "")})

        ' The same lists are also copied into Form1's string fields. Load passes these fields, not
        ' the encoded VStrL9/VStrL10, to ZaznaczID.
        Form1.strTwCecha = If(ch_Tw_Cecha_Wersja.Checked, opc_CechaTw.ZaznaczoneIdStrToSplit, "")
        Form1.strTwGrupa = If(ch_Tw_Grupa_Wersja.Checked, opc_GrupaTw.ZaznaczoneIdStrToSplit, "")
        Form1.strKhCecha = If(ch_Kh_Cecha_Wersja.Checked, opc_CechaKh.ZaznaczoneIdStrToSplit, "")
        Form1.strKhGrupa = If(ch_Kh_Grupa_Wersja.Checked, opc_GrupaKh.ZaznaczoneIdStrToSplit, "")


        Form1.konf.VBool9 = True

        ' If the write fails, the form stays open with its edits so the user can retry. The
        ' derived goods-kind data below is rebuilt only after a successful write.
        If Not Form1.konf.WriteConfig(Nothing, Nothing) Then
            Wspolne_RALSAZA.TipShowUni(bt_Ogolne_Zapisz, ToolTip1, "Błąd zapisu konfiguracji", True, 1.5D)
            Exit Sub
        End If

        Form1.ZrobDaneRodzajowTowarow() ' Tworzenie samo porównujące ID dla rodzajów towarów - podczas prac nad wydajnościa MSSQLa

        Me.Close()
    End Sub
    Private Sub bt_Ogolne_Anuluj_Click(sender As Object, e As EventArgs) Handles bt_Ogolne_Anuluj.Click
        Me.Close()
    End Sub

    Private Sub fm_konfiguracja_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Each Init or Dodaj below runs only while every earlier step has succeeded. After the
        ' first failure the remaining pickers stay uninitialised and the later restores are
        ' skipped.
        Dim Ok As Boolean = True

        ' The option ids are bit values that the save handler adds up into VInt8.
        If Ok Then Ok = opc_RodzajTw.Init(lk_RodzajTowarow, "Wybierz rodzaj towarów do korekty",
    New Wybor_Opcji.StrDaneOpcjiPozycje() {
        New Wybor_Opcji.StrDaneOpcjiPozycje(1, "Towary", ""),
        New Wybor_Opcji.StrDaneOpcjiPozycje(2, "Usługi", ""),
        New Wybor_Opcji.StrDaneOpcjiPozycje(128, "Usługi jednorazowe", ""),
        New Wybor_Opcji.StrDaneOpcjiPozycje(8, "Komplety", "")
    }, True,
    "wszystkie", False, ToolTip1, False)

        If Ok Then Ok = opc_CechaTw.Init(lk_Tw_Cecha_Lista, "Wybierz cechy towarów", Form1.DtTwCecha, "ctw_Id", "ctw_Nazwa", False, "dowolna", False, ToolTip1, False)
        If Ok Then Ok = opc_GrupaTw.Init(lk_Tw_Grupa_Lista, "Wybierz grupy towarów", Form1.DtTwGrupa, "grt_Id", "grt_Nazwa", False, "dowolna", False, ToolTip1, False)

        If Ok Then Ok = opc_CechaKh.Init(lk_Kh_Cecha_Lista, "Wybierz cechy kontrahentów", Form1.DtKhCecha, "ckh_Id", "ckh_Nazwa", False, "dowolna", False, ToolTip1, False)
        If Ok Then Ok = opc_GrupaKh.Init(lk_Kh_Grupa_Lista, "Wybierz grupy kontrahentów", Form1.DTKhGrupa, "grk_Id", "grk_Nazwa", False, "dowolna", False, ToolTip1, False)

        ' Warehouses are read directly from sl_magazyn. Each item is shown as "symbol - name", and
        ' mag_symbol is passed as an extra column.
        If Ok Then Ok = opc_Magazyny.Init(lk_MagazynySRC, "Wybierz magazyny z których liczyć dane do korekty", Form1.Myconn.SqlConn,
                                                 "SELECT mag_id, mag_symbol + ' - ' + mag_nazwa as Nazwa, mag_symbol FROM dbo.sl_magazyn",
                                        True, True, "dowolny", False, ToolTip1, "mag_symbol", False)


        If Ok Then Ok = cmbD_CechaKh.Init(lk_Kh_Cecha_Wersja, False, "", False, "", False)
        If Ok Then Ok = cmbD_CechaKh.Dodaj({"Wybierz kontrahentów zawierających cechę", "Wybierz kontrahentów NIE zawierających cechy"}, 1, 1)

        If Ok Then Ok = cmbD_GrupaKh.Init(lk_Kh_Grupa_Wersja, False, "", False, "", False)
        If Ok Then Ok = cmbD_GrupaKh.Dodaj({"Wybierz kontrahentów przypisanych do grupy", "Wybierz kontrahentów NIE przypisanych do grupy"}, 1, 1)

        If Ok Then Ok = cmbD_CechaTw.Init(lk_Tw_Cecha_Wersja, False, "", False, "", False)
        If Ok Then Ok = cmbD_CechaTw.Dodaj({"Wybierz towary zawierające cechę", "Wybierz towary NIE zawierające cechy"}, 1, 1)

        If Ok Then Ok = cmbD_GrupaTw.Init(lk_Tw_Grupa_Wersja, False, "", False, "", False)
        If Ok Then Ok = cmbD_GrupaTw.Dodaj({"Wybierz towary przypisane do grupy", "Wybierz towary NIE przypisane do grupy"}, 1, 1)

        If Ok Then Ok = cmbD_Kategoria.Init(lk_OznaczKategoria, False, "", False, "", False)
        If Ok Then Ok = cmbD_Kategoria.Dodaj(Form1.DtKategorie, "kat_id", "kat_nazwa", -2)

        If Ok Then Ok = cmbD_Flaga.Init(lk_OznaczFlagaWlasna, False, "", False, "", False)
        If Ok Then Ok = cmbD_Flaga.Dodaj(Form1.DTFlagiFS, "flg_id", "flg_Text", -2)


        ' This picker is created with an extra "no custom field" entry, so it can be saved even
        ' when no customer field exists. The fill call after it rebuilds the list from
        ' Form1.LSPolaKH and applies the default selection id.
        If Ok Then Ok = cmbD_PoleWKh.Init(lk_PoleWlasneKhZwrot, False, "", True, "Brak obsługi pola własnego", False)
        WypelnijComboMenuBoxPoleWlasne(cmbD_PoleWKh, Form1.LSPolaKH, -1999999999)

        If Ok Then Ok = cmdD_PoleWFS.Init(lk_PoleWlasneFS, False, "", False, "", False)
        WypelnijComboMenuBoxPoleWlasne(cmdD_PoleWFS, Form1.LsPolaFS, -1999999999)

        If Ok Then Ok = cmdD_PrzyczynaKorekty.Init(lk_PowodKorekty, False, "", False, "", False)
        If Ok Then Ok = cmdD_PrzyczynaKorekty.Dodaj(Form1.DTPrzyczynaKorekty, "pkr_Id", "pkr_nazwa", -2)

        ' The warehouse picker gets its starting value from the saved VInt3.
        If Ok Then Ok = cmbd_MagDst.Init(lk_MagazynDST, Form1.Myconn.SqlConn, Form1.konf.VInt3, False)

        ' A saved service id is shown through the same lookup used after picking. If the goods row
        ' is missing, UslTwId falls back to -1.
        If Form1.konf.VInt1 > 0 Then PokazUslugeKorekta(Form1.konf.VInt1, UslTwId, lk_UslugaKorekta)

        If Form1.konf.VInt2 > 0 Then cmdD_PrzyczynaKorekty.WybierzOpcjeID(Form1.konf.VInt2)

        If Ok Then
            ' Ticking each checkbox enables its links through the CheckedChanged handlers before
            ' the saved id is selected. The sentinels mirror the save handler: above 0 for
            ' category and flag, and above -10000 for both custom fields.
            If Form1.konf.VInt4 > 0 Then
                ch_OznaczKategoria.Checked = True
                cmbD_Kategoria.WybierzOpcjeID(Form1.konf.VInt4)
            End If
            If Form1.konf.VInt5 > 0 Then
                ch_OznaczFlagaWlasna.Checked = True
                cmbD_Flaga.WybierzOpcjeID(Form1.konf.VInt5)
            End If
            If Form1.konf.VInt6 > -10000 Then
                ch_PoleWlasneFS.Checked = True
                cmdD_PoleWFS.WybierzOpcjeID(Form1.konf.VInt6)
            End If
            If Form1.konf.VInt7 > -10000 Then
                cmbD_PoleWKh.WybierzOpcjeID(Form1.konf.VInt7)
            End If
        End If

        ' The list items for a filter are restored only when its saved mode is above 0, meaning
        ' the filter was on. An off filter keeps an empty list.
        If Ok AndAlso Form1.konf.VMoney1 > 0 Then Ok = opc_CechaTw.ZaznaczID(Form1.strTwCecha)
        If Ok AndAlso Form1.konf.VMoney2 > 0 Then Ok = opc_GrupaTw.ZaznaczID(Form1.strTwGrupa)

        If Ok AndAlso Form1.konf.VMoney3 > 0 Then Ok = opc_CechaKh.ZaznaczID(Form1.strKhCecha)
        If Ok AndAlso Form1.konf.VMoney4 > 0 Then Ok = opc_GrupaKh.ZaznaczID(Form1.strKhGrupa)

        If Ok Then Ok = opc_RodzajTw.ZaznaczID(Form1.strTwRodzajSplit)
        ' The result of the warehouse restore is not assigned to Ok, so it does not block the
        ' steps after it.
        If Ok Then opc_Magazyny.ZaznaczID(Form1.konf.VStrL8)

        ' Saved mode 1 or 2 ticks the filter and selects that option in the mode picker. Any other
        ' value, including -1, leaves the filter unticked.
        Select Case Form1.konf.VMoney1
            Case 1
                ch_Tw_Cecha_Wersja.Checked = True
                cmbD_CechaTw.WybierzOpcjeID(1)
            Case 2
                ch_Tw_Cecha_Wersja.Checked = True
                cmbD_CechaTw.WybierzOpcjeID(2)
        End Select
        Select Case Form1.konf.VMoney2
            Case 1
                ch_Tw_Grupa_Wersja.Checked = True
                cmbD_GrupaTw.WybierzOpcjeID(1)
            Case 2
                ch_Tw_Grupa_Wersja.Checked = True
                cmbD_GrupaTw.WybierzOpcjeID(2)
        End Select
        Select Case Form1.konf.VMoney3
            Case 1
                ch_Kh_Cecha_Wersja.Checked = True
                cmbD_CechaKh.WybierzOpcjeID(1)
            Case 2
                ch_Kh_Cecha_Wersja.Checked = True
                cmbD_CechaKh.WybierzOpcjeID(2)
        End Select
        Select Case Form1.konf.VMoney4
            Case 1
                ch_Kh_Grupa_Wersja.Checked = True
                cmbD_GrupaKh.WybierzOpcjeID(1)
            Case 2
                ch_Kh_Grupa_Wersja.Checked = True
                cmbD_GrupaKh.WybierzOpcjeID(2)
        End Select

        ' The plain option checkboxes are copied straight from the saved booleans.
        ch_NumeryWuwagach.Checked = Form1.konf.VBool1
        ch_OpisPozycjiZakresDat.Checked = Form1.konf.VBool2
        ch_EdytujKorektePoWystawieniu.Checked = Form1.konf.VBool3
        ch_KorektaWrozbiciuGrupy.Checked = Form1.konf.VBool4

    End Sub
    ''' <summary>
    ''' Looks up one goods row by id. If the row is found, the link shows "name (symbol)" with both
    ''' trimmed, and the caller's id variable is set to twid. If the query fails or returns no row,
    ''' the link gets a prompt text and the id becomes -1. The id is passed ByRef so callers can
    ''' point it at their own field.
    ''' </summary>
    Friend Shared Sub PokazUslugeKorekta(twid As Integer, ByRef UslugaTwId As Integer, ByRef LinkUslugaKorekta As LinkLabel)
        Dim DtUsl As New DataTable

        If Wspolne_RALSAZA.sql_Select(Form1.Myconn.SqlConn, True, DtUsl, "Select tw_id, tw_Symbol, Tw_Nazwa FROM dbo.tw__towar WHERE tw_id=" & twid.ToString, "Błąd odczytu towarów", Nothing, 1500, Nothing) AndAlso DtUsl.Rows.Count > 0 Then
            LinkUslugaKorekta.Text = DtUsl.Rows(0)("tw_nazwa").ToString.Trim & " (" & DtUsl.Rows(0)("tw_symbol").ToString.Trim & ")"
            UslugaTwId = twid
        Else
            LinkUslugaKorekta.Text = "Wybierz Powód korekty"
            UslugaTwId = -1
        End If
    End Sub


    Private Sub lk_TworzUslugeKorekty_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lk_TworzUslugeKorekty.LinkClicked

        Dim Usluga As Towar = Nothing

        Try
            ' A new service is created only when no goods item has this symbol. Usluga staying
            ' Nothing tells the code below that the service already exists.
            If Not (Form1.OSF.TwManager.Istnieje("USL_RABATOBR")) Then
                Usluga = Form1.OSF.TwManager.DodajUsluge
            End If

        Catch ex As Exception
            Wspolne_RALSAZA.blad("~Błąd sprawdzenia istnienia usługi", ex, Nothing, Nothing)
            Exit Sub

        End Try

        If Usluga IsNot Nothing Then
            Try
                Usluga.Symbol = "USL_RABATOBR"
                Usluga.Nazwa = "Rabat za wykonany obrót"
                Usluga.Zapisz()
                ' The identifier is read before Zamknij is called and is then passed to the
                ' display routine, which also stores it into UslTwId.
                Dim TwId As Integer = CInt(Usluga.Identyfikator)
                Usluga.Zamknij()
                PokazUslugeKorekta(TwId, UslTwId, lk_UslugaKorekta)

                Wspolne_RALSAZA.TipShowUni(lk_TworzUslugeKorekty, ToolTip1, "Gotowe", True, 1.5D)
            Catch ex As Exception
                Wspolne_RALSAZA.blad("~Bład załóżenia usługi Do korekty", ex, Nothing, Nothing)
            End Try

        Else
            Wspolne_RALSAZA.TipShowUni(lk_TworzUslugeKorekty, ToolTip1, "Usługa już założona", True, 1.5D)

        End If


    End Sub


    Private Sub lk_TworzPowodKorekty_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lk_TworzPowodKorekty.LinkClicked
        ' Duplicate check against the cached reason table, ignoring case. A matching row stops the
        ' handler before any transaction is opened.
        For Each row As DataRow In Form1.DTPrzyczynaKorekty.Rows
            If row("pkr_nazwa").ToString.ToUpper.Equals("Rabat za wykonany obrót", StringComparison.OrdinalIgnoreCase) Then
                Wspolne_RALSAZA.blad("Przyczyna korekty: Rabat za wykonany obrót jest już założona !!!", Nothing, Nothing, Nothing)
                Exit Sub
            End If
        Next

        Dim Transakcja As SqlClient.SqlTransaction = Nothing
        Try
            Transakcja = Form1.Myconn.SqlConn.BeginTransaction
            Dim PrzyczynaId As Integer
            Dim Zapytanie As String

            ' Reserves the next id for sl_PrzyczynaKorekty inside the transaction, with step 1. A
            ' result of 0 or less skips the insert and leads to a rollback below.
            PrzyczynaId = Wspolne_RALSAZA.tbl_insIdent_max_id(Form1.Myconn.SqlConn, "sl_PrzyczynaKorekty", 1, Transakcja)
            If PrzyczynaId > 0 Then
                Zapytanie = "INSERT INTO dbo.sl_PrzyczynaKorekty" & " (" &
                       "pkr_Id," &
                       "pkr_Nazwa" &
                       ")" & " VALUES (" &
                       PrzyczynaId.ToString & "," &
                       "'Rabat za wykonany obrót')"

                ' A failed insert sets the id to -1. This one value then drives the rollback
                ' decision.
                If Not Wspolne_RALSAZA.sql_Exec(Form1.Myconn.SqlConn, True, Zapytanie, "Bład dodania przyczyny korekty Rabat za wykonany obrót", Transakcja, Nothing, 1500) Then PrzyczynaId = -1

                If PrzyczynaId > 0 Then
                    ' The cached table is reloaded on the same transaction, so it already contains
                    ' the uncommitted new row.
                    Wspolne_RALSAZA.sql_Select(Form1.Myconn.SqlConn, True, Form1.DTPrzyczynaKorekty, "SELECT pkr_id, pkr_Nazwa FROM dbo.sl_PrzyczynaKorekty ORDER BY pkr_Nazwa", Nothing, Transakcja, 1500, Nothing)
                End If
            End If

            If PrzyczynaId > 0 Then

                ' The picker is rebuilt from the reloaded table only after the commit, and then
                ' the new reason is selected.
                Transakcja.Commit()
                UruchomPonownie = True ' Flaga do odpalenia przeliczania uprawnien - dostepnych form itp
                cmdD_PrzyczynaKorekty.Czysc()
                cmdD_PrzyczynaKorekty.Dodaj(Form1.DTPrzyczynaKorekty, "pkr_id", "pkr_Nazwa", -2)
                cmdD_PrzyczynaKorekty.WybierzOpcjeID(PrzyczynaId)

                Wspolne_RALSAZA.TipShowUni(lk_TworzPowodKorekty, ToolTip1, "Gotowe", True, 1.5D)
            Else
                Transakcja.Rollback()
            End If


        Catch ex As Exception
            Wspolne_RALSAZA.blad("Błąd tworzenia przyczyny korekty", ex, Nothing, Nothing)
            If Not Transakcja Is Nothing Then
                Try
                    Transakcja.Rollback()
                Catch exRoll As Exception
                End Try
            End If
        End Try

    End Sub

    Private Sub lk_TworzFlageWlasna_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lk_TworzFlageWlasna.LinkClicked
        Dim DtFlagi As New DataTable
        Dim Zapytanie As String

        ' Duplicate check against the cached flag table, which holds only group 4 flags.
        For Each row As DataRow In Form1.DTFlagiFS.Rows
            If row("flg_Text").ToString.ToUpper.Equals("Skorygowany zbiorczo dokument", StringComparison.OrdinalIgnoreCase) Then
                Wspolne_RALSAZA.blad("Flagi oznaczające Wyeksportowany dokument są założone !!!", Nothing, Nothing, Nothing)
                Exit Sub
            End If
        Next


        Dim Zapytania(2) As String
        Dim IdPoczatkowyFlaga As Integer


        Dim Transakcja As SqlClient.SqlTransaction = Nothing
        Dim IdFlagi As Integer

        Try
            ' Builds candidate flag numbers 1 to 10 and removes every number already used in flag
            ' group 4 or 5. Only numbers free in both groups remain. For example, if 1 is used in
            ' group 4 and 2 in group 5, the candidates are 3 to 10.
            Zapytanie = "SELECT ID, FLW FROM (SELECT 1 As ID, CAST(null As image) As flw UNION ALL Select 2, CAST(null As image) As flw UNION ALL Select 3, CAST(null As image) As flw UNION ALL Select 4, CAST(null As image) As flw "
            Zapytanie += "UNION ALL Select 5, CAST(null As image) As flw UNION ALL Select 6, CAST(null As image) As flw UNION ALL Select 7, CAST(null As image) As flw UNION ALL Select 8, CAST(null As image) As flw UNION ALL Select 9, CAST(null As image) As flw "
            Zapytanie += "UNION ALL Select 10, CAST(null As image) As flw) FLID WHERE ID NOT IN (SELECT flg_Numer FROM dbo.fl__Flagi WHERE flg_IdGrupy IN (4,5))"


            If Wspolne_RALSAZA.sql_Select(Form1.Myconn.SqlConn, True, DtFlagi, Zapytanie, "Błąd odczytu wolnych flag", Nothing, 1500, Nothing) Then
                If DtFlagi.Rows.Count > 0 Then
                    ' The user picks one free number in a modal dialog. The chosen id is read
                    ' before the dialog is closed and disposed, and a value of 0 or less cancels
                    ' without starting a transaction.
                    Dim DlgWybor As New fm_WybierzFlage
                    DlgWybor.dgv.DataSource = DtFlagi
                    DlgWybor.ShowDialog(Me)

                    IdFlagi = DlgWybor.WybranaFlagaId

                    DlgWybor.Close()
                    DlgWybor.Dispose()
                    If IdFlagi > 0 Then

                        Transakcja = Form1.Myconn.SqlConn.BeginTransaction
                        ' Reserves two consecutive ids with step 2: IdPoczatkowyFlaga for the
                        ' group 4 row and IdPoczatkowyFlaga+1 for the group 5 row. Both rows share
                        ' the chosen flag number and text.
                        IdPoczatkowyFlaga = Wspolne_RALSAZA.tbl_insIdent_max_id(Form1.Myconn.SqlConn, "fl__Flagi", 2, Transakcja)
                        If IdPoczatkowyFlaga > 0 Then

                            Zapytania(0) = "INSERT INTO dbo.fl__Flagi" & " (" &
                                   "flg_Id," &
                                   "flg_Numer," &
                                   "flg_Text," &
                                   "flg_IdGrupy," &
                                   "flg_Domyslna," &
                                   "flg_DomyslnyKomentarz" &
                                   ")" & " VALUES (" &
                                   IdPoczatkowyFlaga.ToString & "," &
                                   IdFlagi.ToString & "," &
                                   "'Skorygowany zbiorczo dokument'" & "," &
                                   "4" & "," &
                                   "0" & "," &
                                   "'')"

                            Zapytania(1) = "INSERT INTO dbo.fl__Flagi" & " (" &
                                  "flg_Id," &
                                  "flg_Numer," &
                                  "flg_Text," &
                                  "flg_IdGrupy," &
                                  "flg_Domyslna," &
                                  "flg_DomyslnyKomentarz" &
                                  ")" & " VALUES (" &
                                  (IdPoczatkowyFlaga + 1).ToString & "," &
                                  IdFlagi.ToString & "," &
                                  "'Skorygowany zbiorczo dokument'" & "," &
                                  "5" & "," &
                                  "0" & "," &
                                  "'')"

                            ' Both inserts are sent together on the transaction. Any failure marks
                            ' the start id as -1, which causes a rollback.
                            If Not Wspolne_RALSAZA.sql_Exec(Form1.Myconn.SqlConn, True, Zapytania, "Bład dodania flag własnych", Transakcja, Nothing, 1500) Then IdPoczatkowyFlaga = -1

                            If IdPoczatkowyFlaga > 0 Then
                                ' Only group 4 flags are reloaded into the cache, which matches
                                ' the filter of the Load-time flag picker.
                                Wspolne_RALSAZA.sql_Select(Form1.Myconn.SqlConn, True, Form1.DTFlagiFS, "SELECT flg_Id, flg_Text FROM dbo.fl__Flagi WHERE flg_IdGrupy=4 ORDER BY flg_Text", Nothing, Transakcja, 1500, Nothing)
                            End If
                        End If

                        If IdPoczatkowyFlaga > 0 Then

                            Transakcja.Commit()
                            ' Unlike the other create handlers, this one saves the new flag id
                            ' (the group 4 row) to config right away.
                            Form1.konf.VInt5 = IdPoczatkowyFlaga
                            Form1.konf.WriteConfig(Nothing, Nothing)

                            ch_OznaczFlagaWlasna.Checked = True
                            UruchomPonownie = True ' Flaga do odpalenia przeliczania uprawnien - dostepnych form itp
                            cmbD_Flaga.Czysc()
                            cmbD_Flaga.Dodaj(Form1.DTFlagiFS, "flg_Id", "flg_Text", -2)
                            cmbD_Flaga.WybierzOpcjeID(IdPoczatkowyFlaga)

                            Wspolne_RALSAZA.TipShowUni(lk_TworzFlageWlasna, ToolTip1, "Gotowe", True, 1.5D)
                        Else
                            Transakcja.Rollback()
                        End If

                    End If
                Else
                    Wspolne_RALSAZA.blad("Nie udało się znaleźć wolnych flag", Nothing, Nothing, Nothing)

                End If
            End If


        Catch ex As Exception
            Wspolne_RALSAZA.blad("Błąd tworzenia flag własnych", ex, Nothing, Nothing)
            If Not Transakcja Is Nothing Then
                Try
                    Transakcja.Rollback()
                Catch exRoll As Exception
                End Try
            End If
        End Try


    End Sub
    Private Sub lk_TworzWlasneKhZwrot_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lk_TworzWlasneKhZwrot.LinkClicked
        ' The field counts as existing if either form of it is found: the standard customer field
        ' with the short name, or the amount-type field with the longer name. A new field is
        ' created only when neither is found.
        If Not Wspolne_RALSAZA.CzyIstniejePoleWlase(Form1.Myconn.SqlConn, Wspolne_RALSAZA.PolaWlasneTypEnum.StandardoweKontrahenci, "Wielkość zwortu % ob", New Integer() {}, Nothing) AndAlso
           Not Wspolne_RALSAZA.CzyIstniejePoleWlase(Form1.Myconn.SqlConn, Wspolne_RALSAZA.PolaWlasneTypEnum.Kwota, "Wielkość zwortu % obrotu", {-12}, Nothing) Then

            Dim CzyKupilGTPlus As Boolean
            Dim NowePoleId As Integer

            ' On a Navireo connection the licence question is skipped and the amount-type field is
            ' used.
            If Form1.Myconn.Navireo OrElse MsgBox("Czy posiadasz licencję na Czerwony lub Zielony lub Niebieski Plus dla Insert GT", MsgBoxStyle.YesNo, "Pytanie o licencje Insert GT") = MsgBoxResult.Yes Then
                CzyKupilGTPlus = True
            Else
                CzyKupilGTPlus = False
            End If

            If CzyKupilGTPlus Then
                ' The id returned for the amount-type field is negated, while the standard-field
                ' id is kept as returned. Any non-zero result is treated as success below.
                NowePoleId = Wspolne_RALSAZA.ZalozPoleWlasne(Form1.Myconn.SqlConn, Wspolne_RALSAZA.PolaWlasneTypEnum.Kwota, "Wielkość zwortu % obrotu", "Kontrahenta", {-12}, False, False, True, 3, -1, "", Nothing) * -1
            Else
                NowePoleId = Wspolne_RALSAZA.ZalozPoleWlasne(Form1.Myconn.SqlConn, Wspolne_RALSAZA.PolaWlasneTypEnum.StandardoweKontrahenci, "Wielkość zwortu % ob", "Kontrahenta", {-12}, False, False, True, 0, -1, "", Nothing)

            End If

            If NowePoleId <> 0 Then
                ' Form1's custom-field lists are reloaded before the picker is refilled, so the
                ' new field can be selected by NowePoleId.
                Form1.ReloadPolaWlasne()
                WypelnijComboMenuBoxPoleWlasne(cmbD_PoleWKh, Form1.LSPolaKH, NowePoleId)
                UruchomPonownie = True ' Flaga do odpalenia przeliczania uprawnien - dostepnych form itp
                Wspolne_RALSAZA.TipShowUni(lk_TworzWlasneKhZwrot, ToolTip1, "Gotowe", True, 1.5D)
            Else
                Wspolne_RALSAZA.TipShowUni(lk_TworzWlasneKhZwrot, ToolTip1, "Błąd założenia pola własnego", True, 1.5D)
            End If

        Else
            Wspolne_RALSAZA.TipShowUni(lk_TworzWlasneKhZwrot, ToolTip1, "Pole własne już istnieje", True, 1.5D)
        End If
    End Sub

    Private Sub lk_TworzWlasneFS_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lk_TworzWlasneFS.LinkClicked
        Dim NowePoleId As Integer
        ' Creates a text custom field for sales invoices if a field with this name and these
        ' document kinds does not exist yet.
        If Not Wspolne_RALSAZA.CzyIstniejePoleWlase(Form1.Myconn.SqlConn, Wspolne_RALSAZA.PolaWlasneTypEnum.Tekst, "Nr korekty zbioczej", {-2, -26, -32, -33, -34, -37}, Nothing) Then
            ' The returned id is negated, so success is detected as a negative value. For example,
            ' a returned 5 becomes -5 and passes the check, while a returned 0 stays 0 and fails.
            NowePoleId = Wspolne_RALSAZA.ZalozPoleWlasne(Form1.Myconn.SqlConn, Wspolne_RALSAZA.PolaWlasneTypEnum.Tekst, "Nr korekty zbioczej", "Faktury sprzedaży", {-2, -26, -32, -33, -34, -37}, False, False, True, 0, -1, "", Nothing) * -1
            If NowePoleId < 0 Then
                Form1.ReloadPolaWlasne()
                WypelnijComboMenuBoxPoleWlasne(cmdD_PoleWFS, Form1.LsPolaFS, NowePoleId)
                ch_PoleWlasneFS.Checked = True
                UruchomPonownie = True ' Flaga do odpalenia przeliczania uprawnien - dostepnych form itp
                Wspolne_RALSAZA.TipShowUni(lk_TworzWlasneFS, ToolTip1, "Gotowe", True, 1.5D)
            Else
                Wspolne_RALSAZA.TipShowUni(lk_TworzWlasneFS, ToolTip1, "Błąd założenia pola własnego", True, 1.5D)
            End If

        Else
            Wspolne_RALSAZA.TipShowUni(lk_TworzWlasneFS, ToolTip1, "Pole własne już istnieje", True, 1.5D)
        End If
    End Sub

    Private Sub lk_TworzKategorie_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lk_TworzKategorie.LinkClicked
        ' Duplicate check against the cached category table, ignoring case.
        For Each row As DataRow In Form1.DtKategorie.Rows
            If row("kat_nazwa").ToString.ToUpper.Equals("Skorygowany", StringComparison.OrdinalIgnoreCase) Then
                Wspolne_RALSAZA.blad("Kategoria Wyeksportowany jest już założona !!!", Nothing, Nothing, Nothing)
                Exit Sub
            End If
        Next

        Dim Transakcja As SqlClient.SqlTransaction = Nothing
        Try
            Transakcja = Form1.Myconn.SqlConn.BeginTransaction
            Dim KategoriaId As Integer
            Dim Zapytanie As String

            ' Same reserve, insert, reload and commit pattern as the correction reason. The row is
            ' created with kat_Typ 2, and the reload query keeps only type 2, so the new category
            ' appears in the picker.
            KategoriaId = Wspolne_RALSAZA.tbl_insIdent_max_id(Form1.Myconn.SqlConn, "sl_Kategoria", 1, Transakcja)
            If KategoriaId > 0 Then
                Zapytanie = "INSERT INTO dbo.sl_Kategoria" & " (" &
                       "kat_Id," &
                       "kat_Nazwa," &
                       "kat_Typ," &
                       "kat_Podtytul" &
                       ")" & " VALUES (" &
                       KategoriaId.ToString & "," &
                       "'Skorygowany'," &
                       "2," &
                       "'')"

                If Not Wspolne_RALSAZA.sql_Exec(Form1.Myconn.SqlConn, True, Zapytanie, "Bład dodania kategorii Skorygowany", Transakcja, Nothing, 1500) Then KategoriaId = -1

                If KategoriaId > 0 Then
                    Wspolne_RALSAZA.sql_Select(Form1.Myconn.SqlConn, True, Form1.DtKategorie, "SELECT kat_id, kat_Nazwa FROM dbo.sl_Kategoria WHERE kat_Typ=2 ORDER BY kat_Nazwa", Nothing, Transakcja, 1500, Nothing)
                End If
            End If

            ' After the commit, the option is ticked first so the category link is enabled, and
            ' then the picker is rebuilt and the new id selected.
            If KategoriaId > 0 Then
                Transakcja.Commit()

                ch_OznaczKategoria.Checked = True
                UruchomPonownie = True ' Flaga do odpalenia przeliczania uprawnien - dostepnych form itp

                cmbD_Kategoria.Czysc()
                cmbD_Kategoria.Dodaj(Form1.DtKategorie, "kat_Id", "kat_Nazwa", -2)
                cmbD_Kategoria.WybierzOpcjeID(KategoriaId)

                Wspolne_RALSAZA.TipShowUni(lk_TworzKategorie, ToolTip1, "Gotowe", True, 1.5D)
            Else
                Transakcja.Rollback()
            End If


        Catch ex As Exception
            Wspolne_RALSAZA.blad("Błąd tworzenia kategorii", ex, Nothing, Nothing)
            If Not Transakcja Is Nothing Then
                Try
                    Transakcja.Rollback()
                Catch exRoll As Exception
                End Try
            End If
        End Try


    End Sub
    ''' <summary>
    ''' Rebuilds a picker from a list of custom fields, adding one item per field with IDPola as its
    ''' option id. DomyslnyId is then selected, which places a new field's id first in the order. An
    ''' empty list just leaves the picker cleared before the selection call.
    ''' </summary>
    Friend Shared Sub WypelnijComboMenuBoxPoleWlasne(ByRef CmbBox As ComboMenuBox, ListPoleWlasne As List(Of Wspolne_RALSAZA.PolaWlasne), Optional DomyslnyId As Integer = -1999999999)
        CmbBox.Czysc()
        For i As Integer = 0 To ListPoleWlasne.Count - 1
            CmbBox.Dodaj(ListPoleWlasne(i).NazwaPola, ListPoleWlasne(i).IDPola, False, Nothing)
        Next

        CmbBox.WybierzOpcjeID(DomyslnyId)

    End Sub
End Class
