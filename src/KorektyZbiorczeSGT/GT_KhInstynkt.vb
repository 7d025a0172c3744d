Imports System.Data.SqlClient

Namespace Global.Subiekt_GT
    ''' <summary>
    ''' Customer search in a TextBox: while typing, a list of customers whose symbol, name (main
    ''' address) or NIP contains the text drops down under the box. Enter (or a pick from the
    ''' list) confirms the customer: its symbol goes to the label and PoWstepnymWybraniuKhEnter,
    ''' then PoWybraniuKhEnter are raised; text matching no customer raises PoWybraniuKhEnter(text, -1).
    ''' </summary>
    Public Class GT_KhInstynkt
        Public Enum GTTypDok
            FS
        End Enum

        Public Event PoWstepnymWybraniuKhEnter(Symbol As String, KhId As Integer)
        Public Event PoWybraniuKhEnter(Symbol As String, KhId As Integer)

        Public NazwaNowegoKontrahenta As String = ""
        Public SymbolNowegoKontrahenta As String = ""

        Private WithEvents tx As TextBox
        ''' <summary>
        ''' Stays hidden until PokazListe fills and places it; IntegralHeight is off so the height
        ''' PokazListe computes is kept exactly instead of being rounded to whole rows.
        ''' </summary>
        Private WithEvents lista As New ListBox With {.Visible = False, .IntegralHeight = False}
        ''' <summary>
        ''' Typing debounce: each TextChanged restarts it, so the search runs only after 300 ms pass
        ''' with no new keystroke.
        ''' </summary>
        Private WithEvents tmr As New System.Windows.Forms.Timer With {.Interval = 300}
        Private lb As Label
        Private Conn As SqlConnection
        Private MaxWierszy As Integer = 500, WidoczneWiersze As Integer = 9
        Private oSfera As Object
        ''' <summary>
        ''' Rows of the last search. PokazListe adds one item per row in the same order, so a list
        ''' index is also a row index here, which Zatwierdz, lista_KeyDown and lista_MouseClick rely
        ''' on.
        ''' </summary>
        Private Trafienia As New DataTable
        Private bUstawiam As Boolean 'tekst ustawiany z kodu, bez szukania

        ''' <summary>MaxWierszy: najwięcej trafień na liście; WidoczneWiersze: wysokość listy w wierszach.</summary>
        Public Sub Init(TxNazwa As TextBox, LbSymbol As Label, Polaczenie As SqlConnection, TypDok As GTTypDok, MaxWierszy As Integer, WidoczneWiersze As Integer)
            tx = TxNazwa : lb = LbSymbol : Conn = Polaczenie
            ' Values below 1 are raised to 1, so at least one hit is kept and the list is at least
            ' one row high.
            Me.MaxWierszy = Math.Max(1, MaxWierszy) : Me.WidoczneWiersze = Math.Max(1, WidoczneWiersze)
        End Sub

        Public Sub InitSfera(Sfera As Object)
            oSfera = Sfera
        End Sub

        ' Kontrahenci zawierający tekst w symbolu, nazwie lub NIP (same cyfry).
        Private Function Szukaj(Tekst As String) As Boolean
            ' Digits only, for the NIP test: "PL 123-45" gives "12345". With no digit, both the
            ' NIP condition and its parameter are left out of the query.
            Dim cyfry As String = New String(Tekst.Where(Function(c) Char.IsDigit(c)).ToArray)
            Dim sql As String = "SELECT K.kh_Id, K.kh_Symbol, ISNULL(A.adr_Nazwa,'') AS adr_Nazwa, ISNULL(A.adr_NIP,'') AS adr_NIP " &
                                "FROM dbo.kh__Kontrahent K LEFT JOIN dbo.adr__Ewid A ON (A.adr_IdObiektu=K.kh_Id AND A.adr_TypAdresu=1) " &
                                "WHERE UPPER(K.kh_Symbol) LIKE @t OR UPPER(A.adr_Nazwa) LIKE @t" & If(cyfry.Length > 0, " OR REPLACE(A.adr_NIP,'-','') LIKE @nip", "") &
                                " ORDER BY K.kh_Symbol"
            ' The text is upper-cased and wrapped in % to match the UPPER() columns, which makes
            ' the search a case-insensitive contains.
            Dim par As New List(Of SqlParameter) From {New SqlParameter("@t", SqlDbType.NVarChar, 300) With {.Value = "%" & Tekst.ToUpper & "%"}}
            If cyfry.Length > 0 Then par.Add(New SqlParameter("@nip", SqlDbType.NVarChar, 300) With {.Value = "%" & cyfry & "%"})
            ' On a failed select the method returns False and the rows are not trimmed; callers
            ' then hide the list or treat the text as matching no customer.
            If Not Wspolne_RALSAZA.sql_Select(Conn, Conn IsNot Nothing, Trafienia, sql, Nothing, Nothing, 30, par.ToArray) Then Return False
            ' Removes rows from the end down to index MaxWierszy, keeping the first MaxWierszy in
            ' symbol order. With 520 rows and MaxWierszy 500, indices 519 to 500 go; with 500 rows
            ' or fewer the loop does not run.
            For i As Integer = Trafienia.Rows.Count - 1 To MaxWierszy Step -1
                Trafienia.Rows.RemoveAt(i)
            Next
            Return True
        End Function

        Private Sub tx_TextChanged(sender As Object, e As EventArgs) Handles tx.TextChanged
            If bUstawiam Then Exit Sub
            ' Any typed change makes an earlier confirmation stale, so the symbol label is cleared
            ' at once.
            If lb IsNot Nothing Then lb.Text = ""
            tmr.Stop() : tmr.Start()
        End Sub

        Private Sub tmr_Tick(sender As Object, e As EventArgs) Handles tmr.Tick
            tmr.Stop()
            ' The list is hidden when the box is empty, has lost focus by the time the timer
            ' fires, or the query fails or finds nothing. Szukaj is reached only once the earlier
            ' checks pass.
            If tx Is Nothing OrElse tx.Text.Trim.Length = 0 OrElse Not tx.Focused OrElse Not Szukaj(tx.Text.Trim) OrElse Trafienia.Rows.Count = 0 Then
                lista.Visible = False
            Else
                PokazListe()
            End If
        End Sub

        Private Sub PokazListe()
            Dim fm As Form = tx.FindForm
            If fm Is Nothing Then Exit Sub
            ' The list is added to the form itself rather than to the box's container, so it can
            ' overlap other controls. With no form, nothing is shown.
            If lista.Parent IsNot fm Then fm.Controls.Add(lista)
            lista.BeginUpdate()
            lista.Items.Clear()
            For Each r As DataRow In Trafienia.Rows
                lista.Items.Add(r("kh_Symbol").ToString & " - " & r("adr_Nazwa").ToString & If(r("adr_NIP").ToString.Length > 0, "  (NIP " & r("adr_NIP").ToString & ")", ""))
            Next
            lista.EndUpdate()
            ' Maps the box's bottom-left corner to screen and then to form coordinates, so the
            ' list sits right under the box whatever containers lie between.
            lista.Location = fm.PointToClient(tx.PointToScreen(New Point(0, tx.Height)))
            ' Height is ItemHeight times the number of hits, capped at WidoczneWiersze, plus 4 for
            ' the border: with ItemHeight 13, 9 visible rows and 3 hits it is 43 pixels.
            lista.Size = New Size(tx.Width, lista.ItemHeight * Math.Min(WidoczneWiersze, lista.Items.Count) + 4)
            lista.Visible = True
            lista.BringToFront()
        End Sub

        ' Enter w polu: wybrany z listy, albo zgodny symbol / nazwa / NIP, albo jedyne trafienie.
        Private Sub Zatwierdz()
            tmr.Stop()
            ' A highlighted list row wins without a new search, because the list still mirrors
            ' Trafienia.
            If lista.Visible AndAlso lista.SelectedIndex >= 0 Then
                Wybierz(Trafienia.Rows(lista.SelectedIndex))
                Exit Sub
            End If
            Dim t As String = tx.Text.Trim
            If t.Length > 0 AndAlso Szukaj(t) Then
                Dim cyfry As String = New String(t.Where(Function(c) Char.IsDigit(c)).ToArray)
                For Each r As DataRow In Trafienia.Rows
                    ' An exact symbol or name match, ignoring case, picks that row even among many
                    ' hits. The NIP is compared digit by digit only when the text holds exactly 10
                    ' digits, so "123-456-78-90" matches a NIP stored with or without dashes.
                    If String.Equals(r("kh_Symbol").ToString, t, StringComparison.OrdinalIgnoreCase) OrElse String.Equals(r("adr_Nazwa").ToString, t, StringComparison.OrdinalIgnoreCase) OrElse
                       (cyfry.Length = 10 AndAlso New String(r("adr_NIP").ToString.Where(Function(c) Char.IsDigit(c)).ToArray) = cyfry) Then
                        Wybierz(r)
                        Exit Sub
                    End If
                Next
                ' With no exact match, a single hit is taken as the choice. Several hits open the
                ' list with the first row selected and focused.
                If Trafienia.Rows.Count = 1 Then
                    Wybierz(Trafienia.Rows(0))
                    Exit Sub
                ElseIf Trafienia.Rows.Count > 1 Then
                    PokazListe()
                    lista.SelectedIndex = 0
                    lista.Focus()
                    Exit Sub
                End If
            End If
            ' Reached for empty text, a failed query or no hits: the label is cleared and the raw
            ' text is passed on with id -1.
            lista.Visible = False
            If lb IsNot Nothing Then lb.Text = ""
            RaiseEvent PoWybraniuKhEnter(t, -1)
        End Sub

        Private Sub Wybierz(r As DataRow)
            Dim symbol As String = r("kh_Symbol").ToString, khId As Integer = CInt(r("kh_Id"))
            lista.Visible = False
            ' The flag brackets the assignment so the TextChanged it fires neither clears the
            ' label nor restarts the search timer.
            bUstawiam = True
            ' The box shows the address name, or the symbol when the name is empty, with the caret
            ' placed at the end.
            tx.Text = If(r("adr_Nazwa").ToString.Length > 0, r("adr_Nazwa").ToString, symbol)
            tx.SelectionStart = tx.Text.Length
            bUstawiam = False
            If lb IsNot Nothing Then lb.Text = symbol
            tx.Focus()
            ' Both events carry the same symbol and id, and PoWstepnymWybraniuKhEnter is always
            ' raised first.
            RaiseEvent PoWstepnymWybraniuKhEnter(symbol, khId)
            RaiseEvent PoWybraniuKhEnter(symbol, khId)
        End Sub

        Private Sub tx_KeyDown(sender As Object, e As KeyEventArgs) Handles tx.KeyDown
            Select Case e.KeyCode
                Case Keys.Enter
                    ' Enter is consumed so no KeyPress follows it; Zatwierdz alone decides what
                    ' the key selects.
                    e.SuppressKeyPress = True : e.Handled = True
                    Zatwierdz()
                Case Keys.Down
                    If lista.Visible AndAlso lista.Items.Count > 0 Then
                        e.Handled = True
                        ' Down moves focus into an open list with its first row selected;
                        ' otherwise the key is left to the box.
                        lista.SelectedIndex = 0
                        lista.Focus()
                    End If
                Case Keys.Escape
                    lista.Visible = False
            End Select
        End Sub

        Private Sub lista_KeyDown(sender As Object, e As KeyEventArgs) Handles lista.KeyDown
            If e.KeyCode = Keys.Enter AndAlso lista.SelectedIndex >= 0 Then
                e.SuppressKeyPress = True : e.Handled = True
                Wybierz(Trafienia.Rows(lista.SelectedIndex))
            ElseIf e.KeyCode = Keys.Escape Then
                lista.Visible = False
                tx.Focus()
            End If
        End Sub

        Private Sub lista_MouseClick(sender As Object, e As MouseEventArgs) Handles lista.MouseClick
            If lista.SelectedIndex >= 0 Then Wybierz(Trafienia.Rows(lista.SelectedIndex))
        End Sub

        Private Sub tx_Leave(sender As Object, e As EventArgs) Handles tx.Leave, lista.Leave
            ' Sprawdzenie po przejściu fokusu (z pola do listy lista zostaje).
            tx.BeginInvoke(New MethodInvoker(Sub() If Not lista.Focused AndAlso Not tx.Focused Then lista.Visible = False))
        End Sub
    End Class
End Namespace
