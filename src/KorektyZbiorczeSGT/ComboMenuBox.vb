Imports System.Data.SqlClient

''' <summary>
''' A LinkLabel that opens a menu (ContextMenuStrip) of options and shows the chosen one.
''' Nothing chosen: WybraneId = -2 and CzekaNaWybor. The "any" option gives WybraneId = -1,
''' the "none" option has id 0 (read as "no field" by the VInt7 rule).
''' </summary>
Public Class ComboMenuBox
    ''' <summary>
    ''' The link whose text shows the current choice and whose click opens the menu; because of
    ''' WithEvents, lk_LinkClicked follows whichever link Init last assigned.
    ''' </summary>
    Private WithEvents lk As LinkLabel
    Private ReadOnly mnu As New ContextMenuStrip
    ''' <summary>
    ''' Holds (id, text) pairs in the order they were added; Wybrany indexes this list, so the order
    ''' sets the menu order, and the first of any duplicate ids wins in FindIndex.
    ''' </summary>
    Private ReadOnly Opcje As New List(Of KeyValuePair(Of Integer, String))
    ''' <summary>
    ''' Flags and texts for the optional "any" and "none" entries; Czysc re-adds "none" from
    ''' bBrak/sBrak every time it runs.
    ''' </summary>
    Private bDowolna As Boolean, sDowolna As String = "", bBrak As Boolean, sBrak As String = ""
    Private Wybrany As Integer = -1 'indeks w Opcje, -1 nic nie wybrano
    ''' <summary>
    ''' True means "any" is chosen; Wybrany is then kept at -1, and the properties test this flag
    ''' before the index.
    ''' </summary>
    Private bDowolny As Boolean
    Private _Zainicjowany As Boolean

    Public ReadOnly Property Zainicjowany As Boolean
        Get
            Return _Zainicjowany
        End Get
    End Property

    ''' <summary>Last argument: not used here (callers pass False).</summary>
    Public Function Init(Link As LinkLabel, Dowolna As Boolean, TekstDowolna As String, Optional Brak As Boolean = False, Optional TekstBrak As String = "", Optional Rezerwa As Boolean = False) As Boolean
        ' Re-initialising first runs Zakoncz, so options, the choice and the old link are dropped
        ' before the new link is taken.
        If _Zainicjowany Then Zakoncz()
        If Link Is Nothing Then Return False
        lk = Link
        ' If(x, "") turns a Nothing text into an empty string.
        bDowolna = Dowolna : sDowolna = If(TekstDowolna, "")
        bBrak = Brak : sBrak = If(TekstBrak, "")
        ' Runs after the flags are stored, so "none" is added with the new text and the link shows
        ' "(wybierz) ▼".
        Czysc()
        _Zainicjowany = True
        Return True
    End Function

    Public Sub Zakoncz()
        mnu.Items.Clear()
        Opcje.Clear()
        Wybrany = -1 : bDowolny = False
        ' Setting the WithEvents field to Nothing unhooks LinkClicked from the old link; that
        ' link's text is left as it was.
        lk = Nothing
        _Zainicjowany = False
    End Sub

    ''' <summary>Usuwa opcje (zostaje opcja "brak") i wybór.</summary>
    Public Sub Czysc()
        Opcje.Clear()
        ' "none" sits at index 0 with id 0, and every Dodaj overload appends after it.
        If bBrak Then Opcje.Add(New KeyValuePair(Of Integer, String)(0, sBrak))
        Wybrany = -1 : bDowolny = False
        UstawTekst()
    End Sub

    ''' <summary>Opcje o kolejnych id od PierwszeId; WybraneId -2 nic nie wybiera.</summary>
    Public Function Dodaj(Nazwy As String(), Optional PierwszeId As Integer = 1, Optional WybraneId As Integer = 1) As Boolean
        If Nazwy Is Nothing Then Return False
        For i As Integer = 0 To Nazwy.Length - 1
            ' Ids run on from PierwszeId, e.g. {"A","B"} with PierwszeId 1 gives ids 1 and 2; they
            ' are not checked against ids already present.
            Opcje.Add(New KeyValuePair(Of Integer, String)(PierwszeId + i, Nazwy(i)))
        Next
        ' -1 does not select "any" here; like any other value, it looks up an option with that id.
        If WybraneId <> -2 Then WybierzOpcjeID(WybraneId)
        UstawTekst()
        Return True
    End Function

    Public Function Dodaj(Dt As DataTable, KolumnaId As String, KolumnaNazwa As String, WybraneId As Integer) As Boolean
        If Dt Is Nothing Then Return False
        Try
            For Each r As DataRow In Dt.Rows
                ' A DBNull or non-numeric id makes CInt throw; rows added before the failure stay
                ' in Opcje.
                Opcje.Add(New KeyValuePair(Of Integer, String)(CInt(r(KolumnaId)), r(KolumnaNazwa).ToString))
            Next
        Catch ex As Exception
            Wspolne_RALSAZA.blad("Błąd wypełnienia listy opcji", ex, Nothing, Nothing)
            Return False
        End Try
        If WybraneId <> -2 Then WybierzOpcjeID(WybraneId)
        UstawTekst()
        Return True
    End Function

    Public Function Dodaj(Conn As SqlConnection, Sql As String, KolumnaId As String, KolumnaNazwa As String, WybraneId As Integer, Tran As SqlTransaction) As Boolean
        Dim dt As New DataTable
        ' A failed read returns False and leaves Opcje untouched.
        If Not Wspolne_RALSAZA.sql_Select(Conn, True, dt, Sql, "Błąd odczytu listy opcji", Tran, 1500, Nothing) Then Return False
        Return Dodaj(dt, KolumnaId, KolumnaNazwa, WybraneId)
    End Function

    ''' <summary>Jedna opcja; Wybierz = od razu ją wybiera. Ostatni argument: nie używany.</summary>
    Public Function Dodaj(Nazwa As String, Id As Integer, Wybierz As Boolean, Rezerwa As Object) As Boolean
        Opcje.Add(New KeyValuePair(Of Integer, String)(Id, Nazwa))
        If Wybierz Then WybierzOpcjeID(Id) Else UstawTekst()
        Return True
    End Function

    ''' <summary>Nieznane id: nic nie jest wybrane (czeka na wybór).</summary>
    Public Sub WybierzOpcjeID(Id As Integer)
        bDowolny = False
        ' An id that is absent gives -1, the waiting state; a match also clears "any".
        Wybrany = Opcje.FindIndex(Function(o) o.Key = Id)
        UstawTekst()
    End Sub

    Public Sub WybierzDowolny()
        ' Ignored when Init had no "any" option; the current choice stays.
        If Not bDowolna Then Exit Sub
        bDowolny = True : Wybrany = -1
        UstawTekst()
    End Sub

    Public ReadOnly Property WybraneId As Integer
        Get
            ' Precedence: "any" gives -1, no choice gives -2, otherwise the option's id (0 for
            ' "none").
            If bDowolny Then Return -1
            If Wybrany < 0 Then Return -2
            Return Opcje(Wybrany).Key
        End Get
    End Property

    Public ReadOnly Property WybranaNazwa As String
        Get
            If bDowolny Then Return sDowolna
            If Wybrany < 0 Then Return ""
            Return Opcje(Wybrany).Value
        End Get
    End Property

    Public ReadOnly Property WybranaOpcjaDowolny As Boolean
        Get
            Return bDowolny
        End Get
    End Property

    Public ReadOnly Property CzekaNaWybor As Boolean
        Get
            Return Not bDowolny AndAlso Wybrany < 0
        End Get
    End Property

    Private Sub UstawTekst()
        ' Before Init or after Zakoncz only the state changes.
        If lk Is Nothing Then Exit Sub
        lk.Text = If(CzekaNaWybor, "(wybierz)", WybranaNazwa) & " ▼"
    End Sub

    Private Sub lk_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lk.LinkClicked
        ' The menu is rebuilt on each click from the current Opcje, so later additions appear and
        ' the check marks match the current choice.
        mnu.Items.Clear()
        If bDowolna Then
            Dim t As New ToolStripMenuItem(sDowolna) With {.Checked = bDowolny}
            AddHandler t.Click, Sub() WybierzDowolny()
            mnu.Items.Add(t)
        End If
        For i As Integer = 0 To Opcje.Count - 1
            ' A copy of i, so each click handler keeps its own index rather than the loop
            ' variable.
            Dim idx As Integer = i
            Dim t As New ToolStripMenuItem(Opcje(i).Value) With {.Checked = (Not bDowolny AndAlso i = Wybrany)}
            AddHandler t.Click, Sub()
                                    bDowolny = False : Wybrany = idx
                                    UstawTekst()
                                End Sub
            mnu.Items.Add(t)
        Next
        ' With no "any" entry and no options nothing opens; otherwise the menu drops from the
        ' link's lower edge.
        If mnu.Items.Count > 0 Then mnu.Show(lk, New Point(0, lk.Height))
    End Sub
End Class
