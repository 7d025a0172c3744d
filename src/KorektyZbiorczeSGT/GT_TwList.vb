Imports System.Data.SqlClient

''' <summary>
''' Modal list of goods (tw__Towar) of the kind asked; returns the chosen ones, an empty list
''' when cancelled. PokazListe is the list window shared with GT_KhList.
''' </summary>
Public Class GT_TwList
    Public Enum RodzajTowarowEnum
        Usługa
        TowaryIUslugi
    End Enum

    Public Structure StrTwResult
        Public twId As Integer
        Public twSymbol As String
        Public twNazwa As String
    End Structure

    ''' <summary>
    ''' Wielokrotny: pole wyboru przy każdym wierszu (Zaznaczone = id zaznaczone na starcie);
    ''' inaczej wynikiem jest bieżący wiersz. Filtr: tekst szukania na starcie. Argumenty Rezerwa: nie używane.
    ''' </summary>
    Public Shared Function GTTwListInit(Wlasciciel As Form, Conn As SqlConnection, Rodzaj As RodzajTowarowEnum, Rezerwa1 As Boolean, Wielokrotny As Boolean,
                                        Rezerwa2 As Boolean, Rezerwa3 As Boolean, Rezerwa4 As Boolean, Rezerwa5 As Boolean, Filtr As String, Zaznaczone As List(Of Integer)) As List(Of StrTwResult)
        Dim wynik As New List(Of StrTwResult)
        Dim dt As New DataTable
        ' Usługa limits the query to tw_Rodzaj 2; TowaryIUslugi takes 1 and 2.
        Dim sql As String = "SELECT tw_Id, tw_Symbol AS Symbol, tw_Nazwa AS Nazwa FROM dbo.tw__Towar WHERE tw_Rodzaj IN (" &
                            If(Rodzaj = RodzajTowarowEnum.Usługa, "2", "1,2") & ") ORDER BY tw_Symbol"
        If Not Wspolne_RALSAZA.sql_Select(Conn, True, dt, sql, "Błąd odczytu listy towarów", Nothing, 1500, Nothing) Then Return wynik
        ' Chosen rows are mapped to StrTwResult; a failed read or a cancelled window gives an
        ' empty list.
        For Each r As DataRow In PokazListe(Wlasciciel, If(Rodzaj = RodzajTowarowEnum.Usługa, "Wybierz usługę", "Wybierz towary"), dt, "tw_Id", Wielokrotny, Filtr, Zaznaczone)
            wynik.Add(New StrTwResult With {.twId = CInt(r("tw_Id")), .twSymbol = r("Symbol").ToString, .twNazwa = r("Nazwa").ToString})
        Next
        Return wynik
    End Function

    ''' <summary>Okno z listą (kolumny Symbol, Nazwa); zwraca wybrane wiersze Dt.</summary>
    Friend Shared Function PokazListe(Wlasciciel As Form, Tytul As String, Dt As DataTable, KolumnaId As String, Wielokrotny As Boolean, Filtr As String, Zaznaczone As List(Of Integer)) As List(Of DataRow)
        Dim wynik As New List(Of DataRow)
        ' Adds the tick column as the caller's table's first column, so Dt must not already have a
        ' Wybierz column. The table is changed in place, and the returned rows belong to it.
        Dt.Columns.Add("Wybierz", GetType(Boolean)).SetOrdinal(0)
        For Each r As DataRow In Dt.Rows
            ' With Zaznaczone Nothing, every row starts unticked. Ids are read from KolumnaId, so
            ' that column's values must convert to Integer.
            r("Wybierz") = Zaznaczone IsNot Nothing AndAlso Zaznaczone.Contains(CInt(r(KolumnaId)))
        Next
        ' Commits the starting ticks so they are not left as pending row changes.
        Dt.AcceptChanges()
        ' The grid is bound through bs so the search box can filter the view without removing rows
        ' from Dt.
        Dim bs As New BindingSource With {.DataSource = Dt}
        Using fm As New Form With {.Text = Tytul, .ClientSize = New Size(640, 450), .StartPosition = FormStartPosition.CenterParent,
                                   .MinimizeBox = False, .ShowInTaskbar = False}
            Dim tx As New TextBox With {.Dock = DockStyle.Top}
            Dim dgv As New DataGridView With {.Dock = DockStyle.Fill, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .RowHeadersVisible = False,
                                              .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .MultiSelect = False}
            Dim pn As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 34, .FlowDirection = FlowDirection.RightToLeft}
            Dim btAnuluj As New Button With {.Text = "Anuluj", .DialogResult = DialogResult.Cancel}
            Dim btOk As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
            pn.Controls.AddRange({btAnuluj, btOk, New Label With {.Text = If(Wielokrotny, "Zaznacz pozycje, szukaj w polu u góry", "Wybierz pozycję, szukaj w polu u góry"), .AutoSize = True, .Padding = New Padding(0, 8, 20, 0)}})
            fm.Controls.Add(dgv) : fm.Controls.Add(tx) : fm.Controls.Add(pn)
            fm.AcceptButton = btOk : fm.CancelButton = btAnuluj
            dgv.DataSource = bs
            ' Columns are tuned in Load, once the grid has generated them from bs. Only Wybierz is
            ' editable, and it is hidden for a single choice. The id column is hidden, Symbol gets
            ' a fixed width of 150, and Nazwa fills the rest.
            AddHandler fm.Load, Sub()
                                    For Each c As DataGridViewColumn In dgv.Columns
                                        c.ReadOnly = c.Name <> "Wybierz"
                                        If c.Name = "Wybierz" Then c.Visible = Wielokrotny : c.HeaderText = "" : c.AutoSizeMode = DataGridViewAutoSizeColumnMode.None : c.Width = 30
                                        If c.Name.Equals(KolumnaId, StringComparison.OrdinalIgnoreCase) Then c.Visible = False
                                        If c.Name.Equals("Symbol", StringComparison.OrdinalIgnoreCase) Then c.HeaderText = "Symbol" : c.AutoSizeMode = DataGridViewAutoSizeColumnMode.None : c.Width = 150
                                        If c.Name.Equals("Nazwa", StringComparison.OrdinalIgnoreCase) Then c.HeaderText = "Nazwa" : c.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                                    Next
                                End Sub
            AddHandler tx.TextChanged, Sub()
                                           Dim t As String = ""
                                           ' RowFilter LIKE treats [, ], * and % specially, so
                                           ' each is wrapped in brackets and a quote is doubled:
                                           ' typing 50% gives Symbol LIKE '*50[%]*' OR Nazwa LIKE
                                           ' '*50[%]*'. Empty text removes the filter.
                                           For Each z As Char In tx.Text.Trim ' znaki specjalne RowFilter w nawiasach
                                               t &= If("[]*%".IndexOf(z) >= 0, "[" & z & "]", If(z = "'"c, "''", CStr(z)))
                                           Next
                                           bs.Filter = If(t.Length = 0, "", "Symbol LIKE '*" & t & "*' OR Nazwa LIKE '*" & t & "*'")
                                       End Sub
            ' For a single choice, a double-click on a data row closes the dialog as OK with that
            ' row current. Header double-clicks have RowIndex -1 and are ignored.
            If Not Wielokrotny Then AddHandler dgv.CellDoubleClick, Sub(s As Object, e As DataGridViewCellEventArgs)
                                                                        If e.RowIndex >= 0 Then fm.DialogResult = DialogResult.OK
                                                                    End Sub
            ' Setting the text before ShowDialog fires TextChanged, so the starting filter is
            ' already applied when the window opens.
            tx.Text = If(Filtr, "")
            If fm.ShowDialog(Wlasciciel) <> DialogResult.OK Then Return wynik
            ' Commits an unfinished checkbox edit so the last tick clicked before OK is counted.
            dgv.EndEdit() : bs.EndEdit()
            If Wielokrotny Then
                ' Walks all of Dt, so ticked rows hidden by the current filter are returned too.
                For Each r As DataRow In Dt.Rows
                    If CBool(r("Wybierz")) Then wynik.Add(r)
                Next
            ElseIf bs.Current IsNot Nothing Then
                ' bs.Current is the highlighted row of the filtered view; when the filter leaves
                ' no rows it is Nothing and the result is empty.
                wynik.Add(CType(bs.Current, DataRowView).Row)
            End If
        End Using
        Return wynik
    End Function
End Class
