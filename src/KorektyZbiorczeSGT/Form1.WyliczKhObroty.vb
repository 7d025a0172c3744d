' Builds one SQL query over sales positions for the chosen period, runs it into DTObroty, and
' folds its rows into the summary table DTVObroty that the grid shows. The form's filter controls
' shape both the WHERE clause and some of the selected columns. A positive KhId gives one row per
' document of that payer, while other values give one row per payer. With ch_KorOdbiorca checked,
' rows are also split by receiver. After aggregation the grid is rebound, a mixed-currency check
' sets DGVWaluta and DGVRozneWaluty, and PrzeliczNettoRabat runs again.
Imports Wspolne_RALSAZA
Partial Public Class Form1
	Inherits Form

	''' <summary>
	''' KhId &gt; 0 restricts to that payer and keys results by dok_id. A negative KhId keys by
	''' payer and enables the contractor filters and the configured discount field. KhId = 0 keys by
	''' payer but keeps the document-mode columns, flags and ordering. bOdbiorca adds real receiver
	''' columns instead of placeholders. Returns whether the SELECT succeeded, even if summing later
	''' failed.
	''' </summary>
	Private Function WyliczKhObroty(ByVal KhId As Integer, ByVal bOdbiorca As Boolean) As Boolean
		Dim bRODKOS As Boolean
		Dim bStatus As Boolean, SQLstr As String, ListaId As String, StatusPoprzedni As String
		Dim IntRabat As Decimal, Rabat As Decimal, RodzajeTwTxt As String, SQLPolaRabatu$, KodWaluty$
		IntRabat = 0
		RodzajeTwTxt = "-1000"
		Dim Id As Integer, IdO As Integer, wdr As DataRow(), tdr As DataRow
		Dim found As Boolean, licz As Integer, i As Integer, proc%
		' Goods type IDs become an IN list seeded with -1000, so it is never empty. ID 128 is held
		' back as bRODKOS, which the type filter turns into an OR for positions with no goods
		' record and ob_TowRodzaj=2.
		For Each ob As Integer In opc_RodzajTw.ZaznaczoneID
			If ob = 128 Then
				bRODKOS = True
			Else
				RodzajeTwTxt = RodzajeTwTxt & "," & ob.ToString()
			End If
		Next
		' The percent box accepts "." or "%", e.g. "2.5%" becomes "2,5". The text is parsed with
		' the current culture, so the comma form assumes a comma decimal separator. Empty or
		' unparsable input leaves 0.
		If String.IsNullOrEmpty(Me.tx_prc.Text.Trim()) OrElse Not Decimal.TryParse(Me.tx_prc.Text.Replace(".", ",").Replace("%", ""), IntRabat) Then
			IntRabat = 0
		End If
		Me.Cursor = Cursors.WaitCursor
		StatusPoprzedni = Me.lb_status.Text
		Me.lb_status.Text = "Wyliczam dane...."
		' DTObroty also loses its columns because the SELECT list changes with the options. The
		' grid is hidden and unbound while both tables are rebuilt.
		DTVObroty.Rows.Clear()
		DTObroty.Rows.Clear()
		DTObroty.Columns.Clear()
		Me.lb_RozneWaluty.Visible = False
		Me.dgv_dok.Visible = False
		Me.dgv_dok.DataSource = Nothing
		PrzeliczNettoRabat()
		' DoEvents lets the hidden grid and the status bar repaint before the possibly long query.
		Me.dgv_dok.Refresh() : Me.SS1.Refresh() : Application.DoEvents()
		' The default RabatPrc column is the entered percent as a SQL literal with a dot
		' separator, e.g. 2.5 gives "CAST (2.5000 as money)". Each result row then carries the
		' same value.
		SQLPolaRabatu = "CAST (" & IntRabat.ToString("0.0000").Replace(",", ".") & " as money)"
		' In payer mode with a configured field ID (nonzero, above -10000), the discount column is
		' taken from the matching LSPolaKH field instead. Negative IDs are prefixed with the
		' pw_Dane aliases W/WO, others with the contractor aliases K/KO, and receiver or payer
		' follows ch_KorOdbiorca. The GROUP BY repeats this condition, because a column expression
		' must be grouped.
		If (KhId < 0 AndAlso konf.VInt7 <> 0 AndAlso konf.VInt7 > -10000) Then
			For Each p As PolaWlasne In LSPolaKH
				If p.IDPola = konf.VInt7 Then
					SQLPolaRabatu = p.PoleSQL
					If p.IDPola < 0 Then
						SQLPolaRabatu = If(ch_KorOdbiorca.Checked, "WO.", "W.") & SQLPolaRabatu
					Else
						SQLPolaRabatu = If(ch_KorOdbiorca.Checked, "KO.", "K.") & SQLPolaRabatu
					End If
					Exit For
				End If
			Next
		End If
		' Positions with bit 16 in ob_TowRodzaj add 0 to every value sum. Currency sums divide by
		' dok_WalutaKurs rounded to 2 places, e.g. net 410.00 at rate 4.10 gives 100.00. A zero
		' rate yields 0 rather than a division error. Placeholders keep ko_*, group,
		' dok_Uwagi/kat_Nazwa and MPP columns present whatever the options, so the summing loop
		' can read them unconditionally.
		SQLstr = "SELECT K.kh_id, K.kh_Symbol, A.adr_Nazwa, " & If(bOdbiorca, "KO.kh_id as ko_Id, KO.kh_Symbol as ko_Symbol, AO.adr_Nazwa as ko_Nazwa", "-1 as ko_Id, '' as ko_Symbol, '' as ko_Nazwa") & ", V.dok_id, D.dok_NrPelny, V.dok_DataWyst, V.dok_MagId, " & NewLine(1) &
			  "  SUM(CASE WHEN (V.ob_TowRodzaj&16)>0 THEN 0 ELSE V.ob_WartNetto * V.ob_Znak END) as WartNetto, SUM(CASE WHEN ((V.ob_TowRodzaj&16)>0 OR D.dok_WalutaKurs=0) THEN 0 ELSE ROUND (V.ob_WartNetto * V.ob_Znak/D.dok_WalutaKurs,2) END) as WartNettoW, " & NewLine(1) &
			  "  SUM(CASE WHEN (V.ob_TowRodzaj&16)>0 THEN 0 ELSE V.ob_WartBrutto * V.ob_Znak END) as WartBrutto, SUM(CASE WHEN ((V.ob_TowRodzaj&16)>0 OR D.dok_WalutaKurs=0) THEN 0 ELSE ROUND (V.ob_WartBrutto * V.ob_Znak/D.dok_WalutaKurs,2) END) as WartBruttoW, " & NewLine(1) &
			  If(ch_KorektaGrupyTwarowe.Checked, "ISNULL (T.tw_idGrupa,0) as tw_idGrupa, ISNULL (G.grt_nazwa,'(brak)') as GrupaTw", "CAST (0 AS INT) as tw_idGrupa, CAST ('' as varchar) as GrupaTw") & ", " & SQLPolaRabatu & " As RabatPrc, " & NewLine(1) &
			  "  ISNULL (flg_Numer,-1) As flg_Numer , ISNULL (flg_Text,'') as flg_Text, " & If(KhId < 0, "CAST ('' as varchar) as dok_Uwagi, CAST ('' as varchar) as kat_Nazwa", "dok_Uwagi, kat_Nazwa") & ", P.ob_VatProc, P.ob_VatId, S.vat_Symbol, D.dok_Waluta, " &
			  If(Myconn.GTWersja >= 5800, "SUM (CASE WHEN dok_MechanizmPodzielonejPlatnosci=1 THEN 1 ELSE 0 END) as MPP", "CAST (0 as int) as MPP") & "," & NewLine(1)
		' JPK columns are SUMs of 0/1 per row, so they count flagged rows rather than being
		' booleans. Below version 6400, constant zeros keep the same column names, and the JV join
		' is added under the same version check.
		If Myconn.GTWersja >= 6400 Then
			SQLstr = SQLstr & " SUM (CASE WHEN JV.doj_SW=1 THEN 1 ELSE 0 END) as JPK_SW, "
			SQLstr = SQLstr & " SUM (CASE WHEN JV.doj_EE=1 THEN 1 ELSE 0 END) as JPK_EE, "
			SQLstr = SQLstr & " SUM (CASE WHEN JV.doj_TP=1 THEN 1 ELSE 0 END) as JPK_TP, "
			SQLstr = SQLstr & " SUM (CASE WHEN JV.doj_TT_WNT=1 THEN 1 ELSE 0 END) as JPK_WNT, "
			SQLstr = SQLstr & " SUM (CASE WHEN JV.doj_TT_D=1 THEN 1 ELSE 0 END) as JPK_D, "
			SQLstr = SQLstr & " SUM (CASE WHEN JV.doj_MR_T=1 THEN 1 ELSE 0 END) as JPK_MRT, "
			SQLstr = SQLstr & " SUM (CASE WHEN JV.doj_MR_UZ=1 THEN 1 ELSE 0 END) as JPK_MRUZ, " & NewLine(1)
			SQLstr = SQLstr & " SUM (CASE WHEN JV.doj_I_42=1 THEN 1 ELSE 0 END) as JPK_I42, "
			SQLstr = SQLstr & " SUM (CASE WHEN JV.doj_I_63=1 THEN 1 ELSE 0 END) as JPK_I63, "
			SQLstr = SQLstr & " SUM (CASE WHEN JV.doj_B_SPV=1 THEN 1 ELSE 0 END) as JPK_SPV, "
			SQLstr = SQLstr & " SUM (CASE WHEN JV.doj_B_SPV_DOSTAWA=1 THEN 1 ELSE 0 END) as JPK_SPVDO, "
			SQLstr = SQLstr & " SUM (CASE WHEN JV.doj_B_MPV_PROWIZJA=1 THEN 1 ELSE 0 END) as JPK_MPVPR, " & NewLine(1)
			' GTU codes come from the goods' own tw_GrupaJpkVat when any goods filter (group,
			' feature or single list) is in include mode (WybraneId = 1). Otherwise they come from
			' the document's JPK markers. The last column has no trailing comma because FROM
			' follows.
			If (ch_Tw_Grupa_Wersja.Checked AndAlso opc_GrupaTw.ZaznaczoneID.Count > 0 AndAlso cmbD_GrupaTw.WybraneId = 1) OrElse (ch_Tw_Cecha_Wersja.Checked AndAlso opc_CechaTw.ZaznaczoneID.Count > 0 AndAlso cmbD_CechaTw.WybraneId = 1) OrElse (ch_Tw_Poj_Wersja.Checked AndAlso LWybraneTw.Count > 0 AndAlso cmbD_PojTw.WybraneId = 1) Then
				SQLstr = SQLstr & " SUM (CASE WHEN T.tw_GrupaJpkVat=1 THEN 1 ELSE 0 END) as JPK_GTU1, "
				SQLstr = SQLstr & " SUM (CASE WHEN T.tw_GrupaJpkVat=2 THEN 1 ELSE 0 END) as JPK_GTU2, "
				SQLstr = SQLstr & " SUM (CASE WHEN T.tw_GrupaJpkVat=3 THEN 1 ELSE 0 END) as JPK_GTU3, "
				SQLstr = SQLstr & " SUM (CASE WHEN T.tw_GrupaJpkVat=4 THEN 1 ELSE 0 END) as JPK_GTU4, "
				SQLstr = SQLstr & " SUM (CASE WHEN T.tw_GrupaJpkVat=5 THEN 1 ELSE 0 END) as JPK_GTU5, "
				SQLstr = SQLstr & " SUM (CASE WHEN T.tw_GrupaJpkVat=6 THEN 1 ELSE 0 END) as JPK_GTU6, "
				SQLstr = SQLstr & " SUM (CASE WHEN T.tw_GrupaJpkVat=7 THEN 1 ELSE 0 END) as JPK_GTU7, " & NewLine(1)
				SQLstr = SQLstr & " SUM (CASE WHEN T.tw_GrupaJpkVat=8 THEN 1 ELSE 0 END) as JPK_GTU8, "
				SQLstr = SQLstr & " SUM (CASE WHEN T.tw_GrupaJpkVat=9 THEN 1 ELSE 0 END) as JPK_GTU9, "
				SQLstr = SQLstr & " SUM (CASE WHEN T.tw_GrupaJpkVat=10 THEN 1 ELSE 0 END) as JPK_GTU10, "
				SQLstr = SQLstr & " SUM (CASE WHEN T.tw_GrupaJpkVat=11 THEN 1 ELSE 0 END) as JPK_GTU11, "
				SQLstr = SQLstr & " SUM (CASE WHEN T.tw_GrupaJpkVat=12 THEN 1 ELSE 0 END) as JPK_GTU12, "
				SQLstr = SQLstr & " SUM (CASE WHEN T.tw_GrupaJpkVat=13 THEN 1 ELSE 0 END) as JPK_GTU13 "
			Else
				SQLstr = SQLstr & " SUM (CASE WHEN JV.doj_GTU1=1 THEN 1 ELSE 0 END) as JPK_GTU1, "
				SQLstr = SQLstr & " SUM (CASE WHEN JV.doj_GTU2=1 THEN 1 ELSE 0 END) as JPK_GTU2, "
				SQLstr = SQLstr & " SUM (CASE WHEN JV.doj_GTU3=1 THEN 1 ELSE 0 END) as JPK_GTU3, "
				SQLstr = SQLstr & " SUM (CASE WHEN JV.doj_GTU4=1 THEN 1 ELSE 0 END) as JPK_GTU4, "
				SQLstr = SQLstr & " SUM (CASE WHEN JV.doj_GTU5=1 THEN 1 ELSE 0 END) as JPK_GTU5, "
				SQLstr = SQLstr & " SUM (CASE WHEN JV.doj_GTU6=1 THEN 1 ELSE 0 END) as JPK_GTU6, "
				SQLstr = SQLstr & " SUM (CASE WHEN JV.doj_GTU7=1 THEN 1 ELSE 0 END) as JPK_GTU7, " & NewLine(1)
				SQLstr = SQLstr & " SUM (CASE WHEN JV.doj_GTU8=1 THEN 1 ELSE 0 END) as JPK_GTU8, "
				SQLstr = SQLstr & " SUM (CASE WHEN JV.doj_GTU9=1 THEN 1 ELSE 0 END) as JPK_GTU9, "
				SQLstr = SQLstr & " SUM (CASE WHEN JV.doj_GTU10=1 THEN 1 ELSE 0 END) as JPK_GTU10, "
				SQLstr = SQLstr & " SUM (CASE WHEN JV.doj_GTU11=1 THEN 1 ELSE 0 END) as JPK_GTU11, "
				SQLstr = SQLstr & " SUM (CASE WHEN JV.doj_GTU12=1 THEN 1 ELSE 0 END) as JPK_GTU12, "
				SQLstr = SQLstr & " SUM (CASE WHEN JV.doj_GTU13=1 THEN 1 ELSE 0 END) as JPK_GTU13 "
			End If
		Else
			SQLstr = SQLstr & " CAST (0 as int) as JPK_SW, "
			SQLstr = SQLstr & " CAST (0 as int) as JPK_EE, "
			SQLstr = SQLstr & " CAST (0 as int) as JPK_TP, "
			SQLstr = SQLstr & " CAST (0 as int) as JPK_WNT, "
			SQLstr = SQLstr & " CAST (0 as int) as JPK_D, "
			SQLstr = SQLstr & " CAST (0 as int) as JPK_MRT, "
			SQLstr = SQLstr & " CAST (0 as int) as JPK_MRUZ, " & NewLine(1)
			SQLstr = SQLstr & " CAST (0 as int) as JPK_I42, "
			SQLstr = SQLstr & " CAST (0 as int) as JPK_I63, "
			SQLstr = SQLstr & " CAST (0 as int) as JPK_SPV, "
			SQLstr = SQLstr & " CAST (0 as int) as JPK_SPVDO, "
			SQLstr = SQLstr & " CAST (0 as int) as JPK_MPVPR, " & NewLine(1)
			SQLstr = SQLstr & " CAST (0 as int) as JPK_GTU1, "
			SQLstr = SQLstr & " CAST (0 as int) as JPK_GTU2, "
			SQLstr = SQLstr & " CAST (0 as int) as JPK_GTU3, "
			SQLstr = SQLstr & " CAST (0 as int) as JPK_GTU4, "
			SQLstr = SQLstr & " CAST (0 as int) as JPK_GTU5, "
			SQLstr = SQLstr & " CAST (0 as int) as JPK_GTU6, "
			SQLstr = SQLstr & " CAST (0 as int) as JPK_GTU7, " & NewLine(1)
			SQLstr = SQLstr & " CAST (0 as int) as JPK_GTU8, "
			SQLstr = SQLstr & " CAST (0 as int) as JPK_GTU9, "
			SQLstr = SQLstr & " CAST (0 as int) as JPK_GTU10, "
			SQLstr = SQLstr & " CAST (0 as int) as JPK_GTU11, "
			SQLstr = SQLstr & " CAST (0 as int) as JPK_GTU12, "
			SQLstr = SQLstr & " CAST (0 as int) as JPK_GTU13 "
		End If
		' With a positive KhId, flags are read from the document in flag groups 4 and 5; otherwise
		' from the payer in group 18. Documents already logged with glg_PrgId=50 are always
		' excluded.
		SQLstr = SQLstr & NewLine(1) & "FROM vwZstSprzWgKhnt V INNER JOIN dbo.dok_Pozycja P ON V.ob_id=P.ob_id INNER JOIN dbo.dok__Dokument D ON D.dok_id=V.dok_id " & NewLine(1)
		If (Myconn.GTWersja >= 6400) Then SQLstr = SQLstr & "LEFT JOIN dbo.dok_OznaczeniaJpkVat JV ON JV.doj_IdDokumentu=V.dok_id " & NewLine(1)
		SQLstr = SQLstr & "LEFT JOIN kh__Kontrahent K ON V.dok_PlatnikId = K.kh_Id LEFT JOIN tw__Towar T ON V.ob_TowId = T.tw_Id LEFT JOIN dbo.adr__Ewid A ON (A.adr_idObiektu=V.dok_PlatnikId AND A.adr_TypAdresu=1) " & NewLine(1) &
				   "LEFT JOIN kh__Kontrahent KO ON D.dok_OdbiorcaId = KO.kh_Id LEFT JOIN dbo.adr__Ewid AO ON (AO.adr_idObiektu=D.dok_OdbiorcaId AND AO.adr_TypAdresu=1) " & NewLine(1) &
				   "LEFT JOIN sl_GrupaTw G ON T.tw_IdGrupa = grt_Id LEFT JOIN dbo.sl_Kategoria KT ON KT.kat_id=D.dok_KatId LEFT JOIN dbo.fl_Wartosc FW ON (FW.flw_IdObiektu=" & (If(KhId > 0, "V.dok_Id AND FW.flw_IdGrupyFlag IN (4,5)", "V.dok_PlatnikId AND flw_IdGrupyFlag=18")) & ") LEFT JOIN fl__Flagi F ON FW.flw_IdFlagi=F.flg_Id LEFT JOIN dbo.sl_StawkaVAT S ON S.vat_id=P.ob_VatId " &
				   "LEFT JOIN dbo.pw_Dane W ON (W.pwd_IdObiektu=V.dok_PlatnikId AND W.pwd_TypObiektu=-12) LEFT JOIN dbo.pw_Dane WO ON (WO.pwd_IdObiektu=D.dok_OdbiorcaId AND WO.pwd_TypObiektu=-12) " & NewLine(1) &
				   "WHERE V.dok_Status <> 2 " & If(KhId > 0, "AND V.dok_PlatnikId=" & KhId.ToString(), "") & " AND (dbo.fnMAKE_DOKPARAM(V.dok_Typ, V.dok_Podtyp) IN (131072, 131073, 131075, 131077,131074,393216,393217,393218)) AND (V.dok_DataWyst BETWEEN " & dt2str(GT_Okres.DataOd, Daty2StrEnum.Dt2StrSQLCast) & " AND " & dt2str(GT_Okres.DataDo, Daty2StrEnum.Dt2StrSQLCast) & ") " &
				 "AND  V.ob_TowRodzaj & 31 > 0 " & NewLine(1) &
				   " AND (V.dok_Id NOT IN (SELECT glg_DokId FROM dbo.ralsaza_LogKomunikacji WHERE glg_PrgId=50)) " & NewLine(1)
		' Unless invoices with corrections are wanted, documents referenced by glg_iparam1 in the
		' same log are also excluded.
		If (ch_FakturyZKorektami.Checked = False) Then SQLstr += " AND (V.dok_Id NOT IN (SELECT glg_iparam1 FROM dbo.ralsaza_LogKomunikacji WHERE glg_PrgId=50)) " & NewLine(1)
		' Rows without a payer are dropped in payer mode, since summing keys on kh_id.
		If (KhId <= 0) Then SQLstr = SQLstr & " AND NOT V.dok_PlatnikId IS NULL " & NewLine(1)
		If (Not opc_Magazyny.IsDowolneChecked AndAlso opc_Magazyny.ZaznaczoneID.Count > 0) Then
			SQLstr = SQLstr & vbTab & "AND (V.dok_MagId IN (" & opc_Magazyny.ZaznaczoneIdSQLStr & ")) " & NewLine(1)
		End If
		If Not opc_RodzajTw.IsDowolneChecked AndAlso opc_RodzajTw.ZaznaczoneID.Count > 0 Then
			' Without bRODKOS, the extra condition requires a goods record. With it, the OR admits
			' type-2 positions that have no goods record.
			SQLstr = SQLstr & " AND (T.tw_Rodzaj IN (" & RodzajeTwTxt & ") " & If(bRODKOS, " OR (V.ob_TowId IS NULL AND V.ob_TowRodzaj=2))", " AND NOT V.ob_TowId IS NULL)") & " " & NewLine(1)
		End If
		' WybraneId = 1 means include and any other value means exclude. The same switch drives
		' the group and feature filters below, where ISNULL maps a missing group or goods ID to 0.
		If (Me.ch_Tw_Poj_Wersja.Checked AndAlso LWybraneTw.Count > 0) Then
			SQLstr = SQLstr & " AND (V.ob_TowId " & If(cmbD_PojTw.WybraneId = 1, " IN ", " NOT IN ") & "("
			ListaId = ""
			For Each i In LWybraneTw
				ListaId = ListaId & If(ListaId.Length > 0, ",", "") & i.ToString()
			Next
			SQLstr = SQLstr & ListaId & ")) " & NewLine(1)
		End If
		If (Not Me.cmbD_Waluta.WybranaOpcjaDowolny AndAlso Me.cmbD_Waluta.WybraneId > 0) Then
			SQLstr = SQLstr & " AND D.dok_Waluta=" & Wspolne_RALSAZA.str2sqlQuot(Me.cmbD_Waluta.WybranaNazwa, False) & " " & NewLine(1)
		End If
		If (ch_Tw_Grupa_Wersja.Checked AndAlso opc_GrupaTw.ZaznaczoneID.Count > 0) Then
			SQLstr = SQLstr & " AND (ISNULL (T.tw_idGrupa,0) " & If(cmbD_GrupaTw.WybraneId = 1, " IN ", " NOT IN ") & "(" & opc_GrupaTw.ZaznaczoneIdSQLStr & ")) " & NewLine(1)
		End If
		If (ch_Tw_Cecha_Wersja.Checked AndAlso opc_CechaTw.ZaznaczoneID.Count > 0) Then
			SQLstr = SQLstr & " AND (ISNULL (V.ob_TowId,0) " & If(cmbD_CechaTw.WybraneId = 1, " IN ", " NOT IN ") & "(SELECT cht_IdTowar FROM dbo.tw_CechaTw WHERE cht_IdCecha IN (" & opc_CechaTw.ZaznaczoneIdSQLStr & "))) " & NewLine(1)
		End If
		' Contractor group, feature and single-choice filters apply only when KhId is negative.
		If (KhId < 0) Then
			'Kontrahenci:
			If (ch_Kh_Grupa_Wersja.Checked AndAlso opc_GrupaKh.ZaznaczoneID.Count > 0) Then
				SQLstr = SQLstr & " AND (ISNULL (K.kh_idGrupa,0) " & If(cmbD_GrupaKh.WybraneId = 1, " IN ", " NOT IN ") & "(" & opc_GrupaKh.ZaznaczoneIdSQLStr & ")) " & NewLine(1)
			End If
			If (ch_Kh_Cecha_Wersja.Checked AndAlso opc_CechaKh.ZaznaczoneID.Count > 0) Then
				SQLstr = SQLstr & " AND (ISNULL (V.dok_PlatnikId,0) " & If(cmbD_CechaKh.WybraneId = 1, " IN ", " NOT IN ") & "(SELECT ck_IdKhnt FROM dbo.kh_CechaKh WHERE ck_IdCecha IN (" & opc_CechaKh.ZaznaczoneIdSQLStr & "))) " & NewLine(1)
			End If
			If Me.ch_Kh_Poj_Wersja.Checked AndAlso LWybraniKh.Count > 0 Then
				SQLstr = SQLstr & " AND (V.dok_PlatnikId " & If(cmbD_PojKh.WybraneId = 1, " IN ", " NOT IN ") & "("
				ListaId = ""
				For Each i In LWybraniKh
					ListaId = ListaId & If(ListaId.Length > 0, ",", "") & i.ToString()
				Next
				SQLstr = SQLstr & ListaId & ")) " & NewLine(1)
			End If
		End If
		' Every non-aggregated SELECT column must be grouped. dok_Typ and dok_Nr are grouped so
		' the document ordering can use them. When RabatPrc is a field expression, it is grouped
		' too, which also splits rows by discount.
		SQLstr = SQLstr & "GROUP BY K.kh_Id, K.kh_Symbol, A.adr_Nazwa, " & If(bOdbiorca, "KO.kh_id, KO.kh_Symbol, AO.adr_Nazwa, ", "") & If(KhId < 0 AndAlso konf.VInt7 <> 0 AndAlso konf.VInt7 > -10000, SQLPolaRabatu & ", ", "") &
			  "V.dok_DataWyst, V.dok_id, D.dok_NrPelny, V.dok_MagId, V.dok_Typ, D.dok_Nr, D.dok_Waluta, ISNULL (flg_Numer,-1), ISNULL (flg_Text,''), " & If(ch_KorektaGrupyTwarowe.Checked, "ISNULL (T.tw_idGrupa,0), ISNULL (G.grt_nazwa,'(brak)'), ", "") &
			  "P.ob_VatProc, P.ob_VatId, S.vat_Symbol"
		If KhId < 0 Then
			SQLstr = SQLstr & " ORDER BY A.adr_nazwa, K.kh_symbol" & If(bOdbiorca, ",AO.adr_nazwa,KO.kh_symbol", "")
		Else
			' Outside negative-KhId mode, dok_Uwagi and kat_Nazwa are real selected columns, so
			' they are appended to the GROUP BY before ORDER BY.
			SQLstr = SQLstr & ", kat_Nazwa, dok_Uwagi ORDER BY V.dok_DataWyst, V.dok_MagId, V.dok_Typ, D.dok_Nr"
		End If

		' On failure the summary table stays empty, but the grid is still bound and reset below.
		bStatus = Wspolne_RALSAZA.sql_Select(Myconn.SqlConn, True, DTObroty, SQLstr, "Błąd wyliczenia obrotów", Nothing, 1500, Nothing)
		If bStatus Then
			Try
				Me.lb_status.Text = "Sumuję...." : Me.pg1.Visible = True : Me.pg1.Value = 0 : Me.SS1.Refresh() : Application.DoEvents()
				licz = DTObroty.Rows.Count : i = 1

				' Several SQL rows (one per VAT rate, flag or goods group) can share a key. Each
				' is merged into one DTVObroty row found by id, and by idO only when
				' ch_KorOdbiorca is checked. IdO is -20 when receiver columns were not selected.
				For Each dr As DataRow In DTObroty.Rows
					tdr = Nothing : found = False
					If KhId > 0 Then
						Id = dr("dok_id") : IdO = If(bOdbiorca, dr("dok_id"), -20)
					Else
						Id = dr("kh_id") : IdO = If(bOdbiorca, dr("ko_id"), -20)
					End If
					wdr = DTVObroty.Select("id=" & Id.ToString() & If(ch_KorOdbiorca.Checked, " AND idO=" & IdO.ToString(), ""))
					If wdr.Length > 0 Then tdr = wdr(0) Else tdr = Nothing
					' A document with no currency code is treated as PLN.
					KodWaluty = If(IsDBNull(dr("dok_Waluta")), "PLN", dr("dok_Waluta"))
					' A new summary row starts all totals at 0, so the += below works. Its
					' descriptive fields come from the first SQL row with that key.
					If tdr Is Nothing Then
						found = False
						tdr = DTVObroty.NewRow()
						tdr("id") = Id
						tdr("idO") = IdO
						tdr("WartN") = 0
						tdr("WartB") = 0
						tdr("WartR") = 0
						tdr("WartNP") = 0
						tdr("WartBP") = 0
						tdr("WartRP") = 0
						tdr("flg_Numer") = If(IsDBNull(dr("flg_Numer")), -1, dr("flg_Numer"))
						tdr("flg_Text") = If(IsDBNull(dr("flg_Text")), "", dr("flg_Text"))
						tdr("Symbol") = If(IsDBNull(dr("kh_Symbol")), "", dr("kh_Symbol"))
						tdr("Nazwa") = If(IsDBNull(dr("adr_Nazwa")), "", dr("adr_Nazwa"))
						tdr("Odbiorca") = (If(IsDBNull(dr("ko_Nazwa")), "", dr("ko_Nazwa")) & If(IsDBNull(dr("ko_Symbol")), "", " (" & dr("ko_Symbol") & ")"))
						tdr("Waluta") = KodWaluty
						tdr("WalutaKonv") = False
						If KhId > 0 Then
							tdr("Dokum") = If(IsDBNull(dr("dok_NrPelny")), "", dr("dok_NrPelny"))
							tdr("Data") = If(IsDBNull(dr("dok_DataWyst")), New Date(1900, 1, 1), dr("dok_DataWyst"))
							tdr("dok_Uwagi") = If(IsDBNull(dr("dok_Uwagi")), "", dr("dok_Uwagi"))
							tdr("kat_Nazwa") = If(IsDBNull(dr("kat_Nazwa")), "", dr("kat_Nazwa"))
						End If
					Else : found = True
					End If

					' RabatPrc wins when it parses, e.g. "3.5 %" gives 3.5. TryParse zeroes Rabat
					' on failure, so the Else branch restores the entered percent.
					Rabat = IntRabat
					If Not (IsDBNull(dr("RabatPrc")) OrElse String.IsNullOrEmpty(dr("RabatPrc").ToString()) OrElse Not Decimal.TryParse(dr("RabatPrc").ToString().Trim().Replace("%", "").Replace(".", ",").Replace(" ", ""), Rabat)) Then
					Else
						Rabat = IntRabat
					End If
					' PLN totals accumulate for every row. WartRP sums per-row rounded discounts,
					' e.g. net 1000.00 at 3.5 adds 35.00. The Rabat column keeps the last row's
					' value.
					tdr("WartNP") += dr("WartNetto")
					tdr("WartBP") += dr("WartBrutto")
					tdr("WartRP") += Math.Round(((dr("WartNetto") * Rabat) / 100), 2)
					tdr("Rabat") = Rabat
					' Same currency: currency-side totals grow, and WartR is recomputed from the
					' running WartN, rounded once. Different currency: the row is marked
					' converted, and a row already in PLN adds PLN values. Otherwise the row
					' switches to PLN and copies the PLN totals, which already include this row.
					' Example: EUR 100 (PLN 410) followed by a USD row turns the row into PLN with
					' WartN equal to WartNP.
					If (String.Compare(KodWaluty, tdr("Waluta").ToString().Trim()) = 0) Then
						tdr("WartN") += dr("WartNettoW")
						tdr("WartB") += dr("WartBruttoW")
						tdr("WartR") = Math.Round(((tdr("WartN") * Rabat) / 100), 2)
					Else
						tdr("WalutaKonv") = True
						If (String.Compare("PLN", tdr("Waluta").ToString().Trim()) = 0) Then
							tdr("WartN") += dr("WartNetto")
							tdr("WartB") += dr("WartBrutto")
							tdr("WartR") = Math.Round(((tdr("WartN") * Rabat) / 100), 2)
						Else
							tdr("Waluta") = "PLN"
							tdr("WartN") = tdr("WartNP")
							tdr("WartB") = tdr("WartBP")
							tdr("WartR") = tdr("WartRP")
						End If
					End If

					' The row is added only after its fields are set, and only once.
					If Not found Then DTVObroty.Rows.Add(tdr)
					' "/" divides as Double and Int floors it, e.g. row 37 of 200 gives 18.
					' Repaint runs for every row while the percent is 20, 30 and so on.
					proc = Int(i / licz * 100)
					If proc > 100 Then
						Me.pg1.Value = 100
					Else
						Me.pg1.Value = proc
					End If
					If (proc > 10 AndAlso ((proc Mod 10) = 0)) Then
						Me.SS1.Refresh() : Me.dgv_dok.Refresh() : Application.DoEvents()
					End If
					i += 1
				Next
			Catch ex As Exception
				' An error stops summing. The partly filled DTVObroty is still shown, and bStatus
				' stays True.
				blad("Błąd sumowania", ex, Nothing, Nothing)
			End Try
		End If
		' Spaces in the format pattern split the count into groups of three digits.
		Me.lb_IloscDok.Text = If(KhId > 0, "Ilość dokumentów: ", "Ilość kontrahentów:") & DTVObroty.Rows.Count.ToString("### ### ### ### ##0")
		Me.dgv_dok.DataSource = DTVObroty
		dgv_dok_UstawAll(False, True)
		Me.lb_status.Text = StatusPoprzedni : Me.pg1.Visible = False
		Me.Cursor = Cursors.Default
		Me.SS1.Refresh() : Application.DoEvents()
		UstawDGV(KhId > 0)

		'Sprawdz czy są dokumenty w różnych walutach:
		DGVRozneWaluty = False : DGVWaluta = ""
		' DGVWaluta takes the first row's currency. The first differing row switches it to PLN and
		' sets DGVRozneWaluty, after which comparisons stop.
		For Each dr As DataRow In DTVObroty.Rows
			If (IsDBNull(dr("flw"))) Then dr("flw") = DBNull.Value Else dr("flw") = dr("flw")
			If Not DGVRozneWaluty Then
				If String.IsNullOrEmpty(DGVWaluta) Then
					DGVWaluta = dr("Waluta").ToString()
				Else
					If (String.Compare(DGVWaluta, dr("Waluta").ToString()) <> 0) Then
						DGVWaluta = "PLN"
						DGVRozneWaluty = True
					End If
				End If
			End If
		Next
		' An empty result defaults the currency to PLN.
		If String.IsNullOrEmpty(DGVWaluta) Then DGVWaluta = "PLN"
		Me.dgv_dok.Visible = True
		'Labelka ostrzegawcza

		Me.lb_RozneWaluty.Visible = DGVRozneWaluty
		' PrzeliczNettoRabat runs again once DGVWaluta, DGVRozneWaluty and the grid reflect the
		' new rows.
		PrzeliczNettoRabat()
		Return bStatus
	End Function
End Class
