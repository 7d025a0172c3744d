' Handles the filter controls of the form. Each "extended version" checkbox enables or disables
' its pair of link labels. The list links open a selection dialog for goods and services or for
' contractors, pre-filled from LWybraneTw or LWybraniKh. The result is written back into that same
' list, and the link caption and tooltip are updated. A grid formatting handler draws a flag image
' and tooltip in one column, and Dispose releases the designer components.
Imports Wspolne_RALSAZA.GlowneClassy
Imports Wspolne_RALSAZA.GT_Klasy

Imports KorektyZbiorczeSGT.Classy_RALSAZA
Imports KorektyZbiorczeSGT.StartBaza
Imports KorektyZbiorczeSGT.Wspolne_RALSAZA
Imports KorektyZbiorczeSGT.Wspolne_RALSAZA.SprzedazWFirmie
Imports KorektyZbiorczeWspolne

Partial Public Class Form1
    Inherits System.Windows.Forms.Form


#Region "Parametry dla odpytywania o kontrahentów"


#End Region


    'Required by the Windows Form Designer

#Region "Wersje rozszerzone"

    ''' <summary>
    ''' Each checkbox handler below copies the checked state onto two link labels, so their lists
    ''' can only be opened while that extended option is on.
    ''' </summary>
    Private Sub ch_Kh_Cecha_Wersja_CheckedChanged(sender As Object, e As EventArgs) Handles ch_Kh_Cecha_Wersja.CheckedChanged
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

    Private Sub ch_Tw_Poj_Wersja_CheckedChanged(sender As Object, e As EventArgs) Handles ch_Tw_Poj_Wersja.CheckedChanged
        lk_Tw_Poj_Lista.Enabled = ch_Tw_Poj_Wersja.Checked
        lk_Tw_Poj_wybor.Enabled = ch_Tw_Poj_Wersja.Checked
    End Sub

    Private Sub ch_Kh_Poj_Wersja_CheckedChanged(sender As Object, e As EventArgs) Handles ch_Kh_Poj_Wersja.CheckedChanged
        lk_Kh_Poj_Lista.Enabled = ch_Kh_Poj_Wersja.Checked
        lk_Kh_Poj_wybor.Enabled = ch_Kh_Poj_Wersja.Checked
    End Sub

    Private Sub lk_UslugaKorekta_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lk_UslugaKorekta.LinkClicked

        Dim lista As List(Of GT_TwList.StrTwResult)
        ' No preselection is passed here, and the result is used only when exactly one service
        ' comes back. An empty or multiple result leaves the current setting untouched.
        lista = GT_TwList.GTTwListInit(Me, Myconn.SqlConn, GT_TwList.RodzajTowarowEnum.Usługa, True, False, True, True, True, True, "", Nothing)
        If lista.Count = 1 Then
            fm_konfiguracja.PokazUslugeKorekta(lista(0).twId, UslTwId, lk_UslugaKorekta)
        End If


    End Sub

    Private Sub lk_Tw_Poj_Lista_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lk_Tw_Poj_Lista.LinkClicked
        Dim lista As List(Of GT_TwList.StrTwResult)
        Dim tekst_pelny As String = ""

        ' Passing LWybraneTw makes the dialog open with the previous choice. Its result is taken
        ' as the complete new selection.
        lista = GT_TwList.GTTwListInit(Me, Myconn.SqlConn, GT_TwList.RodzajTowarowEnum.TowaryIUslugi, True, True, True, True, True, True, "", LWybraneTw)

        If lista.Count > 0 Then
            lk_Tw_Poj_Lista.Text = "Wybrano towarów: " & lista.Count.ToString
            ' The list is cleared before refilling, so ids from the earlier choice are neither
            ' kept nor duplicated.
            LWybraneTw.Clear()
            For Each itm_strTw As GT_TwList.StrTwResult In lista
                LWybraneTw.Add(itm_strTw.twId)
                ' Names go into the tooltip only for fewer than 50 items. For example, 49 items
                ' list every name, while 50 leave the text empty, so the tooltip falls back to the
                ' count caption.
                If lista.Count < 50 Then
                    tekst_pelny = tekst_pelny & itm_strTw.twNazwa & " (" & itm_strTw.twSymbol & ")" & NewLine(1)
                End If
            Next
            If Not String.IsNullOrEmpty(tekst_pelny) Then
                ToolTip1.SetToolTip(lk_Tw_Poj_Lista, tekst_pelny)
            Else
                ToolTip1.SetToolTip(lk_Tw_Poj_Lista, lk_Tw_Poj_Lista.Text)
            End If
        Else
            ' An empty result resets the caption, blanks the tooltip and drops every stored id.
            lk_Tw_Poj_Lista.Text = "Wybierz towary ▼"
            ToolTip1.SetToolTip(lk_Tw_Poj_Lista, "")
            LWybraneTw.Clear()
        End If
    End Sub

    Private Sub lk_Kh_Poj_Lista_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lk_Kh_Poj_Lista.LinkClicked


        Dim lista As List(Of GT_KhList.StrKhResult)
        Dim tekst_pelny As String = ""

        ' Same flow as the goods list, with LWybraniKh as both the preselection and the store for
        ' the chosen contractor ids.
        lista = GT_KhList.GTKhListInit(Me, Myconn.SqlConn, GT_KhList.RodzajKontrahentowEnum.OdbirocyDostawcy, False, False, True, True, True, True, True, "", LWybraniKh)

        If lista.Count > 0 Then
            lk_Kh_Poj_Lista.Text = "Wybrano kontrahentów: " & lista.Count.ToString
            LWybraniKh.Clear()
            For Each itm_strkh As GT_KhList.StrKhResult In lista
                LWybraniKh.Add(itm_strkh.KhId)
                If lista.Count < 50 Then
                    tekst_pelny = tekst_pelny & itm_strkh.khNazwa & " (" & itm_strkh.khSymbol & ")" & NewLine(1)
                End If
            Next
            If Not String.IsNullOrEmpty(tekst_pelny) Then
                ToolTip1.SetToolTip(lk_Kh_Poj_Lista, tekst_pelny)
            Else
                ToolTip1.SetToolTip(lk_Kh_Poj_Lista, lk_Kh_Poj_Lista.Text)
            End If
        Else
            lk_Kh_Poj_Lista.Text = "Wybierz kontrahentów ▼"
            ToolTip1.SetToolTip(lk_Kh_Poj_Lista, "")
            LWybraniKh.Clear()
        End If

    End Sub

#End Region

    Private Sub dgv_dok_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles dgv_dok.CellFormatting
        Dim tekst_tooltip = ""
        ' Only cells of the flw column are changed; every other column keeps its default
        ' formatting.
        If e.ColumnIndex = dgv_dok.Columns("flw").Index Then
            Dim dr As DataGridViewRow
            dr = dgv_dok.Rows(e.RowIndex)

            ' The DBNull check comes first, so the numeric comparison never sees a database null.
            If Not IsDBNull(dr.Cells("flg_Numer").Value) Then
                If dr.Cells("flg_Numer").Value > 0 Then
                    ' Only the value modulo 100 selects the image, so for example 205 and 5 show
                    ' the same picture.
                    e.Value = FlagaImage(dgv_dok.Rows(e.RowIndex).Cells("flg_Numer").Value Mod 100)
                    tekst_tooltip = dr.Cells("flg_Text").Value.ToString.Trim
                End If
            End If
            ' The tooltip is reassigned on every pass, including an empty one, so a row whose flag
            ' is gone does not keep stale text.
            dr.Cells(e.ColumnIndex).ToolTipText = tekst_tooltip
        End If
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block runs the base disposal even if disposing the components throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
