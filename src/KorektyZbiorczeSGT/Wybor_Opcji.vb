Imports System.Data.SqlClient

''' <summary>
''' A LinkLabel that opens a checklist of options; the link shows the choice. With the "any"
''' option ticked ZaznaczoneID lists every item and ZaznaczoneIdStrToSplit is "-1".
''' </summary>
Public Class Wybor_Opcji
    ''' <summary>
    ''' One list item: Id is what ZaznaczoneID returns and what ZaznaczID looks up, Nazwa is shown
    ''' in the dialog list and the tooltip, and a non-empty Opis replaces Nazwa in the link text.
    ''' </summary>
    Public Structure StrDaneOpcjiPozycje
        Public Id As Integer
        Public Nazwa As String
        Public Opis As String
        Public Sub New(Id As Integer, Nazwa As String, Opis As String)
            Me.Id = Id : Me.Nazwa = Nazwa : Me.Opis = Opis
        End Sub
    End Structure

    ''' <summary>
    ''' Declared WithEvents so lk_LinkClicked follows whichever LinkLabel Init assigns here; setting
    ''' it to Nothing in Zakoncz detaches that handler.
    ''' </summary>
    Private WithEvents lk As LinkLabel
    Private tt As ToolTip
    Private Tytul As String = ""
    Private Pozycje As New List(Of StrDaneOpcjiPozycje)
    ''' <summary>
    ''' Kept in ascending order, because ZaznaczID sorts it and lk_LinkClicked fills it ascending,
    ''' so the link text follows list order.
    ''' </summary>
    Private Zaznaczone As New List(Of Integer) 'indeksy w Pozycje
    ''' <summary>
    ''' bDowolna says whether the "any" option is offered, sDowolna is its text, and
    ''' bDowolnyZaznaczony says it is ticked; while it is ticked Zaznaczone is always empty.
    ''' </summary>
    Private bDowolna As Boolean, sDowolna As String = "", bDowolnyZaznaczony As Boolean
    Private _Zainicjowany As Boolean

    Public ReadOnly Property Zainicjowany As Boolean
        Get
            Return _Zainicjowany
        End Get
    End Property

    ''' <summary>Pozycje z tablicy. Argumenty Rezerwa: nie używane.</summary>
    Public Function Init(Link As LinkLabel, Tytul As String, Dane As StrDaneOpcjiPozycje(), Dowolna As Boolean, TekstDowolna As String, Rezerwa1 As Boolean, Podpowiedz As ToolTip, Rezerwa2 As Boolean) As Boolean
        ' Re-initialising first clears the previous link's tooltip and all state, so after a
        ' failed re-init the object counts as not initialised.
        If _Zainicjowany Then Zakoncz()
        If Link Is Nothing OrElse Dane Is Nothing Then Return False
        lk = Link : tt = Podpowiedz : Me.Tytul = Tytul
        bDowolna = Dowolna : sDowolna = If(TekstDowolna, "")
        ' The items are copied into a new list, so later changes to the caller's array do not
        ' reach this control.
        Pozycje = New List(Of StrDaneOpcjiPozycje)(Dane)
        ' A fresh Init starts with nothing ticked, so the link shows "(wybierz)".
        Zaznaczone.Clear() : bDowolnyZaznaczony = False
        _Zainicjowany = True
        UstawTekst()
        Return True
    End Function

    ''' <summary>Pozycje z DataTable (kolumny id i nazwa).</summary>
    Public Function Init(Link As LinkLabel, Tytul As String, Dt As DataTable, KolumnaId As String, KolumnaNazwa As String, Dowolna As Boolean, TekstDowolna As String, Rezerwa1 As Boolean, Podpowiedz As ToolTip, Rezerwa2 As Boolean) As Boolean
        ' A Dt of Nothing makes ZDataTable return Nothing, and the array overload then returns
        ' False.
        Return Init(Link, Tytul, ZDataTable(Dt, KolumnaId, KolumnaNazwa, Nothing), Dowolna, TekstDowolna, Rezerwa1, Podpowiedz, Rezerwa2)
    End Function

    ''' <summary>Pozycje z zapytania: kolumny id, nazwa i skrót (skrót pokazuje link). Argumenty Rezerwa: nie używane.</summary>
    Public Function Init(Link As LinkLabel, Tytul As String, Conn As SqlConnection, Sql As String, Rezerwa0 As Boolean, Dowolna As Boolean, TekstDowolna As String, Rezerwa1 As Boolean, Podpowiedz As ToolTip, KolumnaSkrot As String, Rezerwa2 As Boolean) As Boolean
        Dim dt As New DataTable
        ' The column names of the query do not matter: column 0 is taken as the id and column 1 as
        ' the name.
        If Not Wspolne_RALSAZA.sql_Select(Conn, True, dt, Sql, "Błąd odczytu listy opcji", Nothing, 1500, Nothing) Then Return False
        ' With fewer than two columns there is no id/name pair to build, so the call fails.
        If dt.Columns.Count < 2 Then Return False
        Return Init(Link, Tytul, ZDataTable(dt, dt.Columns(0).ColumnName, dt.Columns(1).ColumnName, KolumnaSkrot), Dowolna, TekstDowolna, Rezerwa1, Podpowiedz, Rezerwa2)
    End Function

    ' Opis pozycji niesie skrót pokazywany w linku.
    Private Shared Function ZDataTable(Dt As DataTable, KolumnaId As String, KolumnaNazwa As String, KolumnaSkrot As String) As StrDaneOpcjiPozycje()
        Dim l As New List(Of StrDaneOpcjiPozycje)
        If Dt Is Nothing Then Return Nothing
        For Each r As DataRow In Dt.Rows
            ' The id column must convert with CInt. With no KolumnaSkrot, Opis is "", so
            ' UstawTekst falls back to Nazwa.
            l.Add(New StrDaneOpcjiPozycje(CInt(r(KolumnaId)), r(KolumnaNazwa).ToString, If(String.IsNullOrEmpty(KolumnaSkrot), "", r(KolumnaSkrot).ToString)))
        Next
        Return l.ToArray
    End Function

    Public Sub Zakoncz()
        Pozycje.Clear() : Zaznaczone.Clear() : bDowolnyZaznaczony = False
        ' The tooltip is cleared while the link is still known; after the next line the link can
        ' no longer be reached.
        If lk IsNot Nothing AndAlso tt IsNot Nothing Then tt.SetToolTip(lk, "")
        lk = Nothing : tt = Nothing
        _Zainicjowany = False
    End Sub

    Public ReadOnly Property IsDowolneChecked As Boolean
        Get
            Return bDowolnyZaznaczony
        End Get
    End Property

    Public ReadOnly Property ZaznaczoneID As Integer()
        Get
            ' When "any" is ticked, every item's Id is returned even though Zaznaczone is empty.
            ' For example, items with Ids 5, 7 and 9 give {5, 7, 9}.
            If bDowolnyZaznaczony Then Return Pozycje.Select(Function(p) p.Id).ToArray
            ' Otherwise each index is mapped to its item's Id, in list order.
            Return Zaznaczone.Select(Function(i) Pozycje(i).Id).ToArray
        End Get
    End Property

    ''' <summary>Np. "1,2,3".</summary>
    Public ReadOnly Property ZaznaczoneIdSQLStr As String
        Get
            ' Unlike ZaznaczoneIdStrToSplit, this lists the real Ids when "any" is ticked, not -1.
            ' With nothing ticked the result is "".
            Return String.Join(",", ZaznaczoneID.Select(Function(x) x.ToString).ToArray)
        End Get
    End Property

    ''' <summary>Id połączone Chr(253); "-1" gdy zaznaczono opcję dowolną.</summary>
    Public ReadOnly Property ZaznaczoneIdStrToSplit As String
        Get
            ' -1 is the marker that ZaznaczID turns back into the "any" choice.
            If bDowolnyZaznaczony Then Return "-1"
            ' For example, Ids 3 and 8 give "3", then Chr(253), then "8". With nothing ticked the
            ' result is "".
            Return String.Join(CStr(Chr(253)), ZaznaczoneID.Select(Function(x) x.ToString).ToArray)
        End Get
    End Property

    ''' <summary>Odczytuje postać ZaznaczoneIdStrToSplit; nieznane id pomija.</summary>
    Public Function ZaznaczID(Tekst As String) As Boolean
        ' Before Init there are no items to match, so the old selection is left as it is.
        If Not _Zainicjowany Then Return False
        Zaznaczone.Clear() : bDowolnyZaznaczony = False
        ' Nothing is read as "". Pieces that are not whole numbers are skipped.
        For Each s As String In If(Tekst, "").Split(Chr(253))
            Dim id As Integer
            If Not Integer.TryParse(s.Trim, id) Then Continue For
            ' -1 means "any" only when that option is offered; otherwise it is looked up like any
            ' other Id. Once "any" is found, the remaining pieces are ignored.
            If id = -1 AndAlso bDowolna Then
                bDowolnyZaznaczony = True : Zaznaczone.Clear()
                Exit For
            End If
            Dim idx As Integer = Pozycje.FindIndex(Function(p) p.Id = id)
            ' Duplicate Ids and Ids missing from Pozycje are dropped without error.
            If idx >= 0 AndAlso Not Zaznaczone.Contains(idx) Then Zaznaczone.Add(idx)
        Next
        ' Sorting makes the order independent of the text. For example, "9", Chr(253), "2" with Id
        ' 2 at index 0 and Id 9 at index 1 gives {0, 1}.
        Zaznaczone.Sort()
        UstawTekst()
        Return True
    End Function

    Private Sub UstawTekst()
        ' lk is Nothing only before Init or after Zakoncz.
        If lk Is Nothing Then Exit Sub
        Dim t As String
        If bDowolnyZaznaczony Then
            t = sDowolna
        ElseIf Zaznaczone.Count = 0 Then
            t = "(wybierz)"
        Else
            t = String.Join(", ", Zaznaczone.Select(Function(i) If(String.IsNullOrEmpty(Pozycje(i).Opis), Pozycje(i).Nazwa, Pozycje(i).Opis)).ToArray)
            ' A long list is replaced by a count; for example, 12 long names give "Wybrano: 12".
            If t.Length > 60 Then t = "Wybrano: " & Zaznaczone.Count.ToString
        End If
        lk.Text = t & " ▼"
        ' The tooltip always lists the full names, one per line, even when the link shows only the
        ' count.
        If tt IsNot Nothing Then tt.SetToolTip(lk, If(bDowolnyZaznaczony, sDowolna, String.Join(vbCrLf, Zaznaczone.Select(Function(i) Pozycje(i).Nazwa).ToArray)))
    End Sub

    ' Okno z listą do zaznaczenia; opcja dowolna (pierwsza) wyklucza pozostałe.
    Private Sub lk_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lk.LinkClicked
        ' When "any" is offered it takes row 0, so item i sits at row i + 1.
        Dim przes As Integer = If(bDowolna, 1, 0)
        ' SetItemChecked inside the ItemCheck handler raises ItemCheck again; this flag stops that
        ' nested call from acting.
        Dim blokada As Boolean = False
        Using fm As New Form With {.Text = Tytul, .FormBorderStyle = FormBorderStyle.FixedToolWindow, .StartPosition = FormStartPosition.Manual,
                                   .ShowInTaskbar = False, .MinimizeBox = False, .MaximizeBox = False, .ClientSize = New Size(320, 260)}
            Dim lista As New CheckedListBox With {.CheckOnClick = True, .Dock = DockStyle.Fill, .IntegralHeight = False}
            Dim pn As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 34, .FlowDirection = FlowDirection.RightToLeft}
            Dim btAnuluj As New Button With {.Text = "Anuluj", .DialogResult = DialogResult.Cancel}
            Dim btOk As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
            pn.Controls.AddRange({btAnuluj, btOk})
            fm.Controls.Add(lista) : fm.Controls.Add(pn)
            fm.AcceptButton = btOk : fm.CancelButton = btAnuluj
            If bDowolna Then lista.Items.Add(sDowolna, bDowolnyZaznaczony)
            For i As Integer = 0 To Pozycje.Count - 1
                lista.Items.Add(Pozycje(i).Nazwa, Zaznaczone.Contains(i))
            Next
            AddHandler lista.ItemCheck, Sub(s As Object, ev As ItemCheckEventArgs)
                                            ' Only ticking is handled, and only when "any" exists;
                                            ' unticking changes nothing else.
                                            If blokada OrElse Not bDowolna OrElse ev.NewValue <> CheckState.Checked Then Exit Sub
                                            blokada = True
                                            ' Ticking "any" clears every other row, and ticking
                                            ' any other row clears "any", so the two never stay
                                            ' ticked together.
                                            If ev.Index = 0 Then
                                                For j As Integer = 1 To lista.Items.Count - 1 : lista.SetItemChecked(j, False) : Next
                                            Else
                                                lista.SetItemChecked(0, False)
                                            End If
                                            blokada = False
                                        End Sub
            ' The window opens just below the link, in screen coordinates.
            fm.Location = lk.PointToScreen(New Point(0, lk.Height))
            ' Anuluj, Esc or closing the window keeps the previous selection; leaving the Using
            ' block disposes the window.
            If fm.ShowDialog(lk.FindForm) <> DialogResult.OK Then Exit Sub
            Zaznaczone.Clear()
            ' Check states are read only after OK, so a cancelled dialog changes nothing.
            bDowolnyZaznaczony = bDowolna AndAlso lista.GetItemChecked(0)
            If Not bDowolnyZaznaczony Then
                For i As Integer = 0 To Pozycje.Count - 1
                    ' i + przes maps a row back to its item index, and indexes are added in
                    ' ascending order.
                    If lista.GetItemChecked(i + przes) Then Zaznaczone.Add(i)
                Next
            End If
        End Using
        ' The link text and tooltip are refreshed only after OK.
        UstawTekst()
    End Sub
End Class
