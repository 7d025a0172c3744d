' Lets the user tick rows of the calculated document table, shows running totals for the ticked
' rows, and issues correction documents for them. Clicks, double-clicks, the Space key and
' context-menu items all go through two helpers. One sets the Zaznacz flag on every row that
' passes the view filter, the other on the selected grid rows; both repaint column 0 and then
' recompute the totals. bt_Wystaw_Click validates the inputs and calls WyliczWystawKorekte, once
' per ticked row or once with a list of ticked ids. It then reruns bt_wylicz_Click so DTVObroty is
' rebuilt.
Imports System.Data
Imports System.Data.SqlClient

Imports Wspolne_RALSAZA
Imports ADODB
Imports System.ComponentModel


Partial Public Class Form1
    Inherits System.Windows.Forms.Form


#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below can attach the grid's mouse and key
    ''' handlers.
    ''' </summary>
    Private WithEvents dgv_dok As System.Windows.Forms.DataGridView
#End Region
    ''' <summary>
    ''' The PrgInit guard keeps this from running while the form is still being set up. Switching to
    ''' many-contractor mode drops the found contractor (-1), empties both tables and the contractor
    ''' labels, and reconfigures the grid. A new calculation is needed before anything can be
    ''' issued.
    ''' </summary>
    Private Sub rb_KFSWieleKh_CheckedChanged(sender As Object, e As System.EventArgs) Handles rb_KFSWieleKh.CheckedChanged
        If PrgInit AndAlso rb_KFSWieleKh.Checked Then
            ZnalezionyKhId = -1
            PanelPojedynczyKH.Visible = False

            ' Unticked here because, in this mode, bt_Wystaw_Click asks for confirmation whenever
            ' editing after issue is ticked.
            ch_EdytujKorektePoWystawieniu.Checked = False

            ch_KorOdbiorca.Enabled = True

            PanelZbiorczyKH.Visible = True
            bt_Wystaw.Text = "&Wystaw Korekty"
            lb_prc_info.Visible = True
            DTVObroty.Rows.Clear()
            DTObroty.Rows.Clear()
            tx_GTnazwa.Text = ""
            tx_Adres.Text = ""
            lb_symbol.Text = ""
            UstawDGV(False)
            ' With the rows cleared, this resets both total labels to 0.00.
            PrzeliczNettoRabat()
        End If
    End Sub

    Private Sub lk_Zaznacz_LinkClicked(sender As System.Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lk_ZaznaczDok.LinkClicked
        Dim obj As LinkLabel = CType(sender, LinkLabel)
        ' Opens the context menu directly below the link label, offset by the label's height.
        CMnu_Zaznacz.Show(obj, 0, obj.Height)
    End Sub

    Private Sub dgv_dok_DblClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles dgv_dok.CellMouseDoubleClick
        ' Header row and header column (index -1) are ignored, as are rows whose id is DBNull. A
        ' double-click toggles every selected row, not only the clicked one.
        If PrgInit AndAlso e.RowIndex >= 0 AndAlso e.ColumnIndex >= 0 AndAlso Not IsDBNull(dgv_dok.Rows(e.RowIndex).Cells("id").Value) Then
            WybierzZaznaczoneToolStripMenuItem_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub dgv_dok_CellClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles dgv_dok.CellMouseClick
        ' A single click reacts only in column 0, the column repainted after each tick change.
        If PrgInit AndAlso e.RowIndex >= 0 AndAlso e.ColumnIndex = 0 AndAlso Not IsDBNull(dgv_dok.Rows(e.RowIndex).Cells("id").Value) Then
            WybierzZaznaczoneToolStripMenuItem_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub dgv_dok_KeyDown(sender As Object, e As KeyEventArgs) Handles dgv_dok.KeyDown
        ' Space toggles the ticks of all selected rows, the same as the menu item.
        If e.KeyCode = Keys.Space Then
            WybierzZaznaczoneToolStripMenuItem_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub ZaznaczWszystkieToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ZaznaczWszystkieToolStripMenuItem.Click
        dgv_dok_UstawAll(False, True)
    End Sub

    Private Sub OdznaczWszystkieToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OdznaczWszystkieToolStripMenuItem.Click
        dgv_dok_UstawAll(False, False)
    End Sub

    Private Sub WybierzZaznaczoneToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles WybierzZaznaczoneToolStripMenuItem.Click
        ' Odwroc is True, so this flips each selected row's tick and the Wartosc argument is
        ' ignored.
        dgv_dok_UstawWybrane(True, True)
    End Sub

    Private Sub OdwróćZaznacznieToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OdwrocZaznacznieToolStripMenuItem.Click
        dgv_dok_UstawAll(True, True)
    End Sub

    ''' <summary>
    ''' Works on DataTable rows that match the view's RowFilter, so rows hidden by the filter keep
    ''' their ticks. When Odwroc is True each flag is flipped and DBNull counts as False; otherwise
    ''' Wartosc is written. Example: visible rows True, DBNull, False become False, True, True after
    ''' inverting.
    ''' </summary>
    Private Sub dgv_dok_UstawAll(Odwroc As Boolean, Wartosc As Boolean)
        Dim MZaznacz As Boolean
        For Each DR As DataRow In DTVObroty.Select(DTVObroty.DefaultView.RowFilter)
            If Odwroc Then
                If IsDBNull(DR("Zaznacz")) Then
                    MZaznacz = False
                Else
                    MZaznacz = CBool(DR("Zaznacz"))
                End If
                MZaznacz = Not MZaznacz
            Else
                MZaznacz = Wartosc
            End If
            DR("Zaznacz") = MZaznacz
        Next
        ' The flags were written to the DataTable, not the cells, so each grid row's column 0 is
        ' repainted to show them.
        For i As Integer = 0 To dgv_dok.Rows.Count - 1
            dgv_dok.UpdateCellValue(0, i)
        Next i
        PrzeliczNettoRabat()
    End Sub

    Private Sub PrzeliczNettoRabat()
        ' Processes pending window messages before the grid cells are read for the sums.
        Application.DoEvents()
        Dim MZaznaczWartNP As Decimal = 0
        Dim MZaznaczWartRp As Decimal = 0
        ' Sums over grid rows rather than the DataTable. It uses the WartNP/WartRP columns when
        ' DGVRozneWaluty is set, otherwise WartN/WartR. Example: two ticked rows with WartN 100.00
        ' and 50.50 and WartR 5.00 and 2.53 give totals of 150.50 and 7.53.
        For Each R As DataGridViewRow In dgv_dok.Rows
            If R.Cells("Zaznacz").Value = True Then
                If DGVRozneWaluty Then
                    MZaznaczWartNP += R.Cells("WartNP").Value
                    MZaznaczWartRp += R.Cells("WartRP").Value
                Else
                    MZaznaczWartNP += R.Cells("WartN").Value
                    MZaznaczWartRp += R.Cells("WartR").Value
                End If
            End If
        Next
        lb_SumaWart.Text = "Wartość netto zaznaczonych pozycji [" & DGVWaluta & "]: " & MZaznaczWartNP.ToString("0.00")
        lb_SumaRabat.Text = "Wartość rabatu zaznaczonych pozycji [" & DGVWaluta & "]: " & MZaznaczWartRp.ToString("0.00")
    End Sub

    ''' <summary>
    ''' Writes through the selected grid rows' cells instead of the DataTable; rows with a DBNull id
    ''' are left unchanged.
    ''' </summary>
    Private Sub dgv_dok_UstawWybrane(Odwroc As Boolean, Wartosc As Boolean)
        Dim MZaznacz As Boolean
        For Each dgvrow As DataGridViewRow In dgv_dok.SelectedRows
            If dgvrow.Selected AndAlso Not IsDBNull(dgvrow.Cells("id").Value) Then
                If Odwroc Then
                    If (IsDBNull(dgvrow.Cells("Zaznacz").Value)) Then
                        MZaznacz = False
                    Else
                        MZaznacz = CBool(dgvrow.Cells("Zaznacz").Value)
                    End If
                    MZaznacz = Not MZaznacz
                Else
                    MZaznacz = Wartosc
                End If
                dgvrow.Cells("Zaznacz").Value = MZaznacz
            End If
        Next
        For i As Integer = 0 To dgv_dok.Rows.Count - 1
            dgv_dok.UpdateCellValue(0, i)
        Next i
        PrzeliczNettoRabat()
    End Sub

    Private Sub bt_Wystaw_Click(sender As System.Object, e As System.EventArgs) Handles bt_Wystaw.Click
        Dim Walutakh As String = ""
        Dim ListaDokId As New List(Of Integer)
        Dim prc As Decimal
        Dim prcT As Decimal
        Dim WystawParametr As Integer
        Dim DocId As Integer
        Dim OdbiorcaId As Integer
        Dim DTRap As New DataTable
        Dim TestOK As Boolean = False
        Dim TestWielWalut As Boolean = False
        Dim TestWalutaKonv As Boolean = False

        ' The text is normalised by turning '.' into ',' and removing '%', so "12.5%" becomes
        ' "12,5" before parsing with the current culture. Only 0 to 100 inclusive is accepted.
        If String.IsNullOrEmpty(tx_prc.Text.Trim) OrElse
            Not Decimal.TryParse(tx_prc.Text.Replace(".", ",").Replace("%", ""), prc) OrElse
            prc < 0 OrElse prc > 100 Then
            TipShowUni(tx_prc, ToolTip1, "Podaj prawidłową stawkę rabatu", True, 1.5D)
            Exit Sub
        End If

        Dim MnoznA, MnoznI, ProcDone As Integer

        Dim TestOkWg_Odbiorcy As Boolean = False
        ' One pass over all rows. TestOkWg_Odbiorcy turns True if any row, ticked or not, has idO
        ' > 0. For ticked rows the first currency is kept, and any later different one switches
        ' Walutakh to "PLN" and sets TestWielWalut. Example: EUR, EUR, USD ends as "PLN".
        For Each DR As DataRow In DTVObroty.Rows
            If Not IsDBNull(DR("idO")) AndAlso DR("idO") > 0 Then
                TestOkWg_Odbiorcy = True
            End If
            If (Not IsDBNull(DR("zaznacz")) AndAlso CBool(DR("zaznacz"))) Then
                If CBool(DR("WalutaKonv")) Then TestWalutaKonv = True
                If String.IsNullOrEmpty(Walutakh) Then
                    Walutakh = DR("Waluta").ToString
                ElseIf String.Compare(Walutakh, DR("Waluta").ToString) <> 0 Then
                    Walutakh = "PLN"
                    TestWielWalut = True
                End If
            End If
        Next

        ' The checkbox must agree with whether the calculated rows carry idO values; otherwise the
        ' table came from the other setting and must be recalculated.
        If ch_KorOdbiorca.Checked <> TestOkWg_Odbiorcy Then
            KorektyZbiorczeSGT.JR.Utils.GUI.Forms.FlexibleMessageBox.Show("<c>Wyliczenia dotyczą innego ustawienia parametru <b>WYSTAW WG ODBIORCY</b><cr><cr>" &
                                                     "<b>Proszę wyliczyć ponownie faktury do korekty</b>")
            Exit Sub
        End If

        If DTVObroty.Rows.Count = 0 Then
            TipShowUni(bt_Wystaw, ToolTip1, "Brak danych", True, 1.5D)
            Exit Sub
        End If

        If cmbd_MagDst.MagazynId < 1 Then
            TipShowUni(lk_MagazynDST, ToolTip1, "Wybierz magazyn", True, 1.5D)
            Exit Sub
        End If

        If cmdD_PrzyczynaKorekty.CzekaNaWybor Then
            TipShowUni(lk_PowodKorekty, ToolTip1, "Wybierz przyczynę korekty", True, 1.5D)
            Exit Sub
        End If

        ' UslTwId must be at least -1 and must exist according to OSF.TwManager.Istnieje.
        If UslTwId < -1 OrElse Not OSF.TwManager.Istnieje(UslTwId) Then
            TipShowUni(lk_UslugaKorekta, ToolTip1, "Wybierz istniejącją usługę", True, 1.5D)
            Exit Sub
        End If

        Dim PolePrcKH As String = ""

        ' When konf.VInt7 names a custom field found in LSPolaKH, a query prefix is built; the id
        ' is appended per row later. If no field matches, PolePrcKH stays empty and the typed rate
        ' is used for every row.
        If konf.VInt7 > -10000 AndAlso konf.VInt7 <> 0 Then
            For Each PWl As PolaWlasne In LSPolaKH
                If PWl.IDPola = konf.VInt7 Then
                    PolePrcKH = "SELECT " & PWl.PoleSQL & " as PolePrc FROM dbo.kh__kontrahent K LEFT JOIN dbo.pw_Dane P ON (P.pwd_IdObiektu=K.kh_id AND P.pwd_TypObiektu=-12) WHERE K.kh_id="
                    Exit For
                End If
            Next
        End If

        If rb_KFSWieleKh.Checked Then
            If ch_EdytujKorektePoWystawieniu.Checked AndAlso
                KorektyZbiorczeSGT.JR.Utils.GUI.Forms.FlexibleMessageBox.Show("<c>Wybrano opcję zbiorczego wystawiania korekt oraz " & "edycji każdej korekty <b>PO WYSTAWIENIU</b>.<cr>Z racji dużej ilości korekt taka procedura nie jest zalecana.<cr><cr>" &
                                                     "<b>Czy przerwać wystawianie korekt ?</b>",
                           "Pytanie",
                           MessageBoxButtons.YesNo, MessageBoxIcon.Question,
                           MessageBoxDefaultButton.Button2) = DialogResult.Yes Then Exit Sub

            If TestWalutaKonv Then
                If KorektyZbiorczeSGT.JR.Utils.GUI.Forms.FlexibleMessageBox.Show("<c>Wśród zaznaczonych klientów są tacy, którzy posiadają dokumenty wystawione <b>w " &
                                                      "róznych walutach</b><cr>Korekta zostanie wystawiona w walucie <b>PLN</b> po przeliczeniu." &
                                                      "<cr><cr><b>Czy przerwać wystawianie korekt ?</b>",
                               "Pytanie",
                               MessageBoxButtons.YesNo, MessageBoxIcon.Question,
                               MessageBoxDefaultButton.Button2) = DialogResult.Yes Then Exit Sub
            End If

            ' prcT keeps the validated typed rate as the fallback, because prc is overwritten for
            ' each row.
            prcT = prc

            pg1.Value = 0
            pg1.Visible = True
            ' MnoznI counts every row, ticked or not, against the total row count. Example: with 4
            ' rows the bar shows 25, 50, 75 and then 100.
            MnoznI = 1
            MnoznA = DTVObroty.Rows.Count

            For Each DR As DataRow In DTVObroty.Rows
                If (Not IsDBNull(DR("zaznacz")) AndAlso CBool(DR("zaznacz"))) Then
                    ' Sprawdzamy czy rób prc dla poszczególnego klienta
                    DocId = CInt(DR("id"))
                    ' A recipient id is used only when the table was calculated per recipient and
                    ' this row's idO is positive; otherwise -1.
                    OdbiorcaId = CInt(If(TestOkWg_Odbiorcy AndAlso Not IsDBNull(DR("idO")) AndAlso DR("idO") > 0, DR("idO"), -1))

                    prc = -1

                    Dim Prc_str As String = ""
                    If Not String.IsNullOrEmpty(PolePrcKH) Then
                        ' Appends OdbiorcaId when ch_KorOdbiorca is ticked, otherwise DocId. If
                        ' the query fails or returns DBNull, Prc_str stays empty and the fallback
                        ' below applies.
                        If sql_Select(Myconn.SqlConn, True, DTRap, PolePrcKH & If(ch_KorOdbiorca.Checked, OdbiorcaId, DocId).ToString, _
                                      "Błąd odczytu pola własnego kontrahenta z wielkością upustu", Nothing, 1500, Nothing) Then
                            If DTRap.Rows.Count > 0 Then
                                Prc_str = ""
                                If Not IsDBNull(DTRap.Rows(0)("PolePrc")) Then
                                    Prc_str = DTRap.Rows(0)("PolePrc").ToString.Replace(".", ",")
                                End If
                            End If
                        End If
                    Else
                        Prc_str = tx_prc.Text.Trim.Replace(".", ",")
                    End If
                    ' Any empty, unparsable or out-of-range per-contractor value falls back to the
                    ' typed rate. Example: a field value "7.5" becomes "7,5", i.e. 7.5; a null
                    ' field gives prcT.
                    If String.IsNullOrEmpty(Prc_str) OrElse
                        Not Decimal.TryParse(Prc_str, prc) OrElse
                        prc < 0 OrElse prc > 100 Then
                        prc = prcT
                    End If

                    If prc < 0 Then prc = 0

                    ' Passes Nothing as the document list and True as the seventh argument;
                    ' recipient name is sent only in per-recipient mode.
                    WystawParametr = WyliczWystawKorekte(DocId, OdbiorcaId, DR("waluta").ToString, _
                                                         Nothing, prc, cmbd_MagDst.MagazynId, True, _
                                                         If(IsDBNull(DR("Nazwa")), "", DR("Nazwa").ToString), _
                                                         If(IsDBNull(DR("Odbiorca")) OrElse Not TestOkWg_Odbiorcy, "", DR("Odbiorca").ToString))
                    ' -2 stops the loop. -1 is recorded in TestOK, but issuing carries on with the
                    ' next row.
                    Select Case WystawParametr
                        Case -2 ' przerwanie
                            TipShowUni(bt_Wystaw, ToolTip1, "Przerwano", True, 1.5D)
                            Exit For
                        Case -1
                            TestOK = True
                            ' to nie przerywa bo w tym programie nie powinno, ale gdyby to by stalo w innych to musimy
                    End Select
                End If
                ' Integer percentage of rows processed, capped at 100.
                ProcDone = Int(MnoznI / MnoznA * 100)
                If ProcDone > 100 Then ProcDone = 100
                pg1.Value = ProcDone
                MnoznI += 1
            Next

            pg1.Value = 100
            SS1.Refresh()
            Application.DoEvents()
            pg1.Visible = False
            Application.DoEvents()

            ' Unticks ch_FakturyZKorektami and reruns the calculation so the table reflects the
            ' issued corrections.
            ch_FakturyZKorektami.Checked = False
            bt_wylicz_Click(Nothing, Nothing)

            ' WystawParametr holds the last call's result, so after a -2 break the "Przerwano" tip
            ' is shown again. TestOK marks that at least one call returned -1.
            If WystawParametr = -2 Then
                TipShowUni(bt_Wystaw, ToolTip1, "Przerwano", True, 1.5D)
            ElseIf TestOK Then
                TipShowUni(bt_Wystaw, ToolTip1, "Gotowe. Uwaga były błedy", True, 1.5D)
            Else
                TipShowUni(bt_Wystaw, ToolTip1, "Gotowe", True, 1.5D)
            End If
            Exit Sub
        Else
            ' Single-contractor mode asks only when the ticked rows mix currencies; Walutakh is
            ' then "PLN".
            If TestWielWalut AndAlso _
                KorektyZbiorczeSGT.JR.Utils.GUI.Forms.FlexibleMessageBox.Show("<c>Zaznaczone dokumenty są wystawione <b>w róznych walutach</b><cr>Korekta zostanie wystawiona w walucie <b>PLN</b> po przeliczeniu.<cr><cr>" & _
                                                     "<b>Czy przerwać wystawianie korekt ?</b>", _
                               "Pytanie", _
                               MessageBoxButtons.YesNo, MessageBoxIcon.Question, _
                               MessageBoxDefaultButton.Button2) = DialogResult.Yes Then Exit Sub

            ' Only runs for an existing contractor with a positive id; otherwise nothing is issued
            ' and no message appears. All ticked ids go into one call with the typed rate prc,
            ' since the per-contractor field lookup is used only in many-contractor mode.
            If ZnalezionyKhId > 0 AndAlso OSF.KhManager.Istnieje(ZnalezionyKhId) Then
                For Each DR As DataRow In DTVObroty.Rows
                    If Not IsDBNull(DR("zaznacz")) AndAlso CBool(DR("zaznacz")) Then
                        ListaDokId.Add(CInt(DR("id")))
                    End If
                Next
                WystawParametr = WyliczWystawKorekte(ZnalezionyKhId, -1, Walutakh, ListaDokId, prc, cmbd_MagDst.MagazynId, False, "", "")
                ' Any result above -1 counts as success.
                If WystawParametr > -1 Then
                    TipShowUni(bt_Wystaw, ToolTip1, "Gotowe", True, 1.5D)
                Else
                    TipShowUni(bt_Wystaw, ToolTip1, "Błąd", True, 1.5D)
                End If

                ch_FakturyZKorektami.Checked = False
                bt_wylicz_Click(Nothing, Nothing)
                Exit Sub
            End If
        End If
    End Sub
End Class
